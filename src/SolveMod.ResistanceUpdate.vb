Option Strict Off
Option Explicit On

Imports DevExpress.Charts.Native
Imports DevExpress.CodeParser
Imports DevExpress.Office.History
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraPrinting
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports System.ServiceModel
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.Compatibility

Partial Module SolveMod

    Private Sub SteadyTransientConsistent()
        'this checks that if there are transient variables which exist for a steady state problem,
        'they must have specific values that are consistent with the steady state input
        'It is not clear that these values could be different, so for now force it to be the same
        Dim J As Integer
        Dim FORMGeneralInfo As New General_Info_Form
        Dim TransientInconsistencyCount As Integer = 0
        Dim S As String
        For J = 1 To MaxJctIndex
            With JctObj(J)
                If .TransientDataExists Or .JctType = jcttypeEnum.jctTank Then
                    ' Junctions whose system curve is fixed flow are never counted, even when
                    ' the check fails; S receives the message text.
                    If Not .SpecificJunctionType.SteadyTransientConsistent(JctObj(J), S, True) And Not .SystemCurveIsFixedFlow Then
                        TransientInconsistencyCount += 1
                        ' The caption and header are set only once, on the first
                        ' inconsistency.
                        If TransientInconsistencyCount = 1 Then
                            FORMGeneralInfo.Text = "Inconsistent Input"
                            FORMGeneralInfo.LBL_Header.Text = "Inconsistencies exist between steady-state and initial transient input:"
                        End If
                        ' A blank line separates entries, and none goes before the first.
                        If TransientInconsistencyCount > 1 Then
                            FORMGeneralInfo.LST_Info.AFTListAdd(" ", -1)
                        End If
                        CommonControls.AddStringArrayToListBox(FORMGeneralInfo.LST_Info, "Junction " & JctObj(J).NumberAndName(False, 1, True) & " - " & S, False)
                    End If
                End If
            End With
        Next J
        'display output
        If TransientInconsistencyCount > 0 Then
            ' Batch mode writes the form to the batch log and flags the batch error instead of
            ' showing a modal dialog.
            If BatchMode = False Then
                FORMGeneralInfo.ShowData(0, 0, True)
                FORMGeneralInfo.ShowDialog()
            Else
                FORMGeneralInfo.PrintFormToBatchLog(True)
                BatchFileError = True
            End If
            ' SolverError is set only when an inconsistency was found and is never cleared
            ' here.
            SolverError = SolverErrorEnum.INCONSISTENT_TRANSIENT_ERROR
        End If
    End Sub
    Private Sub RUpdate(Optional ByRef UseArchivedPipeResistance As Boolean = False, Optional ByRef ResistanceChange As Double = 0)
        'this subroutine recalculates the R's for the system legs
        Dim PipeNum As Integer
        Dim UpJct, DownJct, PipeCount As Integer
        Dim UpJctR, DownJctR, Flow2 As Double
        Dim OverallRatio As Double
        Dim DPValve, RatioLeg As Double
        Dim SmallOverallRatio As Double = 0.000001


        'initialize pressure drop across relief valve
        ResistanceChange = 0

        'calculate ratio of largest to smallest input diameter
        'limit to only one order of magnitude for very small lines
        If AllJctTypeObj.IconIndex > 0 Then
            OverallRatio = Abs(AllJctTypeObj.CheckAndSetIconColors(-2))
            If GeneralDebugFlag = gendebugEnum.gendebugMatLib Then
                WriteDebugLineToFile("Ratio = " & CStr(OverallRatio))
            End If
            OverallRatio = Abs(OverallRatio)
            If NearRealNumbers(OverallRatio, 1, 0.99999#) Then
                'this is set to one when the ratio is almost exactly 1
                'the unity diameter ratio is used in RJCT
                OverallRatio = 1
                AllJctTypeObj.WSLabelDefaultLocation = True
            Else
                ' With five or fewer pipes, scaling is skipped and the ratio forced to 1.
                If MaxPipeIndex <= 5 Then
                    OverallRatio = 1
                    AllJctTypeObj.WSLabelDefaultLocation = True
                Else
                    AllJctTypeObj.WSLabelDefaultLocation = False
                    If OverallRatio = 0 Then
                        OverallRatio = 53.67
                    ElseIf OverallRatio > 100 Then     'small line - limit to 100:1
                        ' Scales down by tens until below 100, so 2500 gives 250 then 25;
                        ' values from 10 to 100 inclusive are left as they are.
                        Do
                            OverallRatio = OverallRatio / 10
                        Loop Until OverallRatio < 100
                    ElseIf OverallRatio < 10 Then      'large line - limit to 1:10
                        ' Scales up by tens until strictly above 10, so an exact power of ten
                        ' overshoots: 0.5 gives 5 then 50, but 1 gives 10 then 100.
                        Do
                            ' A zero ratio must be caught before this loop, since multiplying
                            ' zero by ten never exceeds 10 and the loop would not end.
                            OverallRatio = OverallRatio * 10
                        Loop Until OverallRatio > 10
                    End If
                End If
            End If
        Else
            OverallRatio = 1
            AllJctTypeObj.WSLabelDefaultLocation = True
        End If

        'for each leg in system, recalulate R based on current diameters
        For LegIndex As Integer = 1 To NumSolverLegObjs
            With SolverLegObj(LegIndex)
                'calculate correct ratio for this leg
                If OverallRatio > 2 Then
                    If .LegType = SolverLegObject.legtypeEnum.legtypeVariable Then
                        RatioLeg = OverallRatio
                    Else
                        RatioLeg = OverallRatio
                    End If

                    'inverse diameter leg
                    RatioLeg = Abs((RatioLeg * LegIndex) - JctObj(.JctIndexAtEndPoint(1)).AllLegDiameterRatioMax - JctObj(.JctIndexAtEndPoint(2)).AllLegDiameterRatioMax)
                    If RatioLeg <= 0 Then
                        RatioLeg = 53.67
                    ElseIf RatioLeg > 100 Then     'small line - limit to 100:1
                        Do
                            RatioLeg = RatioLeg / 10
                        Loop Until RatioLeg < 100
                    ElseIf RatioLeg < 10 Then      'large line - limit to 1:10
                        Do
                            RatioLeg = RatioLeg * 10
                        Loop Until RatioLeg > 10
                    End If
                Else
                    RatioLeg = 1
                End If
                ' Both sums restart for every leg before the pipes are accumulated.
                .RLeg = 0
                .AddedTYPressureInLeg = 0
                For PipeCount = 1 To .NumPipes
                    'Calculate R for each pipe in the leg
                    PipeNum = .PipeIndex(PipeCount)
                    GetPipeUpDownJcts(PipeNum, UpJct, DownJct)
                    ' Flow takes the sign of the pipe's signed index, so a pipe drawn against
                    ' the leg direction sees negative flow in RJct and f_factor.
                    Flow2 = System.Math.Sign(.PipeIndexSigned(PipeCount)) * .FlowLeg
                    ' A burst relief at the upstream end contributes no resistance.
                    If ReliefValveType(UpJct) = JunctionCommon.ReliefValveEnum.reliefValveBurst Then
                        UpJctR = 0
                    ElseIf ReliefValveType(UpJct) > JunctionCommon.ReliefValveEnum.reliefValveNONE Then
                        ' Only the upstream relief valve's pressure drop is stored back on its
                        ' junction.
                        DPValve = GetReliefValveDP(UpJct, PipeCount)
                        UpJctR = RJct(UpJct, PipeNum, Flow2, DPValve)
                        JctObj(UpJct).JReliefValve.DPValve = DPValve
                    Else
                        UpJctR = RJct(UpJct, PipeNum, Flow2, 0)

                    End If
                    ' A negative junction resistance is moved out of RLeg into the leg's added
                    ' pressure as sign(Q)*|R|*Q^2, keeping RLeg non-negative; R = -2 with Q =
                    ' -3 adds -18.
                    If UpJctR < 0 Then
                        .AddedTYPressureInLeg = .AddedTYPressureInLeg + Math.Sign(Flow2) * Math.Abs(UpJctR) * Math.Pow(Flow2, 2)
                        UpJctR = 0
                    End If
                    If JctIsInternalReliefValveCvVariableOpen(DownJct) Then
                        DownJctR = 0
                    ElseIf ReliefValveType(DownJct) = JunctionCommon.ReliefValveEnum.reliefValveBurst And JctObj(DownJct).NumOpenLegsAtJct > 1 Then 'burst relief creates no R for sys legs if other open legs exist
                        DownJctR = 0
                    ElseIf ReliefValveType(DownJct) > JunctionCommon.ReliefValveEnum.reliefValveNONE Then
                        DPValve = GetReliefValveDP(DownJct, PipeCount)
                        DownJctR = RJct(DownJct, PipeNum, Flow2, DPValve)
                    Else
                        DownJctR = RJct(DownJct, PipeNum, Flow2, 0)
                    End If
                    If DownJctR < 0 Then
                        .AddedTYPressureInLeg = .AddedTYPressureInLeg + Math.Sign(Flow2) * Math.Abs(DownJctR) * Math.Pow(Flow2, 2)
                        DownJctR = 0
                    End If
                    ' The archived path sums the stored pipe resistance plus junction terms
                    ' and does not apply RatioLeg.
                    If UseArchivedPipeResistance = False Then
                        .RLeg = .RLeg + UpJctR + DownJctR + (f_factor(PipeNum, Flow2) * (PipeObj(PipeNum).LengthTotalFeet + PipeObj(PipeNum).PipeTotalEquivLengthFeet) / PipeObj(PipeNum).IDFeet(diaChangeEnum.diaSolverReduced) + GetPipeKFactor(PipeNum)) * 0.5 * 0.0069444438888889 / (32.17404 * PipeObj(PipeNum).rho * PipeObj(PipeNum).Area(diaChangeEnum.diaSolverReduced) ^ 2) * RatioLeg
                    Else
                        .RLeg = .RLeg + UpJctR + DownJctR + PipeObj(PipeNum).OutputRPipe
                    End If
                Next PipeCount
                ' On cancel, the legs after this one keep the RLeg from the previous call.
                If CancelSolver <> SolverErrorEnum.NO_ERRORS Then Exit Sub
                If UseArchivedPipeResistance = False Then UpdateFormIterateTime()
            End With
        Next LegIndex
    End Sub
    ''' <summary>
    ''' Copies each selected junction's stagnation pressure into its old value; index 0 of
    ''' JctNum is unused.
    ''' </summary>
    Private Sub SaveCurrentPressures(Optional ByRef CheckType As Integer = 0)
        'this is executed at the end of each iteration loop.
        'when the program is in steady-state the current rec'd from steady solver are stored
        Dim JctStart, JctStop, I As Integer
        Dim JctNum() As Integer
        ' CheckType 0 copies every junction; any other value copies only the junctions mapped
        ' from equations 1 to NEQNS.
        If CheckType = 0 Then
            JctStart = 1
            JctStop = MaxJctIndex
            ReDim JctNum(JctStop)
            For I = JctStart To JctStop
                JctNum(I) = I
            Next I
        Else
            JctStart = 1
            JctStop = NEQNS
            ReDim JctNum(JctStop)
            For I = JctStart To JctStop
                JctNum(I) = JctNumOfEqn(I)
            Next I
        End If
        For I = JctStart To JctStop
            With JctObj(JctNum(I))
                .OldOutputPressureStag = .OutputPressureStag
            End With
        Next I
    End Sub
    Friend Sub UpdateFormIterateTime()
        Dim ElapsedTime As Single
        If FORMSolutionProgress Is Nothing Then Exit Sub
        With FORMSolutionProgress
            ElapsedTime = GetElapsedRunTimeSeconds(SolverTimeElapsed)
            ' Updates at most once every 5 seconds; a LastDisplayTime of zero forces the first
            ' update. With the last update at 12 s, an elapsed time of 17.5 s updates and 16 s
            ' does not.
            If ElapsedTime - 5 > LastDisplayTime Or LastDisplayTime = 0 Then
                LastDisplayTime = ElapsedTime
                .TXT_Time.Text = TimeDisplay(ElapsedTime, False, False, 1, -1)
                ' DoEvents lets the progress form repaint during the solve and also processes
                ' any other pending window messages.
                Application.DoEvents()
            End If
        End With
    End Sub
    Friend Sub SaveResultsAsInitialGuess(Optional ByRef SolveSystemCurve As Boolean = False)
        Dim FlowUnits As String
        Dim PressUnits As String


        Dim PipeNum, JctNum As Integer
        Dim FlowConvFactor As Single
        Dim SaveStatus As Boolean
        ' With automated sizing, results are saved here only for a system-curve solve or when
        ' the optimize level is at least 4.
        If IsAutomatedSizingUsedAny() Then
            If SolveSystemCurve = False Then
                If OptimizationData.OptimizeLevel < 4 Then Exit Sub
            End If
        End If
        'save pipe flows
        'set up initial inflow and outflow
        If ParameterData.FlowType = GlobalDeclarations.FlowTypeEnum.Volume Then
            FlowConvFactor = Convert_From_CFS(ParameterData.PreferredUnits(rowVolume))
        Else
            FlowConvFactor = Convert_from_lbm_s(ParameterData.PreferredUnits(rowLbmPerSec))
        End If
        FlowUnits = GetPreferredFlowUnits(ParameterData.FlowType)
        For PipeNum = 1 To MaxPipeIndex
            With PipeObj(PipeNum)
                .InitialFlowType = ParameterData.FlowType
                .InitialFlowUnits = FlowUnits.Trim
                If ParameterData.FlowType = GlobalDeclarations.FlowTypeEnum.Volume Then
                    ' Volumetric initial flow is obtained by dividing by pipe density, so rho
                    ' must be nonzero.
                    .InitialFlow = ((.OutputFlowPipe * FlowConvFactor) / .rho)
                Else
                    .InitialFlow = .OutputFlowPipe * FlowConvFactor
                End If
            End With
        Next PipeNum

        'save junction pressures
        If ParameterData.PressureType = GlobalDeclarations.PressureTypeEnum.Feet Then
            ' FlowConvFactor is reused as the head conversion and reassigned only in feet
            ' mode; other pressure types go through ConvertPressure and do not read it.
            FlowConvFactor = Convert_From_Feet(ParameterData.PreferredUnits(rowFeet))
        End If

        PressUnits = GetPreferredPressureUnits(ParameterData.PressureType)
        For JctNum = 1 To MaxJctIndex
            With JctObj(JctNum)
                .InitialPressureType = ParameterData.PressureType
                .InitialPressureUnits = PressUnits
                If .InitialPressureType = GlobalDeclarations.PressureTypeEnum.Feet Then
                    ' Head is the stagnation pressure above ambient at the junction elevation,
                    ' converted to head and then shifted by that elevation.
                    .InitialPressure = FlowConvFactor * ((JctObj(JctNum).OutputPressureStag - GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, .JctElevation(1))) * PToH(JctObj(JctNum).PipeIndex(1), G) + .JctElevation(1))
                Else
                    .InitialPressure = ConvertPressure(JctObj(JctNum).OutputPressureStag, , ParameterData.PreferredUnits(rowPSIA))
                End If
            End With
        Next JctNum

        'set up initial temperature
        PressUnits = Trim(ParameterData.PreferredUnits(rowDegF))
        For JctNum = 1 To MaxJctIndex
            With JctObj(JctNum)
                .InitialTemperatureUnits = PressUnits
                .InitialTemperature = ConvertTemperature(.OutputTemperatureStag, , PressUnits)
                .InitialTemperature = TemperatureLimit(.InitialTemperature)
            End With
        Next JctNum

        'save model
        If SolveSystemCurve = False Then
            ' Any SaveModel value other than 1 marks the model unsaved instead of writing it.
            If OutputData.SaveModel = 1 Then
                SaveProjectDialog(SaveStatus, True)
            Else
                ModelSavedFlag = ModelSaveFlagEnum.modelNotSavedEraseOutputRequired
            End If
        End If
    End Sub
    ''' <summary>
    ''' Selects the legs containing the selected pipes and junctions, plus the legs along their
    ''' flow paths.
    ''' </summary>
    Friend Sub SelectLegItems(ByRef ObjectType As Integer)

        Dim PipeNum As Integer
        Dim JctNum As Integer
        Dim LegNum As Integer
        Dim JctInThisLeg As Integer
        Dim PipeCount As Integer
        Dim JctCount As Integer
        Dim JctInThisPipe As Integer
        Dim JctState() As jctstatusEnum
        Dim JctNumOutput As Integer

        If SelectedObjs.NumSelectedPipes + SelectedObjs.NumSelectedJcts = 0 Then
            'no objects selected
            Exit Sub
        End If
        If MaxJctIndex > 0 Then
            ' At least one element is allocated so the array exists when there are no
            ' junctions.
            ReDim JctState(MaxJctIndex)
        Else
            ReDim JctState(1)
        End If
        If OutputData.IsThereOutput = True Then
            'save the output status of all junctions
            For JctNumOutput = 1 To MaxJctIndex
                JctState(JctNumOutput) = JctObj(JctNumOutput).GetJctState
            Next JctNumOutput
        End If
        SetSolverObjConnectionIndexes(objtypesEnum.objtypeBoth)
        ' Rebuilding legs can change junction output states, so they are saved before and put
        ' back after.
        DetermineLegsNew(True)
        ' This early return happens before the saved junction states are put back and before
        ' the selection is touched.
        If NumSolverLegObjs = 0 Then Exit Sub
        'reset junctions
        If OutputData.IsThereOutput = True Then
            For JctNumOutput = 1 To MaxJctIndex
                JctObj(JctNumOutput).PutJctState(JctState(JctNumOutput))
            Next JctNumOutput
        End If

        'unselect all selected objects
        FORMWorkspace.DiagramWS.Selection.Clear()
        ' Only the Selected flags are cleared here; SelectedObjs still lists the original
        ' picks, which the loops below read before SetSelectedArrays rebuilds the lists.
        For PipeCount = 1 To SelectedObjs.NumSelectedPipes
            PipeObj(SelectedObjs.GetSelectedPipe(PipeCount)).Selected = False
        Next PipeCount
        For JctCount = 1 To SelectedObjs.NumSelectedJcts
            JctObj(SelectedObjs.GetSelectedJct(JctCount)).Selected = False
        Next JctCount
        'find all selected pipes and select their legs
        For PipeCount = 1 To SelectedObjs.NumSelectedPipes
            PipeNum = SelectedObjs.GetSelectedPipe(PipeCount)
            LegNum = PipeObj(PipeNum).PipeInWhichLeg
            ' A leg number of zero means the pipe lies in no leg, and nothing is selected for
            ' it.
            If LegNum > 0 Then
                'this pipe does belong to a leg
                'select the leg and all pipes in the leg
                SetLegSelected(LegNum, ObjectType)
                'select upstream and downstream flow path legs
                JctInThisPipe = SolverLegObj(LegNum).FirstJctIndex
                ' The flow path is traced from both ends of the leg, first from its first
                ' junction and then from its last.
                SetFlowPathLegs(LegNum, JctInThisPipe, ObjectType)
                JctInThisPipe = SolverLegObj(LegNum).LastJctIndex
                SetFlowPathLegs(LegNum, JctInThisPipe, ObjectType)
            End If
        Next PipeCount
        'find all selected junctions and select
        For JctCount = 1 To SelectedObjs.NumSelectedJcts
            JctNum = SelectedObjs.GetSelectedJct(JctCount)
            With JctObj(JctNum)
                'we must use .selcted=true instead of SetSelected because the
                'junction will not change its lines  on all its legs
                If ObjectType <> objtypesEnum.objtypeJunction Then .Selected = True

                If .NumLegsAtJct > 0 Then
                    'this jct does belong to at least one leg
                    'select the legs and all pipes in the leg
                    For LegNum = 1 To .NumLegsAtJct
                        SetLegSelected(.LegsAtJct(LegNum), ObjectType)
                        'now select the flow path backwards and forwards for each leg
                        JctInThisLeg = SolverLegObj(.LegsAtJct(LegNum)).FirstJctIndex
                        If JctInThisLeg = JctNum Then
                            'then ththis will lead to a midstream jct, so use laast jct
                            JctInThisLeg = SolverLegObj(.LegsAtJct(LegNum)).LastJctIndex
                        End If
                        SetFlowPathLegs(.LegsAtJct(LegNum), JctInThisLeg, ObjectType)
                    Next LegNum
                Else
                    JctInThisLeg = .JctInWhichLeg
                    If JctInThisLeg > 0 Then
                        'this jct does not belong to a leg - it is a junction between legs).
                        'select the leg it points to (if any) and all pipes in the leg
                        SetLegSelected(JctInThisLeg, ObjectType)
                        'now select the flow path backwards and forwards for each leg
                        JctInThisPipe = SolverLegObj(JctInThisLeg).FirstJctIndex
                        SetFlowPathLegs(JctInThisLeg, JctInThisPipe, ObjectType)
                        JctInThisPipe = SolverLegObj(JctInThisLeg).LastJctIndex

                        SetFlowPathLegs(JctInThisLeg, JctInThisPipe, ObjectType)
                    End If
                End If
            End With
        Next JctCount
        'reset selected arrays
        SetSelectedArrays()
        SetSelectedArraysForDiagram()
    End Sub
    Private Sub SendFinalMessages()
        Dim ErrorText As String
        ' Checked before the branches below so that a failed protection check replaces
        ' whatever error the solve produced.
        If ProtectCheckTime < GetSpecialOutputFlags(0, True) Then
            'protection not found
            SolverError = SolverErrorEnum.PROTECTION_ERROR
        End If
        If SolverError = SolverErrorEnum.NO_ERRORS Then
            ' Execution time is recorded only for an error-free solve.
            Exec_Time = GetElapsedRunTimeSeconds(SolverTimeElapsed)
            TransferCompleteToForm()
        ElseIf SolverError > 0 Then
            ErrorText = "Error occurred: " & ErrorToString(SolverError)
            AddMessageToIterateForm(ErrorText)
            FORMSolutionProgress.Text = "Error"
        ElseIf SolverError = SolverErrorEnum.CANCEL_SOLVER Then
            ' A cancelled solve leaves the progress form as it is.
            Exit Sub
        ElseIf SolverError = SolverErrorEnum.PROTECTION_ERROR Then
            ErrorText = GetErrorMessage(SolverError)
            FORMSolutionProgress.LST_Message.Items.Add(ErrorText)
            ' Scrolls so the newest message is visible.
            FORMSolutionProgress.LST_Message.TopIndex = FORMSolutionProgress.LST_Message.Items.Count - 1
            FORMSolutionProgress.Text = "Protection Not Found"
            FORMSolutionProgress.BTN_ViewOutput.Enabled = False
            FORMSolutionProgress.BTN_Pause.Enabled = False
            ErrorText = "Copy protection not found."
            ShowMessage(ErrorText, MessageBoxButtons.OK, MessageBoxIcon.Error, Nothing, CType(-1, HelpSource.HelpEnum), MessageBoxDefaultButton.Button1, Nothing)
        ElseIf SolverError < 0 Then
            ErrorText = GetErrorMessage(SolverError)
            AddMessageToIterateForm(ErrorText)
            FORMSolutionProgress.Text = "Convergence Failed"
            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                'disable view output - must close transient to XTS to view
                FORMSolutionProgress.BTN_ViewOutput.Enabled = False
            Else
                FORMSolutionProgress.BTN_ViewOutput.Enabled = True
            End If
            FORMSolutionProgress.BTN_Pause.Enabled = False
        End If
    End Sub

End Module
