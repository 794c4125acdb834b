Option Strict Off
Option Explicit On

Imports System.Math

Partial Module SolveMod

#Region "Pump operations"

    Friend Function PumpDP(ByRef jct As Integer, ByVal mdotLocal As Double, Optional ByRef IgnoreControlPumps As Boolean = False, Optional ByVal IgnoreViscosityCorrection As Boolean = False, Optional ByVal CurrentPumpSpeed As Single = -1, Optional ByVal AllowNegativeDP As Boolean = False, _
    Optional ByRef ReturnStaticPressure As Boolean = False) As Double

        Dim pmp As Pump
        Dim mdot As Double
        Dim DP As Double = 0
        Dim SuctPress As Single ' In pressure units
        Dim DischPress As Single ' In pressure units
        Dim ControlPipe As Integer
        Dim CH As Single
        Dim CQ As Single
        Dim CE As Single
        Dim SpeedToUse As Single
        Dim DPControl As Single
        Dim DynPress As Single
        Dim UpIndex As Integer
        Dim DP_HeadModeLocal As Double
        Dim DP_FlowModeLocal As Double
        Dim DPTakeoffMax_FlowModeLocal As Double
        Dim DPTakeoffMax_HeadModeLocal As Double
        Dim DPLocal As Double

        ' Reverse flow is evaluated on the curve at zero flow. Because mdot is never negative
        ' after this, a fixed-flow pump in the non-control branch always returns 0.
        If mdotLocal > 0 Then
            mdot = mdotLocal
        Else ' If the device is not able to carry flow.
            mdot = 0
        End If

        pmp = GlobalDeclarations.JctObj(jct).JPump
        If GlobalDeclarations.JctObj(jct).SpecialConditionSolver > 0 Then
            ' some special condition that needs to be handled by a routine from elsewhere in code.  Return zero from this function
        ElseIf Not pmp.IsPumpControlling Or IgnoreControlPumps Then
            ' Put in code for negative flows through pumps with fixed flow pump curves in Version 2008 when reverse flow became standard for all pumps.
            If Not mdot < 0 Then If pmp.IsFixedFlowPump Then Return 0

            ' And binds tighter than Or, so unit factors apply when both corrections are off, or
            ' whenever IgnoreViscosityCorrection is set. Factors of 1 leave the curve unadjusted.
            If pmp.ViscosityCorrection = 0 And pmp.SlurryDerateMethod = 0 Or IgnoreViscosityCorrection Then
                CH = 1.0#
                CQ = 1.0#
                CE = 1.0#
            ElseIf pmp.SlurryDerateMethod = 3 Then
                CH = pmp.UserPumpCH
                CQ = pmp.UserPumpCQ
                CE = pmp.UserPumpCE
            Else
                CH = pmp.PumpCH
                CQ = pmp.PumpCQ
                CE = pmp.PumpCE
            End If
            ' The default of -1, or any speed at or below zero, falls back to the solver speed.
            If CurrentPumpSpeed > 0.0# Then
                SpeedToUse = CurrentPumpSpeed
            Else
                SpeedToUse = pmp.SpeedSolver
            End If
            Dim PumpTransientModel As Integer = pmp.TransientModel
            ' A PumpCategory 2 pump with an upstream takeoff junction returns its own curve DP
            ' minus the upstream pump's DP at the same flow. For example, 120 - 80 gives 40. This
            ' branch is not clamped at zero, so the result can be negative whatever
            ' AllowNegativeDP says.
            If pmp.PumpCategory = 2 Then
                If pmp.UpstreamJctForTakeoffCalcs >= 0 Then
                    UpIndex = JctIndexFromTag(pmp.UpstreamJctForTakeoffCalcs)
                Else
                    UpIndex = -1
                End If
                If UpIndex < 0 Then
                    pmp.UpdatePumpCurveData(pmp.ImpellerSizeSolver, pmp.ImpellerRatioSolver, SpeedToUse, CH, CQ, CE)
                    DP = GlobalDeclarations.JctObj(jct).DesignFactor * pmp.GetPumpDP(mdot)
                Else
                    ' The upstream pump's curve is rebuilt with this pump's speed and correction
                    ' factors, not its own.
                    GlobalDeclarations.JctObj(UpIndex).JPump.UpdatePumpCurveData(GlobalDeclarations.JctObj(UpIndex).JPump.ImpellerSizeSolver, GlobalDeclarations.JctObj(UpIndex).JPump.ImpellerRatioSolver, SpeedToUse, CH, CQ, CE)
                    pmp.UpdatePumpCurveData(pmp.ImpellerSizeSolver, pmp.ImpellerRatioSolver, SpeedToUse, CH, CQ, CE)
                    DPTakeoffMax_HeadModeLocal = GlobalDeclarations.JctObj(UpIndex).DesignFactor * GlobalDeclarations.JctObj(UpIndex).JPump.GetPumpDP(mdot) ' takeoff from the upstream pump
                    DP_HeadModeLocal = GlobalDeclarations.JctObj(jct).DesignFactor * GlobalDeclarations.JctObj(jct).JPump.GetPumpDP(mdot)
                    DP = DP_HeadModeLocal - DPTakeoffMax_HeadModeLocal
                End If
            Else
                pmp.UpdatePumpCurveData(pmp.ImpellerSizeSolver, pmp.ImpellerRatioSolver, SpeedToUse, CH, CQ, CE)
                DP = GlobalDeclarations.JctObj(jct).DesignFactor * pmp.GetPumpDP(mdot)
                ' Plain pumps are floored at zero DP unless the caller allows negative values.
                If Not AllowNegativeDP Then If DP < 0 Then DP = 0
            End If
        Else  ' pump is a control pump
            ' control pump - set up a synthetic end condition
            ' Except for submerged pump (modification to control suction pressure pump)
            If pmp.IsControlDischargePressurePump And pmp.IsPumpControlling Then
                ' A submerged pump takes its suction from SubmergedPressureSolver instead of the
                ' solved upstream pipe.
                If Not IsSubmergedPump(jct) Then ' First, check if pump is submerged
                    ' For discharge pressure control pump, use the upstream pipe as the suction
                    SuctPress = GetPumpSuctionPressure(jct, ReturnStaticPressure)
                Else
                    SuctPress = GlobalDeclarations.JctObj(jct).JPump.SubmergedPressureSolver
                End If
                ' In a two-pipe junction, pipe 2 is the discharge side; a one-pipe junction uses
                ' its only pipe.
                If GlobalDeclarations.JctObj(jct).NumberOfPipes = 2 Then
                    ControlPipe = GlobalDeclarations.JctObj(jct).PipeIndex(2)  'note that control pump determines pressure at the jct in pipe 2
                Else
                    ControlPipe = GlobalDeclarations.JctObj(jct).PipeIndex(1)
                End If
                ' Flow is split evenly over parallel pumps, so dynamic pressure is per pump.
                Dim PumpFlow As Double = PipeObj(ControlPipe).OutputFlowPipe / pmp.NumberParallelPumps

                DynPress = DynPressureInPipe_Fathom(PumpFlow, ControlPipe)


                DPControl = pmp.PumpControlPressure(DynPress)
                ' This is stored before the static adjustment below, so OutputPressureStag keeps
                ' the stagnation control pressure.
                GlobalDeclarations.JctObj(jct).OutputPressureStag = GlobalDeclarations.JctObj(jct).JPump.PumpControlPressure(DynPress)
                ' note for control pump, solver will adjust DP until discharge pressure equals control pressure
                'Inserted on 7/9/2013, to reproduce a bug from during the solver 11 - solver 12 transition 
                'The bug set cntrl suction pressure pumps generating higher pressure when the ReturnStaticPressure is true.  I.e., it was reproducing ev1 solver results again by
                'not subtracting the dynamic pressure in the pipe in which the pump makes the takeoff condition.
                'Not subtracting out the dyn pres in the suction pipe was a bug during ev1 solver.
                If ReturnStaticPressure Then DPControl = DPControl - DynPress
                ' The required rise is the control setpoint minus suction plus the junction
                ' hydrostatic term. For example, 100 - 30 + 5 gives 75.
                DP = DPControl - SuctPress + DP_JctHydro(jct)
            ElseIf pmp.IsControlSuctionPressurePump And pmp.IsPumpControlling Then
                ' For a suction-control pump, discharge comes from the solved downstream pipe and
                ' suction is the setpoint.
                DischPress = GetPumpDischargePressure(jct, ReturnStaticPressure)
                ControlPipe = GlobalDeclarations.JctObj(jct).PipeIndex(1)
                Dim PumpFlow As Double = PipeObj(ControlPipe).OutputFlowPipe / pmp.NumberParallelPumps
                DynPress = DynPressureInPipe_Fathom(PumpFlow, ControlPipe)
                SuctPress = pmp.PumpControlPressure(DynPress)
                ' note for control pump, solver will adjust DP until discharge pressure equals control pressure
                If ReturnStaticPressure Then SuctPress = SuctPress - DynPress
                DP = DischPress - SuctPress + DP_JctHydro(jct)
            End If

        End If  'pump special condition;
        ' Special-condition junctions, and controlling pumps that are neither control type, arrive
        ' here with DP = 0. Both branches return the same value.
        If mdotLocal >= 0 Then
            Return DP
        Else
            'Returning the negative of pump DP for negative flow seems to work when there is no pump takeoff (double negative),
            'or positive pump takeoff that is greater than the negative pump dp.
            'The problem area where this seems to cause problems during the first numsolving iterations, if there is a bank of
            'pumps with negative flow and non-zero take off from a pump that is also in negative flow, where the takeoff from the
            'pump in negative flow is less than the dP from the pump in negative flow.  For this condition
            'the downstream pump will still fail to generate flow.
            Return DP
        End If
    End Function

    ''' <summary>
    ''' Returns a negative DP scaled by DesignFactor, because the turbine takes pressure out.
    ''' Special-condition junctions return 0.
    ''' </summary>
    Friend Function PumpAsTurbineDP(ByVal jct As Integer, ByVal mdotTurbine As Double, Optional ByRef CurrentTurbineSpeed As Single = -1, Optional ByVal forceCoupled As Boolean = False) As Double

        Dim pmp As Pump
        Dim Speed As Single
        Dim TurbineDP As Double = 0 ' Pump DP, negative in sense that turbine develops a pressure drop and converts to flow
        pmp = GlobalDeclarations.JctObj(jct).JPump
        If GlobalDeclarations.JctObj(jct).SpecialConditionSolver > 0 Then
            ' some special condition that needs to be handled by a    routine from elsewhere in code.  Return zero from this function
        Else
            ' A speed at or below zero falls back to the solver speed.
            If CurrentTurbineSpeed > 0.0# Then
                Speed = CurrentTurbineSpeed
            Else
                Speed = pmp.SpeedSolver
            End If

            pmp.UpdatePATCurveData(Speed)
            ' note that mdotTurbine is in the reverse direction to the pump flow
            TurbineDP = -1 * GlobalDeclarations.JctObj(jct).DesignFactor * pmp.GetPumpAsTurbineDP(mdotTurbine, forceCoupled)
        End If
        Return TurbineDP
    End Function

    Friend Function GetPumpDischargePressure(ByVal jct As Integer, Optional ByVal ReturnStaticPressure As Boolean = False) As Single

        'Returns the output pressure of the pump when its pressure is uncontrolled.
        Dim ip As Integer
        Dim pipe As Integer
        ' Any junction that is not JctType 17 returns the default of 0.
        If GlobalDeclarations.JctObj(jct).JctType <> 17 Then Exit Function
        If GlobalDeclarations.JctObj(jct).NumberOfPipes = 2 Then
            pipe = GlobalDeclarations.JctObj(jct).PipeIndex(2)
        Else
            pipe = GlobalDeclarations.JctObj(jct).PipeIndex(1)
        End If
        ip = GlobalDeclarations.PipeObj(pipe).PipeInWhichLeg

        XferSolutionVars(ip, True, True, False, 0)
        ' Stagnation pressure at end 1 of the discharge-side pipe, chosen the same way as in
        ' PumpDP.
        GetPumpDischargePressure = GlobalDeclarations.PipeObj(pipe).OutputPressureStag(1)
        ' When static pressure is requested, the pipe's dynamic pressure is taken out.
        If ReturnStaticPressure Then
            Dim DischFlow As Double = GlobalDeclarations.PipeObj(pipe).OutputFlowPipe
            GetPumpDischargePressure = GetPumpDischargePressure - DynPressureInPipe_Fathom(DischFlow, pipe)
        End If

    End Function

    Friend Function GetPureFluidIR(ByRef FluidIndex As Integer) As Long

        'Gets Pure Fluid IR (when IR=10 for a pure fluid, the final IR is set to the first allowed IR for the pure fluid).

    End Function

    ''' <summary>
    ''' Scans pump junctions 1 to the count of component type 17. It stops at the first fixed-flow
    ''' pump with a positive ThermalPercentage, and returns False when there are none.
    ''' </summary>
    Private Function PumpKnownFlowHTExists() As Boolean

        'Returns True if PumpKnownFlowHT > 0
        Dim jct As Integer
        PumpKnownFlowHTExists = False

        For jct = 1 To ComponentData.NumberOfComponentTypes(17)
            If GlobalDeclarations.JctPump(jct).JPump.IsFixedFlowPump And GlobalDeclarations.JctPump(jct).JPump.ThermalPercentage > 0.0# Then
                PumpKnownFlowHTExists = True
                Exit For
            End If
        Next jct

    End Function

    ''' <summary>
    ''' Re = |mdot| * D / (A * mu), using the solver-reduced diameter and area. For example, 10 *
    ''' 0.5 / (0.196 * 0.001) gives about 25510. Zero flow, or an effective viscosity at or below
    ''' zero, returns 0 to avoid division by zero.
    ''' </summary>
    Friend Function Re_Fathom(ByRef Pipe As Integer, ByRef mdot As Double, Optional ByRef UseEffVisc As Boolean = False) As Single
        'compute and return Re for this pipe, mdot combo
        Dim PipeEffVisc As Single

        If mdot <> 0 Then
            If UseEffVisc = False Then
                With GlobalDeclarations.PipeObj(Pipe)
                    Re_Fathom = Abs(mdot) * .IDFeet(GlobalDeclarations.diaChangeEnum.diaSolverReduced) / (.Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced) * .mu)
                End With
            Else
                PipeEffVisc = Solver3.PipeViscosity(Pipe)

                If PipeEffVisc > 0 Then
                    With PipeObj(Pipe)
                        Re_Fathom = Abs(mdot) * .IDFeet(GlobalDeclarations.diaChangeEnum.diaSolverReduced) / (.Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced) * PipeEffVisc)
                    End With
                Else
                    Re_Fathom = 0
                End If
            End If

        Else
            Re_Fathom = 0
        End If

    End Function

    ''' <summary>
    ''' Returns -1, which is VB True, unless the leg of the pump's first pipe is closed, in which
    ''' case it returns 0.
    ''' </summary>
    Public Function PumpIsFlowing(ByRef JctIndex As Integer) As Integer
        Dim ip As Integer

        ip = GlobalDeclarations.PipeObj(GlobalDeclarations.JctObj(JctIndex).PipeIndex(1)).PipeInWhichLeg
        If SolverLegObj(ip).LegType = SolverLegObject.legtypeEnum.legtypeClosed Then
            PumpIsFlowing = 0
        Else
            PumpIsFlowing = -1
        End If
    End Function

#End Region

    ''' <summary>
    ''' Log-mean temperature measured against ambient. For example, with ambient 100, in 20 and out
    ''' 60, the deltas are 80 and 40, and the result is 100 - (-40 / ln 0.5), about 42.3. Deltas
    ''' that are zero, of opposite sign or equal make the log undefined, so T_In is returned
    ''' instead. With equal deltas this equals T_Out anyway.
    ''' </summary>
    Friend Function GetLogMeanTemperature(ByRef T_In As Double, ByRef T_Out As Double, ByRef T_Amb_Local As Double) As Double
        Dim DeltaOut As Double = T_Amb_Local - T_Out
        Dim DeltaIn As Double = T_Amb_Local - T_In

        If DeltaOut <> 0 And DeltaIn <> 0 And DeltaOut * DeltaIn > 0 And DeltaOut <> DeltaIn Then
            Return T_Amb_Local - (DeltaOut - DeltaIn) / Log(DeltaOut / DeltaIn)
        Else
            Return T_In
        End If
    End Function

    ''' <summary>
    ''' Only the first two legs at the junction are checked. If neither matches Leg, the result is
    ''' 0.
    ''' </summary>
    Public Function OtherLegConnectedToJct(ByRef JctIndex As Integer, ByRef Leg As Integer) As Integer
        With GlobalDeclarations.JctObj(JctIndex)
            If .LegsAtJct(1) = Leg Then
                OtherLegConnectedToJct = .LegsAtJct(2)
            ElseIf .LegsAtJct(2) = Leg Then
                OtherLegConnectedToJct = .LegsAtJct(1)
            End If
        End With
    End Function

    ''' <summary>
    ''' Any input other than 1 or 2 returns 0.
    ''' </summary>
    Friend Function OtherEndPoint(ByRef EndPoint As Integer) As Integer
        Select Case EndPoint
            Case 1
                OtherEndPoint = 2
            Case 2
                OtherEndPoint = 1
        End Select
    End Function

    ''' <summary>
    ''' Sums pipe hydrostatic pressure along a leg from FirstPipe, in the leg's stored pipe order.
    ''' </summary>
    Private Function PartialLegHydroPress(ByVal Leg As Integer, ByVal FirstPipe As Integer, ByVal LastPipe As Integer) As Single
        ' added the ability to handle an elbow meter or orifice plate meter in a pipe only leg. Once again, used pipe in which leg to determine direction to
        ' count from.  for elbow use entering hydrinfig to select elbow if elbo is pres stag, or corner tap if elbow is pres stat.

        '  LastPipe is pipe to stop at. -- stop before LastPipe, so hydro pressure  = 0 if FirstPipe = LastPipeIndex
        ' This function is used to compute a pipe . pipe pressure when evaluating the entrance and discharge forces on orifice plates. Otherwise,
        '  it may not be used. Elbows are not counted for hydro calculations since that would possibly double count the elbow effect.

        Dim pipeIndex As Integer
        Dim DirectionFlag As Integer
        Dim TotHydro As Single
        Dim JctIndex As Integer ' need this because of ReturnTankHydro.
        Dim i As Integer

        ' With ErrorTrap set, runtime errors are skipped and the partial sum is returned.
        If ErrorTrap Then On Error Resume Next

        If FirstPipe = LastPipe Then
            PartialLegHydroPress = 0 ' if the pipes are identical, then then the pressure difference is zero, i.e. no losses.
            Exit Function
        End If

        TotHydro = 0
        ' The search compares signed indices, so FirstPipe and LastPipe must carry the same sign
        ' as in PipeIndexSigned. If FirstPipe is not found, the search stops at NumPipes and only
        ' the last pipe is summed.
        If SolverLegObj(Leg).PipeIndexSigned(1) = FirstPipe Then
            DirectionFlag = 0
        Else
            DirectionFlag = 1
            Do Until SolverLegObj(Leg).PipeIndexSigned(DirectionFlag) = FirstPipe Or DirectionFlag = SolverLegObj(Leg).NumPipes
                DirectionFlag = DirectionFlag + 1
            Loop
            DirectionFlag = DirectionFlag - 1
        End If
        ' Each pipe is added before the stop test, so the sum includes the pipe equal to LastPipe
        ' as well as FirstPipe.
        Do
            DirectionFlag = DirectionFlag + 1
            pipeIndex = SolverLegObj(Leg).PipeIndex(DirectionFlag)
            TotHydro = TotHydro + DP_PipeHydro(pipeIndex)
        Loop Until SolverLegObj(Leg).PipeIndexSigned(DirectionFlag) = LastPipe Or DirectionFlag = SolverLegObj(Leg).NumPipes 'Stop when either LastPipe is reached or the end of Leg is reached

        'Now check to see if the end of leg reached is a tank jct. If so, then include the Tanks hydrostatic head offset.

        JctIndex = GlobalDeclarations.PipeObj(pipeIndex).DownstreamJctIndex
        ' The tank offset is added only when the last pipe summed ends at a tank (JctType 2) whose
        ' system curve is not fixed-flow.
        If GlobalDeclarations.JctObj(JctIndex).JctType = 2 And Not GlobalDeclarations.JctObj(JctIndex).SystemCurveIsFixedFlow Then
            With GlobalDeclarations.JctObj(JctIndex)
                i = .PipeConnectedAt(GlobalDeclarations.PipeObj(pipeIndex).Number)  ' i is AT_PIPE1 or AT_PIPE2
            End With
            TotHydro = TotHydro + GlobalDeclarations.JctObj(JctIndex).JTank.HydroPressAtPipe(i)
        End If
        PartialLegHydroPress = TotHydro
    End Function
    Public Function DynPressureInPipe_Fathom(ByRef Flow As Double, ByRef PipeIndex As Integer) As Single

        ' Dynamic pressure grows with the square of flow and loses its sign, so doubling the flow
        ' quadruples the result. The solver-reduced area is used.
        DynPressureInPipe_Fathom = 0.00010791998594035595 * (Flow) ^ 2 / ((PipeObj(PipeIndex).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced) ^ 2) * PipeObj(PipeIndex).rho)

    End Function

#Region "Print functions"

    Private Sub PrintBatch()

        Dim TempMsg As String
        Dim Path As String
        Dim ext As String
        Dim dotIndex As Integer
        If ErrorTrap Then On Error Resume Next

        If BatchFlagPrintOutput Then

            SetBasicPrinterProperties(0)
            Print_Form.PrimaryWindow = 3
            ' Must disable automatic error handler here
            PrintReport(Printer_Mod.ExportEnum.none)

        End If

        If BatchFlagSaveOutputFile Then
            ' Cleared so that Err.Number below reflects only a failure in this .dat save. It
            ' matters only while ErrorTrap has errors resumed.
            Err.Clear()
            ext = "dat"
            ' The output folder is the part of ProjectPathName before its last backslash, or empty
            ' when there is none.
            dotIndex = ProjectPathName.LastIndexOf("\")
            If dotIndex <> -1 Then
                Path = ProjectPathName.Substring(0, dotIndex)
            Else
                Path = ""
            End If
            OutputFilePathName = ""

            If Not (String.IsNullOrEmpty(ComponentData.ScenarioMgr.ActiveScenario.ScenarioOutputFileName)) Then
                OutputFilePathName = ComponentData.ScenarioMgr.ActiveScenario.ScenarioOutputFileName & "." & ext
                OutputFilePathName = Path & "\" & OutputFilePathName
                SaveOutputFile(OutputFilePathName, 3)
            End If


            ' A default name is generated when the scenario has no output name or the named save
            ' raised an error. It is written back to the scenario, so later runs reuse it.
            If String.IsNullOrEmpty(ComponentData.ScenarioMgr.ActiveScenario.ScenarioOutputFileName) Or Err.Number > 0 Then
                OutputFilePathName = CreateDefaultOutfileName(ext)
                ComponentData.ScenarioMgr.ActiveScenario.ScenarioOutputFileName = CommonStrings.FileNameWithoutExtension(OutputFilePathName)
                OutputFileName = ComponentData.ScenarioMgr.ActiveScenario.ScenarioOutputFileName
                OutputFilePathName = Path & "\" & OutputFilePathName
                SaveOutputFile(OutputFilePathName, 3)
            End If
        End If


        If BatchFlagSavePDFFile Then

            ext = "pdf"
            dotIndex = ProjectPathName.LastIndexOf("\")
            If dotIndex <> -1 Then
                Path = ProjectPathName.Substring(0, dotIndex)
            Else
                Path = ""
            End If
            OutputPDFFilePathName = ""

            If Not (String.IsNullOrEmpty(ComponentData.ScenarioMgr.ActiveScenario.ScenarioOutputFileName)) Then
                OutputPDFFilePathName = ComponentData.ScenarioMgr.ActiveScenario.ScenarioOutputFileName & "." & ext
                OutputPDFFilePathName = Path & "\" & OutputPDFFilePathName
                SaveOutputPDFFile(OutputPDFFilePathName)
            End If


            ' Err is not cleared before this block, so an error left from the .dat save also
            ' routes the PDF to a generated name.
            If String.IsNullOrEmpty(ComponentData.ScenarioMgr.ActiveScenario.ScenarioOutputFileName) Or Err.Number > 0 Then
                Dim tempOutputFile As String = OutputFilePathName
                OutputFilePathName = "" 'So we don't get the wrong extension below.
                OutputPDFFilePathName = CreateDefaultOutfileName(ext)
                OutputFilePathName = tempOutputFile
                ComponentData.ScenarioMgr.ActiveScenario.ScenarioOutputFileName = CommonStrings.FileNameWithoutExtension(OutputPDFFilePathName)
                OutputFileName = ComponentData.ScenarioMgr.ActiveScenario.ScenarioOutputFileName
                OutputPDFFilePathName = Path & "\" & OutputPDFFilePathName
                SaveOutputPDFFile(OutputPDFFilePathName)
            End If
        End If
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' Each status line is prefixed with "  - " and kept in BatchErrorArrayString before being
        ' added to the batch list.
        If BatchFlagPrintOutput And BatchFlagSaveOutputFile Then
            TempMsg = "Output sent to printer and to file " & OutputFilePathName & ", " & Now.ToShortDateString & " " & Now.ToLongTimeString
            BatchErrorArrayString = "  - " & TempMsg
            AddStringToBatchErrorArray(BatchErrorArrayString)
        ElseIf BatchFlagPrintOutput Then
            TempMsg = "Output sent to printer" & "," & Now.ToShortDateString & " " & Now.ToLongTimeString
            BatchErrorArrayString = "  - " & TempMsg
            AddStringToBatchErrorArray(BatchErrorArrayString)
        ElseIf BatchFlagSaveOutputFile Then
            TempMsg = "Output sent to file " & OutputFilePathName & ", " & Now.ToShortDateString & " " & Now.ToLongTimeString
            BatchErrorArrayString = "  - " & TempMsg
            AddStringToBatchErrorArray(BatchErrorArrayString)
        End If

        If BatchFlagSavePDFFile Then
            TempMsg = "Output sent to file " & OutputPDFFilePathName & ", " & Now.ToShortDateString & " " & Now.ToLongTimeString
            BatchErrorArrayString = "  - " & TempMsg
            AddStringToBatchErrorArray(BatchErrorArrayString)
        End If

    End Sub

    Private Sub PrintExternal()
        Dim s As String
        Dim ext As String = ""

        If ComponentData.OutputData.OutputToPrinter = 1 Then ' output to printer
            SetBasicPrinterProperties(0)
            Print_Form.PrimaryWindow = 3
            PrintReport(Printer_Mod.ExportEnum.none)  ' Must disable automatic error handler here
        End If

        If ComponentData.OutputData.OutputToFile = 1 Then
            ' A default .dat name is generated only when no output path is already set, so an
            ' existing path is overwritten on each run.
            If String.IsNullOrEmpty(OutputFilePathName) Then
                ext = "dat"
                OutputFilePathName = CreateDefaultOutfileName(ext)
            End If
            SaveOutputFile(OutputFilePathName, 3)

        End If

        ' The cursor is reset before each message box so it does not stay busy while the dialog is
        ' shown.
        If ComponentData.OutputData.OutputToPrinter = 1 And ComponentData.OutputData.OutputToFile = 1 Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            s = "Output sent to printer and to file " & OutputFilePathName & "."
            ShowMessage(s, MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing, CType(-1, HelpSource.HelpEnum), MessageBoxDefaultButton.Button1, Nothing)
        ElseIf ComponentData.OutputData.OutputToPrinter = 1 Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            s = "Output sent to printer."
            ShowMessage(s, MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing, CType(-1, HelpSource.HelpEnum), MessageBoxDefaultButton.Button1, Nothing)
        ElseIf ComponentData.OutputData.OutputToFile = 1 Then
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            s = "Output sent to file " & OutputFilePathName & "."
            ShowMessage(s, MessageBoxButtons.OK, MessageBoxIcon.Information, Nothing, CType(-1, HelpSource.HelpEnum), MessageBoxDefaultButton.Button1, Nothing)
        End If

    End Sub
#End Region

    Public Sub DbgPrintLegs(Optional ByRef PrintExhustive As Boolean = False, Optional ByRef FilePrint As Boolean = False)

        Dim LegVar As Integer
        Dim JctVar As Integer
        Dim num_max_pipes As Integer
        Dim ip As Integer
        Dim ms As Integer
        Dim fp As Integer

        ' Every write is guarded by FilePrint. Without it the loops still run but nothing is
        ' written.
        If FilePrint Then fp = FreeFile()
        If FilePrint Then FileOpen(fp, BuildFilePath("legs.txt", 1, 0), OpenMode.Output)

        If PrintExhustive Then
            ' Find maximum number of pipes in legs
            num_max_pipes = 0
            For LegVar = 1 To NumSolverLegObjs
                If SolverLegObj(LegVar).NumPipes > num_max_pipes Then
                    num_max_pipes = SolverLegObj(LegVar).NumPipes
                End If
            Next


            If FilePrint Then PrintLine(fp, "Legs= " & NumSolverLegObjs)
            If FilePrint Then PrintLine(fp, "MaxPipesInLeg= " & num_max_pipes)
            If FilePrint Then PrintLine(fp, " ")
            For LegVar = 1 To NumSolverLegObjs
                If FilePrint Then Print(fp, "Leg=" & LegVar & ": ")

                ' A zero entry ends the leg's pipe list. The sign of PipeIndexSigned is carried
                ' onto the printed pipe number.
                For ms = 1 To num_max_pipes
                    If SolverLegObj(LegVar).PipeIndexSigned(ms) = 0 Then Exit For
                    If FilePrint Then Print(fp, Sign(SolverLegObj(LegVar).PipeIndexSigned(ms)) * PipeObj(SolverLegObj(LegVar).PipeIndex(ms)).Number & ", ")
                Next
                If FilePrint Then PrintLine(fp, " ")

            Next
            If FilePrint Then PrintLine(fp, " ")


            'Print Leg to Jct connectivity
            For LegVar = 1 To NumSolverLegObjs
                If FilePrint Then Print(fp, "Leg=" & LegVar & ", Junctions: ")

                If FilePrint Then PrintLine(fp, JctObj(SolverLegObj(LegVar).FirstJctIndex).Number & JctObj(SolverLegObj(LegVar).LastJctIndex).Number)

            Next
            If FilePrint Then PrintLine(fp, " ")

            'Print Jct to leg connectivity
            Dim JctObjJ As JunctionCommon
            For JctVar = 1 To MaxJctIndex
                JctObjJ = JctObj(JctVar)
                With JctObjJ
                    If .NumLegsAtJct > 0 Then
                        If FilePrint Then Print(fp, "Jct=" & JctObjJ.Number & ", Legs ")
                        For LegVar = 1 To .NumLegsAtJct
                            If FilePrint Then Print(fp, .LegsAtJctSigned(LegVar) & ", ")
                        Next
                        If FilePrint Then PrintLine(fp, " ")
                    End If
                End With
            Next
        End If

        If FilePrint Then PrintLine(fp, "  Leg         Type          Flow         UpJct       DownJct")
        For LegVar = 1 To NumSolverLegObjs
            With SolverLegObj(LegVar)
                If FilePrint Then PrintLine(fp, LegVar, .LegType, .FlowLeg, .FirstJctIndex, .LastJctIndex)
            End With
        Next
        If FilePrint Then FileClose(fp)

    End Sub


End Module
