''' <summary>
''' One pipe of the model (an item of PipeObj): its number, name and end junctions, its length,
''' inner diameter and roughness, and the fluid it carries.
''' The pipe's solver, output and model data: sizes by diameter mode, losses, fluid properties
''' the solver sets, heat transfer, the leg it belongs to, and the results of a run.
''' Internal units: feet, psia, lbm/s, lbm/ft3, deg. R.
''' </summary>
Partial Friend Class Pipe_Cls

    ''' <summary>The pipe's number (its tag), shown as "P" &amp; Number.</summary>
    Friend Number As Integer
    Friend Name As String = ""
    ''' <summary>Numbers (tags) of the junctions at the inlet and the outlet; 0 when the end is not connected.</summary>
    Friend UpstreamJctLabel As Integer
    Friend DownstreamJctLabel As Integer
    ''' <summary>Indexes in JctObj of those junctions, set from the labels when the model is loaded.</summary>
    Friend UpstreamJctIndex As Integer
    Friend DownstreamJctIndex As Integer

    Friend Length As Single
    Friend LengthUnits As String = "feet"
    ''' <summary>Inner diameter as entered.</summary>
    Friend Diameter As Single
    Friend DiameterUnits As String = "inches"
    ''' <summary>Absolute roughness, in length units.</summary>
    Friend Roughness As Single
    Friend RoughnessUnits As String = "inches"

    ''' <summary>Index in SystemData.ProjectFluid of the pipe's fluid.</summary>
    Friend Property FluidIndex As Integer = 1
    ''' <summary>The fluid and the state its properties are taken at (fluid groups, the fluid dialog).</summary>
    Friend FluidName As String = ""
    Friend FluidType As Integer
    Friend FluidTemperature As Single
    Friend FluidTemperatureUnits As String = "None"
    Friend FluidPressure As Single
    Friend FluidPressureUnits As String = "None"

    ''' <summary>True for a window's work copy, which is never part of the model.</summary>
    Friend ThisIsATempObj As Boolean

    ''' <summary>The length in feet: the solver's while a goal-seek run sets one (SetSolverLengthFeet), else the input.</summary>
    Friend ReadOnly Property LengthTotalFeet As Single
        Get
            If mvarSolverLengthFeet > 0 Then Return CSng(mvarSolverLengthFeet)
            Return Length * Convert_To_Feet(LengthUnits)
        End Get
    End Property

    ''' <summary>
    ''' "P5 Supply Line": the number, prefixed with "P" when WithPrefix, then Spaces blanks and
    ''' the name, in parentheses when NameInParens. With no name only the number is given.
    ''' </summary>
    Friend Function NumberAndName(Optional ByVal WithPrefix As Boolean = True, Optional ByVal Spaces As Integer = 1, Optional ByVal NameInParens As Boolean = False) As String
        Dim Text As String = If(WithPrefix, "P", "") & ToSTR(Number)
        If Name.Trim.Length = 0 Then Return Text
        Return Text & Space(Math.Max(Spaces, 0)) & If(NameInParens, "(" & Name.Trim & ")", Name.Trim)
    End Function

    ''' <summary>
    ''' The pipe record of the model file: Number, Name, UpstreamJctLabel, DownstreamJctLabel,
    ''' Length, LengthUnits, Diameter, DiameterUnits, Roughness, RoughnessUnits, FluidIndex.
    ''' </summary>
    Friend Function BuildData() As String
        Dim SB As New System.Text.StringBuilder
        SB.Append(CDecimalWrite(ToSTR(Number)))
        SB.Append("," & RemoveFluidComma(Name, "", True))
        SB.Append("," & CDecimalWrite(ToSTR(UpstreamJctLabel)))
        SB.Append("," & CDecimalWrite(ToSTR(DownstreamJctLabel)))
        SB.Append("," & CDecimalWrite(ToSTR(Length)))
        SB.Append("," & LengthUnits.Trim)
        SB.Append("," & CDecimalWrite(ToSTR(Diameter)))
        SB.Append("," & DiameterUnits.Trim)
        SB.Append("," & CDecimalWrite(ToSTR(Roughness)))
        SB.Append("," & RoughnessUnits.Trim)
        SB.Append("," & CDecimalWrite(ToSTR(FluidIndex)))
        SB.Append(BuildSolverData())
        Return SB.ToString
    End Function

    ''' <summary>Reads the record BuildData writes; ErrFlag is not 0 when a field is missing or malformed.</summary>
    Friend Sub ParseData(ByVal DataString As String, ByRef ErrFlag As Integer)
        Dim IPos As Integer = 1
        Dim Sep As GlobalDeclarations.sepTypeEnum = GlobalDeclarations.sepTypeEnum.SepTypeComma
        Dim FieldErr As Integer
        Dim TempName As String = ""
        ErrFlag = 0
        GetIntegerData(DataString, IPos, Sep, Number, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, TempName, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        Name = AddFluidComma(TempName, True)
        GetIntegerData(DataString, IPos, Sep, UpstreamJctLabel, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, DownstreamJctLabel, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, Length, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, LengthUnits, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, Diameter, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, DiameterUnits, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, Roughness, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, RoughnessUnits, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, FluidIndex, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        ParseSolverData(DataString, IPos, ErrFlag)
    End Sub

    ''' <summary>The design requirement sets applied to the pipe, by set name, 1 to NumConstraints.</summary>
    Friend NumConstraints As Integer
    Friend ConstraintName() As String = {""}

    ''' <summary>
    ''' The pipe's orientation (pipeorientationEnum) from its length segments: horizontal, vertical
    ''' or angled when every segment is of that kind, mixed otherwise. A segment within 0.001
    ''' degrees of 0 is horizontal and within 0.001 degrees of 90 vertical.
    ''' </summary>
    Private Function GetOrientationFromSegments() As Integer
        Dim Result As Integer = -1
        Dim Theta, Beta, Cs As Single
        For Seg As Integer = 1 To Math.Max(NumLengthSegments, 1)
            Dim Kind As Integer
            If NumLengthSegments >= 1 Then GetPipeAngleValues(Seg, Theta, Beta, Cs) Else Theta = PipeAngle
            If Math.Abs(Theta) < 0.001F Then
                Kind = pipeorientationEnum.pipeorientationHorizontal
            ElseIf Math.Abs(Theta) > 89.999F Then
                Kind = pipeorientationEnum.pipeorientationVertical
            Else
                Kind = pipeorientationEnum.pipeorientationAngled
            End If
            If Result = -1 Then
                Result = Kind
            ElseIf Result <> Kind Then
                Return pipeorientationEnum.pipeorientationMixed
            End If
        Next Seg
        Return Result
    End Function

    ''' <summary>
    ''' Value of sizing output OutType (1 up, the pipe sizing table ids) from an archived line of
    ''' this pipe (the values after its tag, comma-separated, in id order); Err 0, or 1 when the
    ''' line has no such value.
    ''' </summary>
    Friend Sub GetOptArchiveOutputValue(ByVal ArchiveLine As String, ByVal OutType As Integer, ByRef Value As String, ByRef Err As Integer)
        Dim Fields() As String = If(ArchiveLine, "").Split(","c)
        Value = ""
        Err = 1
        If OutType < 1 Or OutType > Fields.Length Then Exit Sub
        Value = CDecimalRead(Fields(OutType - 1))
        Err = 0
    End Sub

    ''' <summary>How Roughness is given (RoughnessType).</summary>
    Friend Enum RoughnessEnum
        pipeEpsilonAbsolute = 0
        pipeIndexRoughness = 1
        roughnessRelative = 2
        roughnessHydraulic = 3
        roughnessCustom = 4
    End Enum

    ' ---------------------------------------------------------------- model inputs (model file)
    ''' <summary>The cross-section (GeometryEnum): 0 circular, 1 rectangular, 2 general, 3 helical coil.</summary>
    Friend Geometry As Integer
    ''' <summary>Rectangular duct width and height as entered.</summary>
    Friend DuctWidth As Single
    Friend DuctHeight As Single
    Friend DuctUnits As String = "inches"
    ''' <summary>Flow area of a general (non-cylindrical) pipe, and its area units.</summary>
    Friend NonCylinderDimension1 As Single
    Friend NonCylinderDimension1Units As String = "feet2"
    ''' <summary>Coil to pipe diameter ratio of a helical coil.</summary>
    Friend Coil_D_Ratio As Single = 1.0F
    ''' <summary>How Roughness is given (RoughnessEnum).</summary>
    Friend RoughnessType As Integer
    ''' <summary>Thickness of scale on the wall; the reduced diameters subtract it twice.</summary>
    Friend ScaleThickness As Single
    Friend ScaleThicknessUnits As String = "inches"
    ''' <summary>Multiplier on the friction factor.</summary>
    Friend FrictionDesignFactor As Single = 1.0F
    Friend DesignFactorLosses As Single = 1.0F
    Friend DesignFactorHeatTransfer As Single = 1.0F
    ''' <summary>Sum of the fittings' K (AddLossK) and 3-K constant part (AddLoss3K).</summary>
    Friend FittingsK As Single
    Friend Fittings3K As Single
    ''' <summary>Equivalent length of the fittings in feet.</summary>
    Friend EquivLengthFeet As Single
    Friend NumberOfEquivLengthTypes As Integer
    Friend ShowEquivalentLengths As Boolean
    Friend NumParallelPipes As Integer = 1
    Friend Material As String = ""
    Friend MaterialType As String = ""
    Friend Size As String = ""
    Friend PipeSizeRangeName As String = ""
    ''' <summary>The pipe's sizing key (material, size, type) that pipes with equal friction data share.</summary>
    Friend ReadOnly Property MST As String
        Get
            Return Material & "|" & Size & "|" & MaterialType & "|" & ToSTR(Geometry)
        End Get
    End Property
    ''' <summary>Initial guess of the flow: type 0 volumetric, 1 mass; with its units.</summary>
    Friend InitialFlow As Single
    Friend InitialFlowType As Integer
    Friend InitialFlowUnits As String = "None"
    ''' <summary>Special condition as entered: 0 none, 1 closed.</summary>
    Friend SpecialCondition As Integer
    Friend ShowInOutput As Boolean = True
    Friend Selected As Boolean
    Friend isJctConnector As Boolean
    ''' <summary>A pressure given at one end of the pipe: type 0 head, location 1 upstream 2 downstream.</summary>
    Friend ReferencePressure As Single
    Friend ReferencePressureType As Integer = 1
    Friend ReferencePressureUnits As String = "None"
    Friend ReferencePressureLocation As Integer = 1

    ' Heat transfer inputs
    Friend HeatTransferModel As Integer = HT.Adiabatic
    Friend AmbientTemperature As Single
    Friend AmbientTemperatureUnits As String = "deg. F"
    Friend AmbientFluidName As String = "None"
    Friend AmbientFluidDB As Integer
    Friend AmbientFluid As New Fluid
    Friend AmbientFluidVelocity As Single
    Friend AmbientFluidVelocityUnits As String = "feet/sec"
    Friend AmbientConvectionCoef As Double
    Friend InternalConvectionCoefUser As Double
    Friend PipeHeatFluxWithConvection As Single
    Friend TraceType As Integer
    Friend ResistanceGeometry As Integer
    Friend PipeOrientation As Integer
    Friend PipeAngle As Single
    ''' <summary>Ambient fluid of the property library (its id and phase) when AmbientFluidName is set.</summary>
    Friend AmbientFluidID As Integer
    Friend AmbientFluidPhase As Integer
    ''' <summary>Units of the outer layer's conductivity (buried pipe soil), the soil depth, and heat tracing.</summary>
    Friend ConductivityUnits As String = "Btu/hr-ft-R"
    Friend PipeSoilDepthUnits As String = "feet"
    Friend PowerPerLen As Single
    Friend PowerPerLenUnits As String = "Btu/sec-ft"
    Friend NumTurnsPerLen As Single
    Friend NumTurnsPerLenUnits As String = "feet"
    ''' <summary>Heat flux (Btu/s-ft2) and heat rate (Btu/s) given for the pipe.</summary>
    Friend PipeHeatFlux As Double
    Friend PipeHeatRate As Double
    Friend NumThermalPipeSections As Integer = 1
    ''' <summary>Wall and insulation layers (1 to 6) and the order they are taken in from the inside out.</summary>
    Friend HTResistance() As HTResistance_Cls = {Nothing, New HTResistance_Cls, New HTResistance_Cls, New HTResistance_Cls, New HTResistance_Cls, New HTResistance_Cls, New HTResistance_Cls}
    Friend HTResistanceOrder() As Integer = {0, 1, 2, 3, 4, 5, 6}
    Friend PipeWallHT As New PipeWallHT_Cls
    Friend ViscosityData As New clsViscosityModel
    Friend AddLossObj As New AddLoss_Cls
    Friend NSLResistanceData As New RawDataSet

    ' Sizing and cost
    Friend OptimizeFlag As Integer
    Friend LinkData As Integer
    Friend DesignVariableNum As Integer
    Friend DesignVariableNum2 As Integer
    Friend RectWidthOptimized As Boolean
    Friend RectHeightOptimized As Boolean
    Friend ContinuousDiaFt As Single
    Friend ContinuousWidthFt As Single
    Friend ContinuousHeightFt As Single
    Friend DiaNumDiscreteFromCont As Integer
    Friend WidthNumDiscreteFromCont As Integer
    Friend HeightNumDiscreteFromCont As Integer
    Friend UniquePipeIndex As Integer
    Friend ZeroCostIfOptIsInitial As Boolean
    Friend SolverCost As Single
    Friend SolverSize As String = ""
    Friend SolverMaterialType As String = ""
    Friend OriginalTotalCost As Single
    ''' <summary>Cost by type; 0 is the total.</summary>
    Friend CostTypeAmount(10) As Single
    Friend DesignAlertSetID As New List(Of Integer) From {0}
    Friend PipeLossString As String = ""

    ' ---------------------------------------------------------------- solver data
    ''' <summary>Index of this pipe in PipeObj (set by SetupInitialSolverData).</summary>
    Friend PipeIndex As Integer
    ''' <summary>Diameter, duct sizes and length the solver uses, in feet (sizing and goal seek change them; ResetPipeIDandArea restores the input).</summary>
    Private mvarSolverIDFeet As Double
    Private mvarSolverLengthFeet As Double
    Private mvarSolverWidthFeet As Double
    Private mvarSolverHeightFeet As Double
    Friend rho As Double = 62.4
    Friend mu As Double
    Private mvarVp(2) As Double
    Friend FluidGroup As Integer
    Friend FluidDensity As Single
    Friend FluidDensityUnits As String = "None"
    Friend FluidViscosity As Single
    Friend FluidViscosityUnits As String = "None"
    Friend FluidVaporPressure As Single
    Friend FluidVaporPressureUnits As String = "None"
    Friend FluidBulkModulus As Single
    Friend FluidBulkModulusUnits As String = "None"
    Friend FluidSpecificHeat As Double
    Friend FluidThermalConductivity As Double
    Friend ModelStatus As Integer
    Friend SolutionStatus As Integer
    Friend SpecialConditionSolver As Integer
    Friend PipeClosedBy As String = ""
    ''' <summary>The solver leg holding the pipe (negative when the leg runs against the pipe) and its place in it.</summary>
    Friend PipeInWhichLeg As Integer
    Friend LegPositionIndex As Integer
    Friend PreviousFfactor As Single
    Friend PreviousFlow As Double
    Friend PreviousKCorrection As Single = -1.0F
    Friend LaminarOrNonNewtonianCorrectionValue As Single = 1.0F
    Friend LaminarOrNonNewtonianCorrectionWasApplied As Boolean
    Friend RelativeRoughness As Double
    Friend ReynoldsConstant As Double
    Friend TransLaminar_MassFlow As Double
    Friend TransTurbulent_MassFlow As Double
    Friend SwameeConstant_A As Double
    Friend SwameeConstant_B As Double
    Friend SwameeConstant_C As Double
    Friend HaalandConstant_A As Double
    Friend HaalandConstant_B As Double
    Friend HaalandConstant_C As Double
    Friend ColebrookConstant_A As Double
    Friend ColebrookConstant_B As Double
    Friend ColebrookConstant_C As Double
    Friend Colebrook_Trans_Slope As Double
    Friend Colebrook_Trans_Intercept As Double
    Friend HeatRateSolver As Double
    Friend OverallHeatTransferCoefficientSolver As Single
    Friend Output_hcExtAvg As Single
    Friend SolidsDensityRatioFunction As Single
    ''' <summary>Settling slurry: cosine of the pipe angle and the cosh(60 d50/D) factor the slurry set-up computes.</summary>
    Friend PipeCosineValue As Single = 1.0F
    Friend cosh60d50D As Single = 1.0F
    Friend Mwac As Single
    Private mvarElevFeet(2) As Single

    ' Pipe sections along the length (graph profiles, slurry): lengths and end elevations in feet.
    Private mvarSegLengthFeet() As Single = {0.0F}
    Private mvarSegEndElevFeet() As Single = {0.0F}

    ' ---------------------------------------------------------------- outputs
    Friend OutputFlowPipe As Double
    Friend OutputRPipe As Double
    Private mvarPressureStag(2) As Double
    Private mvarPressureStatic(2) As Double
    Private mvarTemperatureStag(2) As Double
    Private mvarTemperatureStatic(2) As Double
    Friend OutputFlowAccPipe As Double
    Friend OutputSolidMassFlowAcc As Double
    Friend OutputSolidVolFlowAcc As Double
    Friend OutputNormalDensity As Single
    Friend OutputSTPDensity As Single
    Friend OutputGridRow As Integer
    Friend OutputTransGridStartRow As Integer
    Friend Prandtl_Int_Inlet As Single
    Friend Prandtl_Int_Outlet As Single
    Friend Nusselt_Int_Inlet As Single
    Friend Nusselt_Int_Outlet As Single
    Friend Reynolds_Ext_Inlet As Single
    Friend Reynolds_Ext_Outlet As Single
    Friend Prandtl_Ext_Inlet As Single
    Friend Prandtl_Ext_Outlet As Single
    Friend Nusselt_Ext_Inlet As Single
    Friend Nusselt_Ext_Outlet As Single
    Friend Grashof_Ext_Inlet As Single
    Friend Grashof_Ext_Outlet As Single
    ' Slurry results (SI, as the slurry models compute them)
    Friend SLROutput_A_DblPrime, SLROutput_B_DblPrime, SLROutput_C_DblPrime As Double
    Friend SLROutput_BetaAngle, SLROutput_Cd50, SLROutput_Cd85, SLROutput_Cvd As Double
    Friend SLROutput_ImMin, SLROutput_JmStandard, SLROutput_M, SLROutput_Rew As Double
    Friend SLROutput_Sf, SLROutput_Sm, SLROutput_Ss, SLROutput_V1, SLROutput_V2, SLROutput_V50 As Double
    Friend SLROutput_Vm, SLROutput_Vsm50, SLROutput_Vsm85, SLROutput_VsmNomograph As Double
    Friend SLROutput_Vsm_FullyStratified, SLROutput_Vsm_Heterogenous, SLROutput_Vt50 As Double
    Friend SLROutput_X_Fines, SLROutput_X_FullyStratified, SLROutput_X_Heterogenous, SLROutput_X_Pseudohomogenous As Double
    Friend SLROutput_d50, SLROutput_d85, SLROutput_d_50Heterogenous, SLROutput_d_FullyStratified As Double
    Friend SLROutput_fm, SLROutput_fw, SLROutput_if, SLROutput_im, SLROutput_imif_SmSf, SLROutput_jm As Double

    ' Copies of the last results (sizing and goal seek restore them).
    Private mvarTempFlow, mvarTempR As Double
    Private mvarTempP(2), mvarTempT(2) As Double

    ' ---------------------------------------------------------------- sizes

    ''' <summary>The inner diameter in feet for a diameter mode (diaChangeEnum).</summary>
    Friend ReadOnly Property IDFeet(Optional ByVal DiaType As diaChangeEnum = diaChangeEnum.diaSolverReduced) As Double
        Get
            Dim D As Double
            If (DiaType = diaChangeEnum.diaSolver Or DiaType = diaChangeEnum.diaSolverReduced) And mvarSolverIDFeet > 0 Then
                D = mvarSolverIDFeet
            Else
                D = Diameter * Convert_To_Feet(DiameterUnits)
            End If
            If DiaType = diaChangeEnum.diaSolverReduced Or DiaType = diaChangeEnum.diaInputReduced Then D -= 2.0# * ScaleThicknessFeet
            Return Math.Max(D, 0.0#)
        End Get
    End Property

    Friend ReadOnly Property IDMeters(Optional ByVal DiaType As diaChangeEnum = diaChangeEnum.diaSolverReduced) As Double
        Get
            Return IDFeet(DiaType) * 0.3048
        End Get
    End Property

    Private ReadOnly Property ScaleThicknessFeet As Double
        Get
            Return ScaleThickness * Convert_To_Feet(ScaleThicknessUnits)
        End Get
    End Property

    ''' <summary>Ratio of the reduced to the unreduced flow area (1 without scale).</summary>
    Friend ReadOnly Property ScalingFactor(ByVal DiaType As diaChangeEnum) As Single
        Get
            Dim Full As Double = If(DiaType = diaChangeEnum.diaInput Or DiaType = diaChangeEnum.diaInputReduced, Area(diaChangeEnum.diaInput), Area(diaChangeEnum.diaSolver))
            Dim Reduced As Double = If(DiaType = diaChangeEnum.diaInput Or DiaType = diaChangeEnum.diaInputReduced, Area(diaChangeEnum.diaInputReduced), Area(diaChangeEnum.diaSolverReduced))
            If Full <= 0 Then Return 1.0F
            Return CSng(Reduced / Full)
        End Get
    End Property

    Friend ReadOnly Property DuctWidthFeet(ByVal DiaType As diaChangeEnum) As Double
        Get
            Dim W As Double = If((DiaType = diaChangeEnum.diaSolver Or DiaType = diaChangeEnum.diaSolverReduced) And mvarSolverWidthFeet > 0, mvarSolverWidthFeet, DuctWidth * Convert_To_Feet(DuctUnits))
            If DiaType = diaChangeEnum.diaSolverReduced Or DiaType = diaChangeEnum.diaInputReduced Then W -= 2.0# * ScaleThicknessFeet
            Return Math.Max(W, 0.0#)
        End Get
    End Property

    Friend ReadOnly Property DuctHeightFeet(ByVal DiaType As diaChangeEnum) As Double
        Get
            Dim H As Double = If((DiaType = diaChangeEnum.diaSolver Or DiaType = diaChangeEnum.diaSolverReduced) And mvarSolverHeightFeet > 0, mvarSolverHeightFeet, DuctHeight * Convert_To_Feet(DuctUnits))
            If DiaType = diaChangeEnum.diaSolverReduced Or DiaType = diaChangeEnum.diaInputReduced Then H -= 2.0# * ScaleThicknessFeet
            Return Math.Max(H, 0.0#)
        End Get
    End Property

    ''' <summary>The flow area in square feet for a diameter mode.</summary>
    Friend ReadOnly Property Area(Optional ByVal DiaType As diaChangeEnum = diaChangeEnum.diaSolverReduced) As Double
        Get
            Select Case Geometry
                Case GeometryEnum.rectangular
                    Return DuctWidthFeet(DiaType) * DuctHeightFeet(DiaType)
                Case GeometryEnum.general
                    Return NonCylinderDimension1 / Convert_From_Feet_Squared(NonCylinderDimension1Units)
                Case Else
                    Return Math.PI / 4.0# * IDFeet(DiaType) ^ 2
            End Select
        End Get
    End Property

    ''' <summary>The wetted perimeter in feet.</summary>
    Friend ReadOnly Property WettedPerimeter(ByVal DiaType As diaChangeEnum) As Double
        Get
            Select Case Geometry
                Case GeometryEnum.rectangular
                    Return 2.0# * (DuctWidthFeet(DiaType) + DuctHeightFeet(DiaType))
                Case GeometryEnum.general
                    Return Math.PI * IDFeet(DiaType)
                Case Else
                    Return Math.PI * IDFeet(DiaType)
            End Select
        End Get
    End Property

    ''' <summary>The absolute roughness in feet (a relative roughness is taken on the diameter).</summary>
    Friend ReadOnly Property eps(Optional ByVal DiaType As diaChangeEnum = diaChangeEnum.diaSolver) As Double
        Get
            Select Case RoughnessType
                Case RoughnessEnum.roughnessRelative
                    Return Roughness * IDFeet(DiaType)
                Case RoughnessEnum.pipeEpsilonAbsolute, RoughnessEnum.pipeIndexRoughness
                    Return Roughness * Convert_To_Feet(RoughnessUnits)
                Case Else
                    Return 0.0#
            End Select
        End Get
    End Property

    Friend ReadOnly Property epsMeters As Double
        Get
            Return eps(diaChangeEnum.diaSolver) * 0.3048
        End Get
    End Property

    ''' <summary>How the roughness is given (RoughnessEnum; 3 hydraulic, 4 custom).</summary>
    Friend ReadOnly Property RoughnessTypeSelect(Optional ByVal DiaType As diaChangeEnum = diaChangeEnum.diaSolver) As Integer
        Get
            Return RoughnessType
        End Get
    End Property

    ''' <summary>The roughness value the friction model takes: absolute roughness in feet, or the hydraulic/custom factor as entered.</summary>
    Friend ReadOnly Property RoughnessSelect(Optional ByVal DiaType As diaChangeEnum = diaChangeEnum.diaSolver) As Double
        Get
            If RoughnessType = RoughnessEnum.roughnessHydraulic Or RoughnessType = RoughnessEnum.roughnessCustom Then Return Roughness
            Return eps(DiaType)
        End Get
    End Property

    ''' <summary>Units in which the roughness is shown ("" for a relative, hydraulic or custom roughness).</summary>
    Friend ReadOnly Property RoughnessUnitsSelect(ByVal DiaType As diaChangeEnum) As String
        Get
            If RoughnessType = RoughnessEnum.pipeEpsilonAbsolute Or RoughnessType = RoughnessEnum.pipeIndexRoughness Then Return RoughnessUnits
            Return ""
        End Get
    End Property

    ''' <summary>The friction design factor (the same for every diameter mode).</summary>
    Friend ReadOnly Property DesignFactor(Optional ByVal DiaType As diaChangeEnum = diaChangeEnum.diaSolver) As Single
        Get
            Return FrictionDesignFactor
        End Get
    End Property

    ''' <summary>The fittings' K; WithDesignFactor is kept for the callers (the design factor is applied by them).</summary>
    Friend Function AddLossK(ByVal WithDesignFactor As Boolean) As Single
        Return FittingsK
    End Function

    Friend Function AddLoss3K() As Single
        Return Fittings3K
    End Function

    Friend ReadOnly Property PipeTotalEquivLengthFeet As Single
        Get
            Return EquivLengthFeet
        End Get
    End Property

    Friend ReadOnly Property LengthTotalMeters As Double
        Get
            Return LengthTotalFeet * 0.3048
        End Get
    End Property

    Friend ReadOnly Property AmbientTemperatureDegR As Double
        Get
            Return ConvertTemperature(AmbientTemperature, AmbientTemperatureUnits, "deg. R")
        End Get
    End Property

    ''' <summary>The fluid density as the pipe's rho (psi per foot of head is HToP).</summary>
    Friend ReadOnly Property HToP As Double
        Get
            Return rho * ComponentData.SystemData.Gravity / 144.0#
        End Get
    End Property

    ''' <summary>Vapour pressure in psia at the inlet (1) or the outlet (2).</summary>
    Friend Property vp(ByVal EndIndex As Integer) As Double
        Get
            Return mvarVp(EndIndex)
        End Get
        Set(ByVal Value As Double)
            mvarVp(EndIndex) = Value
        End Set
    End Property

    ' ---------------------------------------------------------------- connectivity, elevations

    ''' <summary>The junction at the other end from JctIndex (0 when JctIndex is at neither end).</summary>
    Friend Function GetOtherJctIndex(ByVal JctIndex As Integer) As Integer
        If JctIndex = UpstreamJctIndex Then Return DownstreamJctIndex
        If JctIndex = DownstreamJctIndex Then Return UpstreamJctIndex
        Return 0
    End Function

    ''' <summary>The junction at the inlet (1) or the outlet (2).</summary>
    Friend ReadOnly Property JctIndexAtPipeEnd(ByVal EndIndex As Integer) As Integer
        Get
            Return If(EndIndex = 1, UpstreamJctIndex, DownstreamJctIndex)
        End Get
    End Property

    ''' <summary>Elevation in feet at the inlet (1) or the outlet (2).</summary>
    Friend Property PipeElevationFeet(ByVal EndIndex As Integer) As Single
        Get
            Return mvarElevFeet(EndIndex)
        End Get
        Set(ByVal Value As Single)
            mvarElevFeet(EndIndex) = Value
        End Set
    End Property

    Friend ReadOnly Property BeginElevFeet As Single
        Get
            Return mvarElevFeet(1)
        End Get
    End Property

    ''' <summary>Takes the end elevations from the connection elevations of the end junctions.</summary>
    Friend Sub SetEndElevationsToJcts()
        If UpstreamJctIndex > 0 Then mvarElevFeet(1) = JctObj(UpstreamJctIndex).PipeElevationFeet(Number)
        If DownstreamJctIndex > 0 Then mvarElevFeet(2) = JctObj(DownstreamJctIndex).PipeElevationFeet(Number)
        SetSegments(Nothing)
    End Sub

    ''' <summary>The pipe's angle from the horizontal in degrees, from its length and end elevations, and its orientation (pipeorientationEnum).</summary>
    Friend Sub SetPipeOrientation()
        Dim L As Double = LengthTotalFeet
        Dim Rise As Double = mvarElevFeet(2) - mvarElevFeet(1)
        If L > 0 AndAlso Math.Abs(Rise) <= L Then PipeAngle = CSng(Math.Asin(Rise / L) * 180.0# / Math.PI) Else PipeAngle = 0
        PipeOrientation = GetOrientationFromSegments()
    End Sub

    ''' <summary>A pipe standing in for a junction's connection: closes nothing, just marks it.</summary>
    Friend Sub SetPipeAsJunctionConnector()
        isJctConnector = True
    End Sub

    ''' <summary>Sets the sections along the pipe: Lengths (feet) per section; Nothing makes one straight section.</summary>
    Friend Sub SetSegments(ByVal LengthsFeet() As Single, Optional ByVal EndElevFeet() As Single = Nothing)
        If LengthsFeet Is Nothing OrElse LengthsFeet.Length < 2 Then
            mvarSegLengthFeet = {0.0F, CSng(LengthTotalFeet)}
            mvarSegEndElevFeet = {mvarElevFeet(1), mvarElevFeet(2)}
        Else
            mvarSegLengthFeet = LengthsFeet
            mvarSegEndElevFeet = EndElevFeet
        End If
    End Sub

    Friend ReadOnly Property NumLengthSegments As Integer
        Get
            If mvarSegLengthFeet.Length < 2 Then SetSegments(Nothing)
            Return mvarSegLengthFeet.Length - 1
        End Get
    End Property

    ''' <summary>Length in feet of section Seg (1 to NumLengthSegments).</summary>
    Friend ReadOnly Property LengthSegmentLengthFeet(ByVal Seg As Integer) As Single
        Get
            If mvarSegLengthFeet.Length < 2 Then SetSegments(Nothing)
            Return mvarSegLengthFeet(Seg)
        End Get
    End Property

    ''' <summary>Elevation in feet at the end of section Seg (0 is the inlet).</summary>
    Friend ReadOnly Property LengthSegmentEndElevFeet(ByVal Seg As Integer) As Single
        Get
            If mvarSegLengthFeet.Length < 2 Then SetSegments(Nothing)
            Return mvarSegEndElevFeet(Seg)
        End Get
    End Property

    ''' <summary>Length in feet from the inlet to the end of section Seg (0 at the inlet).</summary>
    Friend ReadOnly Property LengthCumulative(ByVal Seg As Integer) As Single
        Get
            If mvarSegLengthFeet.Length < 2 Then SetSegments(Nothing)
            Dim Sum As Single = 0
            For k As Integer = 1 To Math.Min(Seg, mvarSegLengthFeet.Length - 1)
                Sum += mvarSegLengthFeet(k)
            Next
            Return Sum
        End Get
    End Property

    ''' <summary>Angle of section Seg in degrees (theta), its sine (beta) and cosine (Cs).</summary>
    Friend Sub GetPipeAngleValues(ByVal Seg As Integer, ByRef theta As Single, ByRef beta As Single, ByRef Cs As Single)
        Dim L As Single = LengthSegmentLengthFeet(Seg)
        Dim Rise As Single = LengthSegmentEndElevFeet(Seg) - LengthSegmentEndElevFeet(Seg - 1)
        If L > 0 AndAlso Math.Abs(Rise) <= L Then beta = Rise / L Else beta = 0
        theta = CSng(Math.Asin(beta) * 180.0# / Math.PI)
        Cs = CSng(Math.Sqrt(1.0# - beta * beta))
    End Sub

    ' ---------------------------------------------------------------- outputs

    ''' <summary>Stagnation pressure in psia at the inlet (1) or the outlet (2).</summary>
    Friend Property OutputPressureStag(ByVal EndIndex As Integer) As Double
        Get
            Return mvarPressureStag(EndIndex)
        End Get
        Set(ByVal Value As Double)
            mvarPressureStag(EndIndex) = Value
        End Set
    End Property

    Friend Property OutputPressureStatic(ByVal EndIndex As Integer) As Double
        Get
            Return mvarPressureStatic(EndIndex)
        End Get
        Set(ByVal Value As Double)
            mvarPressureStatic(EndIndex) = Value
        End Set
    End Property

    ''' <summary>Stagnation temperature in deg. R at the inlet (1) or the outlet (2).</summary>
    Friend Property OutputTemperatureStag(ByVal EndIndex As Integer) As Double
        Get
            Return mvarTemperatureStag(EndIndex)
        End Get
        Set(ByVal Value As Double)
            mvarTemperatureStag(EndIndex) = Value
        End Set
    End Property

    Friend Property OutputTemperatureStatic(ByVal EndIndex As Integer) As Double
        Get
            Return mvarTemperatureStatic(EndIndex)
        End Get
        Set(ByVal Value As Double)
            mvarTemperatureStatic(EndIndex) = Value
        End Set
    End Property

    ''' <summary>The fluid temperature (stagnation) at the inlet (1) or the outlet (2).</summary>
    Friend ReadOnly Property OutputPipeTemperature(ByVal EndIndex As Integer) As Double
        Get
            Return mvarTemperatureStag(EndIndex)
        End Get
    End Property

    ''' <summary>Mean of the inlet and outlet stagnation pressures (Scenario -1: the current run).</summary>
    Friend ReadOnly Property OutputPipePressureAverage(Optional ByVal Scenario As Integer = -1) As Double
        Get
            Return (mvarPressureStag(1) + mvarPressureStag(2)) / 2.0#
        End Get
    End Property

    ''' <summary>The higher (MaxFlag) or lower stagnation pressure of the two ends, gauge when BaseOnGage.</summary>
    Friend Function PressureStagMaxMin(ByVal MaxMinType As MaxMinEnum, ByVal BaseOnGage As Boolean) As Single
        Dim P1 As Double = mvarPressureStag(1)
        Dim P2 As Double = mvarPressureStag(2)
        If BaseOnGage Then
            P1 -= GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, mvarElevFeet(1), 0)
            P2 -= GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, mvarElevFeet(2), 0)
        End If
        If MaxMinType = MaxMinEnum.MaxFlag Then Return CSng(Math.Max(P1, P2))
        Return CSng(Math.Min(P1, P2))
    End Function

    ''' <summary>Clears the results of a run.</summary>
    Friend Sub ClearOutput()
        OutputFlowPipe = 0 : OutputRPipe = 0
        Array.Clear(mvarPressureStag, 0, 3) : Array.Clear(mvarPressureStatic, 0, 3)
        Array.Clear(mvarTemperatureStag, 0, 3) : Array.Clear(mvarTemperatureStatic, 0, 3)
        OutputFlowAccPipe = 0 : OutputSolidMassFlowAcc = 0 : OutputSolidVolFlowAcc = 0
        HeatRateSolver = 0
        SolutionStatus = 0
    End Sub

    Friend Sub SaveRecentOutputToTempVars()
        mvarTempFlow = OutputFlowPipe : mvarTempR = OutputRPipe
        mvarTempP = CType(mvarPressureStag.Clone, Double())
        mvarTempT = CType(mvarTemperatureStag.Clone, Double())
    End Sub

    Friend Sub LoadRecentOutputFromTempVars()
        OutputFlowPipe = mvarTempFlow : OutputRPipe = mvarTempR
        If mvarTempP IsNot Nothing Then mvarPressureStag = CType(mvarTempP.Clone, Double())
        If mvarTempT IsNot Nothing Then mvarTemperatureStag = CType(mvarTempT.Clone, Double())
    End Sub

    ' ---------------------------------------------------------------- run set-up

    ''' <summary>
    ''' Readies the pipe for a run: its index, status from the special condition, cleared leg
    ''' and friction caches, solver sizes from the inputs and end elevations from its junctions.
    ''' </summary>
    Friend Sub SetupInitialSolverData(ByRef SolverType As analysisTypeEnum)
        For i As Integer = 1 To MaxPipeIndex
            If PipeObj(i) Is Me Then PipeIndex = i : Exit For
        Next
        SpecialConditionSolver = SpecialCondition
        ModelStatus = If(SpecialCondition = 0, jctstatusEnum.jctstatusFlowing, jctstatusEnum.jctstatusClosed)
        PipeClosedBy = If(SpecialCondition = 0, "", "P" & ToSTR(Number))
        SolutionStatus = 0
        PipeInWhichLeg = 0
        LegPositionIndex = 0
        PreviousFfactor = 0
        PreviousFlow = 0
        PreviousKCorrection = -1.0F
        LaminarOrNonNewtonianCorrectionValue = 1.0F
        LaminarOrNonNewtonianCorrectionWasApplied = False
        For k As Integer = 1 To 6
            If HTResistance(k) Is Nothing Then HTResistance(k) = New HTResistance_Cls
        Next
        ResetPipeIDandArea()
        SetEndElevationsToJcts()
    End Sub

    ''' <summary>The solver sizes go back to the input sizes.</summary>
    Friend Sub ResetPipeIDandArea()
        mvarSolverIDFeet = Diameter * Convert_To_Feet(DiameterUnits)
        mvarSolverWidthFeet = DuctWidth * Convert_To_Feet(DuctUnits)
        mvarSolverHeightFeet = DuctHeight * Convert_To_Feet(DuctUnits)
        mvarSolverLengthFeet = 0
    End Sub

    ''' <summary>Sets the diameter the solver uses (sizing), in feet.</summary>
    Friend Sub SetSolverIDFeet(ByVal IDFt As Double)
        mvarSolverIDFeet = IDFt
    End Sub

    ''' <summary>Sets the length the solver uses (goal seek), in feet.</summary>
    Friend Sub SetSolverLengthFeet(ByVal LengthFt As Double)
        mvarSolverLengthFeet = LengthFt
    End Sub

    ''' <summary>Sizing results become the pipe's inputs: the solver sizes are written back.</summary>
    Friend Sub UpdateOptimizedParams()
        If mvarSolverIDFeet > 0 Then Diameter = CSng(mvarSolverIDFeet / Convert_To_Feet(DiameterUnits))
        If mvarSolverWidthFeet > 0 Then DuctWidth = CSng(mvarSolverWidthFeet / Convert_To_Feet(DuctUnits))
        If mvarSolverHeightFeet > 0 Then DuctHeight = CSng(mvarSolverHeightFeet / Convert_To_Feet(DuctUnits))
    End Sub

    ''' <summary>True for a pipe sized by discrete sizes or linked to another pipe (OptimizeFlag 2 or 3, or LinkData).</summary>
    Friend Function IsPipeDiscreteOrDependent() As Boolean
        Return OptimizeFlag = 2 Or OptimizeFlag = 3 Or LinkData > 0
    End Function

    ''' <summary>The cost of a cost type (optobjCostTypeEnum); PipeCostType picks the part (0 all).</summary>
    Friend Function GetCostForType(ByVal CostType As Integer, Optional ByVal PipeCostType As Integer = 0) As Single
        If CostType >= 0 And CostType <= CostTypeAmount.GetUpperBound(0) Then Return CostTypeAmount(CostType)
        Return 0
    End Function

    Friend ReadOnly Property NumDesignAlerts As Integer
        Get
            Return DesignAlertSetID.Count - 1
        End Get
    End Property

    ''' <summary>Thermal conductivity in Btu/hr-ft-R of layer Layer at temperature TempR (the layer's own value).</summary>
    Friend ReadOnly Property WallConductivity(ByVal Layer As Integer, ByVal TempR As Double) As Double
        Get
            If Layer < 1 Or Layer > 6 OrElse HTResistance(Layer) Is Nothing Then Return 0
            Return HTResistance(Layer).Conductivity
        End Get
    End Property

    ''' <summary>
    ''' True when one of the pipe's design alert sets has an alert on output parameter ParamID on
    ''' the MaxMin side; Value gets its limit and AlertText the set's name.
    ''' </summary>
    Friend Function DesignAlertExists_FathomArrow(ByVal ParamID As Integer, ByVal MaxMin As MaxMinEnum, ByRef Value As Single, ByRef AlertText As String) As Boolean
        For k As Integer = 1 To NumDesignAlerts
            Dim SetIndex As Integer = ComponentData.DesignAlertMgr.GetDAIndexFromSetID(DesignAlertSetID(k))
            If SetIndex <= 0 Then Continue For
            With ComponentData.DesignAlertMgr.DesignAlertSet(SetIndex)
                For n As Integer = 1 To .NumDesignAlertParams
                    If .DesignAlertParam(n).Parameter = ParamID And .DesignAlertParam(n).MinMax = MaxMin Then
                        Value = .DesignAlertParam(n).Value
                        AlertText = .Name
                        Return True
                    End If
                Next
            End With
        Next
        Return False
    End Function

    ''' <summary>Every alert of the pipe's sets on output parameter ParamID: (set name, max or min, limit). SteadyOnly is kept for the callers.</summary>
    Friend Function GetAllPipeDesignAlertsMatchingGraphParam(ByVal ParamID As Integer, ByVal SteadyOnly As Boolean) As List(Of Tuple(Of String, MaxMinEnum, Single))
        Return DesignAlertsMatching(DesignAlertSetID, ParamID)
    End Function

    ' ---------------------------------------------------------------- model file

    ''' <summary>
    ''' The solver inputs of the pipe record, after the fields BuildData writes first:
    ''' Geometry, DuctWidth, DuctHeight, DuctUnits, NonCylinderDimension1(+Units), Coil_D_Ratio,
    ''' RoughnessType, FrictionDesignFactor, DesignFactorLosses, DesignFactorHeatTransfer,
    ''' FittingsK, Fittings3K, EquivLengthFeet, NumParallelPipes, InitialFlow, InitialFlowType,
    ''' InitialFlowUnits, SpecialCondition, HeatTransferModel, AmbientTemperature(+Units).
    ''' </summary>
    Private Function BuildSolverData() As String
        Dim SB As New System.Text.StringBuilder
        SB.Append("," & CDecimalWrite(ToSTR(Geometry)))
        SB.Append("," & CDecimalWrite(ToSTR(DuctWidth)))
        SB.Append("," & CDecimalWrite(ToSTR(DuctHeight)))
        SB.Append("," & DuctUnits.Trim)
        SB.Append("," & CDecimalWrite(ToSTR(NonCylinderDimension1)))
        SB.Append("," & NonCylinderDimension1Units.Trim)
        SB.Append("," & CDecimalWrite(ToSTR(Coil_D_Ratio)))
        SB.Append("," & CDecimalWrite(ToSTR(RoughnessType)))
        SB.Append("," & CDecimalWrite(ToSTR(FrictionDesignFactor)))
        SB.Append("," & CDecimalWrite(ToSTR(DesignFactorLosses)))
        SB.Append("," & CDecimalWrite(ToSTR(DesignFactorHeatTransfer)))
        SB.Append("," & CDecimalWrite(ToSTR(FittingsK)))
        SB.Append("," & CDecimalWrite(ToSTR(Fittings3K)))
        SB.Append("," & CDecimalWrite(ToSTR(EquivLengthFeet)))
        SB.Append("," & CDecimalWrite(ToSTR(NumParallelPipes)))
        SB.Append("," & CDecimalWrite(ToSTR(InitialFlow)))
        SB.Append("," & CDecimalWrite(ToSTR(InitialFlowType)))
        SB.Append("," & InitialFlowUnits.Trim)
        SB.Append("," & CDecimalWrite(ToSTR(SpecialCondition)))
        SB.Append("," & CDecimalWrite(ToSTR(HeatTransferModel)))
        SB.Append("," & CDecimalWrite(ToSTR(AmbientTemperature)))
        SB.Append("," & AmbientTemperatureUnits.Trim)
        Return SB.ToString
    End Function

    ''' <summary>Reads what BuildSolverData writes from IPos on; a record that ends before them keeps the defaults.</summary>
    Private Sub ParseSolverData(ByVal DataString As String, ByRef IPos As Integer, ByRef ErrFlag As Integer)
        Dim Sep As GlobalDeclarations.sepTypeEnum = GlobalDeclarations.sepTypeEnum.SepTypeComma
        Dim FieldErr As Integer
        If IPos > DataString.Length Then Exit Sub
        GetIntegerData(DataString, IPos, Sep, Geometry, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, DuctWidth, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, DuctHeight, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, DuctUnits, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, NonCylinderDimension1, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, NonCylinderDimension1Units, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, Coil_D_Ratio, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, RoughnessType, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, FrictionDesignFactor, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, DesignFactorLosses, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, DesignFactorHeatTransfer, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, FittingsK, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, Fittings3K, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, EquivLengthFeet, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, NumParallelPipes, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, InitialFlow, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, InitialFlowType, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, InitialFlowUnits, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, SpecialCondition, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetIntegerData(DataString, IPos, Sep, HeatTransferModel, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetSingleData(DataString, IPos, Sep, AmbientTemperature, FieldErr) : ErrFlag = ErrFlag Or FieldErr
        GetStringData(DataString, IPos, Sep, AmbientTemperatureUnits, FieldErr, True) : ErrFlag = ErrFlag Or FieldErr
    End Sub

End Class

''' <summary>The design alert queries pipes and junctions share.</summary>
Friend Module DesignAlertQueries_Mod
    ''' <summary>Every alert of the sets SetIDs (1-based) on output parameter ParamID: (set name, max or min, limit).</summary>
    Friend Function DesignAlertsMatching(ByVal SetIDs As List(Of Integer), ByVal ParamID As Integer) As List(Of Tuple(Of String, MaxMinEnum, Single))
        Dim Result As New List(Of Tuple(Of String, MaxMinEnum, Single))
        For k As Integer = 1 To SetIDs.Count - 1
            Dim SetIndex As Integer = ComponentData.DesignAlertMgr.GetDAIndexFromSetID(SetIDs(k))
            If SetIndex <= 0 Then Continue For
            With ComponentData.DesignAlertMgr.DesignAlertSet(SetIndex)
                For n As Integer = 1 To .NumDesignAlertParams
                    If .DesignAlertParam(n).Parameter = ParamID Then Result.Add(Tuple.Create(.Name, .DesignAlertParam(n).MinMax, .DesignAlertParam(n).Value))
                Next
            End With
        Next
        Return Result
    End Function
End Module

''' <summary>One wall or insulation layer of a pipe for heat transfer.</summary>
Friend Class HTResistance_Cls
    Friend Applied As Boolean
    ''' <summary>Thickness in feet and conductivity in Btu/hr-ft-R.</summary>
    Friend Thickness As Double
    Friend Conductivity As Double
    Friend ConductivitySourceType As Integer
    Friend ConvectionCoeff As Double
    ''' <summary>Outer surface area of the layer over the pipe's inner wall area.</summary>
    Friend HTAreaRatio As Double = 1.0#
    Private mvarResistance(3) As Double

    ''' <summary>The layer's thermal resistance per diameter mode (hr-ft2-R/Btu on the inner area).</summary>
    Default Friend Property Resistance(ByVal DiaType As diaChangeEnum) As Double
        Get
            Return mvarResistance(DiaType)
        End Get
        Set(ByVal Value As Double)
            mvarResistance(DiaType) = Value
        End Set
    End Property
End Class

''' <summary>The pipe wall sections of the wall heat transfer model.</summary>
Friend Class PipeWallHT_Cls
    Private mvarSections As Integer = 1
    Friend ReadOnly Property NumSections As Integer
        Get
            Return mvarSections
        End Get
    End Property
    ''' <summary>Divides the wall into NumberOfSections sections; KeepData keeps the temperatures already held.</summary>
    Friend Sub CreateSections(ByVal NumberOfSections As Integer, Optional ByVal KeepData As Boolean = False)
        mvarSections = Math.Max(NumberOfSections, 1)
        If KeepData Then
            ReDim Preserve mvarTemperature(6, mvarSections)
        Else
            ReDim mvarTemperature(6, mvarSections)
        End If
    End Sub
    Private mvarTemperature(6, 1) As Double
    ''' <summary>Temperature (deg R) of wall node Node (0 fluid side to 6 ambient) at section end Section (0 to NumSections).</summary>
    Default Friend Property Temperature(ByVal Node As Integer, ByVal Section As Integer) As Double
        Get
            Return mvarTemperature(Node, Section)
        End Get
        Set(ByVal Value As Double)
            mvarTemperature(Node, Section) = Value
        End Set
    End Property
End Class

''' <summary>The fittings and losses added to a pipe, 1 to NumAddLosses.</summary>
Friend Class AddLoss_Cls
    Private mvarIDs As New List(Of Integer) From {0}
    Friend ReadOnly Property NumAddLosses As Integer
        Get
            Return mvarIDs.Count - 1
        End Get
    End Property
    Friend ReadOnly Property LossID(ByVal Index As Integer) As Integer
        Get
            Return mvarIDs(Index)
        End Get
    End Property
    Friend Sub AddLoss(ByVal ID As Integer)
        mvarIDs.Add(ID)
    End Sub
End Class
