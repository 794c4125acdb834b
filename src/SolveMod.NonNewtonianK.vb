Option Strict Off
Option Explicit On

Imports CodeBase.MathLibrary
Imports CodeBase.Graph

Partial Module SolveMod

#Region "K Correction"

    ''' <summary>
    ''' Returns the multiplier for a Colebrook based K: at least 1 when the correction is applied,
    ''' and 1 in every other case. It always writes the correction value and the applied flag, to
    ''' the pipe when JctIndex is -1 and to the junction otherwise. Any LocalMdot at or below -1E+20
    ''' means no flow was supplied.
    ''' </summary>
    Friend Function GetKCorrectForNonnewtonian(ByRef JctIndex As Integer, ByRef PipeIndex As Integer, ByRef LossModel As Integer, Optional ByRef TimeStep As Integer = -1, Optional ByVal LocalMdot As Single = -1.2201901E+20F, Optional ByVal ForceNewtonian As Boolean = False) As Single
        '9/6/18 adding laminar and non-newtonian corrections by integrating the Colebrook equation with a simple function to correct for the value of Re.
        'The value of K returned by this function can then be used to replace the calculated value of K in the Colebrook based friction factor calculation.

        Dim FittingRe, MixedFactor, ReynoldsCorrection, KNL, KTurb As Single
        Dim LocalDensity As Single
        Dim Mu As Double
        Dim LegIndex As Integer

        Dim DoKCalcs As Boolean
        DoKCalcs = False

        ' Junctions whose type bit is not set in KCorrectForNonnewtonianJctsUsed get a factor of
        ' 1. Pipes pass -1 and skip this test.
        If JctIndex > 0 Then
            If GetBit(JctObj(JctIndex).JctType, SystemData.KCorrectForNonnewtonianJctsUsed) = False Then
                'The junction isn't included in the junctions allowed to be corrected.
                If JctIndex = -1 Then
                    'pipe
                    PipeObj(PipeIndex).LaminarOrNonNewtonianCorrectionValue = 1.0R
                    PipeObj(PipeIndex).LaminarOrNonNewtonianCorrectionWasApplied = False
                Else
                    'jct
                    JctObj(JctIndex).LaminarOrNonNewtonianCorrectionValue = 1.0R
                    JctObj(JctIndex).LaminarOrNonNewtonianCorrectionWasApplied = False
                End If
                Return CSng(1)
            End If
        End If

        If ForceNewtonian Then

            If JctIndex = -1 Then
                'pipe
                PipeObj(PipeIndex).LaminarOrNonNewtonianCorrectionValue = 1.0R
                PipeObj(PipeIndex).LaminarOrNonNewtonianCorrectionWasApplied = False
            Else
                'jct
                JctObj(JctIndex).LaminarOrNonNewtonianCorrectionValue = 1.0R
                JctObj(JctIndex).LaminarOrNonNewtonianCorrectionWasApplied = False
            End If

            Return CSng(1)
        End If

        ' The loss model chooses which bit of KCorrectForNonnewtonian enables the correction.
        ' Models not listed leave DoKCalcs False and get a factor of 1.
        Select Case LossModel
            Case Is = -1
                'user specific loss
                If GetBit(1, SystemData.KCorrectForNonnewtonian) Then
                    DoKCalcs = True
                End If
            Case Is = Enums.lossNum.LossUserFric, 7
                If GetBit(3, SystemData.KCorrectForNonnewtonian) Then
                    DoKCalcs = True
                End If
            Case Is = Enums.lossNum.lossDWMoody,
                 Enums.lossNum.lossHWScImp,
                 13

                If GetBit(2, SystemData.KCorrectForNonnewtonian) Then
                    DoKCalcs = True
                End If
            Case Is = Enums.lossNum.lossDWSwamee, Enums.lossNum.LossDWSwameeFriction,
                 Enums.lossNum.lossAverage
                If GetBit(4, SystemData.KCorrectForNonnewtonian) Then
                    DoKCalcs = True
                End If
        End Select

        If DoKCalcs Then
            'claculate the laminar or non-Newtonian K correction to be applied to the non-corrected Colebrook K factor
            'NOTE - this calculation will be based on the upstream leg flow rate; since the equivalent friction factor is a nonlinear function dependent on rate, we cannot average
            If LocalMdot > -1.0E+20 Then
                ' Mu holds a flow rate here, not a viscosity. Reynolds number and friction are
                ' both evaluated at this flow.
                Mu = LocalMdot 'designed for pipe model use where flow is known
            Else
                ' A negative TimeStep means steady state. PipeInWhichLeg may be signed, so its
                ' absolute value is the leg index.
                If TimeStep < 0 Then
                    'this is steady state, use the flow rate in the current kmatrix
                    LegIndex = Math.Abs(PipeObj(PipeIndex).PipeInWhichLeg)

                    Mu = SolverLegObj(LegIndex).FlowLeg
                Else
                    ' Sized to PipeIndex so that element PipeIndex exists for the single pipe
                    ' requested.
                    Dim OutputArray(PipeIndex) As Double
                    GetPipeOutputVars(OutputArray, Enums.pipeVarEnum.pipeVarFlowPipe, "", PipeIndex, False, False, TimeStep, False)
                    Mu = OutputArray(PipeIndex)
                End If
            End If

            If SystemData.KCorrectForNonnewtonianMethod = ComponentData.kcorrectTypeEnum.kcorrectATKF Then
                'calculate Re (Reynolds Number) with fluid viscosity 
                FittingRe = Re_Fathom(PipeIndex, Mu, True)

                ' With ATKF above ReTransTurb, and UseATKFInTurbulent off, no correction is made
                ' and the factor is 1.
                If FittingRe > SystemData.ReTransTurb And SystemData.UseATKFInTurbulent = False Then
                    'in the turbulent zone with ATKF, don't apply a correction 
                    If JctIndex = -1 Then
                        'pipe
                        PipeObj(PipeIndex).LaminarOrNonNewtonianCorrectionValue = 1.0R
                        PipeObj(PipeIndex).LaminarOrNonNewtonianCorrectionWasApplied = False
                    Else
                        'jct
                        JctObj(JctIndex).LaminarOrNonNewtonianCorrectionValue = 1.0R
                        JctObj(JctIndex).LaminarOrNonNewtonianCorrectionWasApplied = False
                    End If
                    Return 1.0F
                End If

                If FittingRe <= SystemData.ReTransLam Then
                    ReynoldsCorrection = 1
                Else
                    If SystemData.UseATKFInTurbulent Then
                        ReynoldsCorrection = 1
                    Else
                        ' The blend weight falls linearly from 1 at ReTransLam to 0 at
                        ' ReTransTurb. For example, with ReTransLam 2000, ReTransTurb 4000 and Re
                        ' 3000, the weight is (4000-3000)/(4000-2000) = 0.5.
                        ReynoldsCorrection = (SystemData.ReTransTurb - FittingRe) / (SystemData.ReTransTurb - SystemData.ReTransLam)
                    End If
                End If
            Else
                'non-ATKF methods use a full linear transition from laminar to turbulent
                ReynoldsCorrection = 1
            End If

            'calculate the non-corrected value of K to apply the correction to
            KNL = f_factor(PipeIndex, Mu, -1, False, -1, True, -1)

            'calculate the corrected K value to report or correct with. 
            Select Case SystemData.KCorrectForNonnewtonianMethod
                Case ComponentData.kcorrectTypeEnum.kcorrectPipeFriction
                    KTurb = f_factor(PipeIndex, Mu, -1, True, -1, True, -1)
                Case ComponentData.kcorrectTypeEnum.kcorrectATKF
                    'KTurb is based upon the same equation as the one used in ATKFRoughness
                    'f = K*(L*rho/D*pi^2/8)*abs(v) = K*(L/Area)*mu
                    Dim CDPipe As Pipe_Cls = PipeObj(PipeIndex)

                    If CDPipe.rho > 0 Then
                        LocalDensity = CDPipe.rho
                    Else
                        LocalDensity = 62.375F
                    End If

                    'the 8th is for converting from micropoise back to lbs/ft-s
                    Dim f As Double = 10 ^ 8 * ((CDPipe.Area(diaChangeEnum.diaSolverReduced) * PipeViscosity(PipeIndex))) / CDPipe.IDFeet(diaChangeEnum.diaSolverReduced)
                    CDPipe = Nothing

                    Select Case SystemData.ATKFMethod
                        Case ATKFMethodEnum.atkfOriginal
                            'f = K * (1/Area) * mu

                            'KTurb is based upon a nominal A106B pipe with a relative roughness of 0.00015, The roughness isn't exact but it should be close enough
                            KTurb = f_factor(PipeIndex, f, -1, True, CSng(1.0E+8), False, -1)
                        Case Else
                            ' A user roughness is used only when it is positive. Otherwise the
                            ' default 0.00015 applies.
                            If UserATKFRoughnessFeet > 0 Then
                                KTurb = f_factor(PipeIndex, f, -1, True, CSng(1.0E+8), False, UserATKFRoughnessFeet)
                            Else
                                'KTurb is based upon a nominal A106B pipe with a relative roughness of 0.00015, The roughness isn't exact but it should be close enough
                                KTurb = f_factor(PipeIndex, f, -1, True, CSng(1.0E+8), False, 0.00015F)
                            End If
                    End Select
                ' For any other method KTurb stays 0, so the positivity check below falls through
                ' to a factor of 1.
                Case Else
                    'should never hit the else condition
            End Select

            'apply the ratio as long as it meets minimal criteria.
            If KTurb > 0 And KNL > 0 Then
                If ReynoldsCorrection >= 1 Then
                    MixedFactor = KNL / KTurb
                Else
                    ' Blends the turbulent and uncorrected K. With KTurb 1, KNL 3 and a weight of
                    ' 0.5, KNL becomes 1*0.5 + 3*0.5 = 2, so the factor is 2.
                    KNL = KTurb * (1 - ReynoldsCorrection) + KNL * ReynoldsCorrection
                    MixedFactor = KNL / KTurb
                End If
                ' The factor is clamped to at least 1, so this correction can raise K but never
                ' lower it.
                If MixedFactor < 1 Then
                    MixedFactor = 1
                End If

                If JctIndex = -1 Then
                    'pipe
                    PipeObj(PipeIndex).LaminarOrNonNewtonianCorrectionValue = MixedFactor
                Else
                    'jct
                    JctObj(JctIndex).LaminarOrNonNewtonianCorrectionValue = MixedFactor
                End If

                ' The factor is stored for reporting either way, but it is returned only when
                ' KCorrectForNonnewtonianApplied is set. Otherwise the caller gets 1.
                If SystemData.KCorrectForNonnewtonianApplied Then
                    If JctIndex = -1 Then
                        'pipe
                        PipeObj(PipeIndex).LaminarOrNonNewtonianCorrectionWasApplied = True
                    Else
                        'jct
                        JctObj(JctIndex).LaminarOrNonNewtonianCorrectionWasApplied = True
                    End If
                    Return MixedFactor
                Else
                    'just report the value, don't apply it.
                    If JctIndex = -1 Then
                        'pipe
                        PipeObj(PipeIndex).LaminarOrNonNewtonianCorrectionWasApplied = False
                    Else
                        'jct
                        JctObj(JctIndex).LaminarOrNonNewtonianCorrectionWasApplied = False
                    End If
                    Return CSng(1)
                End If
            Else
                If JctIndex = -1 Then
                    'pipe
                    PipeObj(PipeIndex).LaminarOrNonNewtonianCorrectionValue = 1.0R
                    PipeObj(PipeIndex).LaminarOrNonNewtonianCorrectionWasApplied = False
                Else
                    'jct
                    JctObj(JctIndex).LaminarOrNonNewtonianCorrectionValue = 1.0R
                    JctObj(JctIndex).LaminarOrNonNewtonianCorrectionWasApplied = False
                End If
                Return CSng(1)
            End If
        Else
            'if not doing the k correction, still assign the value to 1.
            If JctIndex = -1 Then
                'pipe
                PipeObj(PipeIndex).LaminarOrNonNewtonianCorrectionValue = 1.0R
                PipeObj(PipeIndex).LaminarOrNonNewtonianCorrectionWasApplied = False
            Else
                'jct
                JctObj(JctIndex).LaminarOrNonNewtonianCorrectionValue = 1.0R
                JctObj(JctIndex).LaminarOrNonNewtonianCorrectionWasApplied = False
            End If
            Return CSng(1)
        End If
    End Function

    ''' <summary>
    ''' The additional loss K, scaled by DesignFactorLosses, is multiplied by the laminar or
    ''' non-Newtonian factor. The 3K term is added after that and is never corrected.
    ''' </summary>
    Friend Function GetPipeKFactor(ByRef PipeIndex As Integer, Optional ByVal LocalMdot As Single = -1.2201901E+20F) As Single
        'Return the K factor for the given pipe.

        Dim K As Single
        Dim LegIndex As Integer
        Dim Mu As Single, K3 As Single '11/3/17 added to add the 3k value to the K factor in the kmatrix.

        With PipeObj(PipeIndex)
            K = .AddLossK(True) * .DesignFactorLosses
            K3 = .AddLoss3K() * .DesignFactorLosses '11/3/17 added to add the 3k value to the K factor in the kmatrix.
        End With

        ' When K is zero no correction is computed, and PreviousFlow is left unchanged.
        If K > 0 Then
            If LocalMdot > -1.0E+20 Then
                Mu = LocalMdot 'designed for pipe model use where flow is known
            Else
                LegIndex = Math.Abs(PipeObj(PipeIndex).PipeInWhichLeg)

                ' FlowLeg is narrowed to Single. The cache compares this Single value with
                ' PreviousFlow.
                Mu = CSng(SolverLegObj(LegIndex).FlowLeg)
            End If

            ' The cached factor is reused only when a previous factor exists (a negative value
            ' means none), the flow is exactly equal to the flow used last time, and heat transfer
            ' is off. With heat transfer on, viscosity can change while the flow stays the same,
            ' so the factor must be recomputed.
            If PipeObj(PipeIndex).PreviousKCorrection >= CSng(0) AndAlso Mu = PipeObj(PipeIndex).PreviousFlow AndAlso Not IsHeatTransferModeled() Then
                'we have not changed the flow rate, so we can reuse the previous solution for K correction
                K *= PipeObj(PipeIndex).PreviousKCorrection
            Else
                'if changed or if the heat transfer is being modeled, the value must be recalculated because viscosity may have changed.
                PipeObj(PipeIndex).PreviousKCorrection = GetKCorrectForNonnewtonian(-1, PipeIndex, -1, -1, Mu, False)
                K *= PipeObj(PipeIndex).PreviousKCorrection

            End If
            ' Records the flow that the cached factor belongs to, for the equality test on the
            ' next call.
            PipeObj(PipeIndex).PreviousFlow = Mu
        End If

        Return K + K3 '11/3/17 Added K3 to the K value

    End Function

