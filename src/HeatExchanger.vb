''' <summary>
''' Heat exchanger junction data (type code 15, JunctionCommon.JHeatExch): a loss (as the loss
''' types) and a heat transfer by HexType: fixed heat rate, fixed discharge temperature, fixed
''' temperature rise, fixed enthalpy rise, heat rate curve, or a thermal link to a second stream
''' (another heat exchanger, LinkThermalToHex*) with an overall U and area.
''' </summary>
Friend Class HeatExchanger
    Inherits JunctionLossTypeBase

    ''' <summary>heatXLossEnum / heat transfer model (see the class summary).</summary>
    Friend HexType As Integer
    ''' <summary>Fixed heat rate (Btu/s).</summary>
    Friend HexHeatRate As Single
    Friend DischargeTemperature As Single
    Friend DischargeTemperatureUnits As String = "None"
    Friend TemperatureRise As Single
    Friend TemperatureRiseUnits As String = "None"
    ''' <summary>Fixed enthalpy rise (Btu/lbm).</summary>
    Friend EnthalpyRise As Single
    Friend DesignFactorHeatTransfer As Single = 1.0F
    ''' <summary>1 polynomial of flow, 2 table (HeatRateRawDataFileName).</summary>
    Friend HeatRateCurveFitType As Integer
    Friend NumHeatRateCurveFitConsts As Integer = 5
    Friend HeatRateCurveUnits As String = "None"
    ''' <summary>0 volumetric, 1 mass flow for the heat rate curve.</summary>
    Friend HeatRateFlowType As Integer
    Friend HeatRateFlowUnits As String = "None"
    Friend HeatRateRawDataFileName As String = ""
    ''' <summary>Number (tag) of the heat exchanger of the second stream (0 = none).</summary>
    Friend LinkThermalToHexNumber As Integer
    ''' <summary>Overall heat transfer coefficient (Btu/hr-ft2-R) and area (ft2).</summary>
    Friend HexU As Single
    Friend HexArea As Single
    Friend NumThermalHexSections As Integer
    Friend TotalNumTubes As Integer = 1
    Friend NumPasses As Integer = 1
    Friend PctBlockedTubes As Single
    Friend AdditionalLossFactor As Single
    ''' <summary>Index in JctObj of the linked heat exchanger (set up for the run).</summary>
    Friend LinkThermalToHexIndex As Integer
    ''' <summary>Fixed discharge temperature in deg. R.</summary>
    Friend DischargeTemperatureR As Single
    ''' <summary>Fixed temperature rise in deg. R.</summary>
    Friend TemperatureRiseR As Single
    Friend HeatRateSolver As Single
    ''' <summary>Heat capacity rate of the second stream (Btu/s-R).</summary>
    Friend HexCSecond As Single
    Friend HexInletTemp As Single
    Friend SecondFlowRateSolver As Single
    Friend SecondInletTempSolver As Single
    Friend SecondSpecificHeatSolver As Single
    Friend OutputEnergyAcc As Double

    Friend Sub New()
        MyBase.New(15, 2)
    End Sub

    Protected Overrides Sub SetDefaults()
        MyBase.SetDefaults()
        HexType = 0
        HexHeatRate = 0
        DischargeTemperature = 0
        DischargeTemperatureUnits = "None"
        TemperatureRise = 0
        TemperatureRiseUnits = "None"
        EnthalpyRise = 0
        DesignFactorHeatTransfer = 1.0F
        HeatRateCurveFitType = 0
        NumHeatRateCurveFitConsts = 5
        HeatRateCurveUnits = "None"
        HeatRateFlowType = 0
        HeatRateFlowUnits = "None"
        HeatRateRawDataFileName = ""
        LinkThermalToHexNumber = 0
        HexU = 0
        HexArea = 0
        NumThermalHexSections = 0
        TotalNumTubes = 1
        NumPasses = 1
        PctBlockedTubes = 0
        AdditionalLossFactor = 0
        DesignFactorHeatTransfer = 1.0F : NumHeatRateCurveFitConsts = 5 : HeatRateRawDataFileName = "" : TotalNumTubes = 1 : NumPasses = 1
    End Sub

    Private Sub WriteOwnFields(ByVal SB As System.Text.StringBuilder)
        MyBase.WriteTypeFields(SB)
        AddField(SB, HexType)
        AddField(SB, HexHeatRate)
        AddField(SB, DischargeTemperature)
        AddField(SB, DischargeTemperatureUnits)
        AddField(SB, TemperatureRise)
        AddField(SB, TemperatureRiseUnits)
        AddField(SB, EnthalpyRise)
        AddField(SB, DesignFactorHeatTransfer)
        AddField(SB, HeatRateCurveFitType)
        AddField(SB, NumHeatRateCurveFitConsts)
        AddField(SB, HeatRateCurveUnits)
        AddField(SB, HeatRateFlowType)
        AddField(SB, HeatRateFlowUnits)
        AddField(SB, HeatRateRawDataFileName)
        AddField(SB, LinkThermalToHexNumber)
        AddField(SB, HexU)
        AddField(SB, HexArea)
        AddField(SB, NumThermalHexSections)
        AddField(SB, TotalNumTubes)
        AddField(SB, NumPasses)
        AddField(SB, PctBlockedTubes)
        AddField(SB, AdditionalLossFactor)
    End Sub

    Private Sub ReadOwnFields(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As Integer, ByRef ErrFlag As Integer)
        MyBase.ReadTypeFields(DataString, IPos, SepType, ErrFlag)
        ReadField(DataString, IPos, SepType, HexType, ErrFlag)
        ReadField(DataString, IPos, SepType, HexHeatRate, ErrFlag)
        ReadField(DataString, IPos, SepType, DischargeTemperature, ErrFlag)
        ReadField(DataString, IPos, SepType, DischargeTemperatureUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, TemperatureRise, ErrFlag)
        ReadField(DataString, IPos, SepType, TemperatureRiseUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, EnthalpyRise, ErrFlag)
        ReadField(DataString, IPos, SepType, DesignFactorHeatTransfer, ErrFlag)
        ReadField(DataString, IPos, SepType, HeatRateCurveFitType, ErrFlag)
        ReadField(DataString, IPos, SepType, NumHeatRateCurveFitConsts, ErrFlag)
        ReadField(DataString, IPos, SepType, HeatRateCurveUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, HeatRateFlowType, ErrFlag)
        ReadField(DataString, IPos, SepType, HeatRateFlowUnits, ErrFlag)
        ReadField(DataString, IPos, SepType, HeatRateRawDataFileName, ErrFlag)
        ReadField(DataString, IPos, SepType, LinkThermalToHexNumber, ErrFlag)
        ReadField(DataString, IPos, SepType, HexU, ErrFlag)
        ReadField(DataString, IPos, SepType, HexArea, ErrFlag)
        ReadField(DataString, IPos, SepType, NumThermalHexSections, ErrFlag)
        ReadField(DataString, IPos, SepType, TotalNumTubes, ErrFlag)
        ReadField(DataString, IPos, SepType, NumPasses, ErrFlag)
        ReadField(DataString, IPos, SepType, PctBlockedTubes, ErrFlag)
        ReadField(DataString, IPos, SepType, AdditionalLossFactor, ErrFlag)
    End Sub

    ''' <summary>LossType of a heat exchanger: 0 K known, 2 K varying with flow, 3 curve fit of DP against flow, 4 the tube model (HexTubeObj).</summary>
    Friend Enum heatXLossEnum
        lossTypekKnown = 0
        lossTypeVariableK = 2
        lossTypeCurveFit = 3
    End Enum

    ''' <summary>The tube bundle as a pipe (its area and diameter give the tube-side loss).</summary>
    Friend HexTubeObj As New Pipe_Cls

    Private mvarHeatRateCurveFitConstant(NumCurveFitConstants - 1) As Single
    Private mvarHeatRateCurveFitConstantSolver(NumCurveFitConstants - 1) As Single

    ''' <summary>Heat rate curve constant Index: heat rate (HeatRateCurveUnits) = Σ c(i)·Q^i (HeatRateFlowUnits).</summary>
    Friend Property HeatRateCurveFitConstant(ByVal Index As Integer) As Single
        Get
            If Index < 0 Or Index >= NumCurveFitConstants Then Return 0
            Return mvarHeatRateCurveFitConstant(Index)
        End Get
        Set(ByVal Value As Single)
            If Index >= 0 And Index < NumCurveFitConstants Then mvarHeatRateCurveFitConstant(Index) = Value
        End Set
    End Property

    ''' <summary>The heat rate curve constant in solver units (Btu/s against lbm/s or ft3/s).</summary>
    Friend Property HeatRateCurveFitConstantSolver(ByVal Index As Integer) As Single
        Get
            If Index < 0 Or Index >= NumCurveFitConstants Then Return 0
            Return mvarHeatRateCurveFitConstantSolver(Index)
        End Get
        Set(ByVal Value As Single)
            If Index >= 0 And Index < NumCurveFitConstants Then mvarHeatRateCurveFitConstantSolver(Index) = Value
        End Set
    End Property

    ''' <summary>The loss factor K for a flow-based loss: LossValue (DiaType as LossValue).</summary>
    Friend Function FloK(ByVal DiaType As diaChangeEnum) As Single
        Return LossValue(DiaType)
    End Function

    Friend Overrides Sub SetupInitialSolverData(ByRef SolverType As analysisTypeEnum)
        MyBase.SetupInitialSolverData(SolverType)
        DischargeTemperatureR = 0
        If UnitsExist(DischargeTemperatureUnits) Then DischargeTemperatureR = CSng(ConvertTemperature(DischargeTemperature, DischargeTemperatureUnits, ""))
        TemperatureRiseR = 0
        If UnitsExist(TemperatureRiseUnits) Then TemperatureRiseR = CSng(TemperatureRise / Convert_From_DeltaRankine(TemperatureRiseUnits))
        LinkThermalToHexIndex = 0
        If LinkThermalToHexNumber > 0 Then
            For j As Integer = 1 To MaxJctIndex
                If JctObj(j).Number = LinkThermalToHexNumber Then LinkThermalToHexIndex = j : Exit For
            Next
        End If
        HeatRateSolver = HexHeatRate
        HexCSecond = 0 : HexInletTemp = 0
        OutputEnergyAcc = 0
    End Sub

    Protected Overrides Sub WriteTypeFields(ByVal SB As System.Text.StringBuilder)
        WriteOwnFields(SB)
        For i As Integer = 0 To NumCurveFitConstants - 1
            AddField(SB, mvarHeatRateCurveFitConstant(i))
        Next
    End Sub

    Protected Overrides Sub ReadTypeFields(ByVal DataString As String, ByRef IPos As Integer, ByVal SepType As Integer, ByRef ErrFlag As Integer)
        ReadOwnFields(DataString, IPos, SepType, ErrFlag)
        For i As Integer = 0 To NumCurveFitConstants - 1
            ReadField(DataString, IPos, SepType, mvarHeatRateCurveFitConstant(i), ErrFlag)
        Next
    End Sub

End Class
