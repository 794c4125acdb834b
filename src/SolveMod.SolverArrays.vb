' Prepares the solver's work arrays and runs several calculations over the pipe network.
' SetupSolverOnlyArrays_Fathom sizes the per-pipe and per-junction arrays, configures fluid
' composition through RefProp or Chempak, and seeds temperatures in pipes, pipe walls and
' junctions. TemperatureLimit clamps temperatures to the global limits and is applied wherever a
' temperature is stored. CalcLegHydroPress sums elevation and tank or weir submergence heights
' along each solver leg into a hydrostatic pressure. CalcPipeJctEnergy marches temperatures along
' each leg in flow direction, starting from the junction temperatures the setup routine seeds.
' CalcPumpIdealPower turns a pump's pressure rise and flow into ideal power.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Math
Partial Module SolveMod

#Region "Solver"

    ''' <summary>
    ''' Sizes the solver work arrays, prepares the fluid property packages, and seeds each pipe's
    ''' stagnation temperatures, wall sections and end junctions from the project, pipe or group
    ''' input. Solver iteration can then start from positive values that lie within the limits. When
    ''' ErrorTrap is set, a run-time error sets SolverError through the handler at the end.
    ''' </summary>
    Private Sub SetupSolverOnlyArrays_Fathom(Optional ByRef ShowFormIterateMessages As Boolean = False)
        ' ****************************************************************
        ' .Purpose     : Set up arrays used only in solver
        ' .Date        : January 20, 2003
        ' .Parameters  : NA
        ' .Returns     : NA
        ' .Globals     : NA
        ' .Statics     : NA
        ' ****************************************************************

        Dim TempArr(,) As Double
        Dim CIndex As Integer = 0
        Dim UpPhysPropToUse As Integer
        Dim UpCopyPhysProp As Integer

        ' Without ErrorTrap no handler is installed, so a run-time error leaves this routine and
        ' reaches the caller instead of setting SolverError.
        If ErrorTrap Then
            On Error GoTo ErrorHandler
        End If

        Dim TempValue As Single
        Dim PipeIndex As Integer
        Dim msg As String

        Dim TestIndex As Integer
        Dim ProjFluidIndex As Integer ' to hold project fluid index number
        Dim NumFluidsInMixture As Integer
        Dim j As Integer
        Dim i As Integer

        Dim msg1 As String

        ' Progress text is posted to the iterate form only when the caller asks; the parameter
        ' defaults to False.
        If ShowFormIterateMessages Then
            msg1 = "Setting up input..."
            Solver3.AddMessageToIterateForm(msg1)
        End If

        ' Per-pipe arrays are sized to MaxPipeIndex and per-junction arrays to MaxJctIndex. ReDim
        ' without Preserve clears values from any earlier run, so loss factors and pressure and
        ' temperature changes start at zero. JctConstant gets columns 0 to 4 for each junction.
        ReDim KLJ_UpJctFlowPositive(MaxPipeIndex)
        ReDim KLJ_UpJctFlowNegative(MaxPipeIndex)
        ReDim KLJ_DownJctFlowPositive(MaxPipeIndex)
        ReDim KLJ_DownJctFlowNegative(MaxPipeIndex)
        ReDim JctConstant(MaxJctIndex, 4)
        ReDim P_Exit(MaxJctIndex)
        ReDim JctFluidSource(MaxJctIndex)
        ReDim Temperature_InFlowPipe(MaxJctIndex)
        ReDim DP_In(MaxPipeIndex)
        ReDim DP_Out(MaxPipeIndex)
        ReDim DT_In(MaxPipeIndex)
        ReDim DT_Out(MaxPipeIndex)
        ReDim KPipe_In(MaxPipeIndex)
        ReDim KPipe_Out(MaxPipeIndex)

        'When the project has no Chempak fluid, the composition arrays of the
        'other project fluids still have to be set up before the solver runs.
        If SystemData.NumberOfProjectFluids > 0 And ChempakFluidIndex() = 0 Then
            ' RefProp pure fluids and mixtures are the only types acted on here; other fluid types
            ' in the list are left untouched. CIndex is set back to 0 before each call.
            For ProjFluidIndex = 1 To ComponentData.SystemData.NumberOfProjectFluids
                Select Case SystemData.ProjectFluid(ProjFluidIndex).FluidType
                    Case ProjectFluidTypes.RefPropPureFluid, ProjectFluidTypes.RefPropMixture
                        CIndex = 0
                        RefProp.ConfigureProjectFluidCompositionArrays(CIndex)
                End Select
            Next
            ' Leaves ProjFluidIndex at 0 after the loop instead of one past the last fluid.
            ProjFluidIndex = 0

        Else
            'Set the concentration and molecular weight arrays of the Chempak fluid
            If IsHeatTransferModeled() Then
                ' The outer Else is reached when there are no project fluids or a Chempak fluid
                ' exists. With heat transfer, ChempakInitialize receives the Chempak fluid's index
                ' in both arguments.
                ProjFluidIndex = ChempakFluidIndex()
                If ProjFluidIndex > 0 Then
                    ChempakInitialize(ProjFluidIndex, ProjFluidIndex)
                    ' On a Chempak initialization error the routine stops here, so the composition
                    ' arrays, pipe temperatures and Temp_Prop are not set up; the caller sees the
                    ' error through SolverError.
                    If SolverError <> SolverErrorEnum.NO_ERRORS Then Exit Sub

                    'Number of fluids in the mixture
                    Select Case SystemData.ProjectFluid(ProjFluidIndex).FluidType
                        ' A pure chemical counts as a one-component mixture, and a nonstandard
                        ' mixture takes its component count from the project fluid. Any other
                        ' fluid type leaves NumFluidsInMixture at 0.
                        Case ProjectFluidTypes.PureChemical
                            NumFluidsInMixture = 1
                        Case ProjectFluidTypes.NonStandardMixture
                            NumFluidsInMixture = SystemData.ProjectFluid(ProjFluidIndex).CPNumFluidsInMixture

                    End Select

                    'The arrays are sized only once the number of fluids in the mixture is known
                    ReDim C_System(1, NumFluidsInMixture), TempArr(1, NumFluidsInMixture)
                    ' The per-component arrays run from index 0, but the loops that fill them
                    ' start at 1.
                    ReDim MoleFractionHolder(NumFluidsInMixture)
                    ReDim MassFractionHolder(NumFluidsInMixture)
                    ReDim Mw_Prop(NumFluidsInMixture)

                    Select Case SystemData.ProjectFluid(ProjFluidIndex).FluidType
                        Case ProjectFluidTypes.PureChemical
                            ' For a pure chemical the single component gets concentration 1 in row
                            ' 1, and row 0 stays at 0.
                            C_System(1, 1) = 1
                        Case ProjectFluidTypes.NonStandardMixture
                            ReDim C_System(1, NumFluidsInMixture)

                            ' Example: a mixture of 3 components with fractions 0.5, 0.3 and 0.2
                            ' fills C_System(1,1) to C_System(1,3) with those values, in component
                            ' order.
                            For TestIndex = 1 To NumFluidsInMixture
                                C_System(1, TestIndex) = SystemData.ProjectFluid(ProjFluidIndex).CPMixture(TestIndex).MixtureFraction
                            Next TestIndex

                    End Select
                    ' The mixture concentrations are registered with Chempak here, before the pipe
                    ' loop and the molecular weight pass below use them.
                    Call Chempak.AFTSetPipeConcentrations(C_System, NumFluidsInMixture, 1, True, ProjFluidIndex)
                Else
                    ' Reached only when heat transfer is modeled and the project has no fluids at
                    ' all. A project that has fluids but no Chempak fluid takes the first branch
                    ' instead.
                    NumberOfPureFluids = 1
                End If
            Else
                'The energy equation is not solved, but the Chempak fluid is still initialized
                If ChempakFluidIndex() > 0 Then
                    ' Without heat transfer, the Chempak fluid is initialized with the fixed
                    ' indices 1 and 1 rather than its own project fluid index. No concentration
                    ' arrays are built on this path, so C_System and Mw_Prop are not sized here.
                    CIndex = 1
                    UpPhysPropToUse = 1
                    ChempakInitialize(CIndex, UpPhysPropToUse)
                End If
            End If
        End If


        ' The insulation conductivity object is replaced on every setup, so nothing from an
        ' earlier run remains in it; its SetupObj call is made only when heat transfer is modeled.
        ConductivityObj = Nothing
        ConductivityObj = New InsulationMaterialThermal
        If IsHeatTransferModeled() Then
            ConductivityObj.SetupObj()
        End If

        ' For each pipe: seed the head stagnation temperature according to how fluid properties
        ' vary, copy it to the tail, build the wall heat-transfer sections, then push the
        ' temperature and fluid index to the end junctions. Pipes are visited in index order, so a
        ' junction reached by several pipes keeps the temperature of the highest-index one.
        For PipeIndex = 1 To MaxPipeIndex
            With PipeObj(PipeIndex)
                .SetEndElevationsToJcts()
                TempValue = .AddLossK(False)

                Select Case SystemData.VariableProperties
                    Case VarPropEnum.ConstFluidProp
                        ' With constant properties, the pipe keeps its stored fluid index and
                        ' starts at the single system temperature. This applies when temperature
                        ' units exist and the fluid uses temperature and pressure as its
                        ' independent variables.
                        ProjFluidIndex = .FluidIndex
                        If UnitsExist(SystemData.TemperatureUnits) And SystemData.ProjectFluid(ProjFluidIndex).IndependentVariableType = IndVarType.TP Then
                            .OutputTemperatureStag(Index.Head) = ConvertTemperature(SystemData.Temperature, SystemData.TemperatureUnits)
                        Else
                            'The stagnation temperature needs a value here to avoid crashing the solver
                            'when enthalpy is the independent variable; any value > 0 will do
                            .OutputTemperatureStag(Index.Head) = 530
                        End If

                    Case VarPropEnum.FluidPropPerPipe
                        ' A fluid not found in the project list falls back to project fluid 1. The
                        ' resolved index is written back to the pipe so later code uses it.
                        ProjFluidIndex = FindProjectFluidIndex(SystemData, .FluidName, .FluidType, PipeIndex)
                        If ProjFluidIndex = 0 Then ProjFluidIndex = 1
                        .FluidIndex = ProjFluidIndex
                        If UnitsExist(.FluidTemperatureUnits) And SystemData.ProjectFluid(ProjFluidIndex).IndependentVariableType = IndVarType.TP Then
                            .OutputTemperatureStag(Index.Head) = ConvertTemperature(.FluidTemperature, .FluidTemperatureUnits)
                        Else
                            'The stagnation temperature needs a value here to avoid crashing the solver
                            'when enthalpy is the independent variable; any value > 0 will do
                            .OutputTemperatureStag(Index.Head) = 530
                        End If

                    Case VarPropEnum.FluidPropPerJct, VarPropEnum.FluidPropPerGroup
                        ' Isothermal pipes start at their ambient temperature. Other pipes use
                        ' their fluid group's temperature when a group is assigned, otherwise
                        ' their own fluid temperature, with the same fallback to fluid 1 and the
                        ' same 530 default as above.
                        If .HeatTransferModel <> HT.Isothermal Then
                            If .FluidGroup <> 0 Then
                                .OutputTemperatureStag(Index.Head) = ConvertTemperature(WkspGroups(.FluidGroup).Temperature, WkspGroups(.FluidGroup).TemperatureUnits)
                            Else
                                ProjFluidIndex = FindProjectFluidIndex(SystemData, .FluidName, .FluidType, PipeIndex)
                                If ProjFluidIndex = 0 Then ProjFluidIndex = 1
                                If UnitsExist(.FluidTemperatureUnits) And SystemData.ProjectFluid(ProjFluidIndex).IndependentVariableType = IndVarType.TP Then
                                    .OutputTemperatureStag(Index.Head) = ConvertTemperature(.FluidTemperature, .FluidTemperatureUnits)
                                Else
                                    'The stagnation temperature needs a value here to avoid crashing the solver
                                    'when enthalpy is the independent variable; any value > 0 will do
                                    .OutputTemperatureStag(Index.Head) = 530
                                End If
                            End If
                        Else
                            .OutputTemperatureStag(Index.Head) = PipeObj(PipeIndex).AmbientTemperatureDegR
                        End If
                End Select

                ' Head and tail start equal, so each pipe begins at a uniform temperature until
                ' CalcPipeJctEnergy computes its exit temperature.
                .OutputTemperatureStag(Index.Tail) = .OutputTemperatureStag(Index.Head)

                Select Case .HeatTransferModel
                    Case HT.Convection, HT.Convection_HeatFlux, HT.Convection_HeatTrace, HT.BuriedPipe
                        ' Convection-type and buried models create wall sections, then visit rows
                        ' 0 to 6 for sections 0 to NumSections. A non-positive entry is replaced
                        ' by the ambient temperature, and row 0 is also clamped with
                        ' TemperatureLimit. Example: a wall entry of 0 with an ambient of 520
                        ' becomes 520.
                        .PipeWallHT.CreateSections(.NumThermalPipeSections, False)
                        For i = 0 To 6
                            For j = 0 To .PipeWallHT.NumSections
                                If .PipeWallHT(i, j) <= 0 Then
                                    .PipeWallHT(i, j) = .AmbientTemperatureDegR
                                End If
                                If i = 0 Then .PipeWallHT(i, j) = TemperatureLimit(.PipeWallHT(i, j))
                            Next j
                        Next i

                    ' Heat flux and fixed heat rate models also get wall sections, but their
                    ' entries are neither filled nor clamped here.
                    Case HT.HeatFlux, HT.FixedHeatRate
                        .PipeWallHT.CreateSections(.NumThermalPipeSections, False)
                End Select

                ' A label of 0 means no junction at that end. Both end junctions receive the
                ' pipe's head temperature, which equals its tail temperature at this point,
                ' clamped to the limits.
                If .UpstreamJctLabel > 0 Then
                    With JctObj(JctIndexFromTag(.UpstreamJctLabel))
                        .OutputTemperatureStag = TemperatureLimit(PipeObj(PipeIndex).OutputTemperatureStag(Index.Head))
                        Dim JctIndex As Integer = JctIndexFromTag(PipeObj(PipeIndex).UpstreamJctLabel)
                        ' The upstream junction takes this pipe's fluid index only when it
                        ' connects a single pipe. The downstream junction takes it every time, so
                        ' when several pipes end there, the last one in index order wins.
                        If JctObj(JctIndex).NumberOfPipes = 1 Then JctObj(JctIndex).FluidIndex = PipeObj(PipeIndex).FluidIndex
                    End With
                End If


                If .DownstreamJctLabel > 0 Then
                    With JctObj(JctIndexFromTag(.DownstreamJctLabel))
                        .OutputTemperatureStag = TemperatureLimit(PipeObj(PipeIndex).OutputTemperatureStag(Index.Head))
                        JctObj(JctIndexFromTag(PipeObj(PipeIndex).DownstreamJctLabel)).FluidIndex = PipeObj(PipeIndex).FluidIndex
                    End With
                End If
            End With
        Next

        Call SetUpFluidSource() 'called before Temp_Prop is set up

        'Temp_Prop needs an upper bound for every project fluid
        ReDim Temp_Prop(SystemData.NumberOfProjectFluids)

        ' In group mode each project fluid gets its own units index and reference point. A RefTemp
        ' not above -99999 is treated as unset and gives a zero reference temperature and
        ' enthalpy. Otherwise RefTemp is converted with ConvertTemperature and RefEnthalpy is
        ' scaled by Convert_To_Btu_p_lbm of its units.
        If SystemData.VariableProperties = VarPropEnum.FluidPropPerGroup Then
            ReDim RefTemp(SystemData.NumberOfProjectFluids)
            ReDim RefEnthalpy(SystemData.NumberOfProjectFluids)
            For i = 1 To SystemData.NumberOfProjectFluids
                'Temp_Prop(i) holds the index of the temperature units of project fluid i,
                'so that each pipe gets its temperature in the units of its own project fluid.
                Temp_Prop(i) = GetTemperatureUnitsIndex(SystemData.ProjectFluid(i).TemperatureUnits)
                If (SystemData.ProjectFluid(i).RefTemp > -99999) Then
                    RefTemp(i) = ConvertTemperature(SystemData.ProjectFluid(i).RefTemp, SystemData.ProjectFluid(i).TemperatureUnits)
                    RefEnthalpy(i) = SystemData.ProjectFluid(i).RefEnthalpy * Convert_To_Btu_p_lbm(SystemData.ProjectFluid(i).RefEnthalpyUnits)
                Else
                    RefTemp(i) = 0
                    RefEnthalpy(i) = 0
                End If

            Next i
        Else
            ' Otherwise only fluid 1 is described. Temp_Prop(1) is set in every case, but its
            ' reference point is filled only when heat transfer is modeled; without it, RefTemp(1)
            ' and RefEnthalpy(1) stay 0 from the ReDim.
            ReDim RefTemp(1)
            ReDim RefEnthalpy(1)
            Temp_Prop(1) = GetTemperatureUnitsIndex(SystemData.ProjectFluid(1).TemperatureUnits)
            If IsHeatTransferModeled() Then
                If (SystemData.ProjectFluid(1).RefTemp > -99999) Then
                    RefTemp(1) = ConvertTemperature(SystemData.ProjectFluid(1).RefTemp, SystemData.ProjectFluid(1).TemperatureUnits)
                    RefEnthalpy(1) = SystemData.ProjectFluid(1).RefEnthalpy * Convert_To_Btu_p_lbm(SystemData.ProjectFluid(1).RefEnthalpyUnits)
                Else
                    RefTemp(1) = 0
                    RefEnthalpy(1) = 0
                End If
            End If
        End If


        If IsHeatTransferModeled() Then
            'Check to see if a Chempak fluid exists
            ProjFluidIndex = ChempakFluidIndex()
            If ProjFluidIndex > 0 Then
                Select Case SystemData.ProjectFluid(ProjFluidIndex).FluidType
                    Case ProjectFluidTypes.PureChemical
                        NumFluidsInMixture = 1

                    Case ProjectFluidTypes.NonStandardMixture
                        NumFluidsInMixture = ComponentData.SystemData.ProjectFluid(ProjFluidIndex).CPNumFluidsInMixture

                End Select

                ' C_System has 2 rows by NumFluidsInMixture+1 columns, so 2*(N+1) elements copies
                ' the whole array. For N = 3 that is 8 values, including the index-0 entries.
                System.Array.Copy(C_System, TempArr, 2 * (NumFluidsInMixture + 1))

                For i = 1 To NumFluidsInMixture
                    Call SetPureConcentration(Index.Head, i)
                    Call Chempak.AFTSetPipeConcentrations(C_System, NumFluidsInMixture, Index.Head, True, ProjFluidIndex)
                    'Get pure properties
                    Mw_Prop(i) = Chempak.AFTGetPureProperty(Chempak.PROP.MolecularWeight, i, UpCopyPhysProp)
                Next
                ' The Chempak fluid's units index is replaced with GetTemperatureUnitsIndex's
                ' default, overriding the value set from its project fluid units above.
                Temp_Prop(ChempakFluidIndex()) = GetTemperatureUnitsIndex()
                System.Array.Copy(TempArr, C_System, 2 * (NumFluidsInMixture + 1))
                'Restore the mixture concentrations
                Call Chempak.AFTSetPipeConcentrations(C_System, NumFluidsInMixture, Index.Head, True, ProjFluidIndex)

            End If
        End If
        ' RefProp fluids get the same default units index. This loop runs last, so its value
        ' overrides whatever the earlier blocks stored for those fluids.
        For ProjFluidIndex = 1 To SystemData.NumberOfProjectFluids
            Select Case SystemData.ProjectFluid(ProjFluidIndex).FluidType
                Case ProjectFluidTypes.RefPropPureFluid, ProjectFluidTypes.RefPropMixture
                    Temp_Prop(ProjFluidIndex) = GetTemperatureUnitsIndex()
            End Select
        Next

        Exit Sub

