' Holds solver helper routines that prepare pipe and junction data before a run and check or
' report on results after one, together with the error codes, option enumerations and
' iteration-history record the solver uses. Each helper reads or writes the shared PipeObj and
' JctObj arrays by 1-based index up to MaxPipeIndex or MaxJctIndex. Per-pipe values come back from
' GetPipeOutputVars into a local array, and findings go to MessageManager. The module-level
' SolverError decides whether a run counts as failed. When no results are available,
' ShowNoOutputCaution rebuilds the output form so that it shows only the warnings.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module SolveMod

    ''' <summary>
    ''' Because Option Compare Text is on, the "None" test is case-insensitive, so "none" or "NONE"
    ''' also skips the pipe. Every other name is passed to SetUpCustomFluidData, which loads the
    ''' pipe's AmbientFluid. The same errorCode variable is reused for every pipe.
    ''' </summary>
    Private Sub SetupAmbientFluids()
        Dim i, errorCode As Integer
        For i = 1 To MaxPipeIndex
            With PipeObj(i)
                If .AmbientFluidName <> "None" Then SetUpCustomFluidData(.AmbientFluidName, PipeObj(i).AmbientFluid, 0, errorCode)
            End With
        Next i
    End Sub

    ''' <summary>
    ''' Copies element 0 of CostTypeAmount into OriginalTotalCost for every pipe and then every
    ''' junction, so the values at this moment are kept. The pipe loop covers 1..MaxPipeIndex and
    ''' the junction loop covers 1..MaxJctIndex.
    ''' </summary>
    Private Sub SetOriginalObjCosts()
        Dim i As Integer
        For i = 1 To MaxPipeIndex
            PipeObj(i).OriginalTotalCost = PipeObj(i).CostTypeAmount(0)
        Next i
        For j As Integer = 1 To MaxJctIndex
            JctObj(j).OriginalTotalCost = JctObj(j).CostTypeAmount(0)
        Next j
    End Sub

    ''' <summary>
    ''' If any automated sizing is used, the user's CostSettings.CostLevel is ignored. The result is
    ''' then decided by OptimizationData.OptimizeLevel: 0 gives optlevelNone, and any other value
    ''' (for example 2) gives optlevelCostReportOnly. Without automated sizing, CostLevel is
    ''' returned unchanged.
    ''' </summary>
    Friend Function CostOrSizingLevel() As GlobalDeclarations.optlevelEnum
        If IsAutomatedSizingUsedAny() Then
            If OptimizationData.OptimizeLevel = 0 Then
                Return GlobalDeclarations.optlevelEnum.optlevelNone
            Else
                Return GlobalDeclarations.optlevelEnum.optlevelCostReportOnly
            End If
        Else
            Return CostSettings.CostLevel
        End If
    End Function

    ''' <summary>
    ''' Adds message 7 at most once, and only if both conditions hold. First, some checked pipe has
    ''' a roughness that is outside the accepted band or is not of type 0, 7 or 8. Second, some
    ''' pipe's value from GetPipeOutputVars is below SystemData.ReTransLam.
    ''' </summary>
    Private Sub ChkImprovedAFTFUpdate()
        Dim roughnessInches As Single
        Dim lowReFound As Boolean = False
        Dim roughnessOutOfRange As Boolean = False
        Dim checkPipe As Boolean
        ' The array is declared with upper bound MaxPipeIndex, so it has MaxPipeIndex+1 elements.
        ' The loops below use only elements 1..MaxPipeIndex.
        Dim reynolds(MaxPipeIndex) As Double

        ' The whole check applies only while ATKFMethodUndefined is True. With constant properties
        ' (VariableProperties = 0), a nonzero system-level adh also ends it early.
        If Not ATKFMethodUndefined Then Exit Sub
        If SystemData.VariableProperties = 0 Then
            If SystemData.ViscosityData.adh <> 0 Then Exit Sub
        End If

        Dim outputIndex As Integer
        For i As Integer = 1 To MaxPipeIndex
            checkPipe = False
            ' With constant properties every pipe is checked. With variable properties, only pipes
            ' whose own ViscosityData.adh is 0 are checked.
            If SystemData.VariableProperties = 0 Then
                checkPipe = True
            ElseIf PipeObj(i).ViscosityData.adh = 0 Then
                checkPipe = True
            End If
            If checkPipe Then
                ' Type 0 goes through the numeric band test. Types 7 and 8 are accepted without a
                ' test. Any other type sets the flag immediately.
                Select Case PipeObj(i).RoughnessTypeSelect(GlobalDeclarations.diaChangeEnum.diaSolver)
                    Case 0
                        ' Converts the roughness to inches by multiplying the feet conversion by
                        ' 12. For example, 0.0001 ft gives 0.0012 in, which is inside the band.
                        ' 0.0005 ft gives 0.006 in, which is above 0.0048 and sets the flag.
                        If UnitsExist(PipeObj(i).RoughnessUnits) Then roughnessInches = PipeObj(i).Roughness * Convert_To_Feet(PipeObj(i).RoughnessUnits) * 12.0F
                        If roughnessInches > 0.0048 Or roughnessInches < 0.0008 Then
                            roughnessOutOfRange = True
                            ' Exit For ends the scan at the first pipe that fails. The pipes after
                            ' it are not checked.
                            Exit For
                        End If
                    Case 7, 8
                    Case Else
                        roughnessOutOfRange = True
                        Exit For
                End Select
            End If
        Next i

        If roughnessOutOfRange Then
            outputIndex = -1
            ' Per-pipe results are fetched only after the roughness scan sets its flag. Selector
            ' 89 and the other arguments are the same as in CheckPipeReNumber, except that
            ' outputIndex is passed as a variable set to -1.
            GetPipeOutputVars(reynolds, 89, "", 0, False, False, outputIndex, False)
            For i As Integer = 1 To MaxPipeIndex
                ' The comparison is strict, so a pipe exactly at ReTransLam does not count. The
                ' first pipe below it is enough.
                If reynolds(i) < SystemData.ReTransLam Then
                    lowReFound = True
                    Exit For
                End If
            Next i
        End If

        If lowReFound Then
            Dim msgArgs As New List(Of String)
            ' The argument list is empty, and -1 is passed where CheckPipeReNumber passes a pipe
            ' number.
            MessageManager.addMessage(7, msgArgs, -1, False)
        End If
    End Sub

    ''' <summary>
    ''' Reports each pipe whose value from GetPipeOutputVars(…, 89, …) is strictly between 0 and
    ''' 100. Each reported pipe gets its own PipeReNumberLow message, keyed by its pipe number.
    ''' Values of zero or below are skipped.
    ''' </summary>
    Private Sub CheckPipeReNumber()
        Dim reynolds(MaxPipeIndex) As Double
        GetPipeOutputVars(reynolds, 89, "", 0, False, False, -1, False)
        For i As Integer = 1 To MaxPipeIndex
            If reynolds(i) < 100 And reynolds(i) > 0 Then
                Dim msgArgs As New List(Of String)
                msgArgs.Add(CStr(PipeObj(i).Number))
                ' Values below 1 are written with ScientificNotation at 4 places, because two
                ' decimals could round them to 0.00. For example, 0.0037 takes that path, while
                ' 57.126 is shown as 57.13 through FormatNumber.
                If reynolds(i) < 1 Then
                    msgArgs.Add(ScientificNotation(reynolds(i), 4))
                Else
                    msgArgs.Add(FormatNumber(reynolds(i), 2))
                End If
                MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeReNumberLow, msgArgs, PipeObj(i).Number, False)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Only NO_ERRORS (0) and CANCEL_SOLVER_KEEP_OUTPUT (-97) count as non-fatal. Every other value
    ''' counts as fatal, including CANCEL_SOLVER (-3) and any integer that is not in the
    ''' enumeration.
    ''' </summary>
    Friend Function FatalSolverErrorExists() As Boolean
        Select Case SolverError
            Case SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT
                Return False
            Case SolverErrorEnum.NO_ERRORS
                Return False
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' Scans the multi-scenario output list in order and takes the transient file of the first
    ''' entry whose scenario index equals ScenarioMgr.CurrentNumber. If nothing matches, including
    ''' when there are zero scenarios, TransOutFile is left as it was and False is returned.
    ''' </summary>
    Friend Function SetTransFileToCurrentMSFileObj() As Boolean
        For i As Integer = 1 To MSOutputNumScenarios
            If MSOutputScenarioIndex(i) = ScenarioMgr.CurrentNumber Then
                TransOutFile = MSOutputTransFile(i)
                Return True
            End If
        Next i
        Return False
    End Function

    Private Sub ResetPipeOutputVariables()
        Dim noOutputValue As Single
        ' The value from GetSpecialOutputFlags(3, False) is read once and written into all twelve
        ' internal and external Prandtl, Nusselt, Reynolds and Grashof inlet and outlet fields of
        ' every pipe.
        noOutputValue = GetSpecialOutputFlags(3, False)
        For i As Integer = 1 To MaxPipeIndex
            With PipeObj(i)
                .Prandtl_Int_Inlet = noOutputValue
                .Prandtl_Int_Outlet = noOutputValue
                .Nusselt_Int_Inlet = noOutputValue
                .Nusselt_Int_Outlet = noOutputValue
                .Reynolds_Ext_Inlet = noOutputValue
                .Reynolds_Ext_Outlet = noOutputValue
                .Prandtl_Ext_Inlet = noOutputValue
                .Prandtl_Ext_Outlet = noOutputValue
                .Nusselt_Ext_Inlet = noOutputValue
                .Nusselt_Ext_Outlet = noOutputValue
                .Grashof_Ext_Inlet = noOutputValue
                .Grashof_Ext_Outlet = noOutputValue
            End With
        Next i
    End Sub

    ''' <summary>
    ''' Reduces the output form to a single Warnings tab. The general list and both trees are hidden
    ''' and emptied, the tab set is replaced, the warnings are redisplayed, and the recovery-file
    ''' timer is restarted.
    ''' </summary>
    Private Sub ShowNoOutputCaution()
        FORMOutput.LST_GeneralOutput.Visible = False
        FORMOutput.TREE_Warnings.Visible = False
        FORMOutput.TREE_DesignAlerts.Visible = False
        FORMOutput.LST_GeneralOutput.Items.Clear()
        ' The warnings tree loses its nodes and its columns here. SetUpWarningsTree has to rebuild
        ' the columns before DispWarnings fills the tree again further down.
        FORMOutput.TREE_Warnings.ClearNodes()
        FORMOutput.TREE_Warnings.Columns.Clear()
        FORMOutput.TREE_DesignAlerts.ClearNodes()
        FORMOutput.TREE_DesignAlerts.Columns.Clear()
        FORMOutput.SetUpWarningsTree()
        With FORMOutput.TAB_GeneralOutput
            .TabPages.Clear()
            Dim warningsPage As New AFTTabPage
            With warningsPage
                .Name = "Warnings"
                ' The caption text comes from the language table's general group, so the page
                ' title follows the current language.
                .Text = LanguageObj.GetLangString(GlobalDeclarations.LangGroupEnum.langgroupGENERAL, "Warnings", "", "", "", "", "", "")
                .Tag = "Warnings"
                ' Adding TREE_Warnings to this page's Controls moves it out of any container that
                ' held it before, because a WinForms control has only one parent.
                .Controls.Add(FORMOutput.TREE_Warnings)
                .BackColor = SystemColors.Control
            End With
            FORMOutput.TREE_Warnings.Dock = DockStyle.Fill
            .TabPages.Add(warningsPage)
        End With
        ' Runs after the tree and its tab are in place, so the warnings are displayed in the
        ' rebuilt tree.
        DispWarnings()
        SetFormStyles(FORMOutput, 0)
        FORMMDI.DisplayAlerts()
        ' This selection works only because the page was added with the name "Warnings" above. The
        ' lookup has to match that name.
        FORMOutput.TAB_GeneralOutput.SelectedTab = FORMOutput.TAB_GeneralOutput.TabPageFromKey("Warnings")
        FORMMDI.StartRecoveryFileTimer()
    End Sub

#Region "Enumerations & commom data structures"

    '----- enumerations for solver error flags -----
    Public Enum SolverErrorEnum
        ''' <summary>
        ''' Every solver error code is zero or negative, and numbers not listed, such as -13, -14,
        ''' -28, -29 and -73, are not assigned.
        ''' </summary>
        NO_ERRORS = 0
        FLOWRATE_CONVERGENCE_ERROR = -1
        PRESSURE_CONVERGENCE_ERROR = -2
        ''' <summary>
        ''' Unlike CANCEL_SOLVER_KEEP_OUTPUT, this value counts as fatal in FatalSolverErrorExists.
        ''' </summary>
        CANCEL_SOLVER = -3
        TEMPERATURE_CONVERGENCE_ERROR = -4
        GENERAL_ERROR = -5
        TEMPERATURE_FROM_ENTHALPY_ERROR = -6
        HEAT_EXCHANGER_ERROR = -7
        PIPE_fluidVariablePropertiesHeatTransfer_ERROR = -8
        PIPE_HEAT_FLUX_ERROR = -9
        REDLICHKWONG_ERROR = -10 ' OBSOLESCENT:  HistoricalError.xml
        MACH_NUMBER_ITERATION_ERROR = -11 ' EQUATIONOFSTATE_AORGLIQUID_CLS
        GENERALIZED_ENTHALPY_ERROR = -12 ' OBSOLESCENT:  MIXTURE_CLS
        LOG_MEAN_TEMP_PROBLEM = -15
        ENTHALPY_INTERPOLATION = -16
        MIXTURE_ENTHALPY_CONVERGENCE_ERROR = -17
        VOL_FLOW_PUMP_ERROR = -18
        VOL_FLOW_CONTROL_VALVE_ERROR = -19 'this error is never used??
        MATRIX_ERROR = -20
        ENTHALPY_CONVERGENCE_ERROR = -21
        REF_TEMPERATURE_ERROR = -22
        ENTHALPY_TABLE_LOOKUP_ERROR = -23
        COMPRESSIBILITY_FACTOR_ERROR = -24
        ADIABATIC_METHOD_ERROR = -25
        ISOTHERMAL_METHOD_ERROR = -26
        INCONSISTENT_TRANSIENT_ERROR = -27
        PIPE_COSTS_NOT_ALL_DEFINED = -30
        JCT_COSTS_NOT_ALL_DEFINED = -31
        OPTIMIZATION_SETUP_ERROR = -32
        OPTIMIZATION_SETUP_SIZE = -33
        UNARCHIVE_ERROR = -34
        PIPE_MATERIAL_NOT_IN_DB = -35
        RELIEF_VALVE_ITERATION_ERROR = -36
        TANK_LIQUIDLEVEL_ERROR = -37
        TANK_SURFACEPRESSURE_ERROR = -38
        MULTIFLUID_ERROR = -39
        GSC_SETUP_ERROR = -40
        FORCE_SET_ERROR = -41 ' SOLVER
        STMCALC_ERROR = -50
        TRANSIENT_ITERATION_ERROR = -51 ' SOLVER TRANSIENT
        RALSAREX_DLL_ERROR = -52 ' SOLVER TRANSIENT
        DETERMINE_LEG_ERROR = -53 ' SOLVER TRANSIENT
        OUT_FILE_PERMISSIONS_ERROR = -54 ' SOLVER TRANSIENT
        FLUID_PROPERTY_ERROR = -55 ' SOLVER TRANSIENT ' OBSOLESCENT:  MIXTURE_CLS
        NO_REF_PRESSURE_ERROR = -56 ' SOLVER TRANSIENT
        SOLUTION_CONTROL_ERROR = -57 ' SOLVER TRANSIENT
        FRICTION_FACTOR_CONVERGENCE_ERROR = -58 ' SOLVER TRANSIENT
        PAT_DECOUPLED_STEADY_STATE_ERROR = -59 ' SOLVER TRANSIENT
        AIR_VALVE_TEMPERATURE_ERROR = -60 ' SOLVER TRANSIENT
        PUMP_FOUR_QUAD_ITERATION_ERROR = -61 ' SOLVER TRANSIENT
        ARTIFICIAL_TRANSIENT_ERROR = -62 ' SOLVER TRANSIENT
        PUMP_INERTIA_ERROR = -63 ' SOLVER TRANSIENT
        ACCUMULATOR_ITERATION_ERROR = -64 ' SOLVER TRANSIENT
        PUMP_SPEED_ITERATION_ERROR = -65 ' SOLVER TRANSIENT
        INTERIOR_FLOW_ERROR = -66 ' SOLVER TRANSIENT
        LOCAL_LOSS_ROOT_ERROR = -67 ' SOLVER TRANSIENT
        AIR_VALVE_ITERATION_ERROR = -68 ' SOLVER TRANSIENT
        PIPE_SECTION_ERROR = -69 ' SOLVER TRANSIENT
        TRANSIENT_INPUT_ERROR = -70 ' SOLVER TRANSIENT
        NO_STEADY_SOLUTION_ERROR = -71 ' SOLVER TRANSIENT
        IMPROPER_PARTIAL_PIPE = -72 ' SOLVER TRANSIENT
        VALVE_ITERATION_ERROR = -74 ' SOLVER TRANSIENT
        CAVITATION_ERROR = -75 ' SOLVER TRANSIENT
        WEIR_ITERATION_ERROR = -76 ' SOLVER TRANSIENT
        DUPLICATE_REF_PRESSURES = -77 ' SOLVER TRANSIENT
        PAT_SPEED_ITERATION_ERROR = -78 ' SOLVER TRANSIENT
        PAT_INERTIA_ERROR = -79 ' SOLVER TRANSIENT
        DGCM_VALVE_ITERATION_ERROR = -80 ' SOLVER TRANSIENT
        DGCM_PUMP_ITERATION_ERROR = -81 ' SOLVER TRANSIENT
        DGCM_GENCOMP_ITERATION_ERROR = -82 ' SOLVER TRANSIENT
        DGCM_SPRAY_ERROR = -83 ' SOLVER TRANSIENT
        DGCM_FOURQUAD_ITERATION_ERROR = -84 ' SOLVER TRANSIENT
        DGCM_RELIEFVALVE_ITERATION_ERROR = -85 ' SOLVER TRANSIENT
        CHKVLV_DECELERATION_OUTOFRANGE = -86 ' SOLVER TRANSIENT
        CHKVLV_SWINGCHK_ITERATION_ERROR = -87 ' SOLVER TRANSIENT
        SURGE_TANK_HEIGHT_ERROR = -88 ' SOLVER TRANSIENT
        CHKVLV_SWINGCHKOPENING_ITERATION_ERROR = -89 ' SOLVER TRANSIENT
        MULTI_CONDITION_EVENT_ERROR = -90 ' SOLVER TRANSIENT
        GAS_ACCUMULATOR_GAS_VOLUME_OUT_OF_BOUNDS = -91
        GAS_ACCUMULATOR_INITIAL_LIQUID_HEIGHT_CONVERGENCE_ERROR = -92
        TRANSIENT_JUNCTION_CONNECTOR_ERROR = -93 'not implemented
        TRANSIENT_INVALID_JUNCTION_CONNECTOR_LINKS = -94 ' SOLVER TRANSIENT
        ZERO_FRICTION_SEQUENCE = -95 ' SOLVER TRANSIENT ' OBSOLESCENT:  closed 2018.07.30
        ''' <summary>
        ''' This is the only nonzero code that FatalSolverErrorExists treats as non-fatal.
        ''' </summary>
        CANCEL_SOLVER_KEEP_OUTPUT = -97 ' SOLVER TRANSIENT and SOLVER
        GENERAL_TRANSIENT_ERROR = -98
        PROTECTION_ERROR = -99 'these should be raised from the old dll code DCPROT2D.DLL
        CONTINUOUS_ERROR = -100
        CONTINUOUS_ERROR_WK = -101
        CONTINUOUS_ERROR_BOUND = -102
        CONTINUOUS_ERROR_NCOLA1 = -103
        CONTINUOUS_ERROR_NCOLA2 = -104
        CONTINUOUS_INFEASIBLE_ERROR = -105 ' NEW 2015
        NONPROGRESS_ERROR = -106
        PFADATA_ERROR = -110
        DISCRETE_ERROR = -200
        DISCRETE_ERROR_WK = -201
        DISCRETE_ERROR_BOUND = -202
        DISCRETE_ERROR_NCOLA1 = -203
        DISCRETE_ERROR_NCOLA2 = -204
        DISCRETE_INFEASIBLE_ERROR = -205
        REFPROP_FLUID_NOT_FOUND_GENERAL = -300
        REFPROP_FLUID_NOT_FOUND_INTERNAL = -301
        REFPROP_FLUID_NOT_FOUND_EXTERNAL = -302 'might not be needed
        REFPROP_MIXTURE_COMPONENT_NOT_FOUND = -303
        REFPROP_MIXTURE_MOLE_PERCENT_WATER = -304

#Region "GasTran"

        ''' <summary>
        ''' The gas-transient codes use the -500 range. The numbers missing from it are recorded in
        ''' the comments between the members.
        ''' </summary>
        GASTRAN_BOUNDARY_SONIC_CONVERGENCE = -500 ' Used by Transient
        GASTRAN_BOUNDARY_STAGNATION_INFLOW_CONVERGENCE = -502
        '   503=NaN gas velocity encountered" ' NEW
        '   504: n.a.	This is not implemented, MidTransient advises this error will be considered a program error and the transient will quit.
        GASTRAN_BOUNDARY_STAGNATION_OUTFLOW_CONVERGENCE = -505
        GASTRAN_BOUNDARY_STATICPRESSURE_KFACTOR_INFLOW_CONVERGENCE = -506
        GASTRAN_BOUNDARY_STATICPRESSURE_KFACTOR_OUTFLOW_CONVERGENCE = -507
        GASTRAN_BOUNDARY_FLOW_INFLOW_CONVERGENCE = -508
        '   509: MAY TO JUL 2018
        '   510: n.a.	Not implemented
        GASTRAN_BRANCH_CONVERGENCE = -511
        GASTRAN_GAS_VOLUME_CONVERGENCE = -512
        GASTRAN_FLOWCOEFF_EXIT_CONVERGENCE = -513
        '   514: n.a.	I think it is missing from the code.
        '   515: SEP 2018
        '   516: n.a.	I think it is missing from the code.
        '   517: Not implemented	
        '   518: Not implemented	
        GASTRAN_FLOWCOEFF_INLINE_SUBSONIC_CONVERGENCE = -519
        '   520: OBSOLESCENT:  Never used Not implemented	
        '   521: OBSOLESCENT:  Never used Not implemented	
        '   522: Not implemented	
        '   523: Not implemented	
        '   524: Not implemented	
        '   525: n.a.	I think it is missing from the code.
        GASTRAN_KFACTOR_INLINE_SUBSONIC_CONVERGENCE = -526
        '   527: n.a.	I think it is missing from the code.
        GASTRAN_SECTION_CONDENSATION_VIOLATION = -528
        GASTRAN_SECTION_MACH_ONE_EXCEEDED = -529
        '   530: n.a.	THIS WAS THE WRONG NUMBER, (Reporting feature no longer used.)
        GASTRAN_TRANSIENT_SETUP_INPUT = -531
        GASTRAN_TRANSIENT_SETUP_GRIDSPEED = -532
        GASTRAN_TRANSIENT_SETUP_CHARACTERISTIC_INTERPOLATION_ERROR = -533
        GASTRAN_STEADY_RESULTS_PROBLEM = -534 'Newly added
        GASTRAN_CDA_EXIT_CONVERGENCE = -535 'Newly added No Run Tests
        GASTRAN_CDA_INLINE_CONVERGENCE = -536 'Newly added
        GASTRAN_COMPRESSOR_CURVE_CONVERGENCE = -537 'Newly added
        GASTRAN_COMPRESSOR_FIXED_CONVERGENCE = -538 'Newly added
        GASTRAN_RESISTANCECURVE_CONVERGENCE = -539 'newly added
        GASTRAN_CV_FROM_FLOW_CONVERGENCE = -540 'Newly added No Run Tests
        GASTRAN_CONTROLVALVE_CONVERGENCE = -541 'Newly added
        GASTRAN_SONICAREAFROMFLOW_CONVERGENCE = -542 'Newly added
        GASTRAN_TRANSIENT_SETUP_EXCESSIVE_STEADYTOTRANS = -543
        GASTRAN_CD_SUBSONIC_CONVERGENCE = -544 'Newly added
        GASTRAN_SUPERSONIC_FLOW_DETECTION = -545

#End Region

        ''' <summary>
        ''' The codes from here on use the -600, -700 and -900 ranges, and
        ''' IGNORE_LOCAL_ITERATION_ERROR sits apart at -999.
        ''' </summary>
        CHEMPAK_TEMP_ITERATION_ERROR = -600
        RECALC_FLOWGROUPS_ITERATION_ERROR = -601 'Newly added
        MISSING_HEAT_TRANSFER_DATA = -602 '2018
        BAYER_DLL_ERROR = -603
        INFINITE_PIPE_ERROR = -700 'Newly added

        DEMO_FILE_ERROR = -900
        'warning Leave this in here.Instead, reading of classic files is discontinued.
        IGNORE_LOCAL_ITERATION_ERROR = -999

    End Enum

    ''' <summary>
    ''' No explicit values are given, so the members run from 0 for runsolverResume to 4 for
    ''' RunSolverTransient.
    ''' </summary>
    Friend Enum runsolverEnum
        runsolverResume
        runsolverNewRun
        runsolverArchive
        runsolverGraph
        RunSolverTransient

    End Enum

    ''' <summary>
    ''' Numbering starts at 1, so the eight members take the values 1 through 8 and 0 matches no
    ''' member.
    ''' </summary>
    Friend Enum pipeMagnitudeEnum
        pipeMagnitudeStaticInlet = 1
        pipeMagnitudeStaticOutlet
        pipeMagnitudeStagInlet
        pipeMagnitudeStagOutlet
        pipeMagnitudeMaximum
        pipeMagnitudeMinimum
        pipeMagnitudeStaticAverage
        pipeMagnitudeStagAverage
    End Enum

    ''' <summary>
    ''' Numbered from 0, the seven members take the values 0 through 6. wallNodeEnum below starts at
    ''' 1, so wallBoundaryExternal and wallNodeExternal both equal 6.
    ''' </summary>
    Friend Enum wallBoundaryEnum
        wallBoundaryFluid
        wallBoundaryPipeID
        wallBoundaryPipeOD
        wallBoundaryPipeIns1OD
        wallBoundaryPipeIns2OD
        wallBoundaryPipeIns3OD
        wallBoundaryExternal
    End Enum

    Friend Enum wallNodeEnum
        ''' <summary>
        ''' Numbering starts at 1, so the six members take the values 1 through 6.
        ''' </summary>
        wallNodeFluid = 1
        wallNodePipe
        wallNodePipeIns1
        wallNodePipeIns2
        wallNodePipeIns3
        wallNodeExternal
    End Enum

    '----- Enumerations for PSV and PCV control -----
    Friend Enum PumpCtrlStateEnum
        ''' <summary>
        ''' Implicit numbering runs from 0 (PumpCtrlStateNotPump) to 6
        ''' (PumpCtrlStatePressureAlways).
        ''' </summary>
        PumpCtrlStateNotPump
        PumpCtrlStateNotControlled 'force setting of speed1
        PumpCtrlStateOff
        PumpCtrlStatePressureNotExceeded
        PumpCtrlStateFlow
        PumpCtrlStatePressureExceeded
        PumpCtrlStatePressureAlways
    End Enum

    Public Enum TeePatterns
        'Jct pattern type for tee joints
        TEE_DIV_RIGHT = 1
        TEE_CONV_RIGHT = 2
        TEE_DIV_LEFT = 3
        TEE_CONV_LEFT = 4
        TEE_DIV_BRANCH = 5
        TEE_CONV_BRANCH = 6
    End Enum

    '----- Enumerations for ChemPAK pressure, temperature range errors -----
    Friend Enum ChempakConstants
        ''' <summary>
        ''' CP_PRESSURE is set to 0 and the rest follow implicitly, ending at CP_SONIC_VELOCITY =
        ''' 13.
        ''' </summary>
        CP_PRESSURE = 0
        CP_TEMPERATURE
        CP_DENSITY
        CP_ENTHALPY
        CP_ENTROPY
        CP_SPECHEAT_P
        CP_VISCOSITY
        CP_CONDUCTIVITY
        CP_COMP_FACTOR
        CP_MOLWEIGHT
        CP_SPECHEAT_V
        CP_GAMMA
        CP_BULKMODULUS
        CP_SONIC_VELOCITY
    End Enum

    Friend Enum ChempakErrorConstants
        ''' <summary>
        ''' The order here (low temperature, high temperature, low pressure, high pressure) differs
        ''' from ChempakSpecialEnum, where 1 is HI_TEMP_RANGE. A value cannot be carried between the
        ''' two enumerations without mapping it.
        ''' </summary>
        CP_LOWTEMPERATURE_ERROR = 1
        CP_HIGHTEMPERATURE_ERROR = 2
        CP_LOWPRESSURE_ERROR = 3
        CP_HIGHPRESSURE_ERROR = 4
    End Enum

    Friend Enum ChempakSpecialEnum
        ''' <summary>
        ''' SATURATED is the only negative member, and NO_SPECIAL is 0. Values 1 through 4 give the
        ''' high and low ranges, high before low, temperature before pressure.
        ''' </summary>
        SATURATED = -1
        NO_SPECIAL = 0
        HI_TEMP_RANGE = 1
        LO_TEMP_RANGE = 2
        HI_PRES_RANGE = 3
        LO_PRES_RANGE = 4
    End Enum

    '----- miscellaneous common enumerations -----
    'used by mathModel_Cls in HX_MOD.BAS
    Friend Enum SwitchConcentrationEnum
        ''' <summary>
        ''' Starts at 1, so MoleToMass is 2 and 0 selects neither conversion.
        ''' </summary>
        MassToMole = 1
        MoleToMass
    End Enum

    ''' <summary>
    ''' Each relative and absolute maximum is stored as a Single value together with a pipe number
    ''' and a junction number, all as Integer fields.
    ''' </summary>
    Public Structure HistoryInfo
        Dim HType As String
        Dim Flow_Total As Integer
        Dim TH_Total As Integer 'tells us the number of nodes
        Dim TH_Local As Integer 'this is the local score the most we can get per node is 8
        Dim P_Total As Integer
        Dim P_Local As Integer
        Dim C_Total As Integer
        Dim C_Local As Integer
        Dim MaxResRel As Single
        Dim MaxPipeRel As Integer
        Dim MaxJctRel As Integer
        Dim MaxResAbs As Single
        Dim MaxPipeAbs As Integer
        Dim MaxJctAbs As Integer
    End Structure
#End Region
End Module
