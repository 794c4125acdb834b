' Computes Reynolds numbers, friction factors and critical values for non-Newtonian and slurry
' flow in pipes, checks Chempak property ranges and pipe material lookups after a solve, and
' clears the per-time transient message lists. Pipe data comes from PipeObj and SystemData.
' Coefficients are taken from each pipe's ViscosityData when properties are variable, and from
' SystemData.ViscosityData when they are constant. fPowerLaw and fHerschelBulkley get a Reynolds
' number from RePowerLaw before calling their calc routines. f_HanksBingham runs Brent root
' finders in sequence, and its turbulent branch integrates numerically through HanksTurbulentRoot
' and HanksTurbulentIntegrand. Each root-finding routine sets SolveMod.SolverError when a solve
' fails to converge, then goes on with the last guess.
Partial Friend Module Solver3

    ''' <summary>
    ''' Builds a cumulative distribution curve from the band fractions and particle sizes, reads one
    ''' interpolated size from it, and puts that size into a closed-form critical-velocity
    ''' correlation. The size list needs at least two entries and at least as many entries as there
    ''' are bands.
    ''' </summary>
    Private Function CalculateCriticalVelocity_FeiXiangjun(Distribution_BandDecimal As List(Of Double), Distribution_ParticleSizes As List(Of Double), DarcyFriction As Double, pipeDiameter As Double, SolidDensity As Double, SlurryDensity As Double, Cv As Double) As Double
        Dim RawCurve As New RawDataSet
        Dim CumulativeDecimal As Double = 0

        ' The running sum makes x the cumulative fraction. For example, bands 0.2, 0.3, 0.5 give x
        ' = 0.2, 0.5, 1.0, each paired with the size at the same index.
        For i = 0 To Distribution_BandDecimal.Count - 1
            CumulativeDecimal += Distribution_BandDecimal(i)
            RawCurve.AddXYData(CumulativeDecimal, Distribution_ParticleSizes(i), 1, 0, False)
        Next


        Dim d50 As Double
        ' The first two sizes show the list order. Sizes listed from largest down are read at
        ' cumulative 0.1, and sizes listed from smallest up at 0.9. The value read is scaled by
        ' 1e-6 before use.
        If Distribution_ParticleSizes(0) > Distribution_ParticleSizes(1) Then
            d50 = RawCurve.GetInterpolatedValue(0.1!, 1, True, False, 0) * 0.000001
        Else
            d50 = RawCurve.GetInterpolatedValue(0.9!, 1, True, False, 0) * 0.000001
        End If


        ' The product is 2.26/sqrt(Darcy friction) times sqrt(9.81·D·(solid/slurry density − 1))
        ' times Cv^0.25 times (d50/D)^(1/3). In VB the / operator is floating-point, so 1 / 3 is
        ' 0.333…, not zero.
        Return 2.26 / Math.Pow(DarcyFriction, 0.5) * Math.Pow(9.81 * pipeDiameter * (SolidDensity / SlurryDensity - 1), 0.5) * Math.Pow(Cv, 0.25) * Math.Pow(d50 / pipeDiameter, 1 / 3)

    End Function

    Private Function CalculateCriticalVelocity_Nomograph(Distribution_ParticleSizes As List(Of Double), pipeDiameter As Double, SG_Solid As Double) As Double
        ' Returns the largest entry of the size list, narrowed to Single. An empty list makes Max
        ' throw InvalidOperationException.
        Dim VcStar As Single = Distribution_ParticleSizes.Select(Function(ParticleSize) ParticleSize).Max()

        Return VcStar

    End Function

    ''' <summary>
    ''' Works in three stages that share the Hedstrom number A. It solves for a ratio that fixes the
    ''' critical and transition Reynolds numbers, then solves a laminar or a turbulent equation
    ''' depending on where ReynoldsSlurry falls. Each stage flags non-convergence through
    ''' SolveMod.SolverError and still uses its last guess.
    ''' </summary>
    Friend Function f_HanksBingham(YieldStress As Double, SlurryDensity As Double, pipeDiameter As Double, ApparentViscosity As Double, ReynoldsSlurry As Double) As Double

        'Brent Variables
        Const ErrorLimit As Double = 0.000001
        Const IterationLimit As Integer = 0
        Dim A, B As Double
        Dim LowGuess As Double = 0
        Dim HighGuess As Double = 1
        Dim OldGuess As Double = HighGuess / 2

        Dim CriticalReynolds As Double
        Dim TurbulentGeuss As Double
        Dim BrentName As CommonRootFinders.RootFinderErrorEnum
        Dim BrentPhiLow, BrentphiHigh, BrentnewGuess As Double
        Dim SlopeGuess As Double = 0.5
        Dim SlopeDelta As Double = 0.05

        'Calculate the Hedstrom number for this data point
        A = YieldStress * SlurryDensity * pipeDiameter ^ 2 / ApparentViscosity ^ 2

        'Obtain the Fanning friction factor.
        'Initialize the Brent maximum function.
        With New CommonRootFinders.Brent(OldGuess, SlopeGuess, SlopeDelta, LowGuess, HighGuess, 1000, ErrorLimit, False, 5, 0.0R)

            'Begin iterations
            Do
                ' The Brent object works as a request/report loop. GetNextEvaluation supplies a
                ' trial value, and the caller reports the target value with AddEvaluation, or
                ' AddErroredEvaluation if evaluation throws. The loop ends when IterationComplete
                ' returns True and fills in the error code.
                BrentnewGuess = .GetNextEvaluation(False)
                ' The target x/(1−x)^3 − A/16800 rises from −A/16800 at x = 0 toward infinity as x
                ' nears 1, so for A ≥ 0 the root lies inside the [0, 1] bracket.
                Try
                    'Brent:  Target Function
                    BrentphiHigh = BrentnewGuess / (1 - BrentnewGuess) ^ 3 - A / 16800

                    'Brent:  Add evaluation
                    .AddEvaluation(BrentnewGuess, BrentphiHigh)
                Catch ex As Exception
                    ' Reporting the failed point lets the root finder steer away from it instead
                    ' of ending the loop.
                    .AddErroredEvaluation(BrentnewGuess)

                End Try
            Loop Until .IterationComplete(BrentName)
            If BrentName <> CommonRootFinders.RootFinderErrorEnum.NO_ERROR Then
                SolveMod.SolverError = SolveMod.SolverErrorEnum.FRICTION_FACTOR_CONVERGENCE_ERROR
            End If

            ' Example: A = 100,000 gives a root near 0.548. CriticalReynolds is then
            ' sqrt(200,000/0.548) ≈ 604, and TurbulentGeuss is (1 − 0.731 + 0.030)·100,000/4.384 ≈
            ' 6,830.
            CriticalReynolds = (2 * A / BrentnewGuess) ^ 0.5
            TurbulentGeuss = (1 - 4 / 3 * BrentnewGuess + 1 / 3 * BrentnewGuess ^ 4) * A / (8 * BrentnewGuess)

        End With

        ' In that example a ReynoldsSlurry of 5,000 takes the laminar branch. A value above 6,830
        ' takes the turbulent branch, whose search then starts at CriticalReynolds.
        If ReynoldsSlurry <= TurbulentGeuss Then
            ' The laminar bracket runs from 2A/Re² up to 10. For A = 100,000 and Re = 5,000 its
            ' lower end is 0.008.
            LowGuess = 2 * A / ReynoldsSlurry ^ 2
            HighGuess = 10
            SlopeGuess = 0.5
            SlopeDelta = 0.05
            OldGuess = HighGuess / 2

            'Obtain the Fanning friction factor.
            'Initialize the Brent maximum function.
            With New CommonRootFinders.Brent(OldGuess, SlopeGuess, SlopeDelta, LowGuess, HighGuess, 1000, ErrorLimit, False, 5, 0.0R)

                'Begin iterations
                Do
                    BrentnewGuess = .GetNextEvaluation(False)
                    ' A zero of the target satisfies f/16 = 1/Re + A/(6Re²) − A⁴/(3f³Re⁸), the
                    ' Buckingham–Reiner relation written in the Fanning factor f.
                    Try
                        'Brent:  Target Function
                        BrentphiHigh = BrentnewGuess / 16 - 1 / ReynoldsSlurry - A / (6 * ReynoldsSlurry ^ 2) + A ^ 4 / (3 * BrentnewGuess ^ 3 * ReynoldsSlurry ^ 8)

                        'Brent:  Add evaluation
                        .AddEvaluation(BrentnewGuess, BrentphiHigh)
                    Catch ex As Exception
                        .AddErroredEvaluation(BrentnewGuess)

                    End Try
                Loop Until .IterationComplete(BrentName)
                If BrentName <> CommonRootFinders.RootFinderErrorEnum.NO_ERROR Then
                    SolveMod.SolverError = SolveMod.SolverErrorEnum.FRICTION_FACTOR_CONVERGENCE_ERROR
                End If

                ' Multiplying the Fanning root by 4 gives the Darcy factor. The Return inside the
                ' With block leaves the function directly.
                Return BrentnewGuess * 4

            End With

        Else
            ' In this branch the unknown is R rather than f. It is searched between
            ' CriticalReynolds and ReynoldsSlurry, with slope settings scaled up to match
            ' Reynolds-sized values.
            LowGuess = CriticalReynolds
            HighGuess = ReynoldsSlurry
            'Brent: Initialize the slope parameters.
            SlopeGuess = 100
            SlopeDelta = 20
            'Brent:  Initialize the starting point for our iteration
            OldGuess = HighGuess / 2

            'Obtain the Fanning friction factor.
            'Initialize the Brent maximum function.
            With New CommonRootFinders.Brent(OldGuess, SlopeGuess, SlopeDelta, LowGuess, HighGuess, 1000, ErrorLimit, False, 5, 0.0R)

                'Begin iterations
                Do
                    BrentnewGuess = .GetNextEvaluation(False)
                    ' HanksTurbulentRoot returns Re − ½R²·integral, so the root is the R whose
                    ' integral reproduces the actual Reynolds number. With 1000 panels each trial
                    ' costs 4000 integrand evaluations.
                    Try
                        'Brent:  Target Function
                        BrentphiHigh = HanksTurbulentRoot(ReynoldsSlurry, BrentnewGuess, A, CriticalReynolds, 1000)

                        'Brent:  Add evaluation
                        .AddEvaluation(BrentnewGuess, BrentphiHigh)
                    Catch ex As Exception
                        .AddErroredEvaluation(BrentnewGuess)

                    End Try
                Loop Until .IterationComplete(BrentName)
                If BrentName <> CommonRootFinders.RootFinderErrorEnum.NO_ERROR Then
                    SolveMod.SolverError = SolveMod.SolverErrorEnum.FRICTION_FACTOR_CONVERGENCE_ERROR
                End If

                ' Converts R back to a friction factor as 4·(R/Re)². For example, R = 300 at Re =
                ' 10,000 gives 4·0.0009 = 0.0036.
                Return (4 * (BrentnewGuess / ReynoldsSlurry) ^ 2)

            End With

        End If

    End Function

    ''' <summary>
    ''' Integrates HanksTurbulentIntegrand from εc = 2·He/R² up to 1 using the composite Simpson 3/8
    ''' rule over DiscretizationCount equal panels. It returns the residual that f_HanksBingham
    ''' drives to zero.
    ''' </summary>
    Private Function HanksTurbulentRoot(Reynolds As Double, R_guess As Double, HedstromNumber As Double, RCritical As Double, Optional DiscretizationCount As Integer = 1000) As Double

        ' Example: He = 100,000 and R = 1,000 give εc = 0.2, and with 1000 panels a step of
        ' 0.0008. If R² < 2·He, εc exceeds 1, the step turns negative and the integral changes
        ' sign.
        Dim Epsilonc As Double = 2 * HedstromNumber / R_guess ^ 2
        Dim DeltaEpsilon As Double = (1 - Epsilonc) / DiscretizationCount
        Dim IntegrandList As New List(Of Double)

        Dim Integral As Double = 0
        For i = 0 To DiscretizationCount - 1

            Dim epsA As Double = Epsilonc + i * DeltaEpsilon
            Dim epsB As Double = Epsilonc + (i + 1) * DeltaEpsilon
            Dim fA As Double = HanksTurbulentIntegrand(Epsilon:=epsA, Epsilon0:=Epsilonc, R_guess:=R_guess,
                                                       Hedstrom:=HedstromNumber, Rc:=RCritical)
            Dim fB As Double = HanksTurbulentIntegrand(Epsilon:=epsB, Epsilon0:=Epsilonc, R_guess:=R_guess,
                                                       Hedstrom:=HedstromNumber, Rc:=RCritical)
            ' The two inner nodes sit one third and two thirds of the way across the panel, as the
            ' 3/8 rule needs.
            Dim f13 As Double = HanksTurbulentIntegrand(Epsilon:=((2 * epsA + epsB) / 3), Epsilon0:=Epsilonc, R_guess:=R_guess,
                                                        Hedstrom:=HedstromNumber, Rc:=RCritical)
            Dim f23 As Double = HanksTurbulentIntegrand(Epsilon:=((epsA + 2 * epsB) / 3), Epsilon0:=Epsilonc, R_guess:=R_guess,
                                                        Hedstrom:=HedstromNumber, Rc:=RCritical)

            ' The four nodes are weighted 1, 3, 3, 1 and the sum is scaled by h/8, which gives the
            ' panel's area. All panel areas are summed once the loop ends.
            IntegrandList.Add((fA + 3 * f13 + 3 * f23 + fB) * (DeltaEpsilon / 8))


        Next

        Integral = IntegrandList.Select(Function(Integrand) Integrand).Sum()
        ' Assigning to the function name sets the return value. A zero residual means ½R²·integral
        ' equals the Reynolds number.
        HanksTurbulentRoot = Reynolds - 0.5 * R_guess ^ 2 * Integral


    End Function

    ''' <summary>
    ''' At ε = ε0 the integrand is 0. At ε = 1 the exponential term is 1, (1 − A) vanishes and the
    ''' integrand is (1 − ε0)/2, so only the interior depends on R_guess − Rc.
    ''' </summary>
    Private Function HanksTurbulentIntegrand(Epsilon As Double, Epsilon0 As Double, R_guess As Double, Hedstrom As Double, Rc As Double) As Double

        ' beta depends only on the Hedstrom number. For example, Hedstrom = 0 gives beta = 22.
        Dim beta As Double = 22 * (1 + 0.00352 * Hedstrom / (1 + 0.000504 * Hedstrom) ^ 2)
        ' When R_guess equals Rc, u is 0 and A is 1 at every ε. The square root then reduces to 1,
        ' and B becomes (ε − ε0)/2.
        Dim u As Double = (R_guess - Rc) / (2 ^ 1.5 * beta)
        Dim A As Double = Math.Exp(-u * (1 - Epsilon))

        Dim B As Double = (Epsilon - Epsilon0) / (1 + (1 + 1 / 2 * (0.36 * R_guess) ^ 2 * (Epsilon - Epsilon0) * (1 - Epsilon) ^ 2 * (1 - A) ^ 2) ^ (1 / 2))

        Return B * Epsilon ^ 2

    End Function

    ''' <summary>
    ''' For each pipe on a qualifying leg, checks Chempak properties at the inlet (N = 1) and the
    ''' outlet (N = 2), and posts at most one range message per end. ChempakFlag, as read after each
    ''' property call, is 0 when the value is in range and 1 to 4 otherwise, matching the cases in
    ''' ChempakError.
    ''' </summary>
    Friend Sub CheckChempakPropertyRange()

        'Output Properties not used unless Chempak
        If ChempakFluidIndex() = 0 Then
            Exit Sub
        End If

        'If only 1 fluid and not steam or humid air then don't need the rest of the subroutine
        If SystemData.NumberOfProjectFluids = 1 And SystemData.ProjectFluid(1).FluidType <> ProjectFluid_Cls.fluidTypeEnum.fluidSteamType And SystemData.ProjectFluid(1).FluidType <> ProjectFluid_Cls.fluidTypeEnum.fluidHumidAir Then
            Exit Sub
        End If

        'Pipe
        Dim JCI, PCI, Index As Integer
        PCI = 15
        Dim Exceeded As Boolean = False

        ' PipeIndexFromRow maps each display row to its PipeObj index, so pipes are checked in row
        ' order.
        For Index = 1 To MaxPipeIndex
            JCI = PipeIndexFromRow(Index)
            'If the only fluid or if the fluid is steam or humid air
            If SystemData.NumberOfProjectFluids = 1 Or SystemData.ProjectFluid(PipeObj(JCI).FluidIndex).FluidType = ProjectFluid_Cls.fluidTypeEnum.fluidSteamType Or SystemData.ProjectFluid(PipeObj(JCI).FluidIndex).FluidType = ProjectFluid_Cls.fluidTypeEnum.fluidHumidAir Then
                ' The check covers only legs whose LegType enum value is below legValve, so it
                ' depends on the order of that enum.
                If SolverLegObj(PipeObj(JCI).PipeInWhichLeg).LegType < LegType_Cls.legTypeEnum.legValve Then

                    'Define CVar1 based on whether or not the model is Steady or Transient
                    Dim T1 As Double
                    Dim P1 As Double
                    Dim CVar1 As Double
                    Dim ChempakFlag As Integer = 1
                    Dim units As String
                    Dim Profile As Boolean
                    Dim MinimumEOTS As String


                    ' The same N chooses the stagnation temperature and pressure, the output
                    ' variable (PCI 8 or 9), and the inlet or outlet message family.
                    For N = 1 To 2
                        T1 = PipeObj(JCI).OutputTemperatureStag(N)
                        Select Case FORMMDI.AnalysisType

                            Case analysisTypeEnum.analysisTypeSteady

                                P1 = PipeObj(JCI).OutputPressureStag(N)

                                ' A steady run tests one pressure per end. Only ChempakFlag is
                                ' used afterwards; the compressibility value in CVar1 is not read.
                                CVar1 = Chempak.AFTGetChempakPropertyPT(ChempakCallTypeEnum.Compressibility, P1, T1, 0, ChempakFlag, 0, True, 1)


                            Case analysisTypeEnum.analysisTypeTransientXTS

                                ' A transient run loads this end's pressure history over all time
                                ' steps and reduces it to its extremes and their time labels.
                                Dim PipeOutput(JCI, TransientControl.TotalTimeSteps) As Double

                                If N = 1 Then
                                    'pressures at inlet for pipe
                                    PCI = 8
                                    Profile = False
                                    GetPipeOutputVarsTimeRange(PipeOutput, PCI, units, JCI, Profile, True, -1, -1)

                                Else
                                    'Pressures at outlet for pipe
                                    PCI = 9
                                    Profile = False
                                    GetPipeOutputVarsTimeRange(PipeOutput, PCI, units, JCI, Profile, True, -1, -1)
                                End If


                                Dim Minimum As Double
                                Dim Maximum As Double
                                Dim OtherMinimum As String
                                Dim OtherMaximum As String


                                GetMaxMin2D(PipeOutput, ComponentData.objtypesEnum.objtypePipe, JCI, Minimum, Maximum, OtherMinimum, OtherMaximum, -1, -1)

                                ' The maximum pressure is tested first, and the minimum only when
                                ' the maximum is in range. MinimumEOTS therefore carries the time
                                ' label of whichever extreme is reported.
                                P1 = Maximum
                                CVar1 = Chempak.AFTGetChempakPropertyPT(ChempakCallTypeEnum.Compressibility, P1, T1, 0, ChempakFlag, 0, True, 1)
                                MinimumEOTS = OtherMaximum
                                If ChempakFlag = 0 Then
                                    P1 = Minimum
                                    CVar1 = Chempak.AFTGetChempakPropertyPT(ChempakCallTypeEnum.Compressibility, P1, T1, 0, ChempakFlag, 0, True, 1)
                                    MinimumEOTS = OtherMinimum
                                End If

                            Case Else
                                ' Any other analysis type forces the flag to 0, so no message is
                                ' posted.
                                ChempakFlag = 0

                        End Select
                        If ChempakFlag > 0 Then

                            Dim UseHighRange As Boolean = False
                            Dim UsePressure As Boolean = False
                            Dim UseTemp As Boolean = False
                            Dim messageType As MessageMgr.messageTypeEnum
                            Dim isTransient As Boolean = False

                            Dim messageVariables As New List(Of String)
                            messageVariables.Add(PipeObj(JCI).NumberAndName(False, 1, True))

                            ' UseHighRange picks the outlet message family for N = 2 and the inlet
                            ' family for N = 1.
                            Select Case N
                                Case 1
                                    UseHighRange = False
                                Case 2
                                    UseHighRange = True
                            End Select

                            Dim PipeOutput = T1
                            Dim POlow = P1

                            ' Flags 1 and 2 report temperature against CP_LowTemp or CP_HighTemp,
                            ' and flags 3 and 4 report pressure against CP_LowPressure or
                            ' CP_HighPressure. UseTemp is True for the upper limits (flags 2 and
                            ' 4), so it selects a High message over a Low one.
                            Select Case ChempakFlag
                                Case 1
                                    units = ParameterData.PreferredUnits(7)
                                    UsePressure = False
                                    UseTemp = False

                                    messageVariables.Add(ToSTR(ConvertTemperature(PipeOutput, "", units)) & " " & units)
                                    messageVariables.Add(ToSTR(ConvertTemperature(CP_LowTemp, "", units)) & " " & units)

                                Case 2
                                    units = ParameterData.PreferredUnits(7)
                                    UsePressure = False
                                    UseTemp = True

                                    messageVariables.Add(ToSTR(ConvertTemperature(PipeOutput, "", units)) & " " & units)
                                    messageVariables.Add(ToSTR(ConvertTemperature(CP_HighTemp, "", units)) & " " & units)
                                Case 3
                                    units = ParameterData.PreferredUnits(6)
                                    UsePressure = True
                                    UseTemp = False

                                    messageVariables.Add(ToSTR(ConvertPressure(POlow, "", units, -1)) & " " & units)
                                    messageVariables.Add(ToSTR(ConvertPressure(CP_LowPressure, "", units, -1)) & " " & units)

                                Case 4
                                    units = ParameterData.PreferredUnits(6)
                                    UsePressure = True
                                    UseTemp = True

                                    messageVariables.Add(ToSTR(ConvertPressure(POlow, "", units, -1)) & " " & units)
                                    messageVariables.Add(ToSTR(ConvertPressure(CP_HighPressure, "", units, -1)) & " " & units)

                            End Select
                            ' Transient runs add the time of the reported extreme, in parentheses,
                            ' as a fourth message variable.
                            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Or FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientWH Then
                                isTransient = True

                                messageVariables.Add(AddParen(MinimumEOTS & " " & GetCustomDisplayUnit(Units_Mod.UnitsEnum.unitsTime, OutputData.TimeFormat), False))

                            End If
                            ' Example: N = 2 with flag 3 sets UseHighRange True, UsePressure True
                            ' and UseTemp False, which selects CPPipeOutletPressureLow.
                            If UseHighRange Then
                                If UsePressure Then
                                    If UseTemp Then
                                        messageType = MessageMgr.messageTypeEnum.CPPipeOutletPressureHigh
                                    Else
                                        messageType = MessageMgr.messageTypeEnum.CPPipeOutletPressureLow
                                    End If
                                Else
                                    If UseTemp Then
                                        messageType = MessageMgr.messageTypeEnum.CPPipeOutletTempHigh
                                    Else
                                        messageType = MessageMgr.messageTypeEnum.CPPipeOutletTempLow
                                    End If
                                End If
                            Else
                                If UsePressure Then
                                    If UseTemp Then
                                        messageType = MessageMgr.messageTypeEnum.CPPipeInletPressureHigh
                                    Else
                                        messageType = MessageMgr.messageTypeEnum.CPPipeInletPressureLow
                                    End If
                                Else
                                    If UseTemp Then
                                        messageType = MessageMgr.messageTypeEnum.CPPipeInletTempHigh
                                    Else
                                        messageType = MessageMgr.messageTypeEnum.CPPipeInletTempLow
                                    End If
                                End If
                            End If

                            MessageManager.addMessage(messageType, messageVariables, PipeObj(JCI).Number, isTransient)

                        End If
                    Next


                End If

            End If


        Next Index

    End Sub



    ''' <summary>
    ''' Returns 0 when batch mode is on or when no pipe fails the library lookup. Otherwise it lists
    ''' the failing pipes in a modal dialog and returns -35.
    ''' </summary>
    Friend Function CheckForUserPipeMaterials() As Integer
        'HTEMP026 - If any of the pipes do not have a material number, display an error message
        'Do this check after the centrifugal pump and user data checks so there
        'is sufficient time to enter a valid material
        If EXE_Mode Then On Error Resume Next:         'Disable errors in case Lib folder is not found or files are damaged
        Dim i, DINumber, PRNumber, MSTNumber, MaterialIndex As Integer
        Dim UserPipeMaterialMatrix() As Integer
        Dim PipeIndexList() As Integer
        Dim CampBatching As Boolean = False

        If BatchMode Then
            'Don't check for user materials in CAMP batching
            CheckForUserPipeMaterials = 0
            Exit Function
        End If
        MaterialIndex = 0
        CheckForUserPipeMaterials = 0
        For i = 1 To MaxPipeIndex
            With PipeObj(i)
                ' Pipes with an empty Material are skipped. A zero DI, PR or MST number from
                ' GetPipeMST marks the material as not found.
                If Not CommonStrings.EmptyString(.Material) Then
                    GetPipeMST(.Material, .Size, .MaterialType, DINumber, PRNumber, MSTNumber)
                    If DINumber = 0 Or PRNumber = 0 Or MSTNumber = 0 Then

                        MaterialIndex = MaterialIndex + 1
                        ' Both arrays grow by one per failing pipe and are filled from index 1,
                        ' which matches the 1-based listing loop below.
                        ReDim Preserve UserPipeMaterialMatrix(MaterialIndex)
                        ReDim Preserve PipeIndexList(MaterialIndex)
                        UserPipeMaterialMatrix(MaterialIndex) = .Number
                        PipeIndexList(MaterialIndex) = i
                    End If

                End If
            End With
        Next i
        If MaterialIndex > 0 Then

            ' The global message form is hidden while the modal dialog is up and shown again
            ' afterwards, but only if it was visible to begin with.
            If FormGlobalMesssage.Visible Then
                FormGlobalMesssage.Visible = False
                CampBatching = True
            End If

            ' Sorts the entries by pipe number and carries PipeIndexList along, so each entry
            ' still points at its own pipe.
            Sort_Integer_Array_With_IntegerData(UserPipeMaterialMatrix, PipeIndexList, MaterialIndex, False)
            ' New String(MaterialIndex) {} has MaterialIndex + 1 elements, and index 0 is left as
            ' Nothing.
            Dim strOutput() As String = New String(MaterialIndex) {}

            For i = 1 To MaterialIndex
                With PipeObj(PipeIndexList(i))
                    strOutput(i) = .NumberAndName(True, 2, False) & " -- " & .Material & ", " & .Size & ", " & .MaterialType
                End With
            Next i


            ' The current cursor is saved here, switched to the default cursor for the dialog, and
            ' restored before returning.
            Dim oldCursor As Cursor
            oldCursor = Cursor.Current
            Cursor.Current = Cursors.Default
            Dim newForm As New General_Info_Form


            With newForm
                .LBL_Header.Text = "The material was not found in the library for the following pipes."
                .ShowDataWithArray(0, 0, strOutput, MaterialIndex, True, True)
                .ShowDialog()
                .Dispose()
            End With

            If CampBatching Then
                FormGlobalMesssage.Visible = True
                FormGlobalMesssage.Refresh()
                CampBatching = False
            End If

            'Return error flag and reset cursor
            CheckForUserPipeMaterials = -35
            Cursor.Current = oldCursor
        End If
    End Function

    ''' <summary>
    ''' Computes the generalized Reynolds number 8·D^n·V^(2−n)·ρ / (K·(2(3n+1)/n)^n). Example: n = 1
    ''' makes the divisor K·8, so the result reduces to D·V·ρ/K.
    ''' </summary>
    Friend Function RePowerLaw(ByRef PipeIndex As Object, Optional mdot As Double = -1, Optional HB As Boolean = False) As Single
        'HB True if being using for Herschel Bulkley critical Reynolds number
        Dim RPower, RK, flowrate, Density As Single
        Dim N, K As Single

        With PipeObj(PipeIndex)
            ' When the pipe has no positive density, the system density converted to lbm/ft³ is
            ' used instead.
            Density = If(.rho > 0, .rho, SystemData.Density * Convert_To_lbm_ft3(SystemData.DensityUnits))

            Select Case SystemData.VariableProperties
                Case ProjectModel.propertyTypeEnum.Variable
                    K = .ViscosityData.KPowerLawSolver
                    N = .ViscosityData.nPowerLawSolver
                    ' The HB flag swaps in the Herschel–Bulkley K and n, so the same formula gives
                    ' that model's Reynolds number.
                    If HB Then
                        K = .ViscosityData.KHerschelBulkleySolver
                        N = .ViscosityData.nHerschelBulkleySolver
                    End If

                Case ProjectModel.propertyTypeEnum.Constant
                    With SystemData.ViscosityData
                        K = .KPowerLawSolver
                        N = .nPowerLawSolver
                        If HB Then
                            K = .KHerschelBulkleySolver
                            N = .nHerschelBulkleySolver
                        End If
                    End With
            End Select

            ' The default mdot of -1, or any non-positive value, falls back to the pipe's solved
            ' flow. Dividing by density times area turns that mass flow into a velocity.
            If mdot > 0 Then
                flowrate = Math.Abs(mdot)
            Else
                flowrate = Math.Abs(.OutputFlowPipe)
            End If
            RK = 8! * (.IDFeet(GlobalDeclarations.diaChangeEnum.diaSolverReduced)) ^ N * (flowrate / (Density * .Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced))) ^ (2 - N) * Density / (K * ((2 * (3 * N + 1) / N) ^ N))
            RePowerLaw = RK
        End With

    End Function

    ''' <summary>
    ''' Returns D·V·ρ divided by RcBingham. The velocity comes from mdot, or from the pipe's solved
    ''' flow when mdot is not positive.
    ''' </summary>
    Friend Function ReBinghamPlastic(ByRef PipeIndex As Object, Optional mdot As Double = -1) As Single

        Dim RBingham, SYbingham, RcBingham, Density, QQ, velocity As Single

        With PipeObj(PipeIndex)

            Density = If(.rho > 0, .rho, SystemData.Density * Convert_To_lbm_ft3(SystemData.DensityUnits))
            If mdot > 0 Then
                QQ = mdot
            Else
                QQ = Math.Abs(.OutputFlowPipe)
            End If

            velocity = QQ / (Density * PipeObj(PipeIndex).Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced))

            Select Case SystemData.VariableProperties
                Case ProjectModel.propertyTypeEnum.Variable
                    SYbingham = .ViscosityData.SyBinghamSolver
                    RcBingham = .ViscosityData.RcBinghamSolver

                Case ProjectModel.propertyTypeEnum.Constant
                    With SystemData.ViscosityData
                        SYbingham = .SyBinghamSolver
                        RcBingham = .RcBinghamSolver
                    End With
            End Select

            RBingham = (.IDFeet(GlobalDeclarations.diaChangeEnum.diaSolverReduced) * velocity * Density) / RcBingham
            ReBinghamPlastic = RBingham
        End With

    End Function

    ''' <summary>
    ''' Uses a bracketed Newton solve on [0, 1], with an analytic slope, to find the ratio Guess2 at
    ''' which the Herschel–Bulkley expression equals NHeHB. It then turns that ratio into the
    ''' returned critical Reynolds number.
    ''' </summary>
    Friend Function ReCriticalHerschelBulkley(ByRef PipeIndex As Object, NHeHB As Double) As Double

        Dim nHB As Single
        Dim Guess2 As Double
        Const loGuess2 As Double = 0.0# 'low limit
        Const hiGuess2 As Double = 1.0# 'hi limit
        Const ErrorLimit2 As Single = 0.000001 'This variable sets the accuracy of our answer
        Const MaxPhiEval2 As Integer = 10000 'Maximum number of times to evaluate function
        Const hiGuessLimit_e As Double = 0.99 'Used to limit the infinite solution for laminar HB friction factor.
        Dim ErrName As CommonRootFinders.RootFinderErrorEnum
        Dim PhiHigh_e, slope_e As Double
        Dim ValOut1_e, ValOut2_e As Double

        With PipeObj(PipeIndex)
            Select Case SystemData.VariableProperties
                Case ProjectModel.propertyTypeEnum.Variable
                    nHB = .ViscosityData.nHerschelBulkleySolver

                Case ProjectModel.propertyTypeEnum.Constant
                    With SystemData.ViscosityData
                        nHB = .nHerschelBulkleySolver
                    End With
            End Select

            With New CommonRootFinders.NewtonBracketed(loGuess2, hiGuess2, hiGuessLimit_e, MaxPhiEval2, ErrorLimit2)

                Do
                    Guess2 = .GetNextEvaluation(False)
                    ' Example: for n = 1 the coefficient 3232·3^1.5 is about 16,794, so the
                    ' equation becomes close to the x/(1−x)^3 = He/16800 form used in
                    ' f_HanksBingham.
                    Try
                        'Calculate the value to be solved.
                        PhiHigh_e = (3232.0# * ((2! + nHB) ^ ((2! + nHB) / (1! + nHB))) _
                                          * Guess2 ^ ((2! / nHB) - 1!) _
                                          / (nHB * (1.0# - Guess2) ^ ((2! / nHB) + 1!)) _
                                          - NHeHB)
                        ' The slope is the quotient-rule derivative of C·x^a / (n·(1−x)^b) with a
                        ' = 2/n − 1 and b = 2/n + 1. The constant NHeHB drops out of it.
                        slope_e = (3232.0# * ((2! + nHB) ^ ((2! + nHB) / (1! + nHB))) _
                        * ((1.0# - Guess2) ^ ((2! / nHB) + 1!) * ((2! / nHB) - 1!) * Guess2 ^ ((2! / nHB) - 2!) + Guess2 ^ ((2! / nHB) - 1!) * ((2! / nHB) + 1!) * (1.0# - Guess2) ^ ((2! / nHB))) _
                        / (nHB * (1.0# - Guess2) ^ ((4! / nHB) + 2!)))

                        'Pass the evaluation to the root finder.  'Now check the value and adjust Guess ranges.

                        .AddEvaluation(Guess2, PhiHigh_e, slope_e)

                    Catch ex As Exception
                        .AddErroredEvaluation(Guess2)

                    End Try
                Loop Until .IterationComplete(ErrName)

                If ErrName <> CommonRootFinders.RootFinderErrorEnum.NO_ERROR Then
                    SolveMod.SolverError = SolveMod.SolverErrorEnum.FRICTION_FACTOR_CONVERGENCE_ERROR
                End If

                'See Perry's Chemical Engineers Handbook p.5-19 and p.5-21
                'The Reynolds number corresponding to the experimental data fitting is the no-flow Reynolds number
                ValOut1_e = ((3! * nHB + 1!) ^ nHB) _
                     * (1.0# - Guess2) ^ (1! + nHB) * (((1.0# - Guess2) ^ 2.0#) / (3! * nHB + 1!) + 2.0# * Guess2 * (1.0# - Guess2) / (2! * nHB + 1!) + (Guess2 ^ 2.0#) / (1! + nHB)) ^ nHB

                ' Example: n = 1 with NHeHB = 0 gives a root of 0. ValOut1 is then 4·1·(1/4) = 1,
                ' and ValOut2 is 6464·3^1.5/16 ≈ 2,099.
                ValOut2_e = 6464! * nHB * ValOut1_e ^ (2! / nHB - 1!) _
                       * ((2! + nHB) ^ ((2! + nHB) / (1! + nHB))) _
                       / (((3! * nHB + 1!) ^ 2.0#) _
                       * ((1.0# - Guess2) ^ ((2! / nHB) + 1!)))

            End With

        End With


        ReCriticalHerschelBulkley = ValOut2_e

    End Function

    ''' <summary>
    ''' Returns 1.0 when the flow is zero. Otherwise it passes the generalized Reynolds number and n
    ''' to fPowerLawCalc.
    ''' </summary>
    Friend Function fPowerLaw(ByRef PipeIndex As Integer, ByRef mdot As Double) As Single
        Dim RK, velocity, Reynolds, ffer, Density As Single
        Dim K, N As Single

        With PipeObj(PipeIndex)
            Density = If(.rho > 0, .rho, SystemData.Density * Convert_To_lbm_ft3(SystemData.DensityUnits))
            Select Case SystemData.VariableProperties
                Case ProjectModel.propertyTypeEnum.Variable
                    K = .ViscosityData.KPowerLawSolver
                    N = .ViscosityData.nPowerLawSolver

                Case ProjectModel.propertyTypeEnum.Constant
                    With SystemData.ViscosityData
                        K = .KPowerLawSolver
                        N = .nPowerLawSolver
                    End With
            End Select

            velocity = Math.Abs(mdot) / (Density * .Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced))
            ' Returning at zero velocity keeps a Reynolds number of zero out of the friction
            ' correlation.
            If velocity > 0 Then
                Reynolds = RePowerLaw(PipeIndex, Math.Abs(mdot), False)
                fPowerLaw = fPowerLawCalc(Reynolds, N)
            Else
                fPowerLaw = 1.0#
            End If
        End With

    End Function

    ''' <summary>
    ''' Gathers everything fHerschelBulkleyCalc needs: the Herschel–Bulkley Reynolds number, the
    ''' Hedstrom number, the critical Reynolds number from ReCriticalHerschelBulkley, density,
    ''' velocity, and the value read from SyHerschelBulkleySolver, which is held in K.
    ''' </summary>
    Friend Function fHerschelBulkley(ByRef PipeIndex As Integer, ByRef mdot As Double) As Single
        Dim RK, velocity, ffer, ReC, HE, ReCriticalHB, Density As Single
        Dim Reynolds, NeHB As Double
        Dim K, N As Single
        With PipeObj(PipeIndex)
            Density = If(.rho > 0, .rho, SystemData.Density * Convert_To_lbm_ft3(SystemData.DensityUnits))
            'Calculate Reynolds and Hedstrom
            Select Case SystemData.VariableProperties
                Case ProjectModel.propertyTypeEnum.Variable
                    N = .ViscosityData.nHerschelBulkleySolver
                    K = .ViscosityData.SyHerschelBulkleySolver

                Case ProjectModel.propertyTypeEnum.Constant
                    With SystemData.ViscosityData
                        N = .nHerschelBulkleySolver
                        K = .SyHerschelBulkleySolver
                    End With
            End Select

            velocity = Math.Abs(mdot) / (Density * .Area(GlobalDeclarations.diaChangeEnum.diaSolverReduced))
            If velocity > 0 Then
                Reynolds = RePowerLaw(PipeIndex, Math.Abs(mdot), True)
                ' The extra parentheses pass a copy of PipeIndex, so even a ByRef parameter in the
                ' callee cannot change it.
                NeHB = HedstromNumberHB((PipeIndex))
                ReCriticalHB = ReCriticalHerschelBulkley(PipeIndex, NeHB)
                fHerschelBulkley = fHerschelBulkleyCalc(Reynolds, N, NeHB, ReCriticalHB, Density, velocity, K)
            Else
                fHerschelBulkley = 1.0#
            End If
        End With

    End Function

    ''' <summary>
    ''' Builds an error string for Chempak range flags 1 to 4. For any other flag ErrorString is
    ''' left as the caller passed it, and it is still shown if Display is True.
    ''' </summary>
    Friend Sub ChempakError(ByRef ErrorFlag As Integer, ByRef ErrorString As String, ByRef Display As Boolean, Optional UserUnits As String = "")

        Dim Units As String
        Dim CalcUnits As String
        Dim CVar1 As Single

        Select Case ErrorFlag

            Case 1  'Temperature below minimum
                ' UserUnits, when given, overrides the preferred units: index 7 for temperature
                ' and index 6 for pressure.
                If UserUnits <> "" Then
                    Units = UserUnits
                Else
                    Units = ParameterData.PreferredUnits(7)
                End If
                ' The limits are held in Deg. R and psia and are converted to the display units
                ' before being printed.
                CalcUnits = "Deg. R"
                CVar1 = ConvertTemperature(CP_LowTemp, CalcUnits, Units)
                ErrorString = "Temperature is below lower range of " & ToSTR(CVar1) & " " & Units

            Case 2  'Temperature above maximum
                If UserUnits <> "" Then
                    Units = UserUnits
                Else
                    Units = ParameterData.PreferredUnits(7)
                End If
                CalcUnits = "Deg. R"
                CVar1 = ConvertTemperature(CP_HighTemp, CalcUnits, Units)
                ErrorString = "Temperature is above upper range of " & ToSTR(CVar1) & " " & Units

            Case 3  'Pressure below minimum

                If UserUnits <> "" Then
                    Units = UserUnits
                Else
                    Units = ParameterData.PreferredUnits(6)
                End If
                CalcUnits = "psia"
                CVar1 = ConvertPressure(CP_LowPressure, CalcUnits, Units, -1)
                ErrorString = "Pressure is below lower range of " & ToSTR(CVar1) & " " & Units

            Case 4  'Pressure above maximum
                If UserUnits <> "" Then
                    Units = UserUnits
                Else
                    Units = ParameterData.PreferredUnits(6)
                End If
                CalcUnits = "psia"
                CVar1 = ConvertPressure(CP_HighPressure, CalcUnits, Units, -1)
                ErrorString = "Pressure is above upper range of " & ToSTR(CVar1) & " " & Units

        End Select
        If Display Then
            ShowMessage(ErrorString, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, Nothing, CType(-1, HelpSource.HelpEnum), MessageBoxDefaultButton.Button1, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Resets the event message count to zero and empties all three time-indexed lists together, so
    ''' none of them is left holding entries from an earlier run.
    ''' </summary>
    Friend Sub ClearTransientMessagesByTime()
        NumEventMessagesAllJcts = 0
        EventMessagesByTimeList.Clear()
        EventJctNumberByTimeList.Clear()
        EventMessagesActualTimeList.Clear()
    End Sub


End Module
