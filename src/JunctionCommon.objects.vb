''' <summary>
''' The junction's solver, output and transient data that every junction type shares: leg
''' bookkeeping, state, initial guesses, results, events and the per-run set-up.
''' Internal units: psia, deg. R, lbm/s, feet.
''' </summary>
Partial Friend Class JunctionCommon

    ''' <summary>Model states beyond jctstatusEnum that ModelStatus takes.</summary>
    Friend Enum jctModelStatus
        modstatusBypassUserES = 20
        modstatusOutOfServiceZeroFlow = 21
        modstatusOutOfServiceZeroFlowES = 22
        modstatusOutOfServiceMinKvsset = 23
    End Enum

    ''' <summary>ModelStatus of a junction solved the classic way (flowing, no special state).</summary>
    Friend Enum solutionStateEnum
        ClassicMode = 0
    End Enum

    ''' <summary>Special conditions (SpecialCondition) beyond SpecCondEnum.</summary>
    Friend Enum specialConditionEnum
        FixedFlowValve = 3
    End Enum

    ' ---------------------------------------------------------------- model inputs (model file)
    ''' <summary>Initial guess of the pressure: type 0 head (feet), 1 pressure; with its units.</summary>
    Friend InitialPressure As Single
    Friend InitialPressureType As Integer = 1
    Friend InitialPressureUnits As String = "None"
    Friend InitialTemperature As Single
    Friend InitialTemperatureUnits As String = "None"
    Friend InitialCost As Single
    Friend ShowInOutput As Boolean = True
    Friend ShowInModelData As Boolean = True
    Friend Selected As Boolean
    Friend RawDataFileName As String = ""
    Friend SecondElevationUsed As Integer
    ''' <summary>Area ratio applied to the loss of the junction (base area over pipe area).</summary>
    Friend Property BaseAreaRatio As Single = 1.0F
    Friend JctOptimizationLevel As Integer
    Friend OptLinking As Integer
    Friend SolverCustomName As String = ""
    Friend SoundPowerLevel As Single
    Friend NumCostItems As Integer
    Friend CostItem As New List(Of JctCostItem) From {Nothing}
    Friend CostTypeAmount(10) As Single
    Friend OriginalTotalCost As Single
    Friend SolverCost As Single
    Friend DesignAlertSetID As New List(Of Integer) From {0}
    Friend GSCDesignVariableDirty As Boolean
    Friend GSCDesignVariableElevation As Boolean
    ''' <summary>Set by the workspace labels check of the run (see RUpdate).</summary>
    Friend WSLabelDefaultLocation As Boolean = True
    Friend IconIndex As Integer
    Friend IconRotation As Integer

    ' Transient data
    Friend TransEventFlag As Integer
    Friend JctHasEvents As Boolean
    Friend AbsoluteTime As Integer
    Friend EventStartTime As Single
    Friend TimeLastEvent As Single
    Friend TransientExists As Boolean
    Friend TransientDataExists As Boolean
    Friend TransientDataExtrapolated As Boolean
    Friend PctDependentValues As Integer
    Friend StartIndex As Integer
    Friend SpecialConditionForTimeStep As Integer
    Friend TransientData0 As New RawDataSet
    Friend TransientData1 As New RawDataSet
    Friend TransientData2 As New RawDataSet
    Private mvarRepeatTransient(2) As Boolean
    Private mvarEvents As New List(Of JctEvent) From {Nothing}
    Private mvarTransientMessages As New List(Of String)

    ' ---------------------------------------------------------------- solver data
    Friend FluidIndex As Integer = 1
    Friend FluidGroup As Integer
    Friend FluidPipeIndex As Integer
    Friend rho As Double = 62.4
    Friend ModelStatus As Integer
    Friend SolutionStatus As Integer
    Friend SpecialConditionSolver As Integer
    Friend JctClosedBy As String = ""
    ''' <summary>Net flow leaving the junction's node (lbm/s), e.g. a spray's discharge.</summary>
    Friend FlowJct As Double
    Friend JctInWhichLeg As Integer
    Friend LegPositionIndex As Integer
    Friend JctEqnNumber As Integer
    Friend JctDoneStatus As Integer
    Friend NumClosedLegsAtJct As Integer
    Friend LaminarOrNonNewtonianCorrectionValue As Single = 1.0F
    Friend LaminarOrNonNewtonianCorrectionWasApplied As Boolean
    Friend SystemCurveIsFixedFlow As Boolean
    Friend SystemCurveMdot As Double
    Friend SystemCurvePipeIndexWithFlow As Integer
    Private mvarLegs As New List(Of Integer) From {0}
    Private mvarPipeAreaForLossSqFt As Double

    ' ---------------------------------------------------------------- outputs
    Friend OutputPressureStag As Double
    Friend OldOutputPressureStag As Double
    Friend OutputTemperatureStag As Double
    Friend OutputTemperatureStatic As Double
    Friend InputTemperatureStag As Double
    Friend OutputMassFlowAcc As Double
    Friend OutputVolFlowAcc As Double
    Friend OutputMassFlowThruAcc As Double
    Friend OutputVolFlowThruAcc As Double
    Friend OutputGridRow As Integer
    Friend OutputTransGridStartRow As Integer
    Friend OutputSumTransGridStartRow As Integer
    Private mvarTempP, mvarTempT, mvarTempFlow As Double

    ' ---------------------------------------------------------------- connections

    ''' <summary>The largest pipe count the junction type allows.</summary>
    Friend ReadOnly Property MaxNumPipes As Integer
        Get
            Return mvarMaxNumPipes
        End Get
    End Property

    ''' <summary>Index in PipeObj of connected pipe Index, positive for a pipe flowing in, negative for one flowing out; 0 past NumberOfPipes, as PipeIndex.</summary>
    Friend ReadOnly Property PipeIndexSigned(ByVal Index As Integer) As Integer
        Get
            If Index > mvarNumberOfPipes Then Return 0
            Return If(mvarPipeNumber(Index) < 0, -mvarPipeIndex(Index), mvarPipeIndex(Index))
        End Get
    End Property

    ''' <summary>The connection number (1 to NumberOfPipes) of the pipe numbered PipeNum; 0 when it is not connected.</summary>
    Friend ReadOnly Property PipeConnectedAt(ByVal PipeNum As Integer) As Integer
        Get
            For k As Integer = 1 To mvarNumberOfPipes
                If Math.Abs(mvarPipeNumber(k)) = Math.Abs(PipeNum) Then Return k
            Next
            Return 0
        End Get
    End Property

    ''' <summary>Elevation in feet where the pipe numbered PipeNum connects (a tank's connection elevation, else the junction's).</summary>
    Friend ReadOnly Property PipeElevationFeet(ByVal PipeNum As Integer) As Single
        Get
            Dim k As Integer = PipeConnectedAt(PipeNum)
            If mvarJctType = 2 And k > 0 Then Return JTank.PipeElevFt(k)
            Return JctElevation(1)
        End Get
    End Property

    ''' <summary>The first connected pipe that flows in (open only when OpenOnly); 0 when none.</summary>
    Friend Function GetUpstreamPipeIndex(Optional ByVal OpenOnly As Boolean = False) As Integer
        For k As Integer = 1 To mvarNumberOfPipes
            If mvarPipeNumber(k) > 0 AndAlso mvarPipeIndex(k) > 0 Then
                If Not OpenOnly OrElse PipeObj(mvarPipeIndex(k)).ModelStatus <> jctstatusEnum.jctstatusClosed Then Return mvarPipeIndex(k)
            End If
        Next
        Return 0
    End Function

    ''' <summary>The first open pipe flowing in; with ByFlow the pipe's solved flow direction decides.</summary>
    Friend Function GetFirstOpenUpstreamPipeIndex(ByVal ByFlow As Boolean) As Integer
        For k As Integer = 1 To mvarNumberOfPipes
            Dim P As Integer = mvarPipeIndex(k)
            If P <= 0 Then Continue For
            If PipeObj(P).ModelStatus = jctstatusEnum.jctstatusClosed Then Continue For
            Dim FlowsIn As Boolean = mvarPipeNumber(k) > 0
            If ByFlow AndAlso PipeObj(P).OutputFlowPipe < 0 Then FlowsIn = Not FlowsIn
            If FlowsIn Then Return P
        Next
        Return 0
    End Function

    ''' <summary>Flow area in ft2 the junction's loss is based on (set by UpdatePipeAreaForLoss).</summary>
    Friend ReadOnly Property PipeAreaForLossSqFt As Double
        Get
            Return mvarPipeAreaForLossSqFt
        End Get
    End Property

    ''' <summary>The loss is based on the smallest connected pipe's area.</summary>
    Friend Sub UpdatePipeAreaForLoss(ByVal DiaType As diaChangeEnum)
        Dim A As Double = 0
        For k As Integer = 1 To mvarNumberOfPipes
            If mvarPipeIndex(k) <= 0 Then Continue For
            Dim PA As Double = PipeObj(mvarPipeIndex(k)).Area(DiaType)
            If A = 0 Or PA < A Then A = PA
        Next
        mvarPipeAreaForLossSqFt = A
    End Sub

    ''' <summary>Ratio of the largest to the smallest input diameter of the connected pipes (1 with one pipe).</summary>
    Friend ReadOnly Property AllLegDiameterRatioMax As Single
        Get
            Dim DMax As Double = 0, DMin As Double = 0
            For k As Integer = 1 To mvarNumberOfPipes
                If mvarPipeIndex(k) <= 0 Then Continue For
                Dim D As Double = PipeObj(mvarPipeIndex(k)).IDFeet(diaChangeEnum.diaInput)
                If D > DMax Then DMax = D
                If DMin = 0 Or D < DMin Then DMin = D
            Next
            If DMin <= 0 Then Return 1.0F
            Return CSng(DMax / DMin)
        End Get
    End Property

    ''' <summary>Density ratio of the loss data's reference fluid to Density (1 without reference data).</summary>
    Friend ReadOnly Property RefDensityRatio(ByVal Density As Double) As Double
        Get
            Return 1.0#
        End Get
    End Property

    ' ---------------------------------------------------------------- legs

    ''' <summary>
    ''' Registers a solver leg: negative when this is the leg's first junction, positive when it
    ''' is its last. Leg 0 clears the list. With CheckDuplicates a leg already listed is not added again.
    ''' </summary>
    Friend Sub AddLegToJct(ByVal Leg As Integer, Optional ByVal CheckDuplicates As Boolean = True)
        If Leg = 0 Then
            mvarLegs = New List(Of Integer) From {0}
            NumClosedLegsAtJct = 0
            Exit Sub
        End If
        If CheckDuplicates AndAlso mvarLegs.IndexOf(Leg, 1) > 0 Then Exit Sub
        mvarLegs.Add(Leg)
    End Sub

    Friend ReadOnly Property NumLegsAtJct As Integer
        Get
            Return mvarLegs.Count - 1
        End Get
    End Property

    Friend ReadOnly Property NumOpenLegsAtJct As Integer
        Get
            Return NumLegsAtJct - NumClosedLegsAtJct
        End Get
    End Property

    ''' <summary>Index of leg k (1 to NumLegsAtJct) in SolverLegObj; 0 past the last leg (a junction inside a leg has none).</summary>
    Friend ReadOnly Property LegsAtJct(ByVal k As Integer) As Integer
        Get
            If k < 0 Or k >= mvarLegs.Count Then Return 0
            Return Math.Abs(mvarLegs(k))
        End Get
    End Property

    ''' <summary>Leg k signed: positive when the junction is the leg's last junction; 0 past the last leg.</summary>
    Friend ReadOnly Property LegsAtJctSigned(ByVal k As Integer) As Integer
        Get
            If k < 0 Or k >= mvarLegs.Count Then Return 0
            Return mvarLegs(k)
        End Get
    End Property

    ' ---------------------------------------------------------------- state

    Private mvarJctState As Integer

    ''' <summary>The junction's state in the solver (jctstatusEnum), apart from its ModelStatus; set at the run's start as ModelStatus is. A relief valve's is its own ValveState: closed, else open.</summary>
    Friend Function GetJctState() As Integer
        If mvarJctType = 21 Then Return If(JReliefValve.ValveState = ReliefValve.CrackStateEnum.ValveClosed, jctstatusEnum.jctstatusClosed, jctstatusEnum.jctstatusOpen)
        Return mvarJctState
    End Function

    Friend Sub PutJctState(ByVal NewState As Integer)
        mvarJctState = NewState
    End Sub

    ''' <summary>True when the junction sets the pressure: a reference tank or an assigned pressure.</summary>
    Friend Function IsReferencePressure() As Boolean
        Select Case mvarJctType
            Case 2
                Return JTank.IsReferencePressure
            Case 4
                Return True
            Case Else
                Dim Result As Boolean = False
                IsReferencePressureOfType(Result)
                Return Result
        End Select
    End Function

    ''' <summary>The type objects of the other junction types answer IsReferencePressure here.</summary>
    Partial Private Sub IsReferencePressureOfType(ByRef Result As Boolean)
    End Sub

    ''' <summary>
    ''' Readies the junction for a run: its special condition and status, cleared legs and
    ''' results (transient messages when ClearMessagesFlag), the loss area; then the type object's own set-up.
    ''' </summary>
    Friend Sub SetupInitialSolverData(ByRef SolverType As analysisTypeEnum, Optional ByVal ClearMessagesFlag As Boolean = True)
        SpecialConditionSolver = SpecialCondition
        ModelStatus = If(SpecialCondition = SpecCondEnum.SPECIAL_CLOSED, jctstatusEnum.jctstatusClosed, jctstatusEnum.jctstatusFlowing)
        JctClosedBy = If(ModelStatus = jctstatusEnum.jctstatusClosed, "J" & ToSTR(Number), "")
        mvarJctState = ModelStatus
        SolutionStatus = 0
        FlowJct = 0
        JctInWhichLeg = 0
        LegPositionIndex = 0
        JctEqnNumber = 0
        JctDoneStatus = 0
        AddLegToJct(0)
        LaminarOrNonNewtonianCorrectionValue = 1.0F
        LaminarOrNonNewtonianCorrectionWasApplied = False
        TransientDataExtrapolated = False
        If ClearMessagesFlag Then ClearTransientMessages()
        UpdatePipeAreaForLoss(diaChangeEnum.diaSolverReduced)
        Select Case mvarJctType
            Case 2
                JTank.SetupInitialSolverData(SolverType)
            Case 18
                JJetPump.SetupInitialSolverData(SolverType)
            Case Else
                SetupInitialSolverDataOfType(SolverType)
        End Select
    End Sub

    ''' <summary>The set-up of the other junction types' objects (their partial file implements it).</summary>
    Partial Private Sub SetupInitialSolverDataOfType(ByRef SolverType As analysisTypeEnum)
    End Sub

    ''' <summary>Clears the results of a run.</summary>
    Friend Sub ClearOutput()
        OutputPressureStag = 0 : OutputTemperatureStag = 0 : OutputTemperatureStatic = 0
        FlowJct = 0
        OutputMassFlowAcc = 0 : OutputVolFlowAcc = 0 : OutputMassFlowThruAcc = 0 : OutputVolFlowThruAcc = 0
        SolutionStatus = 0
    End Sub

    Friend Sub SaveRecentOutputToTempVars()
        mvarTempP = OutputPressureStag : mvarTempT = OutputTemperatureStag : mvarTempFlow = FlowJct
    End Sub

    Friend Sub LoadRecentOutputFromTempVars()
        OutputPressureStag = mvarTempP : OutputTemperatureStag = mvarTempT : FlowJct = mvarTempFlow
    End Sub

    ''' <summary>
    ''' Copies another junction into this one: its model record (through BuildData and
    ''' ParseData), then its solver state. This junction keeps its index. CopyMode is kept for the callers.
    ''' </summary>
    Friend Sub CopyMeFrom(ByVal Other As JunctionCommon, Optional ByVal CopyMode As Integer = 0)
        Dim KeepIndex As Integer = mvarJctIndex
        Dim ErrFlag As Integer
        ParseData(Other.BuildData(), ErrFlag)
        JctIndex = KeepIndex
        NumberOfPipes = Other.NumberOfPipes
        For k As Integer = 1 To Other.NumberOfPipes
            mvarPipeNumber(k) = Other.PipeNumber(k)
            mvarPipeIndex(k) = Other.PipeIndex(k)
        Next
        InitialPressure = Other.InitialPressure : InitialPressureType = Other.InitialPressureType
        InitialPressureUnits = Other.InitialPressureUnits
        InitialTemperature = Other.InitialTemperature : InitialTemperatureUnits = Other.InitialTemperatureUnits
        ModelStatus = Other.ModelStatus : mvarJctState = Other.GetJctState : SpecialConditionSolver = Other.SpecialConditionSolver
        JctClosedBy = Other.JctClosedBy : FlowJct = Other.FlowJct
        OutputPressureStag = Other.OutputPressureStag : OutputTemperatureStag = Other.OutputTemperatureStag
        SystemCurveIsFixedFlow = Other.SystemCurveIsFixedFlow : SystemCurveMdot = Other.SystemCurveMdot
        SystemCurvePipeIndexWithFlow = Other.SystemCurvePipeIndexWithFlow
    End Sub

    ''' <summary>
    ''' The run-consistency factor of the template junction (AllJctTypeObj): StartSolver stores
    ''' InitialPressure, InitialTemperature/2 and InitialCost/3 once; with Mode -2 the factor is
    ''' (2·OutputTemperatureStag + 3·SolverCost) / (2·OutputPressureStag), 1 when the three agree
    ''' and 0 when nothing was stored. RUpdate scales leg resistances by it.
    ''' </summary>
    Friend Function CheckAndSetIconColors(ByVal Mode As Integer) As Single
        If Mode <> -2 Then Return 1.0F
        If OutputPressureStag = 0 Then Return 0.0F
        Return CSng((2.0# * OutputTemperatureStag + 3.0# * SolverCost) / (2.0# * OutputPressureStag))
    End Function

    ' ---------------------------------------------------------------- costs, alerts

    Friend Function GetCostForType(ByVal CostType As Integer) As Single
        If CostType >= 0 And CostType <= CostTypeAmount.GetUpperBound(0) Then Return CostTypeAmount(CostType)
        Return 0
    End Function

    Friend ReadOnly Property NumDesignAlerts As Integer
        Get
            Return DesignAlertSetID.Count - 1
        End Get
    End Property

    ''' <summary>Every alert of the junction's sets on output parameter ParamID; ObjType (the transient object kind) is kept for the callers.</summary>
    Friend Function GetAllXTSJunctionDesignAlertsMatchingGraphParam(ByVal ParamID As Integer, ByVal ObjType As ComponentData.objtypesEnum) As List(Of Tuple(Of String, MaxMinEnum, Single))
        Return DesignAlertsMatching(DesignAlertSetID, ParamID)
    End Function

    ''' <summary>True when goal seek uses a variable of type VarType on this junction.</summary>
    Friend Function IsGSCVariableTypeUsed(ByVal VarType As Integer) As Boolean
        Return GSCManager.IsJctaGSCVariableType(Number, VarType)
    End Function

    ' ---------------------------------------------------------------- transient

    ''' <summary>True: transient data table Index repeats.</summary>
    Friend Property RepeatTransient(ByVal Index As Integer) As Boolean
        Get
            Return mvarRepeatTransient(Index)
        End Get
        Set(ByVal Value As Boolean)
            mvarRepeatTransient(Index) = Value
        End Set
    End Property

    Friend Sub AddTransientMessage(ByVal Msg As String, ByVal TimeSeconds As Single)
        mvarTransientMessages.Add(ToSTR(TimeSeconds) & ": " & Msg)
    End Sub

    Friend Sub ClearTransientMessages()
        mvarTransientMessages.Clear()
    End Sub

    Friend ReadOnly Property NumTransientMessages As Integer
        Get
            Return mvarTransientMessages.Count
        End Get
    End Property

    ''' <summary>Readies the transient data: events reset and the data flags taken from the tables.</summary>
    Friend Sub SetupTransientData(ByVal ResetEvents As Boolean)
        If ResetEvents Then
            TimeLastEvent = 0
            EventStartTime = 0
            SpecialConditionForTimeStep = SpecialConditionSolver
        End If
        JctHasEvents = mvarEvents.Count > 1
    End Sub

    ''' <summary>At the end of a time step the step's special condition becomes the solver's.</summary>
    Friend Sub TransientUpdate()
        SpecialConditionSolver = SpecialConditionForTimeStep
    End Sub

    ''' <summary>Adds an event condition (object tags, parameter, location, operator, start time).</summary>
    Friend Sub AddEvent(ByVal NewEvent As JctEvent)
        mvarEvents.Add(NewEvent)
        JctHasEvents = True
    End Sub

    Friend ReadOnly Property EventFirstObject(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).FirstObject
        End Get
    End Property

    Friend Property EventFirstObjectIndex(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).FirstObjectIndex
        End Get
        Set(ByVal Value As Integer)
            mvarEvents(Index).FirstObjectIndex = Value
        End Set
    End Property

    Friend ReadOnly Property EventFirstLocation(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).FirstLocation
        End Get
    End Property

    Friend ReadOnly Property EventSecondObject(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).SecondObject
        End Get
    End Property

    Friend Property EventSecondObjectIndex(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).SecondObjectIndex
        End Get
        Set(ByVal Value As Integer)
            mvarEvents(Index).SecondObjectIndex = Value
        End Set
    End Property

    Friend ReadOnly Property EventSecondLocation(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).SecondLocation
        End Get
    End Property

    ''' <summary>The event's trigger value in solver units.</summary>
    Friend Property EventValueSolver(ByVal Index As Integer) As Single
        Get
            Return mvarEvents(Index).ValueSolver
        End Get
        Set(ByVal Value As Single)
            mvarEvents(Index).ValueSolver = Value
        End Set
    End Property

    Friend ReadOnly Property EventParameter(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).Parameter
        End Get
    End Property

    Friend ReadOnly Property EventOperator(ByVal Index As Integer) As Integer
        Get
            Return mvarEvents(Index).EventOperator
        End Get
    End Property

    ' ---------------------------------------------------------------- model file

    ''' <summary>
    ''' The shared solver inputs of the junction record, after the type's record: InitialPressure,
    ''' InitialPressureType, InitialPressureUnits, InitialTemperature, InitialTemperatureUnits.
    ''' </summary>
    Private Function BuildSolverData() As String
        Dim SB As New System.Text.StringBuilder
        SB.Append("," & CDecimalWrite(ToSTR(InitialPressure)))
        SB.Append("," & CDecimalWrite(ToSTR(InitialPressureType)))
        SB.Append("," & InitialPressureUnits.Trim)
        SB.Append("," & CDecimalWrite(ToSTR(InitialTemperature)))
        SB.Append("," & InitialTemperatureUnits.Trim)
        Return SB.ToString
    End Function

    ''' <summary>Reads what BuildSolverData writes from IPos on; a record that ends before them keeps the defaults.</summary>
    Private Sub ParseSolverData(ByVal DataString As String, ByRef IPos As Integer, ByRef ErrFlag As Integer)
        Dim Sep As GlobalDeclarations.sepTypeEnum = GlobalDeclarations.sepTypeEnum.SepTypeComma
        Dim FieldErr As Integer
        If IPos > DataString.Length Then Exit Sub
        GetSingleData(DataString, IPos, Sep, InitialPressure, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, InitialPressureType, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, InitialPressureUnits, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, InitialTemperature, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, InitialTemperatureUnits, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
    End Sub

End Class

''' <summary>One event condition of a junction's transient.</summary>
Friend Class JctEvent
    Friend FirstObject As Integer
    Friend FirstObjectIndex As Integer
    Friend FirstLocation As Integer
    Friend SecondObject As Integer
    Friend SecondObjectIndex As Integer
    Friend SecondLocation As Integer
    Friend ValueSolver As Single
    Friend Parameter As Integer
    Friend EventOperator As Integer
End Class

''' <summary>One cost database item of a junction.</summary>
Friend Class JctCostItem
    Friend CostDBDesc As String = ""
    Friend CostDBIndex As Integer
    Friend CostFileName As String = ""
End Class
