' Checks each pipe's solved stagnation temperatures against fluid temperature limits, checks
' ambient film temperatures against ambient fluid limits, and fills per-pipe vapor pressures at
' both pipe ends. For REFPROP fluids the limits come from RefProp lookups at each end's stagnation
' pressure, and for THERMO isotherm fluids from the fluid's stored MinTemp and MaxTemp. Every
' routine reads SystemData, PipeObj and the solved outputs, so they are meant to run after a
' solution exists. The range checks only add entries through MessageManager, while
' ChngPropVaporPress writes PipeObj(I).vp(1) and vp(2).
Option Compare Text

Imports System.IO
Imports System.Data.OleDb
Imports DevExpress.XtraCharts
Imports EGIS.ShapeFileLib
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports DevExpress.Spreadsheet

Partial Module SolveMod

    '************************************************************************************
    'Procedure:  ChkTempRange_REFPROP
    '
    '
    'Purpose: Check the max and min temps of a REFPRP mixture based upon the
    '   condensing and bubble point of the mixture, for pipe stag temps
    '   Note: REFPROP fluids do not have a user entered range for min and max temps
    '
    '
    ' Called By:  Piping_NetworkSolver, BranchJctSub, HandleSingleBranch, CheckForHotSpots_Pipes
    '
    'Calls:     Calls refprop functions to get max temps which are based on bubble and dew point
    '**************************************************************************************

    Private Sub ChkTempRange_REFPROP()

        Dim PipeNum As Integer
        Dim phase As Integer
        Dim MinTemp_F1 As Single
        Dim MinTemp_F2 As Single
        Dim MaxTemp_F1 As Single
        Dim MaxTemp_F2 As Single
        Dim RP_C() As Double
        Dim f As Fluid

        ' phase stays 0 and is passed unchanged to every RefProp limit lookup in this routine.
        phase = 0
        ' Only single-phase Chempak runs are checked, so any other phase setting returns before
        ' any pipe is visited.
        If SystemData.ChempakPhase <> ChempakPhaseEnum.ChempakSinglePhase Then Exit Sub

        ' At VariabilityPV or below, one composition taken from the single-phase project fluid
        ' serves every pipe, and the whole check is skipped when that fluid is not REFPROP.
        If SystemData.VariableProperties <= SystemPropertyVariabilityEnum.VariabilityPV Then 'Include REFPROP with pressure
            f = SystemData.ProjectFluid(ProjectFluidIndex_SinglePhase)

            If f.FluidType <> FluidTypes.fReFprop AndAlso f.FluidType <> FluidTypes.fReFprop_H Then Exit Sub
            ReDim RP_C(f.RefPropComposition.Length)
            ' RP_C is assigned once here and used for all pipes, unless the per-pipe branch
            ' further down replaces it.
            RP_C = f.RefPropComposition
            f = Nothing
        End If

        For PipeNum = BeginPipeIndex To MaxPipeIndex
            ' Only pipes in legs whose LegType is below 8 are checked; the rest are skipped
            ' without any message.
            If Not (SolverLegObj(PipeObj(PipeNum).PipeInWhichLeg).LegType < 8) Then Continue For

            ' With VariabilityPH_PT each pipe can carry its own fluid, so non-REFPROP pipes are
            ' skipped and the composition is replaced pipe by pipe.
            If SystemData.VariableProperties = SystemPropertyVariabilityEnum.VariabilityPH_PT Then
                f = SystemData.ProjectFluid(PipeObj(PipeNum).FluidIndex)
                If f.FluidType <> FluidTypes.fReFprop AndAlso f.FluidType <> FluidTypes.fReFprop_H Then Continue For
                ReDim RP_C(f.RefPropComposition.Length)
                RP_C = f.RefPropComposition
                f = Nothing
            End If

            ' Limits are found separately at station 1 and station 2 stagnation pressure, because
            ' the limiting temperatures move with pressure; the inlet is judged against station 1
            ' limits and the exit against station 2 limits.
            MinTemp_F1 = RefProp.GetMinTemp_FromPandPhase(PipeObj(PipeNum).OutputPressureStag(1), RP_C, phase)
            MinTemp_F2 = RefProp.GetMinTemp_FromPandPhase(PipeObj(PipeNum).OutputPressureStag(2), RP_C, phase)

            MaxTemp_F1 = RefProp.GetMaxTemp_FromPandPhase(PipeObj(PipeNum).OutputPressureStag(1), RP_C, phase)
            MaxTemp_F2 = RefProp.GetMaxTemp_FromPandPhase(PipeObj(PipeNum).OutputPressureStag(2), RP_C, phase)

            ' A limit of zero or below counts as undefined and raises nothing; for example, an
            ' inlet stagnation temperature of 400 against MinTemp_F1 = 450 adds the below-min
            ' message, while MinTemp_F1 = 0 adds none.
            If CSng(PipeObj(PipeNum).OutputTemperatureStag(1)) < MinTemp_F1 And MinTemp_F1 > 0 Then 'There is a valid MinTemp defined
                Dim S1 As New List(Of String)
                S1.Add(PipeObj(PipeNum).NumberAndName(False, 1, True))
                ' Each message carries the pipe's number-and-name text plus the pipe number, so it
                ' can be tied back to the pipe.
                MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeInletTempBelowMinFluidTemp, S1, PipeObj(PipeNum).Number, False)
            End If
            If CSng(PipeObj(PipeNum).OutputTemperatureStag(2)) < MinTemp_F2 And MinTemp_F2 > 0 Then
                Dim S2 As New List(Of String)
                S2.Add(PipeObj(PipeNum).NumberAndName(False, 1, True))
                MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeExitTempBelowMinFluidTemp, S2, PipeObj(PipeNum).Number, False)
            End If

            ' The max checks do not depend on the min checks, so one pipe can get, say, an inlet
            ' below-min and an exit above-max message in the same pass.
            If CSng(PipeObj(PipeNum).OutputTemperatureStag(1)) > MaxTemp_F1 And MaxTemp_F1 > 0 Then 'There is a valid MaxTemp defined
                Dim S3 As New List(Of String)
                S3.Add(PipeObj(PipeNum).NumberAndName(False, 1, True))
                MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeInletTempAboveMaxFluidTemp, S3, PipeObj(PipeNum).Number, False)
            End If

            If CSng(PipeObj(PipeNum).OutputTemperatureStag(2)) > MaxTemp_F2 And MaxTemp_F2 > 0 Then
                Dim S4 As New List(Of String)
                S4.Add(PipeObj(PipeNum).NumberAndName(False, 1, True))
                MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeExitTempAboveMaxFluidTemp, S4, PipeObj(PipeNum).Number, False)
            End If
        Next

    End Sub
    '**************************************************************************************
    'Procedure:   CheckEnthalpyDataMaxPressure
    '
    'Purpose: Check the Max Pressure Of The Pipe Inlet And Outlets To Best Date Indication Of
    '         Whether Or Not There Is Enthalpy Data Beyond What Exists On The Input File
    '
    ' Called By:  Piping_NetworkSolver
    '**************************************************************************************
    Private Sub CheckEnthalpyDataMaxPressure()

        'This is disabled. The maxenthpressure no longer exists.

    End Sub

    '**************************************************************************************
    'Procedure:  ChkTempRange
    '
    '
    'Purpose: Check the max and min temps of a THERMO or STEAM project fluid against the inputs
    '
    ' Called By:  Piping_NetworkSolver, BranchJctSub, HandleSingleBranch, CheckForHotSpots_Pipes
    '
    'Calls:     Unit conversions, Thermo
    '**************************************************************************************

    Private Sub ChkTempRange()

        Dim PipeNum As Integer
        Dim MinTemp As Single
        Dim MaxTemp As Single
        Dim T_In As Single
        Dim T_Out As Single
        Dim T_FilmIn As Single
        Dim T_FilmOut As Single
        Dim T_Ambient As Single
        Dim T_AmbientMin As Single
        Dim T_AmbientMax As Single
        Dim T_Ambout As Single
        Dim T_Outamb As Single
        Dim fn2 As Integer
        Dim passalong As Boolean
        Dim f As Fluid
        Dim newf As Fluid
        Dim PipeMaxTemp_F1 As Single
        Dim PipeMinTemp_F1 As Single

        ' Both arrays are indexed by pipe number and are filled only when UseOutputFileOnly is
        ' set; otherwise they stay zero and are never read.
        Dim OutputFile() As Double = New Double(MaxPipeIndex) {}
        Dim OutputFile_F2() As Double = New Double(MaxPipeIndex) {}
        Dim UseFileOutput As Boolean = False
        Dim prop As Integer
        Dim Valid As Boolean
        Dim convert As Boolean

        Dim Pipe_FluidIndex As Integer

        ' At VariabilityPV or below, the project fluid must be a THERMO isotherm fluid, or the
        ' routine exits before the loop, which also skips the ambient film checks for every pipe.
        If SystemData.VariableProperties <= SystemPropertyVariabilityEnum.VariabilityPV Then 'Does Not Include THERMO With Pressure,
            f = SystemData.ProjectFluid(ProjectFluidIndex_SinglePhase)
            If f.FluidType <> FluidTypes.fThermo Then Exit Sub
            If f.IndependentVariableType <> FluidPropIsotherm Then Exit Sub
            ' Non-positive stored limits are ignored, so MaxTemp or MinTemp keep their zero start
            ' value, which the checks below treat as no limit.
            If f.MaxTemp > 0 Then
                MaxTemp = ConvertTemperature(f.MaxTemp, f.TemperatureUnits, EMPTY_STRING)
            End If

            If f.MinTemp > 0 Then
                MinTemp = ConvertTemperature(f.MinTemp, f.TemperatureUnits, EMPTY_STRING)
            End If
            f = Nothing
        End If

        ' Output-file mode loads property 35 into OutputFile and property 36, the second
        ' stagnation temperature, into OutputFile_F2; UseFileOutput set here also makes the later
        ' GetPipeHTOutputVars calls read from the file.
        If UseOutputFileOnly Then
            'If Using Output File Then load up the pipe stagnation temperature data
            Dim pStr As String = ""
            Dim convertToUnits As Integer
            UseFileOutput = True
            prop = 35
            convertToUnits = 0
            convert = False
            Valid = False
            GetPipeOutputVars(OutputFile, prop, pStr, convertToUnits, convert, Valid, -1, UseFileOutput)
            prop = 36  '2nd Stagnation Temperature
            pStr = ""
            convertToUnits = 0
            Valid = False
            convert = False
            GetPipeOutputVars(OutputFile_F2, prop, pStr, convertToUnits, Valid, convert, -1, UseFileOutput)
        End If

        For PipeNum = BeginPipeIndex To MaxPipeIndex
            ' Only pipes whose fluid is a THERMO isotherm fluid reach the stagnation checks; every
            ' other pipe goes straight to the ambient film check.
            newf = SystemData.ProjectFluid(PipeObj(PipeNum).FluidIndex)
            If newf.FluidType = FluidTypes.fThermo Then
                If newf.IndependentVariableType = FluidPropIsotherm Then
                    ' MaxTemp and MinTemp are overwritten only by positive values, so a
                    ' non-positive limit leaves whatever was set earlier in this call, from the
                    ' project fluid or an earlier pipe.
                    If newf.MaxTemp > 0 Then
                        MaxTemp = ConvertTemperature(newf.MaxTemp, newf.TemperatureUnits, EMPTY_STRING)
                    End If
                    If newf.MinTemp > 0 Then
                        MinTemp = ConvertTemperature(newf.MinTemp, newf.TemperatureUnits, EMPTY_STRING)
                    End If
                    newf = Nothing

                    'See if pipe has a fluid with its own temp/max def, otherwise use project thermo temp/max
                    PipeMaxTemp_F1 = MaxTemp
                    PipeMinTemp_F1 = MinTemp
                    passalong = True

                    ' This override applies only when VariableProperties equals 1; in every other
                    ' setting the limits just taken stand.
                    If SystemData.VariableProperties = 1 Then 'If pressure varies include pipe fluid also
                        'if on, and fluid is project fluid then use max/min temp
                        If PipeObj(PipeNum).FluidType = FluidTypes.None Then
                            passalong = False
                        ElseIf PipeObj(PipeNum).FluidName = SystemData.ProjectFluid(PipeObj(PipeNum).FluidIndex).FluidName Then
                            passalong = True
                        Else 'get default temp from pipe fluid, if has one
                            PipeMaxTemp_F1 = MaxTemp
                            PipeMinTemp_F1 = MinTemp
                            ' When the pipe's fluid name and type find no project fluid (index
                            ' zero or below), passalong stays True and the fallback limits are
                            ' used.
                            Pipe_FluidIndex = Fluid_Mod.FindProjectFluidIndex(SystemData, PipeObj(PipeNum).FluidName, PipeObj(PipeNum).FluidType, PipeNum, Nothing)

                            'See if pipe has a db fluid with its own temp/max def, otherwise use project thermo temp/max
                            If Pipe_FluidIndex > 0 Then
                                newf = SystemData.ProjectFluid(Pipe_FluidIndex)
                                ' Either test can clear passalong, so a fluid that is not THERMO,
                                ' or not an isotherm fluid, suppresses the stagnation check for
                                ' this pipe.
                                If newf.FluidType <> FluidTypes.fThermo Then
                                    passalong = False
                                End If
                                If newf.IndependentVariableType <> FluidPropIsotherm Then
                                    passalong = False
                                End If
                                If passalong = True Then
                                    ' Positive limits from the looked-up fluid replace the
                                    ' fallback values; non-positive ones leave the fallback in
                                    ' place.
                                    If newf.MaxTemp > 0 Then
                                        PipeMaxTemp_F1 = ConvertTemperature(newf.MaxTemp, newf.TemperatureUnits, EMPTY_STRING)
                                    End If
                                    If newf.MinTemp > 0 Then
                                        PipeMinTemp_F1 = ConvertTemperature(newf.MinTemp, newf.TemperatureUnits, EMPTY_STRING)
                                    End If
                                End If
                                newf = Nothing
                            End If
                        End If
                    End If

                    If passalong = True Then
                        ' The temperatures come from the file arrays in output-file mode and from
                        ' the solver's inlet and outlet stagnation temperatures otherwise.
                        If UseOutputFileOnly Then
                            T_In = OutputFile(PipeNum)
                            T_Out = OutputFile_F2(PipeNum)
                        Else
                            T_In = PipeObj(PipeNum).OutputTemperatureStag(FORTRAN_INDEX_INLET) 'at this time max/min does not allow f1/f2 both
                            T_Out = PipeObj(PipeNum).OutputTemperatureStag(FORTRAN_INDEX_OUTLET)
                        End If

                        ' Example: with PipeMaxTemp_F1 = 500, T_In = 510 adds an inlet above-max
                        ' message and T_Out = 490 adds nothing; a limit of zero or below disables
                        ' the check.
                        If T_In > PipeMaxTemp_F1 AndAlso PipeMaxTemp_F1 > 0 Then
                            Dim S1 As New List(Of String)
                            S1.Add(PipeObj(PipeNum).NumberAndName(False, 1, True))
                            MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeInletTempAboveMaxFluidTemp, S1, PipeObj(PipeNum).Number, False)
                        End If
                        If T_Out > PipeMaxTemp_F1 AndAlso PipeMaxTemp_F1 > 0 Then
                            Dim S2 As New List(Of String)
                            S2.Add(PipeObj(PipeNum).NumberAndName(False, 1, True))
                            MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeExitTempAboveMaxFluidTemp, S2, PipeObj(PipeNum).Number, False)
                        End If

                        If T_In < PipeMinTemp_F1 AndAlso PipeMinTemp_F1 > 0 Then
                            ' A below-min message also needs the temperature to be above the value
                            ' returned by GetSpecialOutputFlags(0, True); at or below that value,
                            ' nothing is reported.
                            If (T_In > GetSpecialOutputFlags(0, True)) Then
                                Dim S1 As New List(Of String)
                                S1.Add(PipeObj(PipeNum).NumberAndName(False, 1, True))
                                MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeInletTempBelowMinFluidTemp, S1, PipeObj(PipeNum).Number, False)
                            End If
                        End If
                        If T_Out < PipeMinTemp_F1 AndAlso PipeMinTemp_F1 > 0 Then
                            If (T_Out > GetSpecialOutputFlags(0, True)) Then
                                Dim S2 As New List(Of String)
                                S2.Add(PipeObj(PipeNum).NumberAndName(False, 1, True))
                                MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeExitTempBelowMinFluidTemp, S2, PipeObj(PipeNum).Number, False)
                            End If
                        End If

                    End If
                End If
            End If

            ' The ambient film check runs for every pipe in the loop while heat transfer is
            ' modeled, whatever the pipe's fluid type or passalong value.
            If IsHeatTransferModeled() Then 'check if ambient temp is above/below max/min
                ' The array is allocated anew for each pipe, and only this pipe's entry is read
                ' back.
                Dim FilmTempIn() As Double = New Double(MaxPipeIndex) {}
                ' Only convection models whose sixth resistance uses constant conductivity and
                ' whose convection coefficient CInt rounds to 0 qualify; CInt rounds to even, so
                ' 0.5 gives 0 and qualifies, while 0.6 gives 1 and does not.
                If (PipeObj(PipeNum).HeatTransferModel = HT.Convection Or PipeObj(PipeNum).HeatTransferModel = HT.Convection_HeatFlux Or PipeObj(PipeNum).HeatTransferModel = HT.Convection_HeatTrace) _
                    And PipeObj(PipeNum).HTResistance(6).ConductivitySourceType = ConductivitySourceTypeEnum.Constant_thermal_Conductivity _
                    And CInt(PipeObj(PipeNum).HTResistance(6).ConvectionCoeff) = 0 Then 'If there is not convection present for ambient then check the other sources
                    Dim IR As Integer
                    'see which convection is present
                    fn2 = 0
                    ' Both film temperatures start at the ambient temperature in deg. R and keep
                    ' it when no matching resistance is found below.
                    T_FilmIn = PipeObj(PipeNum).AmbientTemperatureDegR
                    T_FilmOut = PipeObj(PipeNum).AmbientTemperatureDegR
                    ' Each applied resistance in order positions HT2 to HT6 overwrites fn2, so the
                    ' last applied one wins; with resistances applied at positions HT3 and HT5,
                    ' fn2 becomes the resistance ordered at HT5.
                    For IR = HeatTransferResistanceEnum.HT2 To HeatTransferResistanceEnum.HT6
                        If PipeObj(PipeNum).HTResistance(PipeObj(PipeNum).HTResistanceOrder(IR)).Applied <> 0 Then
                            fn2 = PipeObj(PipeNum).HTResistanceOrder(IR)
                        End If
                    Next
                    ' Each resistance maps to a pair of HT output codes, inlet then outlet film or
                    ' surface temperature in deg. R; an fn2 with no case here, including 0 when
                    ' nothing is applied, leaves both at ambient.
                    Select Case fn2
                        Case HeatTransferResistanceEnum.HT2
                            GetPipeHTOutputVars(FilmTempIn, 4, "deg. R", PipeNum, UseFileOutput, True)
                            ' The same array serves both reads, so the inlet value must be copied
                            ' out before the second call overwrites it.
                            T_FilmIn = FilmTempIn(PipeNum)
                            GetPipeHTOutputVars(FilmTempIn, 10, "deg. R", PipeNum, UseFileOutput, True) 'The outlet film/surface temp
                            T_FilmOut = FilmTempIn(PipeNum)
                        Case HeatTransferResistanceEnum.HT3
                            GetPipeHTOutputVars(FilmTempIn, 5, "deg. R", PipeNum, UseFileOutput, True)
                            T_FilmIn = FilmTempIn(PipeNum)
                            GetPipeHTOutputVars(FilmTempIn, 11, "deg. R", PipeNum, UseFileOutput, True) 'The outlet film/surface temp
                            T_FilmOut = FilmTempIn(PipeNum)
                        Case HeatTransferResistanceEnum.HT4
                            GetPipeHTOutputVars(FilmTempIn, 6, "deg. R", PipeNum, UseFileOutput, True)
                            T_FilmIn = FilmTempIn(PipeNum)
                            GetPipeHTOutputVars(FilmTempIn, 12, "deg. R", PipeNum, UseFileOutput, True) 'The outlet film/surface temp
                            T_FilmOut = FilmTempIn(PipeNum)
                        Case HeatTransferResistanceEnum.HT6
                            GetPipeHTOutputVars(FilmTempIn, 7, "deg. R", PipeNum, UseFileOutput, True)
                            T_FilmIn = FilmTempIn(PipeNum)
                            GetPipeHTOutputVars(FilmTempIn, 13, "deg. R", PipeNum, UseFileOutput, True) 'The outlet film/surface temp
                            T_FilmOut = FilmTempIn(PipeNum)
                    End Select

                    T_Ambient = PipeObj(PipeNum).AmbientTemperatureDegR
                    ' Inlet and outlet film temperatures are each combined with ambient through
                    ' Avg_D, staying in deg. R like the ambient limits they are compared with.
                    T_Ambout = Avg_D(T_FilmIn, T_Ambient)
                    T_Outamb = Avg_D(T_FilmOut, T_Ambient)

                    'Get ambient fluid temps
                    T_AmbientMin = 0
                    T_AmbientMax = 0
                    Select Case PipeObj(PipeNum).AmbientFluidDB
                        ' Only case 6 assigns T_AmbientMin and T_AmbientMax; the other cases leave
                        ' them at zero, which is treated as no limit.
                        Case 1 'project
                        Case 2, 3 'thermo
                        Case 4 'steam

                        Case 6 'refprop ambient
                            Dim Amb_Press As Double
                            ' The ambient pressure is taken at the pipe's begin elevation, and the
                            ' RefProp limits use the ambient fluid's composition and its
                            ' configured phase.
                            Amb_Press = GetPAmbientAt(PressureAmbientLocationEnum.UseElevation, 0, 0, PipeObj(PipeNum).BeginElevFeet, 0)
                            Dim composition() As Double
                            RefProp.ConfigCompositionArray_SingleFLuid(PipeObj(PipeNum).AmbientFluidID, composition)

                            'GetMaxTemp and GetMinTemp return the max and min temp at given pressure
                            T_AmbientMax = CSng(RefProp.GetMaxTemp_FromPandPhase(Amb_Press, composition, PipeObj(PipeNum).AmbientFluidPhase))
                            T_AmbientMin = CSng(RefProp.GetMinTemp_FromPandPhase(Amb_Press, composition, PipeObj(PipeNum).AmbientFluidPhase))
                    End Select

                    Dim AmbFilmBegin As Single
                    Dim AmbFilmEnd As Single
                    Dim AmbFilmOutletLow As Single
                    Dim AmbFilmOutletHigh As Single

                    ' These converted values only feed the message text; the comparisons below use
                    ' the deg. R values.
                    AmbFilmBegin = ConvertTemperature(T_Ambout, "deg. R", PipeObj(PipeNum).AmbientTemperatureUnits)
                    AmbFilmEnd = ConvertTemperature(T_Outamb, "deg. R", PipeObj(PipeNum).AmbientTemperatureUnits)
                    AmbFilmOutletLow = ConvertTemperature(T_AmbientMin, "deg. R", PipeObj(PipeNum).AmbientTemperatureUnits)
                    AmbFilmOutletHigh = ConvertTemperature(T_AmbientMax, "deg. R", PipeObj(PipeNum).AmbientTemperatureUnits)

                    ' Unlike the high test, the low test has no positivity guard, so with a zero
                    ' minimum it fires only for a negative temperature; low and high are exclusive
                    ' at each end.
                    If T_Ambout < T_AmbientMin Then
                        Dim S As New List(Of String)
                        S.Add(PipeObj(PipeNum).NumberAndName(False, 1, True))
                        ' The message carries the pipe, the film temperature and the limit it
                        ' crossed, both in the pipe's ambient temperature units.
                        S.Add(CommonStrings.ToSTR(AmbFilmBegin) & " " & PipeObj(PipeNum).AmbientTemperatureUnits)
                        S.Add(CommonStrings.ToSTR(AmbFilmOutletLow) & " " & PipeObj(PipeNum).AmbientTemperatureUnits)
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeInletAmbFluidFilmTempLow, S, PipeObj(PipeNum).Number, False)
                    ElseIf T_Ambout > T_AmbientMax AndAlso T_AmbientMax > 0 Then
                        Dim S As New List(Of String)
                        S.Add(PipeObj(PipeNum).NumberAndName(False, 1, True))
                        S.Add(CommonStrings.ToSTR(AmbFilmBegin) & " " & PipeObj(PipeNum).AmbientTemperatureUnits)
                        S.Add(CommonStrings.ToSTR(AmbFilmOutletHigh) & " " & PipeObj(PipeNum).AmbientTemperatureUnits)
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeInletAmbFluidFilmTempHigh, S, PipeObj(PipeNum).Number, False)
                    End If
                    ' The outlet is judged on its own, so inlet and outlet can each raise a
                    ' message for the same pipe.
                    If T_Outamb < T_AmbientMin Then
                        Dim S As New List(Of String)
                        S.Add(PipeObj(PipeNum).NumberAndName(False, 1, True))
                        S.Add(CommonStrings.ToSTR(AmbFilmEnd) & " " & PipeObj(PipeNum).AmbientTemperatureUnits)
                        S.Add(CommonStrings.ToSTR(AmbFilmOutletLow) & " " & PipeObj(PipeNum).AmbientTemperatureUnits)
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeOutletAmbFluidFilmTempLow, S, PipeObj(PipeNum).Number, False)
                    ElseIf T_Outamb > T_AmbientMax AndAlso T_AmbientMax > 0 Then
                        Dim S As New List(Of String)
                        S.Add(PipeObj(PipeNum).NumberAndName(False, 1, True))
                        S.Add(CommonStrings.ToSTR(AmbFilmEnd) & " " & PipeObj(PipeNum).AmbientTemperatureUnits)
                        S.Add(CommonStrings.ToSTR(AmbFilmOutletHigh) & " " & PipeObj(PipeNum).AmbientTemperatureUnits)
                        MessageManager.addMessage(MessageMgr.messageTypeEnum.PipeOutletAmbFluidFilmTempHigh, S, PipeObj(PipeNum).Number, False)
                    End If
                End If
            End If

        Next PipeNum

    End Sub
    '----------------------------------------------
    Public Sub ChngPropVaporPress()

        Dim FluidIndex As Integer 'index for fluid type in system
        Dim I As Integer 'general counter for loops
        Dim TempIni As Double
        Dim TempFin As Double
        Dim tsini As Single
        Dim tsfin As Single

        ' At VariabilityPV or below, vapor data must exist for fluid index 1, or nothing is
        ' computed.
        If SystemData.VariableProperties <= SystemPropertyVariabilityEnum.VariabilityPV Then 'Does Not Include THERMO With Pressure, Only REFPROP, Steam And Light Hydrocarbon
            If VaporDataExists(1) = False Then Exit Sub
        End If
        ' Only VariabilityPV and VariabilityPH_PT do any work; any other setting leaves every vp
        ' value untouched.
        Select Case SystemData.VariableProperties
            Case SystemPropertyVariabilityEnum.VariabilityPV, SystemPropertyVariabilityEnum.VariabilityPH_PT 'REFPROP and Steam With Varying Property Data And Light Hydrocarbon
                ' This loop starts at pipe 1 rather than BeginPipeIndex, and it skips pipes whose
                ' fluid has no vapor data.
                For I = 1 To MaxPipeIndex

                    'Make Sure Fluid Data Types Exists
                    If VaporDataExists(PipeObj(I).FluidIndex) = False Then Continue For

                    'See which f2 or f7 set to add to table setup in pressure list
                    tsini = GetTemperatureForProperty(PipeObj(I).OutputTemperatureStag(1), Temp_Prop(PipeObj(I).FluidIndex))
                    ' Station 1 and 2 stagnation temperatures are passed through
                    ' GetTemperatureForProperty with the fluid's Temp_Prop entry; vp(1) holds the
                    ' inlet result and vp(2) the exit result.
                    tsfin = GetTemperatureForProperty(PipeObj(I).OutputTemperatureStag(2), Temp_Prop(PipeObj(I).FluidIndex))

                    'First Get The Compositon Of The Fluid
                    Select Case SystemData.ProjectFluid(PipeObj(I).FluidIndex).FluidType
                        ' Fluid types 1 and 5 read the fluid's own vapor pressure values, and each
                        ' result is then converted in place out of VaporPressureUnits.
                        Case 1, 5
                            With SystemData.ProjectFluid(PipeObj(I).FluidIndex)
                                PipeObj(I).vp(1) = .GetVaporPressureValue(tsini)
                                PipeObj(I).vp(1) = ConvertPressure(PipeObj(I).vp(1), .VaporPressureUnits, EMPTY_STRING, -1)
                                PipeObj(I).vp(2) = .GetVaporPressureValue(tsfin)
                                PipeObj(I).vp(2) = ConvertPressure(PipeObj(I).vp(2), .VaporPressureUnits, EMPTY_STRING, -1)
                            End With
                        Case FluidTypes.fChemPack, FluidTypes.fChemPack_H
                            TempIni = tsini
                            TempFin = tsfin
                            FluidIndex = PipeObj(I).FluidIndex
                            ' Chempak fluids get vapor pressure from a Chempak lookup at the given
                            ' temperature for this pipe's fluid index.
                            PipeObj(I).vp(1) = Chempak.AFTGetChempakPropertyPT(ChempakPropertiesEnum.ChempakGetVaporPressure, 0, TempIni, -1, FluidIndex, 0, True, 1)
                            PipeObj(I).vp(2) = Chempak.AFTGetChempakPropertyPT(ChempakPropertiesEnum.ChempakGetVaporPressure, 0, TempFin, -1, FluidIndex, 0, True, 1)

                        Case FluidTypes.fSteam
                            TempIni = tsini
                            TempFin = tsfin
                            ' Steam gets the saturated liquid pressure at each end's temperature
                            ' for the pipe's fluid index.
                            PipeObj(I).vp(1) = SteamCalcProp(stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcSaturatedLiquid, stmcalcPropEnum.stmcalcPressure, TempIni, 0, -1, True, PipeObj(I).FluidIndex)
                            PipeObj(I).vp(2) = SteamCalcProp(stmcalcPropEnum.stmcalcTemperature, stmcalcPropEnum.stmcalcSaturatedLiquid, stmcalcPropEnum.stmcalcPressure, TempFin, 0, -1, True, PipeObj(I).FluidIndex)
                        ' Fluid types with no case here leave vp(1) and vp(2) holding whatever
                        ' they held before.
                        Case FluidTypes.fReFprop_H, FluidTypes.fReFprop
                            TempIni = tsini
                            TempFin = tsfin
                            ' REFPROP vapor pressure is computed from temperature and the fluid's
                            ' stored RefPropComposition.
                            PipeObj(I).vp(1) = RefProp.GetVaporPressure_FromT(TempIni, SystemData.ProjectFluid(PipeObj(I).FluidIndex).RefPropComposition)
                            PipeObj(I).vp(2) = RefProp.GetVaporPressure_FromT(TempFin, SystemData.ProjectFluid(PipeObj(I).FluidIndex).RefPropComposition)
                    End Select
                Next
        End Select


    End Sub

End Module
