' Computes multiplicative factors, plus additive offsets for temperatures, that turn stored values
' into the units a graph instruction asks for. GetPumpConversionFactors fills a pump working
' record with flow and pressure factors for a pump-versus-system plot. It uses a density to cross
' between volumetric and mass flow, and the record's HToP value to cross between head and
' pressure. The transient pipe, junction and profile routines map numeric parameter IDs to a
' matching unit helper. The XTS routine instead reads the unit family from per-object
' output-parameter tables. The ID-based routines and the pump routine leave their outputs
' unchanged for IDs or types they do not match, so callers need defaults in place beforehand.
Option Explicit On

Partial Module AFTGraphFunctions

    ''' <summary>
    ''' Returns the speed used for plotting a pump: the computed actual speed when forced or when
    ''' the pump is controlling, the stored Speed for a type 0 pump with control type 0, and 1.0 for
    ''' every other combination.
    ''' </summary>
    Private Function GetPumpSpeedLocal(ByRef JctIndex As Integer, Optional ByRef ForceActualSpeed As Boolean = False) As Single

        ' Or is not short-circuiting, so both conditions are evaluated; the forced or controlling
        ' case wins over the stored-speed case below.
        If (ForceActualSpeed = True Or JctObj(JctIndex).JPump.IsPumpControlling = True) Then
            GetPumpSpeedLocal = GetPumpSpeed(JctIndex, False)
        ElseIf (JctObj(JctIndex).JPump.PumpType = 0 And JctObj(JctIndex).JPump.ControlType = 0) Then
            GetPumpSpeedLocal = JctObj(JctIndex).JPump.Speed
        Else
            ' Any other pump and control combination falls back to 1.0, which leaves speed-scaled
            ' values unchanged.
            GetPumpSpeedLocal = 1.0#
        End If

    End Function
    ''' <summary>
    ''' Writes the factor fields of PumpWorkingData in place and reads PumpIndex and HToP from it,
    ''' so HToP has to be set before the call. The pump side is chosen by the pump's FlowType and
    ''' PressureType (0 or 1), and the output side by the instruction's types.
    ''' </summary>
    Private Sub GetPumpConversionFactors(ByVal Instruction As AFTGraphInstruction_PumpvSystem, ByRef PumpWorkingData As PvS_PumpWorkingData, ByVal Rho As Single)

        Dim UnitsString As String

        'conversion factor to output units from MathCad units
        'Conversions are shown in AFTGraph_Mod.doc
        With PumpWorkingData
            UnitsString = JctObj(PumpWorkingData.PumpIndex).JPump.FlowUnits
            Select Case JctObj(PumpWorkingData.PumpIndex).JPump.FlowType
                'Volumetric Flow
                Case 0
                    Select Case Instruction.FlowType
                        'Volumetric Flow
                        Case FlowTypeEnum.TYPE_VOLFLOW
                            ' Both sides volumetric: the factor is the product of two single-unit
                            ' factors that meet in cubic feet per second.
                            .FactorFlow = Convert_From_CFS(UnitsString) * Convert_To_CFS(Instruction.FlowUnits)
                            'Mass Flow
                        Case FlowTypeEnum.TYPE_MASSFLOW
                            ' Mass output against a volumetric pump curve: the lbm/s factor is
                            ' divided by Rho, so with Rho = 62.4 the result is 62.4 times smaller
                            ' than the plain unit product.
                            .FactorFlow = Convert_From_CFS(UnitsString) * (Convert_To_lbm_s(Instruction.FlowUnits, -1) / Rho)
                        Case Else
                            'Do Nothing
                    End Select
                    'Mass Flow
                Case 1
                    Select Case Instruction.FlowType
                        'Volumetric Flow
                        Case FlowTypeEnum.TYPE_VOLFLOW
                            ' Mirror of the mass-over-volume case: multiplying by Rho moves the
                            ' cubic-feet-per-second factor into mass terms.
                            .FactorFlow = Convert_from_lbm_s(UnitsString, -1, -1, -1) * (Convert_To_CFS(Instruction.FlowUnits) * Rho)
                            'Mass Flow
                        Case FlowTypeEnum.TYPE_MASSFLOW
                            .FactorFlow = Convert_from_lbm_s(UnitsString, -1, -1, -1) * Convert_To_lbm_s(Instruction.FlowUnits, -1)
                        Case Else
                            'Do Nothing
                    End Select
                Case Else
                    'Do Nothing
            End Select
            'Conversion needed on incoming data
            Select Case Instruction.FlowType
                Case FlowTypeEnum.TYPE_VOLFLOW
                    ' FactorFlowToMDot depends only on the instruction's units, not the pump
                    ' curve; the volumetric branch multiplies by Rho so both flow types end as a
                    ' mass-flow factor.
                    .FactorFlowToMDot = Convert_To_CFS(Instruction.FlowUnits) * Rho
                Case FlowTypeEnum.TYPE_MASSFLOW
                    .FactorFlowToMDot = Convert_To_lbm_s(Instruction.FlowUnits, -1)
                Case Else
                    'Do Nothing
            End Select
            UnitsString = JctObj(PumpWorkingData.PumpIndex).JPump.PressureUnits
            Select Case JctObj(PumpWorkingData.PumpIndex).JPump.PressureType
                'HGL (ft)
                Case 0
                    Select Case Instruction.PressureType
                        'HGL (ft)
                        Case PressureTypeEnum.TYPE_HGL
                            ' Head on both sides: the factor passes through feet.
                            .FactorDp = Convert_To_Feet(UnitsString) * Convert_From_Feet(Instruction.PressureUnits)
                            'Pressure (psid)
                        Case PressureTypeEnum.TYPE_PRESSURE
                            ' Head curve with pressure output: multiplying by HToP crosses from
                            ' head into pressure, and ConvertPressure of 1 supplies the per-unit
                            ' pressure factor.
                            .FactorDp = Convert_To_Feet(UnitsString) * .HToP * ConvertPressure(1, "", Instruction.PressureUnits, -1)
                        Case Else
                            'Do Nothing
                    End Select
                    'Pressure (psid)
                Case 1
                    Select Case Instruction.PressureType
                        'HGL (ft)
                        Case PressureTypeEnum.TYPE_HGL
                            ' Reverse crossing: dividing by HToP turns pressure into head; a zero
                            ' HToP gives an infinite or NaN Single rather than an exception.
                            .FactorDp = ConvertPressure(1.0#, UnitsString, "", -1) / .HToP * Convert_From_Feet(Instruction.PressureUnits)
                            'Pressure (psid)
                        Case PressureTypeEnum.TYPE_PRESSURE
                            .FactorDp = ConvertPressure(1.0#, UnitsString, Instruction.PressureUnits, -1)
                        Case Else
                            'Do Nothing
                    End Select
                Case Else
                    'Do Nothing
            End Select
            'Conversion needed on degpump - differs from factordp = offsetdegpump
            Select Case Instruction.PressureType
                'HGL (ft)
                Case PressureTypeEnum.TYPE_HGL
                    ' In both branches FactorDPFromFeet equals FactorDPFromPSID times HToP. For
                    ' example, with HToP = 2 and a feet factor of 1, FromFeet is 1 and FromPSID is
                    ' 0.5.
                    .FactorDPFromPSID = Convert_From_Feet(Instruction.PressureUnits) / .HToP
                    .FactorDPFromFeet = Convert_From_Feet(Instruction.PressureUnits)
                    'Pressure (psid)
                Case PressureTypeEnum.TYPE_PRESSURE
                    .FactorDPFromPSID = ConvertPressure(1.0#, "", Instruction.PressureUnits, -1)
                    .FactorDPFromFeet = ConvertPressure(1.0#, "", Instruction.PressureUnits, -1) * .HToP
                Case Else
                    'Do Nothing
            End Select
        End With

    End Sub
    ''' <summary>
    ''' Maps a pipe transient ParameterID to a factor for Units. Only the temperature IDs also
    ''' produce Offset, and unmatched IDs leave both ByRef arguments as the caller set them.
    ''' </summary>
    Private Sub GetTransientPipeParameterConversionFactorAndOffset(ByVal ParameterID As Integer, ByRef Factor As Single, ByRef Offset As Single, ByVal Units As String)

        Select Case ParameterID
            ' The literal IDs 1 and 2 share the absolute-only pressure conversion with the named
            ' pressure members.
            Case 1, 2, openOutputParameters.PipePStaticIn, openOutputParameters.PipePStaticOut, openOutputParameters.PipePStagIn, openOutputParameters.PipePStagOut
                ' Only absolute pressure units are converted from psia; any other pressure units
                ' leave Factor at 1 (the pipe history converts gauge values point by point).
                If (Units_Mod.IsPressAbsolute(Units) <> 0) Then
                    Factor = ConvertPressure(1.0#, "psia", Units, -1)
                Else
                    Factor = 1.0#
                End If
            Case 36, 37, 46, 48, 49, 50
                ' Temperature needs an offset as well as a scale, so both outputs are handed to
                ' GetTemperatureConversionConstants.
                Units_Mod.GetTemperatureConversionConstants(Units, Factor, Offset)
            Case 47
                ' ID 47 uses a temperature-difference factor with no offset, unlike the other
                ' temperature IDs.
                Factor = Convert_From_DeltaRankine(Units)
            Case 3, 4, 15, 23, 24
                Factor = Convert_From_Feet(Units)
            Case 5, 6, 7
                Factor = Convert_from_lbm_s(Units, -1, -1, -1)
            Case 17, 18, 19, 51, 52
                Factor = Convert_From_lbm(Units)
            Case 8, 9, 10
                Factor = Convert_From_CFS(Units)
            Case 20, 21, 22
                Factor = Convert_From_Feet_Cubed(Units)
            Case 39, 40
                Factor = Convert_From_lbm_ft3(Units)
            Case 34, 35
                Factor = Convert_From_Btu_p_lbm(Units)
            Case 11, 12, 13, 41
                Factor = Convert_From_FPS(Units)
            Case 14
                Factor = Convert_From_Feet_Cubed(Units)
            Case 44
                Factor = Convert_From_Btu_p_lbm_R(Units)
            Case 25, 53
                Factor = Convert_From_decimal(Units)
            Case 26
                ' IDs 26, 28 and 30 are plotted unscaled whatever Units holds.
                Factor = 1.0#
            Case 28
                Factor = 1.0#
            Case 29
                Factor = Convert_From_FtPerFt(Units)
            Case 30
                Factor = 1.0#
            Case 45
                Factor = Convert_From_lbm_p_sec_ft(Units)
            Case Else
        End Select
    End Sub
    ''' <summary>
    ''' Junction counterpart with the same contract: temperature IDs set Offset, and unmatched IDs
    ''' change nothing. The absolute-pressure check is repeated in three case groups.
    ''' </summary>
    Private Sub GetTransientJunctionParameterConversionFactorAndOffset(ByVal ParameterID As Integer, ByRef Factor As Single, ByRef Offset As Single, ByVal Units As String)

        Select Case ParameterID
            Case 5
                Factor = Convert_From_decimal(Units)
            Case 2, 6, 10, 16, 20, 28, 32, 53
                Factor = Convert_from_lbm_s(Units, -1, -1, -1)
            Case 8, 12, 18, 22, 30, 34, 55, 84
                Factor = Convert_From_lbm(Units)
            Case 3, 7, 11, 17, 21, 29, 33, 54
                Factor = Convert_From_CFS(Units)
            Case 1, 9, 13, 19, 23, 31, 35, 50, 56, 96, 100
                Factor = Convert_From_Feet_Cubed(Units)
            Case 14, 15, 36, 37, 38, 39, 57, 58, 95
                Factor = Convert_From_Feet(Units)
            Case 24, 25, 26, 27, 92, 102
                Factor = 1.0#
            Case 40, 41, 42, 43
                Factor = 1.0#
            Case 44, 45, 46, 47
                Factor = 1.0#
            Case 48, 49, 97, 98, 99
                Factor = Convert_From_decimal(Units)
            Case 4
                If (Units_Mod.IsPressAbsolute(Units) <> 0) Then
                    ' Gauge or other non-absolute units keep Factor at 1, matching the pipe
                    ' routine's pressure handling.
                    Factor = ConvertPressure(1.0#, "psia", Units, -1)
                Else
                    Factor = 1.0#
                End If
            Case 51, 52
                Factor = Convert_From_decimal(Units)
            Case 59, 60, 62, 63
                If (Units_Mod.IsPressAbsolute(Units) <> 0) Then
                    Factor = ConvertPressure(1.0#, "psia", Units, -1)
                Else
                    Factor = 1.0#
                End If
            Case 61, 64
                Factor = Convert_From_Feet(Units)
            Case 65, 66
                Factor = Convert_from_lbm_s(Units, -1, -1, -1)
            Case 67, 68
                Factor = Convert_From_CFS(Units)
            Case 77, 78
                Factor = Convert_From_FPS(Units)
            Case 69, 70, 71, 72, 82
                If (Units_Mod.IsPressAbsolute(Units) <> 0) Then
                    Factor = ConvertPressure(1.0#, "psia", Units, -1)
                Else
                    Factor = 1.0#
                End If
            Case 73, 74, 75, 76
                Factor = Convert_From_Feet(Units)
            Case 79
                ' ID 79 chains ft-lbf/s through Btu/s into the requested units.
                Factor = Convert_To_Btu_p_s("ft-lbf/s") * Convert_From_Btu_p_s(Units)
            Case 80, 81
                Factor = Convert_From_lbf_ft(Units)
            Case 83, 88, 89
                Units_Mod.GetTemperatureConversionConstants(Units, Factor, Offset)
            Case 86, 90, 91
                Factor = Convert_From_lbm_ft3(Units)
            Case 85
                ' ID 85 goes through the generic ConvertValue with the junction object type and
                ' "BTU" rather than through a dedicated helper.
                Factor = ConvertValue(TransObjTypeEnum.TransObjTypeJct, 1.0#, Units, "BTU", -1)
            Case 87
                Factor = Convert_From_Btu_p_lbm(Units)
            Case Else
        End Select

    End Sub
    ''' <summary>
    ''' Picks the output-parameter table for the object type, indexed by ParamInfo.ParameterID, then
    ''' sets Factor and Offset from that entry's UnitType. Target units come from ParamInfo.YUnits.
    ''' </summary>
    Private Sub GetTransientXTSConversionFactorAndOffset(ByVal XTSObjType As ComponentData.objtypesEnum, ByVal ParamInfo As AFTGraphParameterInfo, ByRef Factor As Single, ByRef Offset As Single, ByVal Units As String)

        Dim Units_CompType As TransObjTypeEnum
        Dim TransOutputParamEntry As OutputParameter
        Dim XTSSpecialFlag As Boolean = False

        ' removed establishing TransParamUnits string from pt to pt Rho and MDot shift
        'Find the Transient Output Table attributes and units string based on object type
        Select Case XTSObjType
            Case ComponentData.objtypesEnum.objtypePipeTransient
                Units_CompType = TransObjTypeEnum.TransObjTypePipe
                TransOutputParamEntry = ComponentData.PipeTransOutputParams(ParamInfo.ParameterID)
                XTSSpecialFlag = True
            Case ComponentData.objtypesEnum.objtypeJctTransient
                Units_CompType = TransObjTypeEnum.TransObjTypeJct
                TransOutputParamEntry = ComponentData.JctTransOutputParams(ParamInfo.ParameterID)
            Case ComponentData.objtypesEnum.objtypePumpTransient
                Units_CompType = TransObjTypeEnum.TransObjTypePump
                TransOutputParamEntry = ComponentData.PumpTransSumOutputParams(ParamInfo.ParameterID)
            Case ComponentData.objtypesEnum.objtypeValveTransient
                Units_CompType = TransObjTypeEnum.TransObjTypeValve
                TransOutputParamEntry = ComponentData.ValveTransSumOutputParams(ParamInfo.ParameterID)
            Case ComponentData.objtypesEnum.objtypeHexTransient
                Units_CompType = TransObjTypeEnum.TransObjTypeHex
                TransOutputParamEntry = ComponentData.HexTransSumOutputParams(ParamInfo.ParameterID)
            Case ComponentData.objtypesEnum.objtypeTankTransient
                Units_CompType = TransObjTypeEnum.TransObjTypeTank
                TransOutputParamEntry = ComponentData.TankTransSumOutputParams(ParamInfo.ParameterID)
            Case Else
        End Select

        ''Set Factor and Offset
        Select Case TransOutputParamEntry.UnitType

            ' Negative UnitType: entries without units get 1 and 0, while entries with UsesUnits
            ' set keep whatever the caller passed in.
            Case Is < 0
                If TransOutputParamEntry.UsesUnits = False Then
                    Factor = 1.0#
                    Offset = 0.0#
                End If
            Case 6
                ' UnitType 6 follows the ID-based pressure cases: only absolute units are
                ' converted from psia, and the rest get a factor of 1.
                If (Units_Mod.IsPressAbsolute(ParamInfo.YUnits) <> 0) Then
                    Factor = ConvertPressure(1.0#, "psia", ParamInfo.YUnits, -1)
                Else
                    Factor = 1.0#
                End If
            Case 7
                ' UnitType 7 takes both scale and offset from the temperature helper.
                Units_Mod.GetTemperatureConversionConstants(ParamInfo.YUnits, Factor, Offset)
            Case Else
                ' Every other family converts one base unit of that family into YUnits through
                ' GetConversionFactor. Offset is cleared because a pure factor carries none.
                Factor = GetConversionFactor(TransOutputParamEntry.UnitType, Units_Mod.UnitFamily(TransOutputParamEntry.UnitType).BaseUnit, ParamInfo.YUnits)
                Offset = 0.0#

        End Select


    End Sub
    ''' <summary>
    ''' Profile counterpart with the same contract as the pipe and junction routines: temperature
    ''' IDs set Offset, and unmatched IDs leave both outputs untouched.
    ''' </summary>
    Private Sub GetProfileParameterConversionFactorAndOffset(ByVal ParameterID As Integer, ByRef Factor As Single, ByRef Offset As Single, ByVal Units As String)


        Select Case ParameterID
            Case 5, 6
                If (Units_Mod.IsPressAbsolute(Units) <> 0) Then
                    Factor = ConvertPressure(1.0#, "psia", Units, -1)
                Else
                    Factor = 1.0#
                End If
            Case 9, 12, 13
                Units_Mod.GetTemperatureConversionConstants(Units, Factor, Offset)
            Case 0, 1, 3
                Factor = Convert_From_Feet(Units)
            Case 4
                Factor = Convert_from_lbm_s(Units, -1, -1, -1)
            Case 11
                Factor = Convert_From_CFS(Units)
            Case 10
                Factor = Convert_From_FPS(Units)
            Case 7
                ' ID 7 is the only profile parameter scaled as time, from seconds.
                Factor = Convert_From_seconds(Units)
            Case Else
        End Select

    End Sub
End Module
