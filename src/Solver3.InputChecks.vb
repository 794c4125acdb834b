' Validates solver input before a run and supplies small helpers used around the solver. The
' checks read shared model state (SystemData, PipeObj, JctObj, WkspGroups and the pump list) and
' report problems in one of three ways: lines in a General_Info_Form list shown as a modal dialog,
' ShowMessage warnings, or a queued MessageManager message. The Boolean checks return False when
' problems were reported. The other routines format connected-pipe text, find the fluid with
' FluidType 2 or 3, append progress messages, clear closed-by flags, choose optimization group
' text, and derive a limiting slurry velocity per pipe from stored slurry outputs. Several
' routines branch on SystemData.VariableProperties, so their results depend on that mode being set
' before they are called.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Module Solver3

    ''' <summary>
    ''' Checks that fluids carry the specific heat and thermal conductivity data that heat transfer
    ''' modeling needs; the checks run only when VariableProperties is above 1. Errors are collected
    ''' as lines in the info form's list. If any exist outside batch mode, the dialog is shown and
    ''' the function returns False; otherwise it returns True, so in batch mode errors do not change
    ''' the result. The form is created up front and disposed on every path.
    ''' </summary>
    Friend Function CheckHeatTransferData() As Boolean
        Dim GenInfoForm As New General_Info_Form
        Dim PipeGin As Integer
        Dim NumErrors As Integer
        Dim HaveSHsolids As Boolean
        Dim HaveKsolids As Boolean
        Dim GrpGin As Integer
        Dim NewMessage As String
        Dim AllHaveSH As Boolean
        Dim AllHaveK As Boolean
        Dim HaveHT As Boolean
        Dim PipeLoop As Integer
        Dim FluidGin As Integer
        Dim userCanceled As Boolean

        ' userCanceled starts True and is cleared only when the error dialog is about to be shown,
        ' so True here means the caller may proceed.
        userCanceled = True
        NumErrors = 0
        If SystemData.VariableProperties > 1 Then
            Select Case SystemData.VariableProperties
                Case 2
                    ' Mode 2 checks only project fluid 1; FluidType 0 is rejected outright as an
                    ' unspecified fluid.
                    If SystemData.ProjectFluid(1).FluidType = 0 Then
                        NumErrors += 1
                        NewMessage = "Cannot use unspecified fluid with Heat Transfer model."
                        AddStringArrayToListBox(GenInfoForm.LST_Info, NewMessage, False)
                    ElseIf SystemData.ProjectFluid(1).FluidType = 1 Then
                        ' For FluidType 1, UnitsExist on a property's units is the test for
                        ' whether that data is present. Having both kinds passes. Missing specific
                        ' heat is always an error. Missing only conductivity is an error just when
                        ' some pipe uses a convective, heat flux, heat trace or buried heat
                        ' transfer model.
                        HaveSHsolids = False
                        HaveKsolids = False
                        If UnitsExist(SystemData.ProjectFluid(1).SpecificHeatUnits) Then HaveSHsolids = True
                        If UnitsExist(SystemData.ProjectFluid(1).ThermalConductivityUnits) Then HaveKsolids = True
                        If HaveSHsolids And HaveKsolids Then
                        ElseIf Not HaveSHsolids Then
                            NumErrors += 1
                            NewMessage = "Fluid '" & SystemData.ProjectFluid(1).FluidName & "' does not have specific heat data. Cannot model Heat Transfer."
                            AddStringArrayToListBox(GenInfoForm.LST_Info, NewMessage, False)
                        Else
                            ' One offending pipe is enough here: a single message is added, the
                            ' count rises once and the loop exits, so later pipes are not listed
                            ' in this mode.
                            For PipeGin = 1 To MaxPipeIndex
                                If PipeObj(PipeGin).HeatTransferModel = HT.Convection _
                                    Or PipeObj(PipeGin).HeatTransferModel = HT.Convection_HeatFlux _
                                    Or PipeObj(PipeGin).HeatTransferModel = HT.Convection_HeatTrace Or PipeObj(PipeGin).HeatTransferModel = HT.BuriedPipe Then
                                    If NumErrors = 0 Then
                                        NewMessage = "Fluid '" & SystemData.ProjectFluid(1).FluidName & "' does not have thermal conductivity data. Cannot model convective heat transfer"
                                        NewMessage = NewMessage & " on pipes."
                                        AddStringArrayToListBox(GenInfoForm.LST_Info, NewMessage, False)
                                    End If
                                    NumErrors += 1
                                    Exit For
                                End If
                            Next PipeGin
                        End If
                    Else
                    End If
                ' Mode 3 works per fluid group. It first records whether any pipe uses a
                ' convective or buried model at all, then checks each applied group whose
                ' FluidType is 1.
                Case 3
                    HaveHT = False
                    For PipeGin = 1 To MaxPipeIndex
                        If PipeObj(PipeGin).HeatTransferModel = HT.Convection _
                            Or PipeObj(PipeGin).HeatTransferModel = HT.Convection_HeatFlux _
                            Or PipeObj(PipeGin).HeatTransferModel = HT.Convection_HeatTrace Or PipeObj(PipeGin).HeatTransferModel = HT.BuriedPipe Then
                            HaveHT = True
                            Exit For
                        End If
                    Next PipeGin
                    ' AllHaveSH and AllHaveK start True and are cleared by any applied FluidType 1
                    ' group lacking that data, so with no such groups both stay True and nothing
                    ' is reported.
                    AllHaveSH = True
                    AllHaveK = True
                    For GrpGin = 1 To WkspGroups.NumGroups
                        With WkspGroups(GrpGin)
                            If .FluidType = 1 And .Apply Then
                                ' FindProjectFluidIndex returns 0 when the group's fluid is not
                                ' among the project fluids; that case skips the unit checks, is
                                ' reported below and stops the group loop.
                                FluidGin = FindProjectFluidIndex(SystemData, .Fluidname, .FluidType, 0, Nothing)
                                HaveSHsolids = False
                                HaveKsolids = False
                                If FluidGin > 0 Then
                                    If UnitsExist(SystemData.ProjectFluid(FluidGin).SpecificHeatUnits) Then HaveSHsolids = True
                                    If UnitsExist(SystemData.ProjectFluid(FluidGin).ThermalConductivityUnits) Then HaveKsolids = True
                                End If
                                If Not HaveSHsolids Then AllHaveSH = False
                                If Not HaveKsolids Then AllHaveK = False
                                If FluidGin = 0 Then
                                    NumErrors += 1
                                    NewMessage = "Fluid '" & .Fluidname & "' could not be found. Please remove it from the fluid group."
                                    AddStringArrayToListBox(GenInfoForm.LST_Info, NewMessage, False)
                                    ' A blank line separates this message from anything added
                                    ' later in the list.
                                    GenInfoForm.LST_Info.AFTListAdd(" ")
                                    Exit For
                                End If
                                ' The first group missing specific heat ends the loop with one
                                ' message, so this pass lists at most one group error.
                                If Not HaveSHsolids Then
                                    NumErrors += 1
                                    NewMessage = "Fluid '" & SystemData.ProjectFluid(FluidGin).FluidName & "' does not have specific heat data. Cannot model Heat Transfer."
                                    AddStringArrayToListBox(GenInfoForm.LST_Info, NewMessage, False)
                                    GenInfoForm.LST_Info.AFTListAdd(" ")
                                    Exit For
                                End If
                            End If
                        End With
                    Next GrpGin
                    ' The conductivity pass runs only when the first pass found no errors; the
                    ' same lookup then succeeded for every applied FluidType 1 group, so FluidGin
                    ' below is not 0. When all data is present, or only conductivity is missing
                    ' and no pipe is convective, nothing more is needed.
                    If NumErrors = 0 Then
                        If AllHaveSH And AllHaveK Then
                        ElseIf AllHaveSH And Not HaveHT Then
                        Else
                            For GrpGin = 1 To WkspGroups.NumGroups
                                With WkspGroups(GrpGin)
                                    If .FluidType = 1 And .Apply Then
                                        FluidGin = FindProjectFluidIndex(SystemData, .Fluidname, .FluidType, 0, Nothing)
                                        HaveKsolids = False
                                        If UnitsExist(SystemData.ProjectFluid(FluidGin).ThermalConductivityUnits) Then HaveKsolids = True
                                        If Not HaveKsolids Then
                                            ' Only pipes belonging to a group whose fluid lacks
                                            ' conductivity are tested, each found through
                                            ' PipeIndexFromTag on its tag. The header lines are
                                            ' written only while the count is still 0, so they
                                            ' appear once even across several groups, and every
                                            ' convective pipe then gets its own line.
                                            For PipeLoop = 1 To .NumPipes()
                                                PipeGin = PipeIndexFromTag(.PipeTag(PipeLoop))
                                                If PipeObj(PipeGin).HeatTransferModel = HT.Convection _
                                                    Or PipeObj(PipeGin).HeatTransferModel = HT.Convection_HeatFlux _
                                                    Or PipeObj(PipeGin).HeatTransferModel = HT.Convection_HeatTrace Or PipeObj(PipeGin).HeatTransferModel = HT.BuriedPipe Then
                                                    If NumErrors = 0 Then
                                                        NewMessage = "Fluid '" & SystemData.ProjectFluid(FluidGin).FluidName & "' does not have thermal conductivity data. Cannot model convective heat transfer."
                                                        AddStringArrayToListBox(GenInfoForm.LST_Info, NewMessage, False)
                                                        NewMessage = "The following pipes have convective heat transfer:"
                                                        AddStringArrayToListBox(GenInfoForm.LST_Info, NewMessage, False)
                                                    End If
                                                    NumErrors += 1
                                                    NewMessage = vbTab & "Pipe " & PipeObj(PipeGin).NumberAndName(False, 1, True)
                                                    AddStringArrayToListBox(GenInfoForm.LST_Info, NewMessage, False)
                                                End If
                                            Next PipeLoop
                                        End If
                                    End If
                                End With
                            Next GrpGin
                        End If
                    End If
            End Select
            ' ShowData fills the form before the modal ShowDialog; the return value does not
            ' depend on how the dialog is closed.
            If NumErrors > 0 And BatchMode = False Then
                userCanceled = False
                GenInfoForm.ShowData(0, 0, True)
                GenInfoForm.ShowDialog()
            End If
        End If
        GenInfoForm.Dispose()
        If userCanceled = True Then Return True Else Return False

    End Function
    ''' <summary>
    ''' Builds the comma-separated list of pipe numbers connected to junction JctIndex, negating a
    ''' number when its PipeIndexSigned is negative. LengthColumnText is ByRef and is only raised
    ''' here, to the width of the widest single entry, so calling this for each junction yields a
    ''' column width. Example: pipe 3 (positive) and pipe 12 (negative) give "3, -12" and raise
    ''' LengthColumnText to at least 3.
    ''' </summary>
    Friend Function ConnectPipeText(ByRef JctIndex As Integer, ByRef LengthColumnText As Integer) As String
        Dim PipeConnectText As String
        Dim Width As Integer
        Dim JInHere As String
        Dim PipeJ1 As Integer
        JInHere = ""

        With JctObj(JctIndex)
            For PipeJ1 = 1 To .NumberOfPipes
                If .PipeIndexSigned(PipeJ1) > 0 Then
                    PipeConnectText = ToSTR(PipeObj(.PipeIndex(PipeJ1)).Number)
                ElseIf .PipeIndexSigned(PipeJ1) < 0 Then
                    PipeConnectText = ToSTR(-PipeObj(.PipeIndex(PipeJ1)).Number)
                End If

                ' Width is measured per entry, not on the joined text, so separators do not count
                ' toward the column width.
                Width = PipeConnectText.Length
                If Width > LengthColumnText Then
                    LengthColumnText = Width
                End If
                If PipeJ1 > 1 Then
                    JInHere &= ", "
                End If
                JInHere &= PipeConnectText

            Next PipeJ1
        End With
        ' Trim removes only outer whitespace; the inner ", " separators stay.
        Return JInHere.Trim
    End Function

    ''' <summary>
    ''' Returns the index of the first project fluid whose FluidType is 2 or 3, or 0 when there is
    ''' none. With VariableProperties at 2 or below, only fluid 1 is examined. Above that, every
    ''' project fluid is scanned in order and the lowest matching index wins.
    ''' </summary>
    Friend Function ChempakFluidIndex() As Integer
        Dim FluidIndex As Integer = 0
        If SystemData.VariableProperties <= 2 Then
            If SystemData.ProjectFluid(1).FluidType = 2 _
                Or SystemData.ProjectFluid(1).FluidType = 3 Then
                FluidIndex = 1
            End If
        Else
            For FluidGin As Integer = 1 To SystemData.NumberOfProjectFluids
                If SystemData.ProjectFluid(FluidGin).FluidType = 2 _
                    Or SystemData.ProjectFluid(FluidGin).FluidType = 3 Then
                    FluidIndex = FluidGin
                    Exit For
                End If
            Next FluidGin
        End If

        Return FluidIndex
    End Function
    ''' <summary>
    ''' Appends a line to the solution progress list and sets TopIndex so the newest line is
    ''' visible. Application.DoEvents then lets the form repaint while the caller keeps computing;
    ''' it also runs any other queued UI events in the middle of the call. Any exception is
    ''' swallowed, so a failure here does not stop the caller.
    ''' </summary>
    Friend Sub AddMessageToIterateForm(ByRef NewMessage As String)
        Dim LBM As ListBox

        Try
            LBM = FORMSolutionProgress.LST_Message
            LBM.Items.Add(NewMessage)
            LBM.TopIndex = LBM.Items.Count - 1
            LBM = Nothing
            Application.DoEvents()

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Calls UpdateViscConst with HPump False and fixed remaining arguments; what gets updated is
    ''' decided inside that routine.
    ''' </summary>
    Friend Sub ChkPumpViscosityCorrections()

        Dim HPump As Boolean = False

        UpdateViscConst(HPump, 0, -1.0, False, -1.0F, True)
    End Sub
    ''' <summary>
    ''' Queues a SysLifeXTSDiff message when the cost system life and the transient run duration
    ''' differ. Nothing is checked when CostLevel is 0, or unless XTS is enabled and the analysis
    ''' type is XTS transient. In EXE_Mode, On Error Resume Next makes a failing statement be
    ''' skipped instead of raising.
    ''' </summary>
    Friend Sub CheckTimingParameters()
        Dim Convert1, Convert2 As Double

        If EXE_Mode = True Then On Error Resume Next
        If CostSettings.CostLevel = 0 Then Exit Sub

        If XTSEnabled And FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
            ' Both spans are converted to hours before comparing. Example: 3600 steps of 2, in
            ' units whose hour factor is 1/3600, give 7200 × 1/3600 = 2 hours. That value is
            ' compared with SystemLife times its own factor, using NearRealNumbers with 0.99999 as
            ' its closeness argument.
            Convert1 = CostSettings.SystemLife * Convert_To_hrs(CostSettings.SystemLifeUnits)
            Convert2 = (TransientControl.TotalTimeSteps * TransientControl.TimeStep) * Convert_To_hrs(TransientControl.TimeStepUnits)
            If NearRealNumbers(Convert1, Convert2, 0.99999) = False Then
                Dim messageSkipList As New List(Of String)
                MessageManager.addMessage(MessageMgr.messageTypeEnum.SysLifeXTSDiff, messageSkipList, -1, False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Warns when the slurry viscosity model (ViscosityData.adh = 5) or a pump slurry option lacks
    ''' the solids data it needs. It returns False if any warning was shown and True otherwise.
    ''' Checks run in stages: the single project fluid when VariableProperties is 0, each pipe
    ''' otherwise, and then pumps when IsSettlingSlurryMode is true. Each stage can show its own
    ''' message box, so one call may produce several warnings.
    ''' </summary>
    Friend Function ChkFluidSolids() As Boolean
        Dim PipeGin As Integer
        Dim JctGin As Integer
        Dim ErrCode As Integer
        Dim Msg As String
        Dim PumpMsg As String
        Dim ID1 As Integer
        Dim PumpPipeIndex As Integer
        Dim FluidGin As Integer

        If EXE_Mode = True Then On Error Resume Next

        ' Assigning the function name sets the return value; later steps only ever assign False,
        ' so once a warning has appeared the result stays False.
        ChkFluidSolids = True

        'First, check the for the Link fluid
        If SystemData.VariableProperties = 0 Then
            ' Each slurry method demands more data than the last. Minimal needs solids, a positive
            ' mass fraction, a FluidSolid and a positive Mu_s. Simplified swaps Mu_s for a
            ' positive d50. Detailed also needs d85 and a nonzero VoVs. Because of the ElseIf
            ' order, the first missing item sets ErrCode.
            If SystemData.ViscosityData.adh = 5 Then
                ErrCode = 0
                Select Case SystemData.SlurryCalcMethod
                    Case slurrycalcEnum.slurrycalcMinimal
                        With SystemData.ProjectFluid(1)
                            If .NumSolidsAdded = 0 Then
                                ErrCode = 1
                            ElseIf .SolidMassFraction <= 0 Then
                                ErrCode = 2
                            ElseIf .FluidSolid Is Nothing Then
                                ErrCode = 3
                            ElseIf .Mu_s <= 0 Then
                                ErrCode = 8 'Sliding Friction Coefficient is 0 so solution is not valid
                            End If
                        End With
                    Case slurrycalcEnum.slurrycalcSimplified
                        With SystemData.ProjectFluid(1)
                            If .NumSolidsAdded = 0 Then
                                ErrCode = 1
                            ElseIf .SolidMassFraction <= 0 Then
                                ErrCode = 2
                            ElseIf .FluidSolid Is Nothing Then
                                ErrCode = 3
                            ElseIf .FluidSolid.d50 <= 0 Then
                                ErrCode = 4
                            End If
                        End With
                    Case slurrycalcEnum.slurrycalcDetailed
                        With SystemData.ProjectFluid(1)
                            If .NumSolidsAdded = 0 Then
                                ErrCode = 1
                            ElseIf .SolidMassFraction <= 0 Then
                                ErrCode = 2
                            ElseIf .FluidSolid Is Nothing Then
                                ErrCode = 3
                            ElseIf .FluidSolid.d50 <= 0 Then
                                ErrCode = 4
                            ' In this single-fluid branch, d85 is required only when MExponent is
                            ' below -0.5; with MExponent at -0.5 or above, a zero d85 passes.
                            ElseIf .FluidSolid.d85 <= 0 And .FluidSolid.MExponent < -0.5 Then
                                ErrCode = 5
                            ElseIf .FluidSolid.VoVs = 0 Then
                                ErrCode = 6
                            End If
                        End With
                End Select
                If ErrCode > 0 Then
                    Msg = "The model is using the Wilson, Addie, Clift slurry method but there is inadequate information for the solids."
                    ' Codes 1 and 2 share one explanation; code 3, a missing FluidSolid, has no
                    ' text of its own and uses Case Else.
                    Select Case ErrCode
                        Case 1, 2
                            Msg &= vbCrLf & vbCrLf & "No solids were added to the fluid or the mass fraction is zero."
                        Case 4
                            Msg &= vbCrLf & vbCrLf & "The value for d50 is zero."
                        Case 5
                            Msg &= vbCrLf & vbCrLf & "The value for d85 is zero."
                        Case 6
                            Msg &= vbCrLf & vbCrLf & "The value for the Shape Factor or Vo/Vs is zero."
                        Case 8
                            Msg &= vbCrLf & vbCrLf & "The value for the Sliding Friction Coefficient is zero."
                        Case Else
                            Msg &= vbCrLf & vbCrLf & "Solid property error."
                    End Select
                    Msg &= vbCrLf & vbCrLf & "Please change the Viscocity Model on the Slurry Definition section in the Analysis Setup window."

                    ShowMessage(Msg, MessageBoxButtons.OK, MessageBoxIcon.Warning, FORMSolutionProgress, -1, MessageBoxDefaultButton.Button1, Nothing)
                    ChkFluidSolids = False
                End If
                ' The density test does not depend on ErrCode, so it can show a second warning
                ' after the first; it applies only when solids were added.
                If SystemData.ProjectFluid(1).DensitySolids <= SystemData.ProjectFluid(1).DensityPureFluid And SystemData.ProjectFluid(1).NumSolidsAdded > 0 Then
                    ErrCode = 7
                    Msg = "The density of the solids is less than the pure fluid density."
                    Msg &= " Please check the solid and fluid specifications in the Analysis Setup window."
                    ShowMessage(Msg, MessageBoxButtons.OK, MessageBoxIcon.Warning, FORMSolutionProgress, -1, MessageBoxDefaultButton.Button1, Nothing)
                    ChkFluidSolids = False
                End If
            ElseIf SystemData.ViscosityData.adh = 7 Then
                ' For adh 7 only ErrCode is reset; nothing is validated.
                ErrCode = 0
            End If
        Else

            ' With several fluids, pipes are checked only when EnableJalbeliaFeatures is on. The
            ' first failing pipe stops the loop, so only one warning is shown.
            If EnableJalbeliaFeatures Then
                For PipeGin = 1 To MaxPipeIndex
                    ' Each pipe is checked against its own fluid,
                    ' SystemData.ProjectFluid(FluidIndex), with the same per-method chain as the
                    ' single-fluid case.
                    If PipeObj(PipeGin).ViscosityData.adh = 5 Then
                        ErrCode = 0
                        Select Case SystemData.SlurryCalcMethod
                            Case slurrycalcEnum.slurrycalcMinimal
                                With SystemData.ProjectFluid(PipeObj(PipeGin).FluidIndex)
                                    If .NumSolidsAdded = 0 Then
                                        ErrCode = 1
                                    ElseIf .SolidMassFraction <= 0 Then
                                        ErrCode = 2
                                    ElseIf .FluidSolid Is Nothing Then
                                        ErrCode = 3
                                    ElseIf .Mu_s <= 0 Then
                                        ErrCode = 8 'Sliding Friction Coefficient is 0 so solution is not valid
                                    End If
                                End With
                            Case slurrycalcEnum.slurrycalcSimplified
                                With SystemData.ProjectFluid(PipeObj(PipeGin).FluidIndex)
                                    If .NumSolidsAdded = 0 Then
                                        ErrCode = 1
                                    ElseIf .SolidMassFraction <= 0 Then
                                        ErrCode = 2
                                    ElseIf .FluidSolid Is Nothing Then
                                        ErrCode = 3
                                    ElseIf .FluidSolid.d50 <= 0 Then
                                        ErrCode = 4
                                    End If
                                End With
                            Case slurrycalcEnum.slurrycalcDetailed
                                With SystemData.ProjectFluid(PipeObj(PipeGin).FluidIndex)
                                    If .NumSolidsAdded = 0 Then
                                        ErrCode = 1
                                    ElseIf .SolidMassFraction <= 0 Then
                                        ErrCode = 2
                                    ElseIf .FluidSolid Is Nothing Then
                                        ErrCode = 3
                                    ElseIf .FluidSolid.d50 <= 0 Then
                                        ErrCode = 4
                                    ' Here a zero d85 fails the Detailed method whatever the
                                    ' MExponent.
                                    ElseIf .FluidSolid.d85 <= 0 Then
                                        ErrCode = 5
                                    ElseIf .FluidSolid.VoVs = 0 Then
                                        ErrCode = 6
                                    End If
                                End With
                        End Select
                        If ErrCode > 0 Then
                            Msg = "The model is using the Wilson, Addie, Clift slurry method but there is inadequate information for the solids."
                            Select Case ErrCode
                                Case 1, 2
                                    Msg &= vbCrLf & vbCrLf & "No solids were added to the fluid or the mass fraction is zero."
                                Case 4
                                    Msg &= vbCrLf & vbCrLf & "The value for d50 is zero."
                                Case 5
                                    Msg &= vbCrLf & vbCrLf & "The value for d85 is zero."
                                Case 6
                                    Msg &= vbCrLf & vbCrLf & "The value for the Shape Factor or Vo/Vs is zero."
                                Case 8
                                    Msg &= vbCrLf & vbCrLf & "The value for the Sliding Friction Coefficient is zero."
                                Case Else
                                    Msg &= vbCrLf & vbCrLf & "Solid property error."
                            End Select
                            ' The advice points to the Analysis Setup window for fluid 1 and to
                            ' the named pipe's properties window for any other fluid.
                            If PipeObj(PipeGin).FluidIndex = 1 Then
                                Msg &= vbCrLf & vbCrLf & "Please change the Viscocity Model on the Viscocity section in the Analysis Setup window."
                            Else
                                Msg &= vbCrLf & vbCrLf & "Please change the Viscocity Model on the Fluid Properties tab in the Pipe Properties window for pipe " & PipeObj(PipeGin).NumberAndName(True, 1, True) & "."
                            End If
                            ShowMessage(Msg, MessageBoxButtons.OK, MessageBoxIcon.Warning, Nothing, -1, MessageBoxDefaultButton.Button1, Nothing)
                            ChkFluidSolids = False
                            Exit For
                        Else
                            'Solids were added, but there may have been none added to this fluid (isGroup could have been different for the two fluids)
                            If SystemData.ProjectFluid(PipeObj(PipeGin).FluidIndex).NumSolidsAdded > 0 Then
                                ' The density check is reached only for a pipe whose solids data
                                ' passed, and only when its fluid actually has solids.
                                If SystemData.ProjectFluid(PipeObj(PipeGin).FluidIndex).DensitySolids <= SystemData.ProjectFluid(PipeObj(PipeGin).FluidIndex).DensityPureFluid Then
                                    ErrCode = 7
                                    Msg = "The density of the solids is less than the pure fluid density."
                                    If PipeObj(PipeGin).FluidIndex = 1 Then
                                        Msg &= " Please check the solid and fluid specifications in the Analysis Setup window."
                                    Else
                                        Msg &= " Please check the solid and fluid specifications for pipe " & PipeObj(PipeGin).NumberAndName(True, 1, True) & "."
                                    End If
                                    ShowMessage(Msg, MessageBoxButtons.OK, MessageBoxIcon.Warning, Nothing, -1, MessageBoxDefaultButton.Button1, Nothing)
                                    ChkFluidSolids = False
                                    Exit For
                                End If
                            End If
                        End If
                    End If
                Next PipeGin
            End If
        End If

        ' Pump checks collect one line per failing pump in PumpMsg and show a single combined
        ' warning after the loop, unlike the pipe checks, which stop at the first failure.
        If IsSettlingSlurryMode() Then
            ID1 = 0
            PumpMsg = ""
            'Finally, check for slurry pumps
            For JctGin = 1 To NumberOfComponentTypes(17)

                ' Each JctPump entry's JctIndex locates the pump junction in JctObj. Only pumps
                ' with MaxEfficiencyType -1 or SlurryDerateMethod 1 or 2 are checked for solids
                ' data.
                PumpPipeIndex = GlobalDeclarations.JctPump(JctGin).JctIndex
                If JctObj(PumpPipeIndex).JPump.MaxEfficiencyType = -1 Or JctObj(PumpPipeIndex).JPump.SlurryDerateMethod = 2 Or JctObj(PumpPipeIndex).JPump.SlurryDerateMethod = 1 Then
                    ' With VariableProperties 1, the fluid comes from the pump's first connected
                    ' pipe. A FluidIndex of 0 is logged through WriteLog and replaced by 1, so the
                    ' ProjectFluid lookup stays in range. Every other mode uses fluid 1.
                    If SystemData.VariableProperties = 1 Then
                        PipeGin = JctObj(PumpPipeIndex).PipeIndex(1)
                        FluidGin = PipeObj(PipeGin).FluidIndex
                        If FluidGin = 0 Then
                            WriteLog()
                            'this error should be caught elsewhere
                            FluidGin = 1
                        End If
                    Else
                        FluidGin = 1
                    End If
                    ' Pumps need only solids, a positive mass fraction, a FluidSolid and a
                    ' positive d50. Code 4 is listed as a missing d50 and every other code as no
                    ' solids.
                    ErrCode = 0
                    With SystemData.ProjectFluid(FluidGin)
                        If .NumSolidsAdded = 0 Then
                            ErrCode = 1
                        ElseIf .SolidMassFraction <= 0 Then
                            ErrCode = 2
                        ElseIf .FluidSolid Is Nothing Then
                            ErrCode = 3
                        ElseIf .FluidSolid.d50 <= 0 Then
                            ErrCode = 4
                        End If
                    End With
                    If ErrCode > 0 Then
                        ID1 = ID1 + 1
                        PumpMsg &= vbCrLf
                        If ErrCode = 4 Then
                            PumpMsg &= JctObj(PumpPipeIndex).NumberAndName(True, 1, True) & " -- No d50 particle size"
                        Else
                            PumpMsg &= JctObj(PumpPipeIndex).NumberAndName(True, 1, True) & " -- No solids in fluid"
                        End If
                    End If
                End If
            Next JctGin
            If ID1 > 0 Then
                If JctObj(PumpPipeIndex).JPump.MaxEfficiencyType = -1 Then
                    Msg = "The following pump(s) are using the Warman pump derating method but there is inadequate information for the solids."
                    Msg &= vbCrLf & "Please change the Viscocity Correction option on the Optional tab of the Pump Properties window."
                    Msg &= vbCrLf & PumpMsg
                Else
                    Msg = "The following pump(s) are using pump de-rating but there is inadequate information for the solids."
                    Msg &= vbCrLf & "Please change the De-Rating Method option on the Slurry De-Rating tab of the Pump Properties window or update the solids information in Analysis Setup."
                    Msg &= vbCrLf & PumpMsg
                End If
                ShowMessage(Msg, MessageBoxButtons.OK, MessageBoxIcon.Warning, Nothing, -1, MessageBoxDefaultButton.Button1, Nothing)
                ChkFluidSolids = False
            End If
        End If

    End Function
    ''' <summary>
    ''' Clears the closed-by text on every pipe and on every junction except those with JctType 11,
    ''' whose JctClosedBy is left as it was.
    ''' </summary>
    Friend Function ClearClosedByFlags()
        For JctGin As Integer = 1 To MaxJctIndex
            With JctObj(JctGin)
                If .JctType <> 11 Then
                    .JctClosedBy = ""
                End If
            End With
        Next JctGin

        For PipeGin As Integer = 1 To MaxPipeIndex
            With PipeObj(PipeGin)
                .PipeClosedBy = ""
            End With
        Next PipeGin

    End Function
    ''' <summary>
    ''' Chooses the common-size-group text for a pipe in optimization output. A group label is
    ''' returned only when OptimizeLevel is at least 4 and LocalOptFlag is discrete or dependent
    ''' design case: the localized "Not Grouped" for LocalLinkData 0, otherwise
    ''' GetPipeCommonSizeGroupName(PipeIndex). Every other combination returns the not-applicable
    ''' text.
    ''' </summary>
    Friend Function GetPipeLinkCSGText(ByRef LocalOptFlag As optlevelEnum, ByRef LocalLinkData As Integer, ByRef PipeIndex As Integer) As String

        If LocalOptFlag = optlevelEnum.optlevelDiscrete And OptimizationData.OptimizeLevel >= 4 Then
            Select Case LocalLinkData
                Case 0
                    Return LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Not Grouped", "", "", "", "", "", "")
                Case Else
                    Return GetPipeCommonSizeGroupName(PipeIndex)
            End Select

        ElseIf LocalOptFlag = optlevelEnum.optlevelDependentDesignCase And OptimizationData.OptimizeLevel >= 4 Then
            Select Case LocalLinkData
                Case 0
                    Return LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Not Grouped", "", "", "", "", "", "")
                Case Else
                    Return GetPipeCommonSizeGroupName(PipeIndex)
            End Select
        Else
            Return GetSpecialOutputTextNA()
        End If

    End Function
    ''' <summary>
    ''' Scales the pipe's stored SLROutput_Vsm50 by a factor that rises and then falls with relative
    ''' bed concentration. With the Minimal method, or when Vsm50 is not positive, it returns the
    ''' value from GetSpecialOutputFlags(3, False) instead of a velocity. The Double result is
    ''' narrowed to Single on return.
    ''' </summary>
    Friend Function CalcSSLVs(ByVal PipeIndex As Integer) As Single
        'Calculates the steady state limiting velocity (SSLV) that stops both the moving and stationary sediment beds.
        Dim Cb As Double
        Dim dp As Double
        Dim Z As Double
        Dim dp_star As Double
        Dim OutNum As Integer
        Dim OutBln As Boolean
        Dim Flags As Double

        If EXE_Mode = True Then On Error Resume Next

        If SystemData.SlurryCalcMethod = slurrycalcEnum.slurrycalcMinimal Then
            OutNum = 3
            OutBln = False
            Flags = GetSpecialOutputFlags(OutNum, OutBln)
            Return Flags

        Else
            If PipeObj(PipeIndex).SLROutput_Vsm50 <= 0 Then
                OutNum = 3
                OutBln = False
                Flags = GetSpecialOutputFlags(OutNum, OutBln)
                Return Flags
            End If

            ' Cb is the solids volume fraction relative to the bed concentration, with 0.6 used
            ' when BedCb is not positive. Example: SolidVolFraction 0.3 with no BedCb gives Cb =
            ' 0.3 / 0.6 = 0.5. When BedCb is given, Convert_To_Decimal applies the factor for
            ' BedCbUnits first.
            With SystemData.ProjectFluid(PipeObj(PipeIndex).FluidIndex)
                If .BedCb <= 0 Then
                    Cb = .SolidVolFraction / 0.6
                Else
                    Cb = .SolidVolFraction / (.BedCb * Convert_To_Decimal(.BedCbUnits))
                End If
            End With

            With PipeObj(PipeIndex)
                ' dp is the value of Cb at which the factor below peaks; its last term equals 1
                ' when SLROutput_Ss is 2.65. It is clamped to 0.05..0.66, so a computed 0.8
                ' becomes 0.66.
                dp = 0.16 * Pow(.IDMeters, 0.4) * Pow(.SLROutput_d50, -0.84) * Pow((.SLROutput_Ss - 1) / 1.65, -0.17)
                If dp < 0.05 Then
                    dp = 0.05
                ElseIf dp > 0.66 Then
                    dp = 0.66
                End If
                ' Z is chosen so that Cb = dp puts the factor at its maximum. In this branch Cb^Z
                ' = 0.333 when Cb = dp, and 6.75·x·(1−x)² peaks at x = 1/3 with a value of 1. In
                ' the other branch (1−Cb)^Z = 0.666, and 6.75·y²·(1−y) peaks at y = 2/3, also with
                ' a value of 1. Example: dp = 0.333 gives Z = 1, and Cb = 0.5 then gives 6.75 ×
                ' 0.5 × 0.25 ≈ 0.844.
                If dp <= 0.33 Then
                    Z = Log(0.333) / Log(dp)
                    dp_star = 6.75 * Pow(Cb, Z) * Pow(1 - Pow(Cb, Z), 2)
                Else
                    Z = Log(0.666) / Log(1 - dp)
                    dp_star = 6.75 * Pow(1 - Cb, 2 * Z) * (1 - Pow(1 - Cb, Z))

                End If
                ' The result is the factor times Vsm50. For Cb from 0 to 1 the factor lies between
                ' 0 and about 1, and Cb = 0 gives a velocity of 0.
                Return dp_star * .SLROutput_Vsm50
            End With

        End If

    End Function


End Module
