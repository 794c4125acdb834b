''' <summary>
''' The loss data the loss-type junctions share (valves, check and relief valves, orifice,
''' screen, venturi, general component, heat exchanger, elbow, spray): the loss model LossType
''' (GlobalDeclarations.ltype*: constant K, Cv, Kv, variable with a curve fit of pressure drop
''' against flow), the loss values, the curve (CurveFitType, CurveFitConstant(0-4) with its flow
''' and pressure types and units) and the restricted flow area. Their record follows the common
''' fields of JunctionTypeBase.
''' </summary>
Friend MustInherit Class JunctionLossTypeBase
    Inherits JunctionTypeBase

    Friend Const NumCurveFitConstants As Integer = 5

    Friend LossType As Integer
    ''' <summary>CurveFitType: 0 none, 1 polynomial, 2 table (curvefittypeEnums).</summary>
    Public CurveFitType As Integer
    Friend FlowType As Integer
    Friend FlowUnits As String = "None"
    Friend PressureType As Integer
    Friend PressureUnits As String = "None"
    Friend RestrictedArea As Single
    Friend RestrictedAreaUnits As String = "None"

    ''' <summary>Results accumulated over a transient (lbm and ft3).</summary>
    Friend OutputMassFlowAcc As Double
    Friend OutputVolFlowAcc As Double

    Private mvarLossValue(2) As Single
    Private mvarCurveFitConstant(NumCurveFitConstants - 1) As Single

    Protected Sub New(ByVal Code As Integer, ByVal MaxPipes As Integer)
        MyBase.New(Code, MaxPipes)
        JctHasRestrictedArea = True
    End Sub

    ''' <summary>The loss value (K, Cv, Kv or Cd by LossType) as entered; DiaType asks for the input or the solver's value, which are the same.</summary>
    Friend Property LossValue(Optional ByVal DiaType As diaChangeEnum = diaChangeEnum.diaInput) As Single
        Get
            Return mvarLossValue(0)
        End Get
        Set(ByVal Value As Single)
            mvarLossValue(0) = Value
        End Set
    End Property

    ''' <summary>Second and third loss values (the B and C of a three-constant loss model).</summary>
    Friend Property LossValue2(Optional ByVal DiaType As diaChangeEnum = diaChangeEnum.diaInput) As Single
        Get
            Return mvarLossValue(1)
        End Get
        Set(ByVal Value As Single)
            mvarLossValue(1) = Value
        End Set
    End Property

    Friend Property LossValue3(Optional ByVal DiaType As diaChangeEnum = diaChangeEnum.diaInput) As Single
        Get
            Return mvarLossValue(2)
        End Get
        Set(ByVal Value As Single)
            mvarLossValue(2) = Value
        End Set
    End Property

    ''' <summary>Curve fit constant Index (0-4) of the loss: DP (PressureUnits) = Σ c(i)·Q^i (FlowUnits).</summary>
    Friend Property CurveFitConstant(ByVal Index As Integer) As Single
        Get
            If Index < 0 Or Index >= NumCurveFitConstants Then Return 0
            Return mvarCurveFitConstant(Index)
        End Get
        Set(ByVal Value As Single)
            If Index >= 0 And Index < NumCurveFitConstants Then mvarCurveFitConstant(Index) = Value
        End Set
    End Property

    ''' <summary>The restricted flow area in square feet (0 when not entered).</summary>
    Friend ReadOnly Property RestrictedAreaSqFt As Single
        Get
            If Not UnitsExist(RestrictedAreaUnits) Then Return 0
            Return CSng(RestrictedArea * Convert_To_Feet_Squared(RestrictedAreaUnits))
        End Get
    End Property

    Protected Overrides Sub SetDefaults()
        LossType = 0
        CurveFitType = 0
        FlowType = ComponentData.ParameterData.FlowType
        FlowUnits = "None"
        PressureType = ComponentData.ParameterData.PressureType
        PressureUnits = "None"
        RestrictedArea = 0
        RestrictedAreaUnits = "None"
        Array.Clear(mvarLossValue, 0, mvarLossValue.Length)
        Array.Clear(mvarCurveFitConstant, 0, mvarCurveFitConstant.Length)
    End Sub

    Protected Overrides Sub WriteTypeFields(ByVal SB As System.Text.StringBuilder)
        AddField(SB, LossType)
        For i As Integer = 0 To 2
            AddField(SB, mvarLossValue(i))
        Next
        AddField(SB, CurveFitType)
        For i As Integer = 0 To NumCurveFitConstants - 1
            AddField(SB, mvarCurveFitConstant(i))
        Next
        AddField(SB, FlowType) : AddField(SB, FlowUnits)
        AddField(SB, PressureType) : AddField(SB, PressureUnits)
        AddField(SB, RestrictedArea) : AddField(SB, RestrictedAreaUnits)
    End Sub

    Protected Overrides Sub ReadTypeFields(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As Integer, ByRef ErrFlag As Integer)
        ReadField(DataString, IPos, SepType, LossType, ErrFlag)
        For i As Integer = 0 To 2
            ReadField(DataString, IPos, SepType, mvarLossValue(i), ErrFlag)
        Next
        ReadField(DataString, IPos, SepType, CurveFitType, ErrFlag)
        For i As Integer = 0 To NumCurveFitConstants - 1
            ReadField(DataString, IPos, SepType, mvarCurveFitConstant(i), ErrFlag)
        Next
        ReadField(DataString, IPos, SepType, FlowType, ErrFlag) : ReadField(DataString, IPos, SepType, FlowUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, PressureType, ErrFlag) : ReadField(DataString, IPos, SepType, PressureUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, RestrictedArea, ErrFlag) : ReadField(DataString, IPos, SepType, RestrictedAreaUnits, ErrFlag)
    End Sub

    Friend Overrides Sub SetupInitialSolverData(ByRef SolverType As analysisTypeEnum)
        OutputMassFlowAcc = 0
        OutputVolFlowAcc = 0
    End Sub

    ''' <summary>
    ''' The percent open at which the valve's Cv (or Kv) is CvValue, read backwards from an
    ''' open-percent table (X percent open, group CvGroup the Cv); -1 when the table has too few
    ''' points.
    ''' </summary>
    Protected Shared Function OpenPctFromTable(ByVal Table As RawDataSet, ByVal CvValue As Double, ByVal CvGroup As Integer) As Single
        If Table Is Nothing OrElse Table.NumDataPoints < 2 OrElse Table.NumYGroups < CvGroup Then Return -1
        Dim N As Integer = Table.NumDataPoints
        For i As Integer = 1 To N - 1
            Dim Y1 As Double = Table.YValue(i, CvGroup)
            Dim Y2 As Double = Table.YValue(i + 1, CvGroup)
            If (CvValue >= Math.Min(Y1, Y2) And CvValue <= Math.Max(Y1, Y2)) Then
                If Y2 = Y1 Then Return Table.XValue(i)
                Return CSng(Interpolate_Y(CvValue, Y1, Y2, Table.XValue(i), Table.XValue(i + 1)))
            End If
        Next
        ' Beyond the table: the nearer end.
        If Math.Abs(CvValue - Table.YValue(1, CvGroup)) < Math.Abs(CvValue - Table.YValue(N, CvGroup)) Then Return Table.XValue(1)
        Return Table.XValue(N)
    End Function

End Class
