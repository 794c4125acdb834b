Partial Module SolveMod

    ''' <summary>Range codes of MaxMinPipePress: the static or stagnation pressure at the pipe's inlet (1, 3) or outlet (2, 4), the highest (5) or lowest (6) pressure along it.</summary>
    Friend Const UpstreamStatic As Integer = 1
    Friend Const DNStatic As Integer = 2
    Friend Const UpstreamStag As Integer = 3
    Friend Const DNStag As Integer = 4
    Friend Const StagMax As Integer = 5
    Friend Const StagMin As Integer = 6

    ''' <summary>
    ''' Direction codes of InOutJctPress (as the junction output parameters 7-10 ask for them): the
    ''' static (1) or stagnation (3) pressure on the side of the first pipe, the static (2) or
    ''' stagnation (4) pressure on the side of the second pipe, the higher (5) or lower (6) of the two.
    ''' </summary>
    Friend Const JCTINPUTFROMINSIDEDIRECTION As Integer = 1
    Friend Const JCTINPUTFROMOTHERSIDEDIRECTION As Integer = 2
    Friend Const JCTOUTPUTFROMINSIDEDIRECTION As Integer = 3
    Friend Const JCTOUTPUTFROMOTHERSIDEDIRECTION As Integer = 4
    Friend Const JCTMAXDIRECTION As Integer = 5
    Friend Const JCTMINDIRECTION As Integer = 6

    ''' <summary>Pipe output parameter IDs (openOutputParameters) that GetPipeOutputVars is asked for by name.</summary>
    Friend Const PipeFlowValue As Integer = openOutputParameters.PipeMassFlow
    Friend Const PipeDensityValue As Integer = openOutputParameters.PipeDensity
    Friend Const PipePressureStatic1Value As Integer = openOutputParameters.PipePStaticIn
    Friend Const PipePressureStatic2Value As Integer = openOutputParameters.PipePStaticOut
    Friend Const PipePressureStag1Value As Integer = openOutputParameters.PipePStagIn
    Friend Const PipePressureStag2Value As Integer = openOutputParameters.PipePStagOut
    Friend Const PipeSolutionStatus As Integer = openOutputParameters.PipeSolutionStatus

    ''' <summary>The special output flag (GetSpecialOutputFlags) for a pressure at a pipe end that was not solved.</summary>
    Friend Const PipeCenterlineBrokenFlag As Integer = SpecialOutput.NotSolved

    ''' <summary>ModelStatus of a junction that takes part in the solution (not closed or bypassed).</summary>
    Friend Const JCTSTATUSACTIVE As Integer = 0

    ''' <summary>Pump special conditions (SpecialCondition/SpecialConditionSolver): 2 the pump is off (as clsJunction.SpecialConditions.PumpOff), 7 a submerged pump off below its liquid level.</summary>
    Friend Const PcsOff As Integer = clsJunction.SpecialConditions.PumpOff
    Friend Const PcsLevelOff As Integer = 7

    ''' <summary>Correlations of the internal convection coefficient: Dittus-Boelter and Gnielski.</summary>
    Friend Enum eCorrelationType
        DittusBoelter = 0
        Gnielski = 1
    End Enum
    ''' <summary>The correlation used when a pipe's convection setting (HTResistance(1).ConvectionCoeff) is 0; no setting of this program changes it from Dittus-Boelter.</summary>
    Friend NusseltCorrelation As eCorrelationType = eCorrelationType.DittusBoelter

    ''' <summary>Warnings held back during a run (cleared with the output).</summary>
    Friend NumStoredWarnings As Integer
    Friend StoredWarnings() As String
    ''' <summary>Set once the vacuum valve message has been shown in this run.</summary>
    Friend VacValveMgsShown As Boolean

    ''' <summary>The name of roughness type RoughType (RoughnessSelectionEnum) for the types reported by name: 5 the MIT crude oil and 6 the Miller slurry friction correlations.</summary>
    Friend Function GetRoughText(ByVal RoughType As Integer) As String
        Select Case RoughType
            Case RoughnessSelectionEnum.MIT_Crude
                Return LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "MIT Crude Oil")
            Case RoughnessSelectionEnum.Miller
                Return LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Miller")
            Case Else
                Return GetSpecialOutputTextNA()
        End Select
    End Function

    ''' <summary>The name of pipe cross-section Geometry (GeometryEnum).</summary>
    Friend Function GeometryText(ByVal Geometry As Integer) As String
        Select Case Geometry
            Case GeometryEnum.circular
                Return LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Cylindrical")
            Case GeometryEnum.rectangular
                Return LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Rectangular")
            Case GeometryEnum.general
                Return LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Noncircular")
            Case GeometryEnum.helicalCoil
                Return LanguageObj.GetLangString(LangGroupEnum.langgroupPIPE_SPECS, "Helical Coil")
            Case Else
                Return GetSpecialOutputTextNA()
        End Select
    End Function

    ''' <summary>The name of time format Index (OutputData.TimeFormatIndex) for the output headings: 0 decimal time units, 1 hours:minutes:seconds.</summary>
    Friend Function GetNumberFormatTextFromIndex(ByVal Index As Integer) As String
        Select Case Index
            Case NumberFormatEnum.decimalfraction
                Return LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Decimal")
            Case Else
                Return LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "hh:mm:ss")
        End Select
    End Function

    ''' <summary>True when a project fluid of SysData comes from the Chempak library (FluidType 2 or 3).</summary>
    Friend Function IsAChempakFluidUsed(ByVal SysData As ComponentDataStructure.SystemDataStruct) As Boolean
        For i As Integer = 1 To SysData.NumberOfProjectFluids
            If SysData.ProjectFluid(i).FluidType = eFluidPackageType.PCHEM_PT_flash Or SysData.ProjectFluid(i).FluidType = eFluidPackageType.PCHEM_TV_flash Then Return True
        Next i
        Return False
    End Function

    ''' <summary>True when a project fluid of SysData is a REFPROP fluid (FluidType 6 or 7).</summary>
    Friend Function IsARefpropFluidUsed(ByVal SysData As ComponentDataStructure.SystemDataStruct) As Boolean
        For i As Integer = 1 To SysData.NumberOfProjectFluids
            If SysData.ProjectFluid(i).FluidType = eFluidPackageType.Refprop_P_T_flash Or SysData.ProjectFluid(i).FluidType = eFluidPackageType.Refprop_T_v_flash Then Return True
        Next i
        Return False
    End Function

    ''' <summary>True when a project fluid carries solids (slurry).</summary>
    Friend Function SolidsExistInModel() As Boolean
        For i As Integer = 1 To SystemData.NumberOfProjectFluids
            If SystemData.ProjectFluid(i).NumSolidsAdded > 0 Then Return True
        Next i
        Return False
    End Function

    ''' <summary>
    ''' The lowest positive flow (lbm/s) at which the pump curve Σ Constants(k)·m^k, k = 0 to
    ''' NumConstants - 1, falls to zero: the flow at zero head. 0 when the curve starts at or
    ''' below zero or never falls to zero below 1E+9.
    ''' </summary>
    Friend Function FindPumpCurveZero(ByRef Constants() As Single, ByVal NumConstants As Integer) As Double
        Dim Lo As Double = 0, Hi As Double = 1.0#
        If PumpCurveValue(Constants, NumConstants, 0) <= 0 Then Return 0
        Do While PumpCurveValue(Constants, NumConstants, Hi) > 0
            Lo = Hi
            Hi *= 2.0#
            If Hi > 1.0E+9 Then Return 0
        Loop
        For Iter As Integer = 1 To 200
            Dim Mid As Double = 0.5# * (Lo + Hi)
            If PumpCurveValue(Constants, NumConstants, Mid) > 0 Then Lo = Mid Else Hi = Mid
            If Hi - Lo <= 1.0E-12 * Hi Then Exit For
        Next Iter
        Return 0.5# * (Lo + Hi)
    End Function

    Private Function PumpCurveValue(ByRef Constants() As Single, ByVal NumConstants As Integer, ByVal Flow As Double) As Double
        Dim Value As Double = 0
        For k As Integer = NumConstants - 1 To 0 Step -1
            Value = Value * Flow + Constants(k)
        Next k
        Return Value
    End Function

    ''' <summary>
    ''' Lists in FORMOutput.GRD_PipeDBSource the library each pipe's data came from: one row per
    ''' pipe (in the order of PipeRows, 1-based, or pipe index order when it is empty) whose fluid
    ''' was loaded from a database file. The grid keeps only its heading row when there is none.
    ''' </summary>
    Friend Sub DisplayPipeDBSources(ByRef PipeRows() As Integer)
        Dim Rows As New List(Of Integer)
        If PipeRows IsNot Nothing AndAlso PipeRows.Length > 1 Then
            For r As Integer = 1 To PipeRows.Length - 1
                If PipeRows(r) >= 1 And PipeRows(r) <= MaxPipeIndex Then Rows.Add(PipeRows(r))
            Next r
        Else
            For i As Integer = 1 To MaxPipeIndex
                Rows.Add(i)
            Next i
        End If
        With FORMOutput.GRD_PipeDBSource
            .Rows = 1
            .Cols = 4
            .FixedRows = 1
            .TextMatrix(0, 0) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe")
            .TextMatrix(0, 1) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Name")
            .TextMatrix(0, 2) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Fluid")
            .TextMatrix(0, 3) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Library")
            For Each PipeIndex As Integer In Rows
                Dim FluidIndex As Integer = PipeObj(PipeIndex).FluidIndex
                If FluidIndex < 1 Or FluidIndex > SystemData.NumberOfProjectFluids Then Continue For
                Dim Source As Integer = SystemData.ProjectFluid(FluidIndex).DBSourceNum
                If Source < 1 Or Source > DatabaseObj.GetUpperBound(0) Then Continue For
                If DatabaseObj(Source) Is Nothing Then Continue For
                .Rows = .Rows + 1
                .TextMatrix(.Rows - 1, 0) = ToSTR(PipeObj(PipeIndex).Number)
                .TextMatrix(.Rows - 1, 1) = PipeObj(PipeIndex).Name
                .TextMatrix(.Rows - 1, 2) = SystemData.ProjectFluid(FluidIndex).FluidName
                .TextMatrix(.Rows - 1, 3) = DatabaseObj(Source).FileName
            Next PipeIndex
        End With
    End Sub

    ''' <summary>Severity of an ErrorReport entry.</summary>
    Friend Enum ErrorReportErrorSeverity
        InformationMessage = 0
        WarningMessage = 1
        ErrorMessage = 2
    End Enum

    ''' <summary>
    ''' Writes a numerical problem found in Routine to the debug file: the title, the description,
    ''' the severity and the name/value pairs that follow (NamesAndValues alternate a name and its
    ''' value).
    ''' </summary>
    Friend Sub ErrorReport(ByVal Routine As String, ByVal Title As String, ByVal Description As String, ByVal Severity As ErrorReportErrorSeverity,
                           ByVal ParamArray NamesAndValues() As String)
        Dim Text As New System.Text.StringBuilder
        Text.Append(Routine & ": " & Title & " (" & Severity.ToString() & ") " & Description)
        For i As Integer = 0 To NamesAndValues.Length - 1 Step 2
            Text.Append("; " & NamesAndValues(i) & " = ")
            If i + 1 < NamesAndValues.Length Then Text.Append(NamesAndValues(i + 1))
        Next i
        WriteDebugLineToFile(Text.ToString(), 0, "", 1, 0, False)
    End Sub

    ''' <summary>
    ''' Darby three-K constants (K1, Ki, Kd, for K = K1/Re + Ki·(1 + Kd/D^0.3) with D in inches)
    ''' of valve kind LossKind (Valve.Darby3KLossType): 1 angle valve 45°, 2 angle valve 90°,
    ''' 3 globe valve, 4 plug valve branch flow, 5 plug valve straight through, 6 plug valve
    ''' three-way flow through, 7 gate valve, 8 ball valve, 9 diaphragm valve (dam type), 10 swing
    ''' check valve, 11 lift check valve (Darby's published table). 0 (user input) or an unknown
    ''' kind gives zeros.
    ''' </summary>
    Friend Sub Darby3KLossTypeValues_Valves(ByVal LossKind As Integer, ByRef K1 As Single, ByRef Ki As Single, ByRef Kd As Single)
        Select Case LossKind
            Case 1 : K1 = 950 : Ki = 0.25F : Kd = 4.0F
            Case 2 : K1 = 1000 : Ki = 0.69F : Kd = 4.0F
            Case 3 : K1 = 1500 : Ki = 1.7F : Kd = 3.6F
            Case 4 : K1 = 500 : Ki = 0.41F : Kd = 4.0F
            Case 5 : K1 = 300 : Ki = 0.084F : Kd = 3.9F
            Case 6 : K1 = 300 : Ki = 0.14F : Kd = 4.0F
            Case 7 : K1 = 300 : Ki = 0.037F : Kd = 3.9F
            Case 8 : K1 = 300 : Ki = 0.017F : Kd = 3.5F
            Case 9 : K1 = 1000 : Ki = 0.69F : Kd = 4.9F
            Case 10 : K1 = 1500 : Ki = 0.46F : Kd = 4.0F
            Case 11 : K1 = 2000 : Ki = 2.85F : Kd = 3.8F
            Case Else : K1 = 0 : Ki = 0 : Kd = 0
        End Select
    End Sub

    ''' <summary>
    ''' Darby three-K constants (as Darby3KLossTypeValues_Valves) of bend kind LossKind
    ''' (Elbow.Darby3KLossType): 90° bends 1 threaded standard (r/D 1), 2 threaded long radius
    ''' (r/D 1.5), 3-6 flanged or welded r/D 1, 2, 4, 6, 7-9 mitered with 1, 2, 3 welds; 45° bends
    ''' 10 threaded standard, 11 long radius, 12-13 mitered with 1, 2 welds; 180° bends 14 threaded
    ''' close return, 15 flanged, 16 all r/D 1.5 (Darby's published table). 0 (user input) or an
    ''' unknown kind gives zeros.
    ''' </summary>
    Friend Sub Darby3KLossTypeValues_Elbows(ByVal LossKind As Integer, ByRef K1 As Single, ByRef Ki As Single, ByRef Kd As Single)
        Select Case LossKind
            Case 1 : K1 = 800 : Ki = 0.14F : Kd = 4.0F
            Case 2 : K1 = 800 : Ki = 0.071F : Kd = 4.2F
            Case 3 : K1 = 800 : Ki = 0.091F : Kd = 4.0F
            Case 4 : K1 = 800 : Ki = 0.056F : Kd = 3.9F
            Case 5 : K1 = 800 : Ki = 0.066F : Kd = 3.9F
            Case 6 : K1 = 800 : Ki = 0.075F : Kd = 4.2F
            Case 7 : K1 = 1000 : Ki = 0.27F : Kd = 4.0F
            Case 8 : K1 = 800 : Ki = 0.068F : Kd = 4.1F
            Case 9 : K1 = 800 : Ki = 0.035F : Kd = 4.2F
            Case 10 : K1 = 500 : Ki = 0.071F : Kd = 4.2F
            Case 11 : K1 = 500 : Ki = 0.052F : Kd = 4.0F
            Case 12 : K1 = 500 : Ki = 0.086F : Kd = 4.0F
            Case 13 : K1 = 500 : Ki = 0.052F : Kd = 4.0F
            Case 14 : K1 = 1000 : Ki = 0.23F : Kd = 4.0F
            Case 15 : K1 = 1000 : Ki = 0.12F : Kd = 4.0F
            Case 16 : K1 = 1000 : Ki = 0.1F : Kd = 4.0F
            Case Else : K1 = 0 : Ki = 0 : Kd = 0
        End Select
    End Sub

End Module