ErrorHandler:

        SolverError = SolverErrorEnum.GENERAL_ERROR
        ' Every error first sets GENERAL_ERROR. Only error 9 (subscript out of range), with
        ' numErrorTraps at most 1, replaces that code; every other case falls through to the
        ' message below.
        If Err.Number = 9 And numErrorTraps <= 1 Then
            'Error 9 is passed on as the solver error without a message
            SolverError = CType(Err.Number, SolverErrorEnum)
            Exit Sub
        End If

        ' The message shows the error text from ErrorToString, indented by six spaces.
        msg = "The following error occurred during model setup:" & vbNewLine & vbNewLine
        msg = msg & "".PadLeft(6) & ErrorToString(Err.Number)
        ShowMessage(msg)
    End Sub

    ''' <summary>
    ''' Clamps a temperature into the range MinTemperatureLimit to MaxTemperatureLimit, unless
    ''' IgnoreTPLimits is set, in which case the input is returned unchanged. The ByRef argument is
    ''' only read, never written. Example: with limits 300 and 1500, an input of 1600 gives 1500,
    ''' 250 gives 300, and 800 stays 800.
    ''' </summary>
    Friend Function TemperatureLimit(ByRef InTemp As Double) As Double
        ' ****************************************************************
        ' .Purpose     : check temp against limits
        ' .Date        : 
        ' .Parameters  : InTemp - fluid temperature
        ' .Returns     : Temperature in deg R
        ' .Globals     : NA
        ' .Statics     : NA
        ' *************************************************************
        TemperatureLimit = InTemp
        If IgnoreTPLimits = True Then
            'Temperature limits are not applied when the temperature/pressure limits are turned off
        Else
            If InTemp > MaxTemperatureLimit Then
                TemperatureLimit = MaxTemperatureLimit
            End If
            If InTemp < MinTemperatureLimit Then
                TemperatureLimit = MinTemperatureLimit
            End If
        End If
    End Function

    ''' <summary>
    ''' Computes each leg's LegDP_Hydro by summing, pipe by pipe, the height from the upstream to
    ''' the downstream junction multiplied by density. The sum is then scaled by G*pCon. Heights use
    ''' tank and weir liquid levels where present, plus the submergence terms H_sm at the downstream
    ''' end and H_sf at the upstream end.
    ''' </summary>
    Private Sub CalcLegHydroPress()
        ' ****************************************************************
        ' .Purpose     : Calculate the leg hydrostatic pressure
        ' .Date        :
        ' .Parameters  : NA
        ' .Returns     : NA
        ' .Globals     : SolverLegObj()
        ' .Statics     : NA
        ' ****************************************************************
        Dim PipeIndex As Integer
        Dim Leg As Integer
        Dim LegPipeIndex As Integer
        Dim DownJctIndex As Integer = 0
        Dim UpJctIndex As Integer = 0
        Dim H_sm As Single
        Dim H_sf As Single
        Dim H_Weir As Single
        Dim DownJctElevation As Single
        Dim UpJctElevation As Single
        Dim hgtC_Sealpol As Single
        Dim UseTheseViscosity As Integer
        Dim LegLen As Single
        Dim LegDensity As Single
        ' LegDP_Hydro is reset for every leg, so values do not accumulate across calls.
        For Leg = 1 To NumSolverLegObjs
            With SolverLegObj(Leg)
                .LegDP_Hydro = 0
                For LegPipeIndex = 1 To .NumPipes
                    ' A negative signed index marks a pipe stored against the leg's direction. For
                    ' a positive index, GetPipeUpDownJcts supplies the junction indices.
                    PipeIndex = .PipeIndexSigned(LegPipeIndex)

                    If PipeIndex > 0 Then
                        Call GetPipeUpDownJcts(PipeIndex, DownJctIndex, UpJctIndex)
                    Else
                        'The pipe runs against the leg direction, so take its
                        'junctions directly from the pipe
                        PipeIndex = Abs(PipeIndex)
                        DownJctIndex = PipeObj(PipeIndex).DownstreamJctIndex
                        UpJctIndex = PipeObj(PipeIndex).UpstreamJctIndex
                    End If
                    ' The submergence heights are reset for each pipe, so a tank or weir
                    ' correction from the previous pipe never carries over.
                    H_sm = 0
                    H_sf = 0
                    ' At a tank whose system curve is not fixed flow, a pipe below the surface
                    ' gets depth*(tank density - pipe density)/pipe density, left at 0 if the pipe
                    ' density is not positive. A pipe above the surface gets the positive height
                    ' -depth. Example: depth 10, tank density 62.4 and pipe density 52 give H_sm =
                    ' 10*10.4/52 = 2.
                    If (JctObj(DownJctIndex).JctType = JunctionType.Tank) And (Not JctObj(DownJctIndex).SystemCurveIsFixedFlow) Then
                        hgtC_Sealpol = JctObj(DownJctIndex).JTank.PipeDepthFt(0, PipeIndex)
                        If hgtC_Sealpol >= 0 Then    'Pipe is below the liquid surface
                            If PipeObj(PipeIndex).rho > 0 Then
                                H_sm = (hgtC_Sealpol * (JctObj(DownJctIndex).JTank.TankDensity - PipeObj(PipeIndex).rho)) / PipeObj(PipeIndex).rho
                            End If
                        Else
                            H_sm = -hgtC_Sealpol     'Pipe is above the liquid surface
                        End If
                    End If

                    If (JctObj(UpJctIndex).JctType = JunctionType.Tank) And (Not JctObj(UpJctIndex).SystemCurveIsFixedFlow) Then
                        hgtC_Sealpol = JctObj(UpJctIndex).JTank.PipeDepthFt(0, PipeIndex)
                        If hgtC_Sealpol >= 0 Then    'Pipe is below the liquid surface
                            If PipeObj(PipeIndex).rho > 0 Then H_sf = (hgtC_Sealpol * (JctObj(UpJctIndex).JTank.TankDensity - PipeObj(PipeIndex).rho)) / PipeObj(PipeIndex).rho
                        Else
                            H_sf = -hgtC_Sealpol    'Pipe is above the liquid surface
                        End If
                    End If

                    ' A weir with a negative pipe depth overrides any tank correction at that end
                    ' with -depth; a non-negative depth leaves H_sm or H_sf unchanged. The
                    ' downstream check reads depth entry 2 and the upstream check reads entry 1.
                    If (JctObj(DownJctIndex).JctType = JunctionType.Weir) And (Not JctObj(DownJctIndex).SystemCurveIsFixedFlow) Then
                        H_Weir = JctObj(DownJctIndex).JWeir.PipeDepthFt(2)
                        If H_Weir < 0 Then H_sm = -H_Weir
                    End If

                    If (JctObj(UpJctIndex).JctType = JunctionType.Weir) And (Not JctObj(UpJctIndex).SystemCurveIsFixedFlow) Then
                        H_Weir = JctObj(UpJctIndex).JWeir.PipeDepthFt(1)
                        If H_Weir < 0 Then H_sf = -H_Weir
                    End If

                    'Determine the elevations to use at the downstream and upstream junctions.
                    'Tanks and weirs use their liquid elevations; pressure controlling and flow
                    'pumps and PRVs use the junction elevation at their outlet end.
                    If (JctObj(DownJctIndex).JctType = JunctionType.Tank) And (Not JctObj(DownJctIndex).SystemCurveIsFixedFlow) Then
                        DownJctElevation = JctObj(DownJctIndex).JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelHydro)
                    ElseIf JctIsPRV(DownJctIndex) Then
                        DownJctElevation = JctObj(DownJctIndex).JctElevation(2)

                    ElseIf JctIsFlowPump(DownJctIndex) Then
                        DownJctElevation = JctObj(DownJctIndex).JctElevation(2)

                    ElseIf JctIsControlDischargePressurePump(DownJctIndex) Then
                        'A controlled discharge pressure pump controls the pressure at its outlet end
                        DownJctElevation = JctObj(DownJctIndex).JctElevation(2)

                    ElseIf (JctObj(DownJctIndex).JctType = JunctionType.Weir) And (Not JctObj(DownJctIndex).SystemCurveIsFixedFlow) Then
                        DownJctElevation = JctObj(DownJctIndex).JWeir.LiquidDownElevationFt
                    Else
                        DownJctElevation = JctObj(DownJctIndex).JctElevation(1)
                    End If

                    ' The upstream side has no PRV or pump cases: anything other than a tank or
                    ' weir that is not fixed flow uses JctElevation(1).
                    If (JctObj(UpJctIndex).JctType = JunctionType.Tank) And (Not JctObj(UpJctIndex).SystemCurveIsFixedFlow) Then
                        UpJctElevation = JctObj(UpJctIndex).JTank.LiquidElevationFt(LiqLevelEnum.LiqLevelHydro)
                    ElseIf (JctObj(UpJctIndex).JctType = JunctionType.Weir) And (Not JctObj(UpJctIndex).SystemCurveIsFixedFlow) Then
                        UpJctElevation = JctObj(UpJctIndex).JWeir.LiquidUpElevationFt
                    Else
                        UpJctElevation = JctObj(UpJctIndex).JctElevation(1)
                    End If

                    ' With SSLEnabled, a pipe whose ViscosityData.adh value is 5, 7, 9 or 10 uses
                    ' a density rebuilt from the pure fluid density and its two SLROutput values
                    ' instead of rho. The height term is the same in every case. With constant
                    ' properties, the adh value comes from the system data rather than the pipe.
                    If SSLEnabled Then
                        If SystemData.VariableProperties = VarPropEnum.ConstFluidProp Then UseTheseViscosity = SystemData.ViscosityData.adh Else UseTheseViscosity = PipeObj(PipeIndex).ViscosityData.adh
                        Select Case UseTheseViscosity
                            Case 5, 7, 9, 10
                                LegLen = DownJctElevation + H_sm - UpJctElevation - H_sf
                                With PipeObj(PipeIndex)
                                    'Density of the pure fluid corrected for the solid loading, in lbm/ft3
                                    LegDensity = (1 + .SLROutput_Sm - .SLROutput_Sf) * ComponentData.SystemData.ProjectFluid(.FluidIndex).DensityPureFluid * 0.06242796548856326
                                End With
                                SolverLegObj(Leg).LegDP_Hydro = SolverLegObj(Leg).LegDP_Hydro + LegDensity * LegLen
                            Case Else
                                SolverLegObj(Leg).LegDP_Hydro = SolverLegObj(Leg).LegDP_Hydro + (DownJctElevation + H_sm - UpJctElevation - H_sf) * PipeObj(PipeIndex).rho
                        End Select
                    Else
                        SolverLegObj(Leg).LegDP_Hydro = SolverLegObj(Leg).LegDP_Hydro + (DownJctElevation + H_sm - UpJctElevation - H_sf) * PipeObj(PipeIndex).rho
                    End If

                Next

                ' The scaling by G and pCon is applied once per leg, after all of its pipes are
                ' summed.
                .LegDP_Hydro = .LegDP_Hydro * G * pCon

            End With

        Next

    End Sub

    ''' <summary>
    ''' Marches stagnation temperatures through every leg in flow direction. The first pipe takes
    ''' its inlet temperature from its head junction, and each later pipe takes the previous pipe's
    ''' exit temperature. Pumps and flow-control heat exchangers recompute the inlet value. Pipes
    ''' with a heat-transfer model get their exit temperature from CalcPipeExitTemperature, while
    ''' isothermal and adiabatic pipes pass the inlet through. Heat exchanger thermal links are
    ''' updated before and after the march.
    ''' </summary>
    Private Sub CalcPipeJctEnergy(ByRef RunningSolver As Boolean, Optional ByVal CalcPipeValsBecauseOfGSC As Boolean = False)
        ' ****************************************************************
        ' .Purpose     : Calculate up and down junction temperature or pipe index temp
        '              : depending on which side of iterative junction that pipe we are
        '              : calculating the temperature value in is.
        ' .Date        : April 16, 2003
        ' .Parameters  : NA
        ' .Returns     : NA
        ' .Globals     : NA
        ' .Statics     : NA
        ' ****************************************************************

        Dim PipeIndex As Integer
        Dim Leg As Integer
        Dim LegPipeIndex As Integer
        Dim StartLegPipe As Integer
        Dim EndLegPipe As Integer
        Dim PipeDirection As Integer
        Dim PipeHeadJctTemp As Double
        Dim PipeTailJctTemp As Double
        Dim JctIndex As Integer
        Dim HeadSideIndex As Integer
        Dim TailSideIndex As Integer
        Dim TempJctTemp As Double
        Dim TempValue As Single

        'Update the thermal links of the heat exchangers
        Call UpdateThermalLinkHex(0)

        TempValue = AbsTemperatureEnthalpyTolerance

        For Leg = 1 To NumSolverLegObjs

            'Walk the leg in the direction of its flow
            If SolverLegObj(Leg).FlowLeg >= 0 Then
                StartLegPipe = 1
                EndLegPipe = SolverLegObj(Leg).NumPipes
                PipeDirection = 1
            Else
                StartLegPipe = SolverLegObj(Leg).NumPipes
                EndLegPipe = 1
                PipeDirection = -1
            End If

            ' PipeTailJctTemp carries the exit temperature from one pipe to the next within a leg
            ' and is reset at the start of each leg.
            PipeTailJctTemp = 0

            For LegPipeIndex = StartLegPipe To EndLegPipe Step PipeDirection

                PipeIndex = SolverLegObj(Leg).PipeIndexSigned(LegPipeIndex)

                ' The inlet is pipe end 1 when the pipe's stored sign matches the walk direction,
                ' otherwise end 2. Example: when walking backwards (-1), a pipe stored as -7 has
                ' its inlet at end 1, while one stored as +7 has its inlet at end 2.
                If Sign(PipeIndex) = PipeDirection Then
                    HeadSideIndex = 1
                    TailSideIndex = 2
                Else
                    HeadSideIndex = 2
                    TailSideIndex = 1
                End If

                PipeIndex = Abs(PipeIndex)

                'Isothermal pipes take the ambient temperature
                If PipeObj(PipeIndex).HeatTransferModel <> HT.Isothermal Then

                    ' Only the leg's first pipe reads the junction's stored temperature. The
                    ' junction index is still looked up for later pipes, because the junction type
                    ' below decides the pump and heat exchanger handling.
                    If LegPipeIndex = StartLegPipe Then
                        JctIndex = PipeObj(PipeIndex).JctIndexAtPipeEnd(HeadSideIndex)

                        PipeHeadJctTemp = JctObj(JctIndex).OutputTemperatureStag
                    Else
                        JctIndex = PipeObj(PipeIndex).JctIndexAtPipeEnd(HeadSideIndex)
                        PipeHeadJctTemp = PipeTailJctTemp
                    End If

                    PipeHeadJctTemp = TemperatureLimit(PipeHeadJctTemp)

                    Select Case JctObj(JctIndex).JctType
                        Case JunctionType.FlowCtrlHeatX
                            ' For a two-pipe heat exchanger at the start of a leg, the inlet is
                            ' the end-2 temperature of the junction's first pipe rather than the
                            ' junction value. On a fatal solver error, the exchanger's outlet
                            ' falls back to its inlet temperature.
                            If LegPipeIndex = StartLegPipe And (JctObj(JctIndex).NumberOfPipes = 2) Then
                                'Take the inlet temperature from the pipe entering the junction
                                PipeHeadJctTemp = PipeObj(JctObj(JctIndex).PipeIndex(1)).OutputPipeTemperature(2)
                                PipeHeadJctTemp = TemperatureLimit(PipeHeadJctTemp)
                            End If
                            Call CalcHeatExchangerConditions_Fathom(JctIndex, PipeObj(PipeIndex).OutputFlowPipe, PipeHeadJctTemp, TempJctTemp)
                            If FatalSolverErrorExists() Then TempJctTemp = PipeHeadJctTemp

                        Case JunctionType.Pump

                            ' A two-pipe pump at the start of a leg takes its inlet from its first
                            ' pipe's end-2 temperature. Otherwise a pump with SubmergedPump = -1
                            ' uses its submerged temperature when heat transfer is modeled, or the
                            ' system temperature when it is not. Any other pump keeps the inlet
                            ' already found. CalcPumpTempRise then gives the outlet from the
                            ' absolute pipe flow.
                            If LegPipeIndex = StartLegPipe And (JctObj(JctIndex).NumberOfPipes = 2) Then
                                'Take the inlet temperature from the pipe entering the junction
                                PipeHeadJctTemp = PipeObj(JctObj(JctIndex).PipeIndex(1)).OutputPipeTemperature(2)
                                PipeHeadJctTemp = TemperatureLimit(PipeHeadJctTemp)
                            Else
                                'A submerged pump takes its inlet temperature from its own input
                                'or, without heat transfer, from the project temperature
                                If JctObj(JctIndex).JPump.SubmergedPump = -1 Then
                                    If IsHeatTransferModeled() Then
                                        PipeHeadJctTemp = ConvertTemperature(JctObj(JctIndex).JPump.SubmergedPumpTemperature, JctObj(JctIndex).JPump.SubmergedPumpTemperatureUnits)
                                    Else
                                        PipeHeadJctTemp = ConvertTemperature(ComponentData.SystemData.Temperature, ComponentData.SystemData.TemperatureUnits)
                                    End If
                                End If
                            End If

                            Call Solver3.CalcPumpTempRise(JctIndex, Abs(PipeObj(PipeIndex).OutputFlowPipe), PipeHeadJctTemp, TempJctTemp, RunningSolver)

                        Case Else
                            ' Other junction types pass the inlet temperature through unchanged.
                            TempJctTemp = PipeHeadJctTemp

                    End Select

                    PipeObj(PipeIndex).OutputTemperatureStag(HeadSideIndex) = TemperatureLimit(TempJctTemp)

                Else

                    ' Isothermal pipes skip the junction logic and start at their clamped ambient
                    ' temperature.
                    PipeObj(PipeIndex).OutputTemperatureStag(HeadSideIndex) = TemperatureLimit(PipeObj(PipeIndex).AmbientTemperatureDegR)
                End If

                ' Both ends are reread from the pipe, so the clamped head value feeds the exit
                ' calculation. A heat transfer model outside the cases below keeps its stored tail
                ' temperature.
                PipeHeadJctTemp = PipeObj(PipeIndex).OutputTemperatureStag(HeadSideIndex)
                PipeTailJctTemp = PipeObj(PipeIndex).OutputTemperatureStag(TailSideIndex)
                'Isothermal and adiabatic pipes pass the inlet temperature on to the outlet;
                'the other heat transfer models calculate the exit temperature.
                Select Case PipeObj(PipeIndex).HeatTransferModel
                    Case HT.Isothermal
                        PipeTailJctTemp = PipeHeadJctTemp
                    Case HT.Adiabatic
                        PipeTailJctTemp = PipeHeadJctTemp
                    Case HT.Convection, HT.HeatFlux, HT.FixedHeatRate, HT.Convection_HeatFlux, HT.Convection_HeatTrace, HT.BuriedPipe
                        PipeTailJctTemp = CalcPipeExitTemperature(PipeIndex)
                End Select

                PipeObj(PipeIndex).OutputTemperatureStag(TailSideIndex) = TemperatureLimit(PipeTailJctTemp)

                ' The exit temperature is written to the tail junction for every pipe except the
                ' leg's last, so the junction that ends the leg is not updated here.
                If LegPipeIndex <> EndLegPipe Then
                    JctIndex = PipeObj(PipeIndex).JctIndexAtPipeEnd(HeadSideIndex)
                    JctObj(PipeObj(PipeIndex).JctIndexAtPipeEnd(TailSideIndex)).OutputTemperatureStag = TemperatureLimit(PipeTailJctTemp)
                End If

            Next  'LegPipeIndex

        Next 'Leg

        'Update the heat exchanger thermal links again after the legs are calculated
        Call UpdateThermalLinkHex(0)

    End Sub

    ''' <summary>
    ''' Returns a pump's ideal power from its pressure rise, the flow in its first connected pipe,
    ''' and PToH for that pipe. Controlling or fixed-flow pumps take the rise from the solved
    ''' junction pressure drops; other pumps evaluate PumpDP at the current flow.
    ''' </summary>
    Friend Function CalcPumpIdealPower(ByRef JctIndex As Integer, ByRef RunningSolver As Boolean) As Single
        ' ****************************************************************
        ' .Purpose     : Calculate pump ideal power
        ' .Date        :
        ' .Parameters  :
        ' .Returns     :
        ' .Globals     :
        ' .Statics     :
        ' ****************************************************************
        Dim DownPipeIndex As Integer
        Dim DeltaP_Pump As Single

        DownPipeIndex = JctObj(JctIndex).PipeIndex(1)

        'For controlling and fixed flow pumps the solution variables are
        'transferred first while the solver is running, so that the pressures
        'used for the pump pressure rise are current.
        Dim JctIsControlPump As Boolean = False
        If JctIsControlOrFlowPump(JctIndex, JctIsControlPump) Then
            If (JctObj(JctIndex).JPump.IsPumpControlling) Or (JctObj(JctIndex).JPump.IsFixedFlowPump) Then

                If RunningSolver Then
                    Call XferSolutionVars(0)
                    Call ResetControlledDischargePressureJcts()
                End If

                ' A submerged pump uses its junction pressure drop minus the hydrostatic part.
                ' Other controlling or fixed-flow pumps use DP_FCV_or_PumpFlow. Both values are
                ' negated before scaling.
                If JctObj(JctIndex).JPump.SubmergedPump <> 0 Then
                    CalcPumpIdealPower = -(DP_Jct(JctIndex) - DP_JctHydro(JctIndex))
                Else
                    CalcPumpIdealPower = -DP_FCV_or_PumpFlow(JctIndex, True)
                End If
            Else
                ' When the pump is neither controlling nor fixed flow, or the junction does not
                ' pass JctIsControlOrFlowPump, the rise comes from PumpDP at the flow in its first
                ' pipe.
                DeltaP_Pump = PumpDP(JctIndex, PipeObj(DownPipeIndex).OutputFlowPipe)
                CalcPumpIdealPower = DeltaP_Pump
            End If
        Else
            DeltaP_Pump = PumpDP(JctIndex, PipeObj(DownPipeIndex).OutputFlowPipe)
            CalcPumpIdealPower = DeltaP_Pump
        End If

        ' The pressure value is converted with PToH on the first connected pipe, then multiplied
        ' by that pipe's flow and a fixed factor. Zero flow therefore gives zero power, and a
        ' negative flow gives the opposite sign.
        CalcPumpIdealPower = CalcPumpIdealPower * PToH(DownPipeIndex, 32.17404) * PipeObj(DownPipeIndex).OutputFlowPipe * 0.00128506746

    End Function




#End Region


End Module
