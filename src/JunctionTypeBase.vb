''' <summary>
''' What every junction type object other than Tank and JetPump shares (JunctionCommon holds one
''' of each: JPump, JValve, …): the back pointer ParentJctIndex, the type's flags and name, the
''' per-pipe loss factors K_In/K_Out, and the type's record in the model file. The record is a
''' fragment appended to the junction's own record, each field written as "," &amp; value (so it
''' starts with a comma), in the style of Tank and JetPump: the per-pipe K_In, K_Out when the type
''' has pipe values, then the type's own fields (WriteTypeFields/ReadTypeFields), then the
''' optimisation flag and cost description unless CustomJctDataOnly.
''' </summary>
Friend MustInherit Class JunctionTypeBase

    ''' <summary>Index of the owning junction in JctObj; negative on a window's work copy, 0 on none.</summary>
    Public ParentJctIndex As Integer
    Friend JctTypeName As String = ""
    Friend JctTypeVerNum As Integer = 1
    Friend NumJctTypePopUpLines As Integer

    Friend JctHasPipeValues As Boolean
    Friend JctHasRestrictedArea As Boolean
    Friend JctHasCostData As Boolean = True
    Friend JctHasConstraints As Boolean
    Friend JctSupportsSpecialCondition As Boolean = True
    Friend JctHasEvents As Boolean
    Friend JctSupportsTransientData As Boolean
    Friend JctDirectionalType As Boolean = True
    Friend JctSupportsReferencePressure As Boolean

    ''' <summary>Which pipe's area the loss is based on (BaseAreaTypeEnum; 0 = upstream).</summary>
    Public BaseAreaType As Integer
    ''' <summary>Factor on the type's loss (1 = as entered); Public, as FindKFactor reads it late-bound through SpecificJunctionType.</summary>
    Public LossMultiplierValue As Single = 1.0F
    ''' <summary>False when the energy balance at the junction is not enforced.</summary>
    Friend BalanceEnergy As Boolean = True
    ''' <summary>Cost library entry ("NA" = none) and optimisation flag (OptimizeFlagEnum).</summary>
    Friend JctCostDBDesc As String = "NA"
    Friend OptimizeFlag As Integer

    Private mvarTransientSpecialCondition As Integer = -1
    Private mvarNumJctTypePipes As Integer
    Private mvarKIn(0) As Single
    Private mvarKOut(0) As Single

    ''' <summary>The most pipes a junction of this type takes (InitializeJctType hands it on).</summary>
    Protected MaxNumPipesOfType As Integer = 25
    ''' <summary>The type code (1-29) this object stands for.</summary>
    Protected TypeCode As Integer

    Protected Sub New(ByVal Code As Integer, ByVal MaxPipes As Integer)
        TypeCode = Code
        MaxNumPipesOfType = MaxPipes
        JctTypeName = JunctionTypeText(Code)
    End Sub

    ''' <summary>The pipe count the per-pipe data follow (set by the owning junction).</summary>
    Friend Property NumJctTypePipes As Integer
        Get
            Return mvarNumJctTypePipes
        End Get
        Set(ByVal Value As Integer)
            mvarNumJctTypePipes = Math.Max(Value, 0)
            ReDim Preserve mvarKIn(mvarNumJctTypePipes)
            ReDim Preserve mvarKOut(mvarNumJctTypePipes)
        End Set
    End Property

    ''' <summary>Loss factor for flow entering from connected pipe PipeNum (1-based).</summary>
    Friend Property K_In(ByVal PipeNum As Integer) As Single
        Get
            If PipeNum < 0 Or PipeNum > mvarNumJctTypePipes Then Return 0
            Return mvarKIn(PipeNum)
        End Get
        Set(ByVal Value As Single)
            If PipeNum >= 0 And PipeNum <= mvarNumJctTypePipes Then mvarKIn(PipeNum) = Value
        End Set
    End Property

    ''' <summary>Loss factor for flow leaving into connected pipe PipeNum (1-based).</summary>
    Friend Property K_Out(ByVal PipeNum As Integer) As Single
        Get
            If PipeNum < 0 Or PipeNum > mvarNumJctTypePipes Then Return 0
            Return mvarKOut(PipeNum)
        End Get
        Set(ByVal Value As Single)
            If PipeNum >= 0 And PipeNum <= mvarNumJctTypePipes Then mvarKOut(PipeNum) = Value
        End Set
    End Property

    ''' <summary>Kept in step with the junction's own TransientSpecialCondition (-1 = none).</summary>
    Friend Property TransientSpecialCondition As Integer
        Get
            Return mvarTransientSpecialCondition
        End Get
        Set(ByVal Value As Integer)
            mvarTransientSpecialCondition = Value
            If ParentJctIndex > 0 AndAlso ParentJctIndex <= MaxJctIndex Then JctObj(ParentJctIndex).TransientSpecialCondition = Value
        End Set
    End Property

    ''' <summary>True when the type has transient data that a transient run uses (none in this edition).</summary>
    Friend Overridable ReadOnly Property TransientExists As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gives the type's defaults: JctName gets the type's name, MaxNumPipes its pipe limit and
    ''' SpcCond the special condition a new junction starts with (0 = none).
    ''' </summary>
    Friend Sub InitializeJctType(ByRef JctName As String, ByRef MaxNumPipes As Integer, ByRef SpcCond As Integer)
        JctName = JctTypeName
        MaxNumPipes = MaxNumPipesOfType
        SpcCond = 0
        OptimizeFlag = 0
        JctCostDBDesc = "NA"
        LossMultiplierValue = 1.0F
        mvarTransientSpecialCondition = -1
        SetDefaults()
    End Sub

    ''' <summary>Sets the type's own fields to those of a new junction.</summary>
    Protected MustOverride Sub SetDefaults()

    ''' <summary>Appends the type's own fields, each as "," &amp; value.</summary>
    Protected MustOverride Sub WriteTypeFields(ByVal SB As System.Text.StringBuilder)

    ''' <summary>Reads the fields WriteTypeFields writes, in the same order.</summary>
    Protected MustOverride Sub ReadTypeFields(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As Integer, ByRef ErrFlag As Integer)

    ''' <summary>The type's record (see the class summary); it starts with a comma.</summary>
    Friend Function BuildJctTypeData(Optional ByVal CustomJctDataOnly As Boolean = False) As String
        Dim SB As New System.Text.StringBuilder
        If JctHasPipeValues Then
            For i As Integer = 1 To mvarNumJctTypePipes
                AddField(SB, mvarKIn(i))
                AddField(SB, mvarKOut(i))
            Next
        End If
        AddField(SB, LossMultiplierValue)
        WriteTypeFields(SB)
        If Not CustomJctDataOnly Then
            AddField(SB, OptimizeFlag)
            SB.Append("," & RemoveFluidComma(JctCostDBDesc, "", True))
        End If
        Return SB.ToString
    End Function

    ''' <summary>
    ''' Reads the record BuildJctTypeData writes, from IPos on (IPos ends past the last field).
    ''' ErrFlag is not 0 when a field is missing or malformed.
    ''' </summary>
    Friend Sub ParseJctTypeData(ByRef DataString As String, ByRef IPos As Integer, ByRef SepType As Integer, ByRef CustomJctDataOnly As Boolean, ByRef DataStringVersion As Integer, ByRef ErrFlag As Integer,
                                Optional ByRef OrigFileAppNum As appNumbers = appNumbers.appNumberCurrent, Optional ByRef ConvertFromVer As Single = 0.0F)
        Dim FieldErr As Integer
        Dim CostText As String = ""
        ErrFlag = 0
        If JctHasPipeValues Then
            For i As Integer = 1 To mvarNumJctTypePipes
                GetSingleData(DataString, IPos, SepType, mvarKIn(i), FieldErr) : ErrFlag = ErrFlag Or FieldErr
                GetSingleData(DataString, IPos, SepType, mvarKOut(i), FieldErr) : ErrFlag = ErrFlag Or FieldErr
            Next
        End If
        GetSingleData(DataString, IPos, SepType, LossMultiplierValue, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        ReadTypeFields(DataString, IPos, SepType, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        If Not CustomJctDataOnly Then
            GetIntegerData(DataString, IPos, SepType, OptimizeFlag, FieldErr) : ErrFlag = ErrFlag Or FieldErr
            GetStringData(DataString, IPos, SepType, CostText, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
            JctCostDBDesc = AddFluidComma(CostText, True)
        End If
    End Sub

    ''' <summary>
    ''' Converts the inputs the solver reads into solver units (psia, lbm/s, ft, deg. R) at the
    ''' start of a run; SolverType is the analysis about to run.
    ''' </summary>
    Friend Overridable Sub SetupInitialSolverData(ByRef SolverType As analysisTypeEnum)
    End Sub

    ''' <summary>Prepares transient data before a transient run (nothing for a type without it).</summary>
    Friend Overridable Sub SetupTransientData(Optional ByRef ClearMessagesFlag As Boolean = True)
    End Sub

    ''' <summary>Moves transient values to the solver at a time step (nothing for a type without them).</summary>
    Friend Overridable Sub TransientUpdate()
    End Sub

    ''' <summary>
    ''' True when the steady data and the transient data agree; ErrMsg gets the reason when not.
    ''' A type without transient data always agrees.
    ''' </summary>
    Friend Overridable Function SteadyTransientConsistent(ByVal Jct As JunctionCommon, ByRef ErrMsg As String, ByVal ShowMessages As Boolean) As Boolean
        Return True
    End Function

    ' Record field writers: every field as "," & value.
    Protected Shared Sub AddField(ByVal SB As System.Text.StringBuilder, ByVal Value As Single)
        SB.Append("," & CDecimalWrite(ToSTR(Value)))
    End Sub
    Protected Shared Sub AddField(ByVal SB As System.Text.StringBuilder, ByVal Value As Integer)
        SB.Append("," & CDecimalWrite(ToSTR(Value)))
    End Sub
    Protected Shared Sub AddField(ByVal SB As System.Text.StringBuilder, ByVal Value As Boolean)
        SB.Append("," & CBooleanWrite(Value))
    End Sub
    Protected Shared Sub AddField(ByVal SB As System.Text.StringBuilder, ByVal Value As String)
        SB.Append("," & If(String.IsNullOrEmpty(Value), "None", RemoveFluidComma(Value.Trim, "", True)))
    End Sub

    ' Record field readers, in step with AddField; a text field "None" stays "None".
    Protected Shared Sub ReadField(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As Integer, ByRef Value As Single, ByRef ErrFlag As Integer)
        Dim FieldErr As Integer
        GetSingleData(DataString, IPos, SepType, Value, FieldErr) : ErrFlag = ErrFlag Or FieldErr
    End Sub
    Protected Shared Sub ReadField(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As Integer, ByRef Value As Integer, ByRef ErrFlag As Integer)
        Dim FieldErr As Integer
        GetIntegerData(DataString, IPos, SepType, Value, FieldErr) : ErrFlag = ErrFlag Or FieldErr
    End Sub
    Protected Shared Sub ReadField(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As Integer, ByRef Value As Boolean, ByRef ErrFlag As Integer)
        Dim FieldErr As Integer
        GetBooleanData(DataString, IPos, SepType, Value, FieldErr) : ErrFlag = ErrFlag Or FieldErr
    End Sub
    Protected Shared Sub ReadField(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As Integer, ByRef Value As String, ByRef ErrFlag As Integer)
        Dim FieldErr As Integer
        Dim Text As String = ""
        GetStringData(DataString, IPos, SepType, Text, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
        Value = AddFluidComma(Text, True)
    End Sub

    ''' <summary>The owning junction, or Nothing for a type object not (yet) in the model.</summary>
    Protected ReadOnly Property ParentJct As JunctionCommon
        Get
            If ParentJctIndex > 0 AndAlso ParentJctIndex <= MaxJctIndex Then Return JctObj(ParentJctIndex)
            Return Nothing
        End Get
    End Property

    ''' <summary>Density (lbm/ft3) at the junction: that of its first pipe, or the system density.</summary>
    Protected Function JctDensity() As Double
        Dim Jct As JunctionCommon = ParentJct
        If Jct IsNot Nothing AndAlso Jct.NumberOfPipes > 0 AndAlso Jct.PipeIndex(1) > 0 AndAlso Jct.PipeIndex(1) <= MaxPipeIndex Then
            Dim Rho As Double = PipeObj(Jct.PipeIndex(1)).rho
            If Rho > 0 Then Return Rho
        End If
        If UnitsExist(SystemData.DensityUnits) And SystemData.Density > 0 Then Return SystemData.Density * Convert_To_lbm_ft3(SystemData.DensityUnits)
        Return 62.4
    End Function

    ''' <summary>A pressure difference in Units (head or pressure units) in psi, with density Rho (lbm/ft3).</summary>
    Protected Shared Function DeltaToPsi(ByVal Value As Double, ByVal Units As String, ByVal Rho As Double) As Double
        If Not UnitsExist(Units) Then Return Value
        If IsUnitsInFamily(0, Units) Then Return Value * Convert_To_Feet(Units) * Rho * SolverGravity() * SolveMod.pCon
        Return Value * Convert_To_psid(Units)
    End Function

    ''' <summary>A flow in Units (volume or mass flow units) in lbm/s, with density Rho (lbm/ft3).</summary>
    Protected Shared Function FlowToLbmPerSec(ByVal Value As Double, ByVal Units As String, ByVal Rho As Double) As Double
        If Not UnitsExist(Units) Then Return Value
        If IsUnitsInFamily(4, Units) Then Return Value * Convert_To_CFS(Units) * Rho
        Return Value * Convert_To_lbm_s(Units, -1)
    End Function

    ''' <summary>The solver's g (ft/s2): SolveMod.G once set up, else standard gravity.</summary>
    Protected Shared Function SolverGravity() As Double
        If SolveMod.G > 0 Then Return SolveMod.G
        Return 32.17404
    End Function

End Class