#End Region ' "K Correction"

#Region "AllZeroK"
    ''' <summary>
    ''' Returns True only if RJct gives exactly zero for every pipe at the junction, which includes
    ''' a junction with no pipes. It stops at the first nonzero value.
    ''' </summary>
    Friend Function AllZeroK(ByRef JctIndex As Integer, Optional ByVal TimeStep As Integer = -1, Optional ByVal UseOutputFile As Boolean = False) As Boolean
        Dim J, PIndex As Integer
        Dim Mu As Double
        Dim OutputArray(GlobalDeclarations.MaxPipeIndex) As Double

        ' The output file is read once for all pipes, into an array indexed by pipe index.
        If UseOutputFile Then GetPipeOutputVars(OutputArray, Enums.pipeVarEnum.pipeVarFlowPipe, "", 0, False, False, TimeStep, UseOutputFile)

        For J = 1 To JctObj(JctIndex).NumberOfPipes
            PIndex = JctObj(JctIndex).PipeIndex(J)
            If UseOutputFile Then
                Mu = OutputArray(PIndex)
            Else
                Mu = PipeObj(PIndex).OutputFlowPipe
            End If

            If RJct(JctIndex, PIndex, Mu, 0.0#, -1, 0.0F, False, False) <> CDbl(0) Then
                Return False
            End If
        Next J

        Return True
    End Function
#End Region

#Region "Closed By Tag List"

    ''' <summary>
    ''' ClosedByTag is overwritten with the first pipe's PipeClosedBy for this leg. The tags from
    ''' the first pipe of every other leg at the junction are then appended if not already present.
    ''' Changed is set to -1 only when something is appended, so the caller must initialise it.
    ''' </summary>
    Private Sub BuildClosedByTags(ByRef JctIndex As Integer, ByRef LegIndex As Integer, ByRef ClosedByTag As String, ByRef Changed As Integer)
        Dim P As Integer
        Dim FirstIndex As Integer
        Dim NewClosedByTag, ClosedByTagsToCheck As String
        Dim PointI, PointP, Point As Integer
        Dim ListToUpdate() As Boolean
        Dim J As Integer
        Dim PipeIndex As Integer

        'get the closed by tag for this pipe.
        'Then add the closed by tags of the first pipe of each other leg connected to the junction.

        FirstIndex = SolverLegObj(LegIndex).PipeIndex(1)
        ClosedByTag = PipeObj(FirstIndex).PipeClosedBy

        ' Indexed by leg number, so each leg at the junction is merged only once even if several
        ' of its pipes connect here.
        ReDim ListToUpdate(NumSolverLegObjs)

        'get all legs connected to that junction
        For J = 1 To JctObj(JctIndex).NumberOfPipes
            PipeIndex = Junction_Mod.GetNthPipeIndex(JctIndex, J, False)
            ' Non-positive indexes are skipped because they have no pipe object.
            If PipeIndex > 0 Then
                'not an eternal element
                P = PipeObj(PipeIndex).PipeInWhichLeg
                If P <> LegIndex And ListToUpdate(P) = False Then
                    'only bother with this ifwe haven't done this leg before and if the leg isn't the same as the one we are currently working on.
                    FirstIndex = SolverLegObj(P).PipeIndex(1)
                    NewClosedByTag = PipeObj(FirstIndex).PipeClosedBy
                    ListToUpdate(P) = True

                    While Not String.IsNullOrEmpty(NewClosedByTag)
                        ' The search starts at position 1, so each piece keeps its own leading J
                        ' or P. For example, "J3P12" splits into "J3" and then "P12".
                        PointI = NewClosedByTag.IndexOf("J", 1)
                        PointP = NewClosedByTag.IndexOf("P", 1)
                        If PointI = -1 Then
                            Point = PointP
                        ElseIf PointP = -1 Then
                            Point = PointI
                        ElseIf PointI < PointP Then
                            Point = PointI
                        Else
                            Point = PointP
                        End If
                        If Point = -1 Then
                            ClosedByTagsToCheck = NewClosedByTag
                            NewClosedByTag = ""
                        Else
                            ClosedByTagsToCheck = NewClosedByTag.Substring(0, Point)
                            NewClosedByTag = NewClosedByTag.Substring(Point)
                        End If

                        ' The tags gathered so far are searched for this piece as a whole tag. A
                        ' piece is appended only when it is not found.
                        If (ClosedByTag & "J").IndexOf(ClosedByTagsToCheck & "J") = -1 And ClosedByTag.IndexOf(ClosedByTagsToCheck & "P") = -1 Then
                            'not in the closed by list
                            ClosedByTag = ClosedByTag & ClosedByTagsToCheck
                            Changed = -1
                        End If
                    End While

                End If
            End If
        Next
    End Sub

#End Region

#Region "Temperature"

    ''' <summary>
    ''' Flow-weighted mean of the stagnation temperatures carried into the junction. For example, 2
    ''' lbm/s at 100 and 1 lbm/s at 130 give (200+130)/3 = 110. Returns 0 when nothing flows in.
    ''' </summary>
    Private Function CalcTRef(ByRef jct As Integer) As Single
        'calculate the average temperature coming into the junction
        Dim LegsAtJct As Integer
        Dim TotalInFlow, TRef As Single
        Dim T1, T0, TotEnthalpy As Single
        Dim P As Integer

        For LegsAtJct = 1 To JctObj(jct).NumLegsAtJct
            'check all pipes at the given junction to see if flow is in the junction
            Dim Leg As Integer = JctObj(jct).LegsAtJct(LegsAtJct)

            ' A leg flows into the junction when its signed entry and its flow have the same sign.
            ' A leg with zero flow has sign 0 and is never counted.
            If Math.Sign(JctObj(jct).LegsAtJctSigned(LegsAtJct)) = Math.Sign(SolverLegObj(Leg).FlowLeg) Then
                'the sign of the flow is coming into the junction.
                If JctObj(jct).LegsAtJctSigned(LegsAtJct) > 0 Then
                    'positive leg flow
                    P = SolverLegObj(Leg).LastPipeIndex(False)
                    TotalInFlow = TotalInFlow + Math.Abs(PipeObj(P).OutputFlowPipe)
                    ' With a positive signed entry the leg ends at this junction, so the outlet
                    ' (index 2) of its last pipe is used. Otherwise the inlet (index 1) of its
                    ' first pipe is used.
                    T0 = PipeObj(P).OutputTemperatureStag(2)
                    TotEnthalpy = TotEnthalpy + Math.Abs(PipeObj(P).OutputFlowPipe) * T0
                Else
                    'negative leg flow
                    P = SolverLegObj(Leg).PipeIndex(1)
                    TotalInFlow = TotalInFlow + Math.Abs(PipeObj(P).OutputFlowPipe)
                    T1 = PipeObj(P).OutputTemperatureStag(1)
                    TotEnthalpy = TotEnthalpy + Math.Abs(PipeObj(P).OutputFlowPipe) * T1
                End If
            End If
        Next

        ' Guards the division when no leg flows in.
        If TotalInFlow <> CSng(0) Then
            TRef = TotEnthalpy / TotalInFlow
        Else
            Return 0
        End If

        Return TRef

    End Function
#End Region


    ''' <summary>
    ''' Sets messages when pipes have flow reversals
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ChkForwardFlow()
        Dim flowNew() As Double
        Dim flowNewTrans(,) As Double
        Dim LossesAtPipe As String
        Dim addLoss As FittingLossItem.addlossCatEnum
        Dim numberOfUserLosses As Integer
        Dim KNLLoss As Integer
        Dim AddLossDefaultIndex As Integer
        Dim Loss2K As Single
        Dim TankThrowMini As Single
        Dim NumLosses As Integer
        Dim tmax As Double
        Dim tmaxstr As String
        Dim WarningNames As List(Of String)
        Dim showTimeEst As Boolean
        Dim PipeIndex As Integer
        Dim JctIndex As Integer
        Dim Pipe As Pipe_Cls
        Dim JctType As Integer
        Dim GetFirstFlow As Boolean

        GetFirstFlow = True
        For PipeMatrixRow = 1 To MaxPipeIndex
            PipeIndex = PipeIndexFromRow(PipeMatrixRow)
            Pipe = PipeObj(PipeIndex)
            If Not EmptyString(Pipe.PipeLossString) Then
                LossesAtPipe = Pipe.PipeLossString
                NumLosses = 1
                Do
                    ComponentData.AddLossMgr.ParseLossString(NumLosses, LossesAtPipe, addLoss, AddLossDefaultIndex, KNLLoss, Loss2K, TankThrowMini, numberOfUserLosses)
                    If AddLossDefaultIndex > 0 And AddLossDefaultIndex <> 800 Then
                        'write flow in this pipe.
                        If GetFirstFlow Then
                            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                                'this is a steady state run, get the steady state flow
                                ReDim flowNew(GlobalDeclarations.MaxPipeIndex)
                                GetPipeOutputVars(flowNew, 4, "lbm/sec", 0, False, True, -1, False)
                                tmax = flowNew(PipeIndex)
                            End If
                            GetFirstFlow = False
                        End If
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                            tmax = flowNew(PipeIndex) 'use the same calculation as output
                        Else
                            'transient, find the max flow for this pipe
                            ReDim flowNewTrans(PipeIndex, ComponentData.TransientControl.TotalTimeSteps)
                            GetPipeOutputVarsTimeRange(flowNewTrans, 4, "lbm/sec", PipeIndex, False, True, -1, -1)
                            GetMaxMin2D(flowNewTrans, ComponentData.objtypesEnum.objtypePipe, PipeIndex, 0, tmax, "", tmaxstr, -1, -1)
                        End If


                        If tmax < CSng(0) And tmax > GetSpecialOutputFlags(0, True) Then

                            'get the list of pipes to review
                            showTimeEst = False

                            WarningNames = New List(Of String)
                            WarningNames.Add(PipeObj(PipeIndex).NumberAndName(False, 1, False))

                            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                showTimeEst = True
                                ' Only XTS transient runs add the time text and set showTimeEst.
                                WarningNames.Add(AddParen(tmaxstr & " " & GetCustomDisplayUnit(Enums.tunitsEnum.tUnitsTime, OutputData.TimeFormat), False))
                            End If


                            MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeNegFlow, WarningNames, PipeObj(PipeIndex).Number, showTimeEst)
                            ' Only one reverse-flow warning is issued per pipe, however many
                            ' losses it carries.
                            Exit Do
                        End If
                    End If
                    ' A negative default index ends the scan of this pipe's loss string.
                    If AddLossDefaultIndex < 0 Then
                        Exit Do
                    End If
                Loop
            End If
            Pipe = Nothing
        Next PipeMatrixRow

        'see if any junctions have negative flows, if so, list them as an error.
        GetFirstFlow = True
        For JctMatrixRow = 1 To MaxJctIndex
            JctIndex = JctIndexFromRow(JctMatrixRow)
            JctType = JctObj(JctIndex).JctType
            ' The junction types listed with empty cases are never checked for reverse flow.
            Select Case JctType

                Case 1
                Case 2
                Case 4
                Case 7
                Case 16, 17
                Case 22 To 27
                Case Else
                    ' Type 9 is skipped unless JctIsPDCV reports it as a PDCV.
                    If JctObj(JctIndex).JctType = 9 And JctIsPDCV(JctIndex) = False Then
                        'let JctIsPDCV check to see if it's an RV leak, since only run with pump curve has flow into the tank.
                    Else
                        ' As with the pipes, steady junction flows are read once and then indexed
                        ' per junction.
                        If GetFirstFlow Then

                            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                                ReDim flowNew(GlobalDeclarations.MaxJctIndex)
                                GetJctOutputVars(flowNew, Enums.jctVarEnum.jctVarFlow, "", 0, False, -1, False, 3, True)
                                tmax = flowNew(JctIndex)
                            End If

                            GetFirstFlow = False
                        End If

                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                            tmax = flowNew(JctIndex)
                        Else
                            'transient, find the max flow for this pipe
                            ReDim flowNewTrans(JctIndex, ComponentData.TransientControl.TotalTimeSteps)
                            GetJctOutputVarsTimeRange(flowNewTrans, 29, "", JctIndex, False, -1, -1)
                            GetMaxMin2D(flowNewTrans, ComponentData.objtypesEnum.objtypeJct, JctIndex, 0, tmax, "", tmaxstr, -1, -1)
                        End If

                        'See if flow is negative. If so spew a message.
                        If tmax < CSng(0) And tmax > GetSpecialOutputFlags(0, True) Then

                            'get the list of pipes to review
                            showTimeEst = False

                            WarningNames = New List(Of String)
                            WarningNames.Add(JctObj(JctIndex).NumberAndName(False, 1, False))

                            If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                                showTimeEst = True
                                WarningNames.Add(AddParen(tmaxstr & " " & GetCustomDisplayUnit(Enums.tunitsEnum.tUnitsTime, OutputData.TimeFormat), False))
                            End If

                            MessageManager.addMessage(MessageMgr.messageTypeEnum.JctNegFlow, WarningNames, JctObj(JctIndex).Number, showTimeEst)
                        End If
                    End If

            End Select
        Next JctMatrixRow

        'check all the pump curve junctions flow > 0
        GetFirstFlow = True
        ' Pump flows are checked in a separate pass with their own GetFirstFlow. Unlike the
        ' junction pass, this check does not compare against GetSpecialOutputFlags.
        For JctMatrixRow = 1 To MaxJctIndex
            JctIndex = JctIndexFromRow(JctMatrixRow)
            Select Case JctObj(JctIndex).JctType

                Case ComponentData.junctionTypeEnum.junctionTypePDCV

                    If GetFirstFlow Then
                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                            'this is a steady state run, get the steady state flow
                            ReDim flowNew(GlobalDeclarations.MaxJctIndex)
                            GetJctOutputVars(flowNew, Enums.jctVarEnum.jctPumpFlow, "", 0, False, -1, False, 3, True)
                            tmax = flowNew(JctIndex)
                        End If
                        GetFirstFlow = False
                    End If

                    If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then
                        tmax = flowNew(JctIndex) 'use the same calculation as output
                    Else
                        'transient, find the max flow for this pipe
                        ReDim flowNewTrans(JctIndex, ComponentData.TransientControl.TotalTimeSteps)
                        GetJctOutputVarsTimeRange(flowNewTrans, 27, "", JctIndex, False, -1, -1)
                        GetMaxMin2D(flowNewTrans, ComponentData.objtypesEnum.objtypeJct, JctIndex, 0, tmax, "", tmaxstr, -1, -1)
                    End If

                    'See if flow is negative. If so spew a message.
                    If tmax < CSng(0) Then

                        'get the list of pipes to review
                        showTimeEst = False

                        WarningNames = New List(Of String)
                        WarningNames.Add(JctObj(JctIndex).NumberAndName(False, 1, False))

                        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS Then
                            showTimeEst = True
                            WarningNames.Add(AddParen(tmaxstr & " " & GetCustomDisplayUnit(Enums.tunitsEnum.tUnitsTime, OutputData.TimeFormat), False))
                        End If
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.JctNegFlow, WarningNames, JctObj(JctIndex).Number, showTimeEst)
                    End If
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Scans each shown, non-overflow tank at the output frequency. It reports the first step where
    ''' the output value falls below the bottom elevation, then reports every tank held in
    ''' TankOverflowDict.
    ''' </summary>
    Private Sub ChkTankDrainedOrOverflowingXTS()
        Dim JIndex As Integer
        Dim Empty, FullOrOverflowing As Boolean
        ' One-based: only element 1 is used.
        Dim TankIndices(1) As Integer
        Dim TankNetOutflow() As Double
        Dim TotalOverflow As Single
        Dim DrainedWarningNames As List(Of String)
        Dim OverflowWarningNames As List(Of String)
        Dim currentTimeText As String

        For JctMatrixRow = 1 To MaxJctIndex
            JIndex = JctIndexFromRow(JctMatrixRow)
            Empty = False
            FullOrOverflowing = False
            If JctObj(JIndex).JctType = ComponentData.junctionTypeEnum.junctionTypeTank AndAlso JctObj(JIndex).ShowInOutput <> 0 Then
                'Tank has net outflow (ft3/sec) is in this direction.
                TankIndices(1) = JIndex
                For Jstep = 0 To ComponentData.TransientControl.TotalTimeSteps Step ComponentData.TransientControl.Frequency
                    ' Cleared on each step, so a value from an earlier step cannot carry over.
                    ReDim TankNetOutflow(1)
                    GetTankSumOutputVars(1, TankIndices, TankNetOutflow, 4, "", 1, False, Jstep, False)
                    If Not Empty AndAlso JctObj(JIndex).JTank.TankType <> TankTypeEnum.InfiniteTank Then
                        If TankNetOutflow(1) < JctObj(JIndex).JTank.BottomTankElevationFt Then
                            'tank is empty
                            Empty = True
                            ' TotalOverflow holds the time step at which the tank first empties.
                            ' Exit For keeps it at that first step.
                            TotalOverflow = Jstep
                            Exit For
                        End If
                    End If
                Next Jstep
                'compose message for tank being drained when tank first becomes empty
                If Empty Then
                    DrainedWarningNames = New List(Of String)
                    DrainedWarningNames.Add(JctObj(JIndex).NumberAndName(False, 1, True))

                    currentTimeText = FORMOutput.CurrentTimeText(TotalOverflow, False)

                    ' The display unit is appended only when TimeFormat is not numeric.
                    DrainedWarningNames.Add(currentTimeText & If(IsNumeric(OutputData.TimeFormat), "", " " & GetCustomDisplayUnit(OutputData.TimeFormat)))
                    MessageManager.addMessage(MessageMgr.messageTypeEnum.TankDrained, DrainedWarningNames, JctObj(JIndex).Number, False)
                End If

            End If
        Next JctMatrixRow
        'create the tank overflow messages
        For Each TankIndex As Integer In TankOverflowDict.Keys
            OverflowWarningNames = New List(Of String)()
            OverflowWarningNames.Add(JctObj(TankIndex).NumberAndName(False, 1, True))
            OverflowWarningNames.Add(FORMOutput.CurrentTimeText(TankOverflowDict(TankIndex), False) & If(IsNumeric(OutputData.TimeFormat), "", " " & GetCustomDisplayUnit(OutputData.TimeFormat)))

            MessageManager.addMessage(MessageMgr.messageTypeEnum.TankOverflow, OverflowWarningNames, JctObj(TankIndex).Number, False)
        Next
    End Sub

End Module
