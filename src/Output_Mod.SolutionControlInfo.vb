' Builds the text and control state that the output screens show for a model's solver settings.
' GeneralSolutionControlInfo reads the shared SolutionData and appends tolerance, relaxation,
' balance and temperature-limit lines to a list box. LoadOutputUnitsCombo looks up an
' OutputParameter in the array for the given object type and fills a unit combo from that
' parameter's UnitType. RemoveAppDefaultGaps renumbers AppDefault ranks in place, and
' IsHeatTransferModeled maps SystemData.VariableProperties to a yes/no answer.
Partial Friend Module Output_Mod


    ''' <summary>
    ''' Appends lines to List1 and never clears it, so the caller controls what came before.
    ''' RelaxVal and FlowToleranceVal default to -1, and each adds its own line only when the caller
    ''' passes a value above zero.
    ''' </summary>
    Friend Sub GeneralSolutionControlInfo(ByRef List1 As ListBox, Optional ByRef RelaxVal As Single = -1, Optional ByRef FlowToleranceVal As Single = -1)

        With List1
            ' A single space gives a visual gap between this block and whatever the list already
            ' holds.
            .Items.Add(" ")

            ' Tolerance type 0 prints only the absolute value with its display unit, and 1 prints
            ' only the relative value. Type 2 prints the absolute value and then an "OR" line with
            ' the relative value, and 3 prints the same two lines joined by "AND". Any other value
            ' adds no pressure line.
            Select Case SolutionData.PressureType
                Case 0
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Pressure/Head Tolerance") & "= " & ToSTR(SolutionData.AbsPressure) & " " & GetCustomDisplayUnit(SolutionData.PressureUnits.Trim))
                Case 1
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Pressure/Head Tolerance") & "= " & ToSTR(SolutionData.RelPressure) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "relative change"))
                Case 2
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Pressure/Head Tolerance") & "= " & ToSTR(SolutionData.AbsPressure) & " " & GetCustomDisplayUnit(SolutionData.PressureUnits.Trim))
                    .Items.Add(ToUpperAFT(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Or")) & " = " & ToSTR(SolutionData.RelPressure) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "relative change"))
                Case 3
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Pressure/Head Tolerance") & "= " & ToSTR(SolutionData.AbsPressure) & " " & GetCustomDisplayUnit(SolutionData.PressureUnits.Trim))
                    .Items.Add(ToUpperAFT(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "And")) & " = " & ToSTR(SolutionData.RelPressure) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "relative change"))
            End Select

            ' Flow tolerance follows the same four-case scheme as pressure, using AbsFlow, RelFlow
            ' and FlowUnits.
            Select Case SolutionData.FlowType
                Case 0
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Flow Rate Tolerance") & "= " & ToSTR(SolutionData.AbsFlow) & " " & GetCustomDisplayUnit(SolutionData.FlowUnits.Trim))
                Case 1
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Flow Rate Tolerance") & "= " & ToSTR(SolutionData.RelFlow) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "relative change"))
                Case 2
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Flow Rate Tolerance") & "= " & ToSTR(SolutionData.AbsFlow) & " " & GetCustomDisplayUnit(SolutionData.FlowUnits.Trim))
                    .Items.Add(ToUpperAFT(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Or")) & " = " & ToSTR(SolutionData.RelFlow) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "relative change"))
                Case 3
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Flow Rate Tolerance") & "= " & ToSTR(SolutionData.AbsFlow) & " " & GetCustomDisplayUnit(SolutionData.FlowUnits.Trim))
                    .Items.Add(ToUpperAFT(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "And")) & " = " & ToSTR(SolutionData.RelFlow) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "relative change"))
            End Select
            ' The value is passed to GetLangString as a separate argument after the text
            ' containing xxxx, formatted in scientific notation, e.g. 0.00005 becomes "5.0E-05".
            If FlowToleranceVal > 0.0 Then
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Relative flow tolerance lowered to xxxx because relaxation was reduced automatically.", Format(FlowToleranceVal, "0.0#####E+00")))
            End If


            ' Temperature/enthalpy tolerance follows the same four-case scheme, with its own
            ' absolute value, relative value and units.
            Select Case SolutionData.TemperatureEnthalpyType
                Case 0
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Temperature Tolerance") & "= " & ToSTR(SolutionData.AbsTemperatureEnthalpy) & " " & GetCustomDisplayUnit(SolutionData.TemperatureEnthalpyUnits.Trim))
                Case 1
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Temperature Tolerance") & "= " & ToSTR(SolutionData.RelTemperatureEnthalpy) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "relative change"))
                Case 2
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Temperature Tolerance") & "= " & ToSTR(SolutionData.AbsTemperatureEnthalpy) & " " & GetCustomDisplayUnit(SolutionData.TemperatureEnthalpyUnits.Trim))
                    .Items.Add(ToUpperAFT(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Or")) & " = " & ToSTR(SolutionData.RelTemperatureEnthalpy) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "relative change"))
                Case 3
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Temperature Tolerance") & "= " & ToSTR(SolutionData.AbsTemperatureEnthalpy) & " " & GetCustomDisplayUnit(SolutionData.TemperatureEnthalpyUnits.Trim))
                    .Items.Add(ToUpperAFT(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "And")) & " = " & ToSTR(SolutionData.RelTemperatureEnthalpy) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "relative change"))
            End Select

            ' RelaxationType 0 shows "(Automatic)" instead of a number, and any other value shows
            ' the stored FlowRelaxation. The same test drives the pressure line below, so both
            ' relaxations are always reported in the same mode.
            If SolutionData.RelaxationType = 0 Then
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Flow Relaxation") & "=  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Automatic") & ")")
            Else
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Flow Relaxation") & "= " & ToSTR(SolutionData.FlowRelaxation))
            End If
            ' "0.0####" keeps at least one decimal and up to five, e.g. 0.5 gives "0.5" and
            ' 0.123456 gives "0.12346".
            If RelaxVal > 0.0 Then
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Flow relaxation automatically lowered to xxxx", Format(RelaxVal, "0.0####")))
            End If

            If SolutionData.RelaxationType = 0 Then
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Pressure Relaxation") & "=  (" & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Automatic") & ")")
            Else
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Pressure Relaxation") & "= " & ToSTR(SolutionData.PressureRelaxation))
            End If
            ' Only disabled balances are reported, so an enabled balance produces no line at all.
            If SolutionData.FlowBalance = False Then
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Global Mass Balance Disabled"))
            End If
            If SolutionData.EnergyBalance = False Then
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Global Energy Balance Disabled"))
            End If

            ' Limits appear only when a units string exists. Each limit must also be above zero to
            ' print, so a limit of zero or below is never shown.
            If UnitsExist(SolutionData.MaxMinTemperatureLimitUnits) Then
                If SolutionData.MaxTemperatureLimit > 0 Then
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Maximum Temperature Limit") & "= " & ToSTR(SolutionData.MaxTemperatureLimit) & " " & GetCustomDisplayUnit(7, SolutionData.MaxMinTemperatureLimitUnits))
                End If
                If SolutionData.MinTemperatureLimit > 0 Then
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSOLUTION_INFO, "Minimum Temperature Limit") & "= " & ToSTR(SolutionData.MinTemperatureLimit) & " " & GetCustomDisplayUnit(7, SolutionData.MaxMinTemperatureLimitUnits))
                End If
            End If
        End With

    End Sub


    ''' <summary>
    ''' Builds the title from the application name followed by " Model", e.g. an AFTAppName of "X"
    ''' gives "X Model".
    ''' </summary>
    Friend Function GetDefaultTitle() As String

        Return AFTAppName & " Model"

    End Function

    ''' <summary>
    ''' Index must be valid for the array that ObjType selects. Units, when present, is the unit to
    ''' preselect after the list is filled.
    ''' </summary>
    Friend Sub LoadOutputUnitsCombo(ByRef Combo As AFTUnitComboBox, ByRef ObjType As ComponentData.objtypesEnum, ByVal Index As Integer, ByVal Units As String)

        ' In EXE_Mode errors in this routine are silently skipped, such as an Index outside the
        ' chosen array. In other modes they propagate to the caller.
        If EXE_Mode Then
            On Error Resume Next
        End If

        Dim OutputParam As OutputParameter
        With Combo
            .BindStart()
            .BindEnd()
        End With

        ' Each object type reads from its own parameter array. objtypeCOMMENT and any type not
        ' listed assign nothing to OutputParam.
        Select Case ObjType

            Case ComponentData.objtypesEnum.objtypePipe
                OutputParam = PipeOutputParams(Index)
            Case ComponentData.objtypesEnum.objtypePipeTransient
                OutputParam = PipeTransOutputParams(Index)
            Case ComponentData.objtypesEnum.objtypeJct
                OutputParam = JctOutputParams(Index)
            Case ComponentData.objtypesEnum.objtypeJctTransient
                OutputParam = JctTransOutputParams(Index)
            Case ComponentData.objtypesEnum.objtypePumpSummary
                OutputParam = PumpSumOutputParams(Index)
            Case ComponentData.objtypesEnum.objtypePumpTransient
                OutputParam = PumpTransSumOutputParams(Index)
            Case ComponentData.objtypesEnum.objtypeValveSummary
                OutputParam = ValveSumOutputParams(Index)
            Case ComponentData.objtypesEnum.objtypeValveTransient
                OutputParam = ValveTransSumOutputParams(Index)
            Case ComponentData.objtypesEnum.objtypeHexSummary
                OutputParam = HexSumOutputParams(Index)
            Case ComponentData.objtypesEnum.objtypeHexTransient
                OutputParam = HexTransSumOutputParams(Index)
            Case ComponentData.objtypesEnum.objtypeTankSummary
                OutputParam = TankSumOutputParams(Index)
            Case ComponentData.objtypesEnum.objtypeTankTransient
                OutputParam = TankTransSumOutputParams(Index)
            Case ComponentData.objtypesEnum.objtypeForceSet
                OutputParam = ForceSumOutputParams(Index)
            Case ComponentData.objtypesEnum.objtypeCOMMENT

        End Select

        ' A UnitType of -1 marks a parameter without units, so the routine returns before any
        ' units are loaded or selected.
        If OutputParam.UnitType = -1 Then Exit Sub

        LoadUnitsInCombo(Combo, OutputParam.UnitType)

        ' Without a units string the combo keeps whatever selection LoadUnitsInCombo left.
        If UnitsExist(Units) Then
            Change_ComboBox_ListIndex(Combo, Units, False, False, False)
        End If


    End Sub


    ''' <summary>
    ''' Closes gaps in the AppDefault ranks of entries 1 to NumParams so that the positive ranks
    ''' become consecutive from 1. Zero and negative values are untouched, duplicates stay
    ''' duplicates, and NumParams is not changed. For example, values {3,0,5,1} have a maximum of 5.
    ''' Rank 4 is missing, so 5 becomes 4, giving {3,0,4,1}. Rank 2 is missing, so 3 and 4 drop by
    ''' one, giving {2,0,3,1}.
    ''' </summary>
    Private Sub RemoveAppDefaultGaps(ByRef NumParams As Integer, ByRef TempOutputParam() As OutputParameter)

        Dim ParamNum, AppDefaultNum As Integer
        Dim ParamFound As Boolean
        Dim MaxAppDefault As Integer

        MaxAppDefault = 0
        For ParamNum = 1 To NumParams
            If TempOutputParam(ParamNum).AppDefault > MaxAppDefault Then MaxAppDefault = TempOutputParam(ParamNum).AppDefault
        Next

        ' Working from the highest rank down is safe because each decrement only moves values that
        ' are above the rank being checked. Ranks still to be examined are therefore never shifted
        ' into or out of range.
        For AppDefaultNum = MaxAppDefault To 1 Step -1
            ParamFound = False
            For ParamNum = 1 To NumParams
                If TempOutputParam(ParamNum).AppDefault = AppDefaultNum Then
                    ParamFound = True
                    Exit For
                End If
            Next
            If ParamFound = False Then
                For ParamNum = 1 To NumParams
                    If TempOutputParam(ParamNum).AppDefault > AppDefaultNum Then TempOutputParam(ParamNum).AppDefault -= 1
                Next
            End If
        Next

    End Sub


    ''' <summary>
    ''' Values 0 and 1 return False, and 2 and 3 return True.
    ''' </summary>
    Friend Function IsHeatTransferModeled() As Boolean

        Select Case SystemData.VariableProperties
            Case 0, 1
                Return False
            Case 2, 3
                Return True
            Case Else
                ' After logging, the Function ends without a Return, so Visual Basic yields the
                ' Boolean default of False for any other value.
                WriteLog()

        End Select

    End Function

End Module
