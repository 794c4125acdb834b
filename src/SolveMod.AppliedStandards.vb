' Builds the applied-standards text report in a list box: it clears the box, then adds up to six
' headed sections in a fixed order. The sections cover relief valves sized from API 526 data,
' positive displacement pump acceleration head, pump operating regions from user-entered data or
' from API 610, viscosity-corrected pumps, and settling-slurry derated pumps. Each section runs
' only if the model has the needed component type. It then walks junctions in display-row order
' through JctIndexFromRow and skips any junction whose ShowInOutput is off. A per-section counter
' makes each heading print once, just before that section's first line, so a section with no
' qualifying junction adds nothing.
Option Strict Off
Option Explicit On


Imports System.Collections.Generic

Partial Module SolveMod


#Region "Display data that doesn't need to be updated with changing solution data."
#Region "Display Standards in Text Output"
    ''' <summary>
    ''' Rebuilds the whole standards listing on every call, so the results depend only on the
    ''' current junction and pump data. Every line of text goes through LanguageObj.GetLangString,
    ''' which is given an English template and the values for that template.
    ''' </summary>
    Friend Sub DispAppliedStandards(ByRef LocalListBox As ListBox)
        'Display sections of output for any standards that were used in this calculation

        Dim ItemIndent As String = "   "
        ' Row is the display position; Index is the junction index that JctIndexFromRow returns
        ' for that row, and it is the value used to index JctObj.
        Dim Row As Integer
        Dim Index As Integer

        ' Clearing first means a repeat call replaces the old listing rather than adding to it.
        LocalListBox.Items.Clear()               'clean out all old output info

        'Display Api 526 info
        Dim DisplayStd As Boolean
        ' This only checks that the model has a relief valve. Each junction is still
        ' filtered below, so this section can end up printing nothing.
        DisplayStd = ComponentData.NumberOfComponentTypes(Component_Data.ComponentType.Relief_Valve) > 0
        ' A valve is listed only if it uses the 526 loss type and also takes its effective orifice
        ' area from API 526; valves that meet only one of these are skipped.
        If DisplayStd Then
            'Local Variables
            Dim ReliefValve As ReliefValve
            Dim ValveStr1 As String
            Dim ReliefValve526Num As Integer
            Dim InitialSpecificStr As String
            'Loop through all junctions looking for Relief Valves
            ReliefValve526Num = 0
            For Row = 1 To MaxJctIndex
                Index = JctIndexFromRow(Row)
                ' A fresh builder per row keeps a skipped junction from carrying text into the
                ' next row's line.
                Dim Sb As New System.Text.StringBuilder
                If (JctObj(Index).JctType = Component_Data.ComponentType.Relief_Valve) And JctObj(Index).ShowInOutput Then
                    ReliefValve = JctObj(Index).JReliefValve
                    If (ReliefValve.LossType = ReliefValve_Mod.rlfVLossEnum.rlfv526) And (ReliefValve.CdADataSource = Junction_Mod.effectiveorfareaSourceEnum.API526) Then
                        ReliefValve526Num = ReliefValve526Num + 1
                        ' The counter is used only to add the heading before the first qualifying
                        ' valve.
                        If (ReliefValve526Num = 1) Then
                            CommonControls.AddBlankLineIfNeeded(LocalListBox)
                            LocalListBox.Items.Add(CStr("===== API 526-2017 Flanged Steel Pressure-relief Valves ====="))
                            InitialSpecificStr = "i"
                        End If


                        ValveStr1 = "Relief Valve xxxx uses Letter Desigination yyyy. Effective Orifice Area: zzzz inches^2"
                        ' The three values are the junction's number and name, the API 526 letter
                        ' designation text, and the flow area converted with CommonStrings.ToSTR.
                        Sb.Append(ItemIndent & LanguageObj.GetLangString(LangGroupEnum.langgroupSPECIAL_VALVE_INFO, ValveStr1, _
                        JctObj(Index).NumberAndName(), Get_API526_DesignationText(ReliefValve.API526Designation), CommonStrings.ToSTR(ReliefValve.FlowArea)))
                        If Sb.Length > 0 Then LocalListBox.Items.Add(Sb.ToString)
                    End If
                    ReliefValve = Nothing
                End If
            Next Row
        End If
        '----------------------------------------------------------------------------
        ' Display positive displacement pump acceleration head output
        DisplayStd = ComponentData.NumberOfComponentTypes(Component_Data.ComponentType.Pump) > 0
        'Display PD Acceleration Head Info if needed
        If DisplayStd Then
            'Local variables
            Dim ValveStr1 As String
            ' Covers positive displacement pumps that have acceleration-head calculation turned
            ' on, are not submerged, and have at least one entry in PDAccHeadPipeList.
            Dim PumpObj As Pump
            Dim PumpAccNum As Integer
            Dim J As Integer
            Dim PipeNum As Integer
            ' AccString is set only while handling the first qualifying pump. Because it is
            ' declared outside the row loop, every later pump in this section reuses the same
            ' display units.
            Dim AccString As String
            Dim PipeAccHead As Double
            Dim PipeMinAccHead As Double
            Dim PipeMaxAccHead As Double
            Dim JPipeNum As Integer
            Dim PipeTag As Integer
            Dim PipeCPValue As Integer
            Dim AccHeadErrorStr As String
            PumpAccNum = 0
            For Row = 1 To MaxJctIndex
                Index = JctIndexFromRow(Row)
                Dim Sb As New System.Text.StringBuilder
                If (JctObj(Index).JctType = Component_Data.ComponentType.Pump) And JctObj(Index).ShowInOutput Then
                    PumpObj = JctObj(Index).JPump
                    If (PumpObj.PumpCategory = PumpCategoryEnum.PumpCatPositiveDisp) And PumpObj.CalcPDAccHead And Not PumpObj.SubmergedPump Then
                        If PumpObj.PDAccHeadPipeList.Count > 0 Then
                            PumpAccNum = PumpAccNum + 1
                            If PumpAccNum = 1 Then
                                CommonControls.AddBlankLineIfNeeded(LocalListBox)
                                LocalListBox.Items.Add(CStr("===== ANSI/HI 6.1-6.5-2015 Reciprocating Power Pumps - Nomenclature, Definitions, Application, and Operation ====="))

                                ' When the pump summary shows the acceleration head column, the
                                ' units come from that column. The match is made on the numeric
                                ' ParamID of each displayed summary parameter. If the column is
                                ' hidden, the preferred units for that parameter are used instead.
                                If ComponentData.PumpSumOutputParams(Component_Data.PumpSummaryID.AccHeadVal).DisplayStatus > 0 Then
                                    For J = 1 To ComponentData.OutputData.NumPumpSumParamsUsed
                                        If ComponentData.OutputData.DisplayOrderPumpSum(J).ParamID = 47 Then             'find Acc Head parameter position in output order
                                            AccString = ComponentData.OutputData.DisplayOrderPumpSum(J).OutputDisplayUnits         'Acceleration head units to use for display
                                            Exit For
                                        End If
                                    Next J
                                Else
                                    AccString = ComponentData.ParameterData.PreferredUnits(Component_Data.PumpSumParamID.AccHeadVal)
                                End If
                            End If
                            ' The total is printed only if it is greater than the value
                            ' GetSpecialOutputFlags returns for acceleration head. A total at or
                            ' below that value gets the cannot-be-calculated line, and the error
                            ' entries further down then explain why.
                            If PumpObj.OutputAccHeadTotal > GetSpecialOutputFlags(SpecialOutputFlagEnum.AccHead, True) Then
                                ' Convert_From_Feet(AccString) gives the factor that converts the
                                ' stored head into the chosen display units. The same factor is
                                ' applied to each pipe value below.
                                PipeAccHead = (PumpObj.OutputAccHeadTotal) * Convert_From_Feet(AccString)

                                ValveStr1 = "Total acceleration head for Pump xxxx is yyyy zzzz"

                                Sb.Append(ItemIndent).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, ValveStr1, _
                                JctObj(Index).NumberAndName(, , True), FormattedNumber(PipeAccHead, PipeAccHead, PipeAccHead, ComponentData.OutputData.Digits), AccString))
                                If Sb.Length > 0 Then LocalListBox.Items.Add(Sb.ToString)
                            Else
                                ValveStr1 = "Total acceleration head for Pump xxxx cannot be calculated. See error below."


                                Sb.Append(ItemIndent).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, ValveStr1, _
                                JctObj(Index).NumberAndName(), FormattedNumber(PipeAccHead, PipeAccHead, PipeAccHead, ComponentData.OutputData.Digits), AccString))
                                If Sb.Length > 0 Then LocalListBox.Items.Add(Sb.ToString)
                            End If
                            ' Both bounds start at zero, so the range always includes zero. For
                            ' example, pipe heads of 3, -2 and 5 give max 5 and min -2. If every
                            ' pipe head is positive, such as 3 and 5, the min stays 0.
                            PipeMinAccHead = 0
                            PipeMaxAccHead = 0
                            ' This scan covers only pipe entries. Error entries, whose PDAccHead
                            ' holds a junction index, do not feed the range.
                            For PipeNum = 1 To PumpObj.PDAccHeadPipeList.Count
                                If PumpObj.PDAccHeadPipeList.Item(PipeNum).PipeTag > 0 Then
                                    PipeAccHead = (PumpObj.PDAccHeadPipeList.Item(PipeNum).PDAccHead) * Convert_From_Feet(AccString)
                                    If PipeAccHead > PipeMaxAccHead Then PipeMaxAccHead = PipeAccHead
                                    If PipeAccHead < PipeMinAccHead Then PipeMinAccHead = PipeAccHead
                                End If
                            Next PipeNum
                            ' A second pass prints one indented line per list entry. Pipe entries
                            ' are formatted against the range found above. Entries with a PipeTag
                            ' of zero or less are error lines.
                            For PipeNum = 1 To PumpObj.PDAccHeadPipeList.Count
                                Dim AccHeadstr As String = "Pipe xxxx acceleration head"
                                Sb.Clear()
                                If PumpObj.PDAccHeadPipeList.Item(PipeNum).PipeTag > 0 Then
                                    ' The stored pipe tag is turned back into a pipe index. A tag
                                    ' that no longer resolves gives 0, and that entry is left out
                                    ' of the output without any message.
                                    JPipeNum = PipeIndexFromTag(PumpObj.PDAccHeadPipeList.Item(PipeNum).PipeTag)
                                    If JPipeNum > 0 Then             'make sure pipe can be found
                                        PipeAccHead = (PumpObj.PDAccHeadPipeList.Item(PipeNum).PDAccHead) * Convert_From_Feet(AccString)
                                        ' FormattedNumber gets the pump's maximum and minimum pipe
                                        ' heads along with the value, so every pipe of one pump is
                                        ' formatted against the same range.
                                        Sb.Append(ItemIndent).Append(ItemIndent).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, AccHeadstr, PipeObj(JPipeNum).NumberAndName(, , True))) _
                                        .Append(" ").Append(FormattedNumber(PipeAccHead, PipeMaxAccHead, PipeMinAccHead, ComponentData.OutputData.Digits)) _
                                        .Append(" ").Append(AccString)
                                        LocalListBox.Items.Add(Sb.ToString)
                                    End If
                                Else 'if no pipe tag then there was an error associated with it.
                                    ' In an error entry the two fields swap roles. PDAccHead holds
                                    ' the junction index that the message names, and PipeTag holds
                                    ' the code that GetPDPumpAccHeadErrorText turns into the
                                    ' message template.
                                    PipeTag = CInt(PumpObj.PDAccHeadPipeList.Item(PipeNum).PDAccHead)
                                    PipeCPValue = PumpObj.PDAccHeadPipeList.Item(PipeNum).PipeTag
                                    AccHeadErrorStr = GetPDPumpAccHeadErrorText(PipeCPValue)
                                    Sb.Append(ItemIndent).Append(ItemIndent).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, AccHeadErrorStr, JctObj(PipeTag).NumberAndName()))
                                    LocalListBox.Items.Add(Sb.ToString)
                                End If
                            Next PipeNum
                        End If
                    End If
                    PumpObj = Nothing
                End If
            Next Row
        End If
        '----------------------------------------------------------------------------------------------------
        'Display Specific Speed of pumps using API 610 and POR
        DisplayStd = ComponentData.NumberOfComponentTypes(Component_Data.ComponentType.Pump) > 0
        If DisplayStd Then
            'Local Variables
            Dim Configuration As PumpConfig
            Dim Pump610Num As Integer
            ' List610 holds the junction indices of pumps whose operating region comes from API
            ' 610. They are printed later under their own heading, and the linked list keeps them
            ' in row order.
            Dim IsEnglish As Boolean, List610 As LinkedList(Of Integer)
            'Find out if this solution has English units
            If Units_Mod.IsEnglishDefaultUnits() Then
                IsEnglish = True
            Else
                IsEnglish = False
            End If
            List610 = New LinkedList(Of Integer)
            'Loop through all junctions looking for API610 Pumps
            Pump610Num = 0
            For Row = 1 To MaxJctIndex
                Index = JctIndexFromRow(Row)
                Dim Sb As New System.Text.StringBuilder
                ' Pumps with CurrentConfig of 0 or less are skipped before PumpConfig is read.
                ' Because of this, every index added to List610 has a positive current
                ' configuration.
                If (JctObj(Index).JctType = Component_Data.ComponentType.Pump AndAlso JctObj(Index).ShowInOutput <> 0) AndAlso JctObj(Index).JPump.CurrentConfig > 0 Then
                    Configuration = JctObj(Index).JPump.PumpConfig(JctObj(Index).JPump.CurrentConfig)
                    Select Case Configuration.PORSourceType
                        ' Each of the four user-entered sources builds the same two-part line.
                        ' Only the specific speed band text differs, followed by the
                        ' configuration's lower and upper POR percentages.
                        Case PORSourceEnum.porFromPumpData 'Check for user entered POR
                            Pump610Num = Pump610Num + 1
                            If IsEnglish Then
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Pump xxxx set to specific speed", JctObj(Index).NumberAndName(, , True))) _
                                .Append(" <=4500 (").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "US Customary")).Append("), ")
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "with lower POR xxxx% and upper POR yyyy% of BEP", Configuration.PORLower, Configuration.PORUpper))
                            Else
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Pump xxxx set to specific speed", JctObj(Index).NumberAndName())) _
                                .Append(" <=90 (").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Metric")).Append("), ")
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "with lower POR xxxx% and upper POR yyyy% of BEP", Configuration.PORLower, Configuration.PORUpper))
                            End If

                        Case PORSourceEnum.porFromPumpData1 'Check for user entered POR
                            Pump610Num = Pump610Num + 1
                            If IsEnglish Then
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Pump xxxx set to specific speed", JctObj(Index).NumberAndName(, , True))) _
                                .Append(" >4500 and <=7000 (").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "US Customary")).Append("), ")
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "with lower POR xxxx% and upper POR yyyy% of BEP", Configuration.PORLower, Configuration.PORUpper))
                            Else
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Pump xxxx set to specific speed", JctObj(Index).NumberAndName())) _
                                .Append(" >90 and <=140 (").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Metric")).Append("), ")
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "with lower POR xxxx% and upper POR yyyy% of BEP", Configuration.PORLower, Configuration.PORUpper))
                            End If

                        Case PORSourceEnum.porFromPumpData2 'Check for user entered POR
                            Pump610Num = Pump610Num + 1
                            If IsEnglish Then
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Pump xxxx set to specific speed", JctObj(Index).NumberAndName(, , True))) _
                                .Append(" >7000 and <=10000 (").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "US Customary")).Append("), ")
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "with lower POR xxxx% and upper POR yyyy% of BEP", Configuration.PORLower, Configuration.PORUpper))
                            Else
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Pump xxxx set to specific speed", JctObj(Index).NumberAndName())) _
                                .Append(" >140 and <=200 (").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Metric")).Append("), ")
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "with lower POR xxxx% and upper POR yyyy% of BEP", Configuration.PORLower, Configuration.PORUpper))
                            End If

                        Case PORSourceEnum.porFromPumpData3 'Check for user entered POR
                            Pump610Num = Pump610Num + 1
                            If IsEnglish Then
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Pump xxxx set to specific speed", JctObj(Index).NumberAndName(, , True))) _
                                .Append(" >10000 (").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "US Customary")).Append("), ")
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "with lower POR xxxx% and upper POR yyyy% of BEP", Configuration.PORLower, Configuration.PORUpper))
                            Else
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Pump xxxx set to specific speed", JctObj(Index).NumberAndName())) _
                                .Append(" >200 (").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Metric")).Append("), ")
                                Sb.Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "with lower POR xxxx% and upper POR yyyy% of BEP", Configuration.PORLower, Configuration.PORUpper))
                            End If

                        ' API 610 pumps produce no text in this pass. Their builder stays empty,
                        ' so the length checks below neither print the heading nor add a line for
                        ' them.
                        Case PORSourceEnum.porFromAPI610
                            List610.AddLast(Index)
                    End Select

                    ' The Sb.Length check keeps the heading from being added again on later rows.
                    ' A row with no text can leave the counter at 1 without being a new qualifying
                    ' pump.
                    If Pump610Num = 1 And Sb.Length > 0 Then
                        CommonControls.AddBlankLineIfNeeded(LocalListBox)
                        LocalListBox.Items.Add(CStr("===== ANSI/HI 9.6.3-2017 - Rotodynamic Pumps - Guideline for Operating Regions ====="))
                    End If
                    If Sb.Length > 0 Then LocalListBox.Items.Add(ItemIndent & Sb.ToString)
                    Configuration = Nothing
                End If
            Next Row

            'Add formated list entries for specific speed pumps
            If List610.Count > 0 Then
                Pump610Num = 0
                ' Each pump is checked again because the list stores only junction indices. Its
                ' configuration is then re-read from the pump's CurrentConfig.
                For Each Index In List610
                    Dim Sb As New System.Text.StringBuilder
                    Dim APIText = ""
                    If (JctObj(Index).JctType = Component_Data.ComponentType.Pump AndAlso JctObj(Index).ShowInOutput <> 0) Then
                        Configuration = JctObj(Index).JPump.PumpConfig(JctObj(Index).JPump.CurrentConfig)

                        Select Case Configuration.PORSourceType
                            ' The four user-entered sources are listed as empty cases, so APIText
                            ' stays empty and the pump adds nothing here.
                            Case PORSourceEnum.porFromPumpData 'skip pumps already processed
                            Case PORSourceEnum.porFromPumpData1 'skip pumps already processed
                            Case PORSourceEnum.porFromPumpData2 'skip pumps already processed
                            Case PORSourceEnum.porFromPumpData3 'skip pumps already processed
                            Case PORSourceEnum.porFromAPI610
                                'Add to API 610 list
                                Pump610Num = Pump610Num + 1
                                APIText = "Pump xxxx is using ANSI/API 610 (ISO 13709) with a lower POR yyyy% and upper POR zzzz% of BEP"

                        End Select

                        ' The counter is reset before this loop, so the API 610 heading is
                        ' independent of the operating-region heading above and is added before
                        ' the first API 610 pump.
                        If Pump610Num = 1 And APIText.Length > 0 Then
                            CommonControls.AddBlankLineIfNeeded(LocalListBox)
                            LocalListBox.Items.Add(CStr("===== ANSI/API 610 11th edition (2010) (ISO 13709:2009) - Centrifugal Pumps for Petroleum, Petrochemical and Natural Gas Industries ====="))
                        End If

                        'Check if need to add text to listbox
                        If APIText.Length > 0 Then Sb.Append(ItemIndent).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, APIText, JctObj(Index).NumberAndName(, , True), Configuration.PORLower, Configuration.PORUpper)) : LocalListBox.Items.Add(Sb.ToString())
                        Configuration = Nothing
                    End If
                Next Index
            End If
        End If
        '----------------------------------------------------------------------------------------------------
        'Display Specific Speed of pumps using viscosity methods HI 9.6.7 2015
        DisplayStd = ComponentData.NumberOfComponentTypes(Component_Data.ComponentType.Pump) > 0
        If DisplayStd Then
            'Local Variables
            Dim PumpObj As Pump
            Dim ValveStr1 As String
            Dim Pump967Num As Integer
            'Loop through all junctions looking for HI 967 2015 Pumps
            Pump967Num = 0
            For Row = 1 To MaxJctIndex
                Index = JctIndexFromRow(Row)
                Dim Sb As New System.Text.StringBuilder
                If (JctObj(Index).JctType = Component_Data.ComponentType.Pump) And JctObj(Index).ShowInOutput Then
                    PumpObj = JctObj(Index).JPump
                    ' The >= test lets through atBEP and every enum value ordered after it. Only
                    ' atBEP, Fixed and Variable add a BEP clause below; any other value leaves the
                    ' line with just the pump and speed text.
                    If (PumpObj.ViscosityCorrection = CBool(True)) And (PumpObj.SlurryDerateMethod <= False) And (PumpObj.MaxEfficiencyType >= PumpOptFlowEnum.atBEP) Then
                        Pump967Num = Pump967Num + 1

                        'Format data for pump viscosity correction information
                        ValveStr1 = "Pump xxxx is using viscosity corrections."

                        'Create pump speed Line
                        Sb.Append(ItemIndent).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, ValveStr1, JctObj(Index).NumberAndName()))
                        ' The rated speed is written with the default ToString of its value, not
                        ' with FormattedNumber.
                        Sb.Append(" ").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Rated speed") & " = " & PumpObj.RatedPumpSpeedRPM.ToString & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "rpm")).Append(".")
                        Select Case PumpObj.MaxEfficiencyType
                            Case PumpOptFlowEnum.atBEP
                                Sb.Append(" ").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Calculated flow is assumed at BEP."))
                            Case PumpOptFlowEnum.Fixed 'fixed flow rate
                                ' The fixed and variable cases print the same MaxEfficiencyFlow
                                ' field and units and differ only in their label.
                                Sb.Append(" ").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "User specified BEP flow rate")).Append(" = ").Append(PumpObj.MaxEfficiencyFlow.ToString()).Append(" ").Append(PumpObj.MaxEfficiencyFlowUnits)
                            Case PumpOptFlowEnum.Variable 'variable flow rate
                                Sb.Append(" ").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Calculated BEP flow rate")).Append(" = ").Append(PumpObj.MaxEfficiencyFlow.ToString()).Append(" ").Append(PumpObj.MaxEfficiencyFlowUnits)
                        End Select
                    End If
                    PumpObj = Nothing
                    ' The heading check runs after the pump's text is built but before the line is
                    ' added, so the heading comes first in the list box.
                    If Pump967Num = 1 And Sb.Length > 0 Then
                        CommonControls.AddBlankLineIfNeeded(LocalListBox)
                        LocalListBox.Items.Add(CStr("===== ANSI/HI 9.6.7-2015 Rotodynamic Pumps - Guideline for Effects of Liquid Viscosity on Performance ====="))
                    End If

                    If Sb.Length > 0 Then LocalListBox.Items.Add(Sb.ToString)
                End If
            Next Row
        End If
        '----------------------------------------------------------------------------------------------------
        'display SlurryDerating info
        DisplayStd = (ComponentData.NumberOfComponentTypes(Component_Data.ComponentType.Pump) > 0) And (SlurryMode() = slurrymodeEnum.slurrymodeSettling)
        If DisplayStd Then
            'Local Variables
            Dim PumpObj As Pump
            Dim ValveStr1 As String
            Dim Pump1216Num As Integer
            'Loop through all junctions looking for Pumps with slurry flow rates
            Pump1216Num = 0
            For Row = 1 To MaxJctIndex
                Index = JctIndexFromRow(Row)
                Dim Sb As New System.Text.StringBuilder
                If (JctObj(Index).JctType = Component_Data.ComponentType.Pump) And JctObj(Index).ShowInOutput Then
                    PumpObj = JctObj(Index).JPump
                    ' The pump needs viscosity correction off and SlurryDerateMethod equal to 1.
                    ' This keeps these pumps apart from the viscosity section above, which needs
                    ' the correction on.
                    If (PumpObj.ViscosityCorrection = False) And (PumpObj.SlurryDerateMethod = 1) Then
                        Pump1216Num = Pump1216Num + 1

                        'Format data for pump slurry derating information
                        ValveStr1 = "Pump xxxx is using slurry derating corrections."

                        Sb.Append(ItemIndent).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, ValveStr1, JctObj(Index).NumberAndName(, , True))) _
                        .Append(" ").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Fines")).Append(" = ").Append(PumpObj.SlurryDeratePercentFines.ToString()).Append("% ")

                        ' When SlurryDerateImpellerLink is False, the line reports a diameter
                        ' linked to configuration data. Otherwise it prints
                        ' SlurryDerateImpellerSize with its units.
                        If PumpObj.SlurryDerateImpellerLink = False Then
                            Sb.Append(" ").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Impeller diameter linked to configuration data."))
                        Else
                            Sb.Append(" ").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "User specified impeller diameter")).Append(" = ").Append(PumpObj.SlurryDerateImpellerSize.ToString()).Append(" ").Append(PumpObj.SlurryDerateImpellerSizeUnits).Append(".")
                        End If

                        ' A SlurryEffDeratingType of 0 means efficiency is derated the same as
                        ' head. Any other value prints SlurryEffDeratingValue as a user-specified
                        ' derating.
                        If PumpObj.SlurryEffDeratingType = 0 Then
                            Sb.Append(" ").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "Efficiency de-rating same as Head de-rating."))
                        Else 'user specified
                            Sb.Append(" ").Append(LanguageObj.GetLangString(LangGroupEnum.langgroupPUMP_INFO, "User Efficiency de-rating")).Append(" = ").Append(PumpObj.SlurryEffDeratingValue.ToString()).Append(".")
                        End If
                    End If
                    PumpObj = Nothing

                    ' As in the other sections, the counter together with a non-empty builder adds
                    ' the heading exactly once, ahead of the first slurry-derated pump.
                    If Pump1216Num = 1 And Sb.Length > 0 Then
                        CommonControls.AddBlankLineIfNeeded(LocalListBox)
                        LocalListBox.Items.Add(CStr("===== ANSI/HI 12.1-12.6-2016 Rotodynamic (Centrifugal) Slurry Pumps ====="))
                    End If
                    If Sb.Length > 0 Then LocalListBox.Items.Add(Sb.ToString)
                End If
            Next Row
        End If

    End Sub

#End Region 'Display Standards in Text Output


#End Region 'Display data that doesn't need to be updated with changing solution data.


End Module
