' Runs one solver pass from the user interface and holds the fluid and stock property helpers that
' the solver calls. StartSolver validates the project and clears old results. It then opens the
' solution progress dialog, or calls RunSolver directly for silent batch runs, and afterwards
' keeps or discards output, exports or prints, and refreshes workspace layers. Module-level state
' such as SolverError, History, OutputData and FORMSolutionProgress is shared with the routines it
' calls. SolverError is reset before the run and read after it to choose the dialog result and the
' cleanup path.
Option Compare Text
Option Strict Off
Option Explicit On

Partial Module SolveMod
    '****************************************

    '********************************************************

    Friend Sub StartSolver(Optional RunIsCheckpointContinuation As Boolean = False)
        '********************************************************************
        Dim Cancel_Op As Boolean, FileName As String, ReturnCode As DialogResult

        'if we get here, we are not multistarting cancel from here.
        FORMMDI.StopRecoveryFileTimer()

        ' Each debug write here and below is gated on GeneralDebugFlag matching one specific
        ' category, so at most one category's trace is written per run.
        If GeneralDebugFlag = GendebugEnum.gendebugModelRun Then
            Call WriteDebugLineToFile("In StartSolver")
        End If

        ErrorTrap = True
        ' For demo types 3 and 4 a failed demo check sets DEMO_FILE_ERROR and leaves before any
        ' state is touched.
        If DemoType = 3 Or DemoType = 4 Then If CheckDemoOK(False) = 0 Then SolverError = SolverErrorEnum.DEMO_FILE_ERROR : Exit Sub 'calls dialog which has helpfile
        '*************************************************
        '**********************************
        If GeneralDebugFlag = GendebugEnum.gendebugModelRun Then
            Call WriteDebugLineToFile("Setting icons")
        End If
        With AllJctTypeObj
            ' The rotation counter stops rising at 10000 rather than wrapping.
            If .IconRotation < 10000 Then .IconRotation = .IconRotation + 1
            ' This block runs only while IconIndex is 0 or 1; setting it to 2 at the end keeps the
            ' stagnation and cost values from being reinitialised on later runs.
            If .IconIndex <= 1 Then
                .OutputPressureStag = .InitialPressure / 1.0
                .OutputTemperatureStag = .InitialTemperature / 2.0
                .SolverCost = .InitialCost / 3.0
                .IconIndex = 2
                If GeneralDebugFlag = GendebugEnum.gendebugMatLib Then
                    Call WriteDebugLineToFile("AllJctTypeObj.OutputPressureStag = " & .OutputPressureStag)
                End If
                If GeneralDebugFlag = GendebugEnum.gendebugMatLib Then
                    Call WriteDebugLineToFile("AllJctTypeObj.OutputTemperatureStag = " & .OutputTemperatureStag)
                End If
                If GeneralDebugFlag = GendebugEnum.gendebugMatLib Then
                    Call WriteDebugLineToFile("AllJctTypeObj.SolverCost = " & .SolverCost)
                End If
            End If
        End With

        ' An untitled project must be saved under a name first, except when DemoType is 1;
        ' cancelling the save-as dialog aborts the run.
        If ToUpperAFT(ProjectName).Trim = "UNTITLED" And DemoType <> 1 Then
            SaveProjectAsDialog(Cancel_Op, True)
            If Cancel_Op Then Exit Sub
        End If

        'Every time we start the solver we erase the results of the previous run
        ModelSavedFlag = ModelSaveFlagEnum.modelNotSavedEraseOutputRequired

        '***************************************************

        If GeneralDebugFlag = GendebugEnum.gendebugModelRun Then
            Call WriteDebugLineToFile("Clearing flags and output")
        End If

        ' Clearing the workspace undo state means no edit from before the run can be undone
        ' afterwards.
        FORMWorkspace.UndoFlag = editEnum.EditNone

        ' SolverError is reset here so that only errors raised from this point on decide the
        ' outcome checked after the dialog closes.
        SolverError = SolverErrorEnum.NO_ERRORS

        ' In checkpoint append mode the existing output is kept and only windows that depend on it
        ' are cleared; otherwise an interactive run with existing output goes through the call
        ' that can return Cancel_Op, and cancelling it aborts the run.
        If CheckpointAppendMode = False Then
            If BatchMode = False And OutputData.IsThereOutput Then
                ClearOutputWindows(True, True, True, Cancel_Op, False)
                If Cancel_Op Then Exit Sub
            Else
                Call ClearOutputWindows(True, True, False, False, False)
            End If
        Else
            Call ClearOutputDependentWindows
        End If
        MessageManager.Clear()

        ' Leaves if any step above has already put SolverError into CANCEL_SOLVER.
        If SolverError = SolverErrorEnum.CANCEL_SOLVER Then Exit Sub


        'reset them so they can't be carried forward
        RunCompleteFlag = 0
        ' The termination markers are zeroed with RunCompleteFlag so a value from a terminated
        ' earlier run is not read as belonging to this one.
        RunTerminatedTimeStep = 0
        RunTerminatedTime = 0

        If GeneralDebugFlag = GendebugEnum.gendebugModelRun Then
            Call WriteDebugLineToFile("Cleaning tag registeries")
        End If
        ' Deleted junction and pipe tags and unused GSC tags are purged before solving.
        JctTagRegister.CleanUpDeletedTags()
        PipeTagRegister.CleanUpDeletedTags()
        GSCManager.ClearAllUnusedTags()


        ' In either NFPA mode the run is refused when the NFPA group name is empty or not found
        ' among the workspace groups (index 0), and CANCEL_SOLVER is set so callers see the
        ' refusal.
        If FORMMDI.NFPAMode = NFPAmodeEnum.NFPAmodeQuickEasy Or
                FORMMDI.NFPAMode = NFPAmodeEnum.NFPAmodeExhaustive Then
            'prevent user from setting mass & energy mode while no NFPA group is available and NFPA mode is on
            If EmptyString(OutputData.NFPAGroupName) OrElse
                WkspGroups.GetGroupNameIndex(OutputData.NFPAGroupName) = 0 Then
                Call ShowMessage("There is no NFPA group defined. Please select an NFPA group from the tools menu." & vbCrLf & vbCrLf & "You can disable the NFPA calculations from the Analysis menu.", MessageBoxButtons.OK, MessageBoxIcon.Error)
                SolverError = SolverErrorEnum.CANCEL_SOLVER
                Exit Sub
            End If
        End If


        ' History is sized to indices 0 to 10000 for this run and released with Erase at the end
        ' of the method.
        ReDim History(10000)

        If GeneralDebugFlag = GendebugEnum.gendebugModelRun Then
            Call WriteDebugLineToFile("Starting to load the Solution Progress form")
        End If

        ' A new progress form is created on every run, and its pause, cancel and message state are
        ' reset before it is shown.
        FORMSolutionProgress = New SolutionProgress_Form
        With FORMSolutionProgress

            .Paused = False
            .Cancelled = False
            .LST_Message.Items.Clear()

            ' The window that was active when the run started is stored in ActiveFrm so focus can
            ' be restored to it after the solver finishes; if no case matches, ActiveFrm is left
            ' as it was.
            Select Case FORMMDI.PrimaryWindowActive
                Case PrimaryWindowEnum.MODEL_DATA_WINDOW
                    .ActiveFrm = FORMInput
                Case PrimaryWindowEnum.OUTPUT_WINDOW
                    .ActiveFrm = FORMOutput
                Case PrimaryWindowEnum.WORKSPACE_WINDOW
                    .ActiveFrm = FORMWorkspace
                Case PrimaryWindowEnum.GRAPH_RESULTS_WINDOW
                    .ActiveFrm = FormGraphTabber
                Case PrimaryWindowEnum.VISUAL_REPORT_WINDOW
                    .ActiveFrm = FORMVisual
                Case PrimaryWindowEnum.SIZING_WINDOW
                    .ActiveFrm = FORMSizingPanel
            End Select

            ' The start time and application version are recorded here, before the solver runs.
            StartDateAndTime = Now.ToString()
            VersionRunForArchive = GetAppVersionString(0)
            If BatchMode Then
                ' A silent batch run calls RunSolver directly instead of showing the dialog and
                ' derives ReturnCode itself: OK when SolverError is still NO_ERRORS after results
                ' are viewed, otherwise Cancel.
                If SilentBatchRun Then
                    RunSolver(runsolverEnum.runsolverNewRun, False, "")
                    If SolverError = SolverErrorEnum.NO_ERRORS Then
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                            ' Steady analyses call ViewResults without the trailing argument;
                            ' other analysis types pass 0 for it.
                            ViewResults(False, True, True)
                        Else
                            ViewResults(False, True, True, 0)
                        End If
                        ReturnCode = DialogResult.OK
                    Else
                        ReturnCode = DialogResult.Cancel
                    End If
                Else
                    ReturnCode = FORMSolutionProgress.ShowDialog(FORMMDI)
                End If
            Else
                ReturnCode = FORMSolutionProgress.ShowDialog(FORMMDI)
            End If

            ' Excel export only follows a non-cancelled interactive run started from the output,
            ' workspace or graph window.
            If ReturnCode <> DialogResult.Cancel Then
                If BatchMode = False Then
                    If .ActiveFrm Is FORMOutput OrElse .ActiveFrm Is FORMWorkspace OrElse .ActiveFrm Is FormGraphTabber Then
                        Call ExcelExportMgr.ExecuteExcelExport(FORMMDI)
                    End If
                End If
            End If
            ' Switching briefly to the workspace before reactivating the graph tabber makes the
            ' original graph show again instead of the one last selected.
            If FORMMDI.PrimaryWindowActive = PrimaryWindowEnum.GRAPH_RESULTS_WINDOW And .ActiveFrm Is FormGraphTabber Then
                'If you reselect graph results, the currently selected graph would appear, not the original graph, if we did not do this.
                FORMMDI.SetActiveForm(FORMWorkspace)
            End If

            FORMMDI.SetActiveForm(.ActiveFrm)

            If GeneralDebugFlag = GendebugEnum.gendebugInterCancel Then
                Call WriteDebugLineToFile("DlgResult = " & ReturnCode)
            End If

            If GeneralDebugFlag = GendebugEnum.gendebugInterCancel Then
                Call WriteDebugLineToFile("FORMIterate.DialogResult = " & FORMSolutionProgress.DialogResult)
            End If
            If GeneralDebugFlag = GendebugEnum.gendebugInterCancel Then Call WriteDebugLineToFile("FORMIterate.Cancelled = " & FORMSolutionProgress.Cancelled)

            ' A cancelled run resets the model unless the cancel was of the keep-output kind; if
            ' the visual report was active, it is told its content changed.
            If ReturnCode = DialogResult.Cancel And SolverError <> SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT Then
                ResetModelToOnCancel()
                If FORMMDI.PrimaryWindowActive = PrimaryWindowEnum.VISUAL_REPORT_WINDOW And .ActiveFrm Is FORMVisual Then Call FORMMDI.ActiveContentChanged(FORMVisual)
            End If

            ' A minimized progress form gets one pass of event processing before its state is
            ' read.
            If .Minimized = True Then Call System.Windows.Forms.Application.DoEvents()
            If BatchMode = False Then
                'here this loop is to make sure that timer event is finished, so all Form var are set.
                Do Until .UseTimer = False Or .TIM_Auto.Enabled = False
                    System.Windows.Forms.Application.DoEvents()
                Loop
            End If
            ' The cancel state is copied out of the form here because the form's values are read
            ' after the With block ends.
            SolverCancelFlag = .Cancelled
            Cancel_Op = .Cancelled

        End With

        If GeneralDebugFlag = GendebugEnum.gendebugModelRun Then
            Call WriteDebugLineToFile("Unloading the Solutions Progress form")
        End If

        Cursor.Current = Cursors.WaitCursor

        If GeneralDebugFlag = GendebugEnum.gendebugInterCancel Then WriteDebugLineToFile("Cancel_Op = " & Cancel_Op)

        ' Output is arranged for display when the run was not cancelled, or was cancelled with
        ' keep-output, and output exists; otherwise it is kept only if a multi-scenario output
        ' warning exists, and in every other case it is cleared and the transient output file is
        ' closed and deleted.
        If (Not Cancel_Op Or SolverError = SolverErrorEnum.CANCEL_SOLVER_KEEP_OUTPUT) And OutputData.IsThereOutput Then
            Call ArrangeFormOutput()
        Else
            If MultiScenarioOutputWarningExists Then
                ArrangeFormOutput()
            Else
                OutputData.IsThereOutput = False
                ClearOutputWindows(False, False, False, False, True)
                TransOutFile.CloseAndDeleteFile()
            End If

        End If

        ' Printing, exporting and layer refresh only follow a run that was not cancelled and left
        ' output.
        If Not Cancel_Op And OutputData.IsThereOutput Then

            If BatchMode = False Then
                Call PrintExternal()
            Else
                ' When batch file conversion is on, none of the batch print or export steps below
                ' run.
                If Not BatchFlagConvertFiles Then

                    If BatchFlagExportOutput = False Then
                        Call PrintBatch()
                    Else
                        If BatchFlagJSONExport Then
                            ' The exported model is added under its file name without extension
                            ' and with every dot removed, so "Plant.A.fth" is stored under the key
                            ' "PlantA".
                            Dim model = CompareTools.Tools.GenerateModelExport(BatchJSONObject)
                            BatchJSONObject.Models.Add(IO.Path.GetFileNameWithoutExtension(model.FileName).Replace(".", ""), model)

                        Else
                            FileName = BuildFilePath(ProjectName, EXTTypeEnum.OUTEXT)
                            ' The last three characters of the output path are replaced, so a path
                            ' ending in ".OUT" becomes one ending in ".TXT"; this assumes a
                            ' three-character extension.
                            FileName = FileName.Substring(0, FileName.Length - 3) & "TXT"

                            ' Output is written comma separated, with Convert.ToChar(34), the
                            ' double quote, as the text qualifier, before the batch print and
                            ' graph export.
                            ExportOutput(FileName, ",", Convert.ToChar(34), BatchFlagExportOutput)
                            Call PrintBatch()
                            FORMMDI.GraphList.BatchExport(BuildFilePath("", EXTTypeEnum.OUTEXT), ProjectName)
                        End If

                    End If
                End If
            End If
            ' A multi-scenario graph is only produced in batch mode and only when a graph name has
            ' been set.
            If FORMMDI.GraphList.BatchMultiScenarioGraphName <> "" And BatchMode = True Then
                FORMMDI.GraphList.BatchMultiScenario()
            End If

            ' With XTS enabled the workspace slider is also set up after the layer text is
            ' applied; otherwise the layer text call gets the extra argument -1.
            If XTSEnabled Then
                LayerApplySelectedTextParameters(ObjTypesEnum.ObjTypeBoth)
                FORMWorkspace.SetupSlider_WS()
            Else
                LayerApplySelectedTextParameters(ObjTypesEnum.ObjTypeBoth, -1)
            End If
            Dim ActiveColormapLayer As Integer = FORMMDI.WorkspaceLayers.CurrentColorMapLayerID
            ' A color map is applied only when a layer ID above 0 is current and color map info is
            ' stored for that ID.
            If ActiveColormapLayer > 0 AndAlso
                ColorMapInfoByLayer.ContainsKey(ActiveColormapLayer) Then
                ColorMapInfoByLayer(ActiveColormapLayer).ApplyMapOrAnimationToWorkspace(True)
                FORMMDI.WorkspaceLayers.AnimLayerVisibleCheck()

            End If
            FORMMDI.WorkspaceLayers.UpdateColorMapWarningIcon()
        End If
        ' The progress form is marked done so its own logic sees that StartSolver has finished
        ' with it.
        If Not FORMSolutionProgress Is Nothing Then
            FORMSolutionProgress.SolutionFormStatus = SolutionProgress_Form.solutionformEnum.solutionformDone
        End If
        Erase History

        If GeneralDebugFlag = GendebugEnum.gendebugInterCancel Then
            Call WriteDebugLineToFile("Leaving StartSolver")
        End If

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Returns total pressure minus dynamic pressure, where velocity is flow divided by density
    ''' times area, and the result is rounded to Single; for flow 10, density 2, area 1 the velocity
    ''' is 5 and the result is TotalPressure minus 25 times pCon.
    ''' </summary>
    Friend Function StaticPress(ByVal TotalPressure As Double, ByVal LocalFlow As Double, ByVal Area As Single, ByVal Density As Single) As Single

        '**************************************************************************************
        ' This function calculates static pressure given the local flow. The local velocity is
        ' obtained from the flow, density and area, and the dynamic pressure is converted with
        ' the conversion factor pCon and subtracted from the total pressure.
        ' Note: Uses local flow instead of velocity so that we avoid a solver event in the static
        ' pressure calculation for checks on errors.
        Dim localvel As Single
        ' A zero density or area makes this division undefined, so both must be non-zero on entry.
        localvel = CSng(LocalFlow / (Density * Area))
        StaticPress = TotalPressure - 0.5 * Density * (localvel ^ 2) * pCon
    End Function

    ''' <summary>
    ''' Computes a Babcock and Holden stock friction value for one pipe and also returns the
    ''' Reynolds-type number and friction factor through the ByRef arguments Re_BH and f_BH.
    ''' </summary>
    Private Function Stock_f_BH(ByRef Pipe As Integer, ByRef mdot As Double, ByRef Re_BH As Single, ByRef f_BH As Single) As Single

        '**************************************************************************************
        ' This function calculates friction factor per unit of length for Babcock and Holden.
        ' Dependent on UnitTranslate.
        ' Depends on both units.

        Dim velocity, exponent, Consistency As Single
        ' The pulp type and consistency come from the system-wide viscosity data for constant
        ' properties, or from the pipe's own data when properties depend on temperature.
        Select Case SystemData.VariableProperties
            Case PropertiesEnum.PropertiesConstant
                With SystemData.ViscosityData
                    Call GetStockCoeffBH(.PulpType, exponent)
                    Consistency = .C1
                End With
            Case PropertiesEnum.PropertiesTempDependent
                With PipeObj(Pipe).ViscosityData
                    Call GetStockCoeffBH(.PulpType, exponent)
                    Consistency = .C1
                End With
        End Select

        With PipeObj(Pipe)
            velocity = CSng(mdot / .Area(diaChangeEnum.diaSolverReduced) / .Rho)
            ' The Reynolds-type number scales with diameter to the 0.205 power, velocity and
            ' density, and falls with consistency to the 1.157 power; a value of 1 gives f_BH =
            ' 3.97 on the next line.
            Re_BH = CSng((.IDFeet(diaChangeEnum.diaSolverReduced) ^ 0.205) * velocity * .Rho / (Consistency ^ 1.157))
            f_BH = CSng(3.97 / (Re_BH ^ 1.636))
            ' The returned value is 64.34808 times f_BH times the pulp exponent from
            ' GetStockCoeffBH.
            Return CSng(64.34808 * f_BH * exponent)
        End With

    End Function

    ''' <summary>
    ''' Returns a Duffy stock friction value for one pipe and writes the velocity limits VMax and Vw
    ''' through its ByRef arguments; above Vw it hands over to the pipe's ordinary friction factor.
    ''' </summary>
    Private Function Stock_f_Duffy(ByRef Pipe As Integer, ByRef mdot As Double, ByRef VMax As Single, ByRef Vw As Single) As Single

        '**************************************************************************************
        ' This function calculates friction factor per unit of length for a Duffy
        ' pulp.  Dependent on UnitTranslate.
        ' Depends on both units.
        Dim exp1, exp2, exp3, expMxSt, expA, expB, expF, expH As Single
        Dim velocity, v_stock_fs, Rh, D_stock_m As Single
        Dim TempF As Single


        ' Six coefficients come from GetStockCoeffDuffy for the pulp type, while expA and expB are
        ' C1 and C2 from system or pipe viscosity data, chosen by the property mode.
        Select Case SystemData.VariableProperties
            Case PropertiesEnum.PropertiesConstant
                With SystemData.ViscosityData
                    Call GetStockCoeffDuffy(.PulpType, exp1, exp2, exp3, expF, expMxSt, expH)
                    expA = .C1
                    expB = .C2
                End With
            Case PropertiesEnum.PropertiesTempDependent
                With PipeObj(Pipe).ViscosityData
                    Call GetStockCoeffDuffy(.PulpType, exp1, exp2, exp3, expF, expMxSt, expH)
                    expA = .C1
                    expB = .C2
                End With
        End Select
        With PipeObj(Pipe)

            D_stock_m = CSng(.IDFeet(diaChangeEnum.diaSolverReduced) / 0.00328084)

            ' A negative C2 is treated as a request to derive expB from the mean of the pipe's two
            ' stagnation temperatures; for a mean of 25 °C, expB is 1 + (35 - 25) / 100 = 1.1.
            If expB < 0 Then
                ' Apply Rankine to C translation factor
                TempF = CSng(Avg_D(.OutputTemperatureStag(1), .OutputTemperatureStag(2)) / 1.8 - 273.15)
                expB = 1.0 + (35 - TempF) / 100.0
            End If
            velocity = CSng(mdot / .Area(diaChangeEnum.diaSolverReduced) / .Rho)

            v_stock_fs = CSng(velocity / 3.28084)

            VMax = CSng(expH * (expA) ^ expMxSt)
            Vw = CSng(1.22 * (expA) ^ 1.4)
            ' Above Vw the pipe's roughness type is changed to absolute when eps is positive, or
            ' to index roughness otherwise, before calling f_factor; this changes pipe state the
            ' caller can see.
            If v_stock_fs > Vw Then
                If .eps(diaChangeEnum.diaSolver) > 0.0F Then
                    .RoughnessType = Pipe_Cls.RoughnessEnum.pipeEpsilonAbsolute
                Else
                    .RoughnessType = Pipe_Cls.RoughnessEnum.pipeIndexRoughness
                End If
                Return f_factor(Pipe, mdot)
            Else
                ' Below Vw the stock velocity is capped at VMax.
                If v_stock_fs > VMax Then v_stock_fs = VMax
                ' The 0.01 floor is on velocity itself, and v_stock_fs is then recomputed from it,
                ' replacing the VMax cap; a negative velocity also takes this branch.
                If velocity < 0.01F Then
                    ' Limit to 0.01 ft/s to try to resolve rounding errors on slower
                    ' networks
                    velocity = 0.01F
                    v_stock_fs = CSng(velocity / 3.28084)
                End If

                ' Rh is built as a product of powers of stock velocity, consistency and diameter,
                ' scaled by expB and expF.
                Rh = CSng(expB * expF * (v_stock_fs ^ exp1) * (expA ^ exp2) * (D_stock_m ^ exp3))
                ' Rh is taken as a percentage and divided by the velocity squared, so the floor
                ' above keeps the divisor away from zero.
                Return CSng(Rh / 100.0 * (2.0 * .IDFeet(diaChangeEnum.diaSolverReduced) * 32.17404) / (velocity ^ 2))
            End If
        End With


    End Function

    ''' <summary>
    ''' Returns the temperature for a given enthalpy and pressure using a method chosen by fluid
    ''' type; for unlisted fluid types TNew stays 0 and 0 is returned.
    ''' </summary>
    Private Function T_FROM_H_Fathom(ByRef LocalEnthalpy As Single, ByRef P1 As Double, Optional ByRef FluidIndex As Integer = 1) As Single

        '**************************************************************************************
        'Returns the temperature for the given enthalpy and pressure
        Dim TNew As Single, TOld As Single, Conv As Single, cp As Single
        Dim n As Integer
        Dim imperialEnth As Double

        Select Case SystemData.ProjectFluid(FluidIndex).FluidType
            Case FluidEnum.GAS, FluidEnum.NEWLIQUID
                ' For gas and new-liquid fluids the temperature is found by fixed-point iteration,
                ' T = (h - RefEnthalpy) / cp(T) + RefTemp, until the relative change drops below
                ' 1e-4 or 500 passes are used.
                Conv = 0.0001F
                ' Guess value:
                TNew = CSng(RefTemp(FluidIndex))
                cp = CP_Fathom(TNew, P1, FluidIndex)
                TOld = 0.0#
                n = 1
                ' Starting TOld at 0 gives a relative change of 1 on the first test, so the loop
                ' always runs at least once.
                Do While ((Math.Abs((TNew - TOld) / TNew) >= Conv) And (n <= 500))
                    TOld = TNew
                    cp = CP_Fathom(TNew, P1, FluidIndex)
                    ' With a constant cp of 0.24, RefEnthalpy 0, RefTemp 500 and enthalpy 24, the
                    ' first pass gives 600 and the second gives 600 again, which ends the loop.
                    TNew = CSng((LocalEnthalpy - RefEnthalpy(FluidIndex)) / cp + RefTemp(FluidIndex))
                    n = n + 1
                Loop
                ' If 500 passes do not converge, a damped loop moves only 10% of the way toward
                ' each new estimate, with a tighter 1e-5 tolerance and up to 5000 passes.
                If n > 500 Then
                    n = 1
                    Dim f = 0.1F
                    Conv = 0.00001F
                    Do While ((Math.Abs((TNew - TOld) / TNew) >= Conv) And (n <= 5000))
                        TOld = TNew
                        cp = CP_Fathom(TNew, P1, FluidIndex)
                        Dim TNewPrime = CSng((LocalEnthalpy - RefEnthalpy(FluidIndex)) / cp + RefTemp(FluidIndex))
                        TNew = CSng(f * (TNewPrime - TOld) + TOld)
                        n = n + 1
                    Loop
                    ' Failing both loops sets TEMPERATURE_FROM_ENTHALPY_ERROR but still returns
                    ' the last estimate, so callers must check SolverError.
                    If n > 5000 Then
                        SolverError = SolverErrorEnum.TEMPERATURE_FROM_ENTHALPY_ERROR
                    End If
                End If

            Case FluidEnum.MIXTURE, FluidEnum.GENERALGAS
                ' Mixture and general-gas fluids get their temperature from Chempak using pressure
                ' and enthalpy, after the enthalpy is widened to Double.
                imperialEnth = LocalEnthalpy
                TNew = CSng(ChempakPropertyFromP_Any(1, 3, P1, imperialEnth))
            Case FluidEnum.STEAM
                imperialEnth = LocalEnthalpy
                ' Steam temperature comes from SteamCalcProp with pressure and enthalpy as inputs
                ' and temperature as the requested output.
                TNew = CSng(Fluid_Mod.SteamCalcProp(Fluid_Mod.stmcalcPropEnum.stmcalcPressure, Fluid_Mod.stmcalcPropEnum.stmcalcEnthalpy, Fluid_Mod.stmcalcPropEnum.stmcalcTemperature, P1, imperialEnth,
                                                    -1, True, FluidIndex))

            Case FluidEnum.NEWREALGAS, FluidEnum.NEWIDEALGAS
                imperialEnth = LocalEnthalpy
                ' Real and ideal gases use GetT_FromPh with the fluid's RefProp composition and
                ' the system Chempak phase.
                TNew = CSng(GetT_FromPh(P1, imperialEnth, SystemData.ProjectFluid(FluidIndex).RefPropComposition, SystemData.ChempakPhase))
        End Select

        Return TNew
    End Function
End Module
