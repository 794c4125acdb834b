''' <summary>
''' Relief valve junction data (type code 21, JunctionCommon.JReliefValve): a valve that opens at its
''' crack pressure (CrackPressure, CrackPressureType: inlet pressure or a difference across the
''' valve, or at a remote pipe with UseRemoteSensing), flows with its loss (Cv) and closes again at
''' the blowdown pressure. ValveType (valveTypeEnum): 1 internal (in-line), 2 exit to a back
''' pressure (BackPressure), 3 discharge (the junction against P_Exit). The Pr* fields hold the pressures in psia (psid for
''' the *Diff ones) for the run.
''' </summary>
Partial Friend Class ReliefValve
    Inherits JunctionLossTypeBase

    Friend ValveType As Integer
    Friend CrackPressure As Single
    ''' <summary>CrackPressureTypeEnum: 0 a head, 1 a pressure (the crack, blowdown and back pressures alike).</summary>
    Friend CrackPressureType As Integer
    Friend CrackPressureUnits As String = "None"
    Friend BlowdownPressure As Single
    Friend BlowdownPressureUnits As String = "None"
    Friend OverPressure As Single
    Friend OverPressureUnits As String = "None"
    Friend BackPressure As Single
    Friend BackPressureType As Integer
    Friend BackPressureUnits As String = "None"
    ''' <summary>A balanced valve is not affected by the back pressure.</summary>
    Friend Balanced As Boolean
    ''' <summary>Opening model: 0 instant, 1 proportional, 2 by data.</summary>
    Friend OpeningType As Integer
    Friend ClosingType As Integer
    ''' <summary>The Cv of the fully open valve.</summary>
    Friend MaxCv As Single
    Friend FlowAreaUnits As String = "None"
    Friend FlowArea As Single
    ''' <summary>DPSetPtDefnType_Enum: what the Cv data are a function of.</summary>
    Friend VariableDataType As Integer
    ''' <summary>effectiveorfareaSourceEnum: where the effective orifice area comes from (user, API 526).</summary>
    Friend CdADataSource As Integer
    Friend UseRemoteSensing As Boolean
    Friend RemoteLocationType As Integer
    Friend RemotePipeNumber As Integer
    Friend RemoteSetpointHigh As Single
    Friend RemoteSetpointHighUnits As String = "None"
    Friend RemoteSetpointLow As Single
    Friend RemoteSetpointLowUnits As String = "None"
    Friend UseSurgeAnticipation As Boolean
    Friend PrCrack As Single
    Friend PrCrackDiff As Single
    Friend PrCrackLow As Single
    Friend PrBlowdown As Single
    Friend PrBlowdownDiff As Single
    Friend PrOverpressure As Single
    Friend PrOverpressureDiff As Single
    Friend BackPressureSolver As Single
    Friend FlowAreaSolver As Single
    Friend DPValve As Single
    Friend MDotSpray As Double
    Friend RSpray As Single
    Friend LastCv As Single
    Friend InternalBalancedRelaxation As Single = 1.0F
    Friend OpenedOnHighPressure As Boolean
    Friend OpenedOnLowPressure As Boolean
    ''' <summary>CrackStateEnum: 1 closed, 0 open (SpecialJctStatus opens a valve by setting 0).</summary>
    Friend ValveState As Integer

    Friend Sub New()
        MyBase.New(21, 2)
    End Sub

    Protected Overrides Sub SetDefaults()
        MyBase.SetDefaults()
        ValveType = 0
        CrackPressure = 0
        CrackPressureType = 0
        CrackPressureUnits = "None"
        BlowdownPressure = 0
        BlowdownPressureUnits = "None"
        OverPressure = 0
        OverPressureUnits = "None"
        BackPressure = 0
        BackPressureType = 0
        BackPressureUnits = "None"
        Balanced = False
        OpeningType = 0
        ClosingType = 0
        MaxCv = 0
        FlowAreaUnits = "None"
        FlowArea = 0
        VariableDataType = 0
        CdADataSource = 0
        UseRemoteSensing = False
        RemoteLocationType = 0
        RemotePipeNumber = 0
        RemoteSetpointHigh = 0
        RemoteSetpointHighUnits = "None"
        RemoteSetpointLow = 0
        RemoteSetpointLowUnits = "None"
        UseSurgeAnticipation = False
    End Sub

    Protected Overrides Sub WriteTypeFields(ByVal SB As System.Text.StringBuilder)
        MyBase.WriteTypeFields(SB)
        AddField(SB, ValveType)
        AddField(SB, CrackPressure)
        AddField(SB, CrackPressureType)
        AddField(SB, CrackPressureUnits)
        AddField(SB, BlowdownPressure)
        AddField(SB, BlowdownPressureUnits)
        AddField(SB, OverPressure)
        AddField(SB, OverPressureUnits)
        AddField(SB, BackPressure)
        AddField(SB, BackPressureType)
        AddField(SB, BackPressureUnits)
        AddField(SB, Balanced)
        AddField(SB, OpeningType)
        AddField(SB, ClosingType)
        AddField(SB, MaxCv)
        AddField(SB, FlowAreaUnits)
        AddField(SB, FlowArea)
        AddField(SB, VariableDataType)
        AddField(SB, CdADataSource)
        AddField(SB, UseRemoteSensing)
        AddField(SB, RemoteLocationType)
        AddField(SB, RemotePipeNumber)
        AddField(SB, RemoteSetpointHigh)
        AddField(SB, RemoteSetpointHighUnits)
        AddField(SB, RemoteSetpointLow)
        AddField(SB, RemoteSetpointLowUnits)
        AddField(SB, UseSurgeAnticipation)
    End Sub

    Protected Overrides Sub ReadTypeFields(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As Integer, ByRef ErrFlag As Integer)
        MyBase.ReadTypeFields(DataString, IPos, SepType, ErrFlag)
        ReadField(DataString, IPos, SepType, ValveType, ErrFlag)
        ReadField(DataString, IPos, SepType, CrackPressure, ErrFlag)
        ReadField(DataString, IPos, SepType, CrackPressureType, ErrFlag)
        ReadField(DataString, IPos, SepType, CrackPressureUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, BlowdownPressure, ErrFlag)
        ReadField(DataString, IPos, SepType, BlowdownPressureUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, OverPressure, ErrFlag)
        ReadField(DataString, IPos, SepType, OverPressureUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, BackPressure, ErrFlag)
        ReadField(DataString, IPos, SepType, BackPressureType, ErrFlag)
        ReadField(DataString, IPos, SepType, BackPressureUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, Balanced, ErrFlag)
        ReadField(DataString, IPos, SepType, OpeningType, ErrFlag)
        ReadField(DataString, IPos, SepType, ClosingType, ErrFlag)
        ReadField(DataString, IPos, SepType, MaxCv, ErrFlag)
        ReadField(DataString, IPos, SepType, FlowAreaUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, FlowArea, ErrFlag)
        ReadField(DataString, IPos, SepType, VariableDataType, ErrFlag)
        ReadField(DataString, IPos, SepType, CdADataSource, ErrFlag)
        ReadField(DataString, IPos, SepType, UseRemoteSensing, ErrFlag)
        ReadField(DataString, IPos, SepType, RemoteLocationType, ErrFlag)
        ReadField(DataString, IPos, SepType, RemotePipeNumber, ErrFlag)
        ReadField(DataString, IPos, SepType, RemoteSetpointHigh, ErrFlag)
        ReadField(DataString, IPos, SepType, RemoteSetpointHighUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, RemoteSetpointLow, ErrFlag)
        ReadField(DataString, IPos, SepType, RemoteSetpointLowUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, UseSurgeAnticipation, ErrFlag)
    End Sub

    ''' <summary>Cv against the pressure difference (solver units) for an opening by data.</summary>
    Friend RawDataSetCv As New RawDataSet

    ''' <summary>Relief valve kinds (ValveType); several names for each, as the callers use them: 1 in-line (ReliefValveStateChange
    ''' reads its second pipe), 2 exit to a back pressure (pipe end against P_Exit), 3 discharge (junction against P_Exit).</summary>
    Friend Enum valveTypeEnum
        Angle_Valve = 1
        Ball_Valve = 2
        Gate_Valve = 3
        ReliefValveType_5 = 2
        ReliefValveType_6 = 2
    End Enum

    Friend Enum rvTypeEnum
        Spring = 0
        PVB = 1
        Bullet = 2
    End Enum

    Friend Enum CrackPressureTypeEnum
        Head = 0
        Pressure = 1
    End Enum

    Friend Enum CrackStateEnum
        ValveClosed = 1
        ValveOpen = 0
    End Enum

    Friend Enum tattributeEnum
        open = 0
    End Enum

    ''' <summary>ClosingType values.</summary>
    Friend Enum ClosingTypeEnum
        ClosedWhenPRVCTLVDoesControl = 1
    End Enum

    Friend Overrides Sub SetupInitialSolverData(ByRef SolverType As analysisTypeEnum)
        MyBase.SetupInitialSolverData(SolverType)
        Dim Rho As Double = JctDensity()
        BackPressureSolver = 0
        If UnitsExist(BackPressureUnits) Then
            If IsUnitsInFamily(0, BackPressureUnits) Then
                BackPressureSolver = CSng(ConvertPressure(BackPressure * Convert_To_Feet(BackPressureUnits) * Rho * SolverGravity() * SolveMod.pCon, "psig", "", -1))
            Else
                BackPressureSolver = CSng(ConvertPressure(BackPressure, BackPressureUnits, "", -1))
            End If
        End If
        FlowAreaSolver = 0
        If UnitsExist(FlowAreaUnits) Then FlowAreaSolver = CSng(FlowArea * Convert_To_Feet_Squared(FlowAreaUnits))
        DPValve = 0 : MDotSpray = 0 : RSpray = 0
        LastCv = MaxCv
        InternalBalancedRelaxation = 1.0F
        OpenedOnHighPressure = False : OpenedOnLowPressure = False
        ValveState = CrackStateEnum.ValveClosed
    End Sub

    ''' <summary>API 526 orifice letter of the valve (0 D, 1 E, … 13 T; Get_API526_DesignationText) when its area comes from API 526.</summary>
    Friend API526Designation As Integer

End Class
