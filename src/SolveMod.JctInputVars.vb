' Fills a caller-supplied string array with display text for junction input properties: type,
' connected pipes, name, status, optimization custom name, optimization linking, and whether a
' laminar or non-Newtonian correction was applied. The Index argument chooses the range of
' junction slots to fill. For each slot, GetJctIndexOrValueFromOutFile supplies DefIndex, which
' positions the junction in JctObj. A positive DefIndex produces text from that object; otherwise
' the slot gets the not-available text, except for status, which has its own fallback. Option
' Compare Text makes string comparisons in this file case-insensitive.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Math
Imports DevExpress.XtraBars.Alerter
Imports System.Data.SqlClient
Imports Northwoods.Go
Imports EGIS.ShapeFileLib
Imports FSSolver
Imports DevExpress.Utils
Imports System.Runtime
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ProgressBar
Imports Microsoft.VisualBasic.FileIO
Imports DevExpress.XtraEditors.Filtering
Imports DevExpress.XtraSpreadsheet.Commands.Internal
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Module SolveMod

#Region " Junction Output "

    ' ******************************************************************************************************************
    ' * Function:    GetJctInputVars 
    ' * Action:      This procedure loads junction data arrays
    ' ******************************************************************************************************************
    Friend Sub GetJctInputVars(ByRef TempStrArray() As String, ByRef InputType As Integer, ByRef Index As Integer, Optional ByVal TimeStep As Integer = -1)
        Dim JctIndex As Integer
        Dim DefIndex As Integer
        Dim JctStatus As Integer
        Dim TempStr As String
        Dim MinIndex As Integer
        Dim MaxIndex As Integer
        Dim JctValue As Double
        Dim Ndx As Integer
        Dim StepPar As Boolean

        ' Both branches overwrite TimeStep, so the value the caller passes is never used. StepPar
        ' and TimeStep are passed on only by the status lookup; every other property is read with
        ' step 0 and False.
        If GlobalDeclarations.FORMMDI.AnalysisType = GlobalDeclarations.analysisTypeEnum.analysisTypeSteady Then
            ' * If steady then arrays are filled without any time step parameter
            StepPar = False
            TimeStep = 0
        Else
            ' * If unsteady then all arrays have a time step parameter filled from the current step index
            StepPar = True
            TimeStep = FORMOutput.CurrentStep
        End If

        ' The bounds decide which slots of TempStrArray are written, so the array must reach
        ' MaxIndex, and slot 0 is never touched. For example, Index = 5 writes only
        ' TempStrArray(5). Index = -1 writes slots 1 to MSJctOutput.NumItems. Zero or any other
        ' negative value writes slots 1 to MaxJctIndex.
        If Index > 0 Then
            ' * This option for getting values at output window at attribute level
            MinIndex = Index
            MaxIndex = Index
        ElseIf Index = -1 Then
            ' * This option is for getting values for multi-Scenario output results
            MinIndex = 1
            MaxIndex = MSJctOutput.NumItems
        Else
            ' * This option for getting results for single scenario values at main form level
            MinIndex = 1
            MaxIndex = MaxJctIndex
        End If

        ' An InputType not matched by any Case leaves TempStrArray unchanged.
        Select Case InputType
            Case ComponentData.InputVarsENUM.R_InputJctDefIndex
                ' * Get Ref to UnitDef Index for given junction index
                For JctIndex = MinIndex To MaxIndex
                    ' DefIndex is read right after this call as the JctObj position. Zero or a
                    ' negative value is handled as "no junction object" and gives the
                    ' not-available text.
                    GetJctIndexOrValueFromOutFile(Index, JctIndex, InputType, 0, False, DefIndex, JctValue)
                    If DefIndex > 0 Then
                        ' The junction type goes through JunctionTypeText and then through the
                        ' language table, so the text follows the output language.
                        TempStrArray(JctIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE, JunctionTypeText(JctObj(DefIndex).JctType))
                    Else
                        TempStrArray(JctIndex) = GetSpecialOutputTextNA()
                    End If
                Next

            Case ComponentData.InputVarsENUM.R_InputLineType
                ' Ndx is set to 0 once, before the loop, and is passed to ConnectPipeText for
                ' every junction in the range.
                Ndx = 0
                For JctIndex = MinIndex To MaxIndex
                    GetJctIndexOrValueFromOutFile(Index, JctIndex, InputType, 0, False, DefIndex, JctValue)
                    If DefIndex > 0 Then
                        TempStrArray(JctIndex) = Solver3.ConnectPipeText(DefIndex, Ndx)
                    Else
                        TempStrArray(JctIndex) = GetSpecialOutputTextNA()
                    End If
                Next

            Case ComponentData.InputVarsENUM.R_InputJctName
                For JctIndex = MinIndex To MaxIndex
                    GetJctIndexOrValueFromOutFile(Index, JctIndex, InputType, 0, False, DefIndex, JctValue)
                    If DefIndex > 0 Then
                        TempStrArray(JctIndex) = JctObj(DefIndex).Name
                    Else
                        TempStrArray(JctIndex) = GetSpecialOutputTextNA()
                    End If
                Next

            Case ComponentData.InputVarsENUM.R_InputStatus
                For JctIndex = MinIndex To MaxIndex
                    ' Status is the only property here that is looked up with the time step and
                    ' step flag, so in unsteady runs it follows FORMOutput.CurrentStep.
                    GetJctIndexOrValueFromOutFile(Index, JctIndex, InputType, TimeStep, StepPar, DefIndex, JctValue)
                    If DefIndex > 0 Then
                        JctStatus = JctObj(DefIndex).ModelStatus
                    Else
                        ' With no junction object, the status code comes from
                        ' GetSpecCondAndStatus. It is keyed by the output slot JctIndex, not by
                        ' DefIndex, and takes the current TimeStep.
                        JctStatus = GetSpecCondAndStatus(ComponentData.objtypesEnum.objtypeJct, JctIndex, 59, TimeStep)
                    End If
                    ' Codes 3 and 4 share the base text "Closed By", which is completed below.
                    ' Codes 9 and 10, and any code not listed, show "Unavailable".
                    Select Case JctStatus
                        Case 0
                            TempStr = "Normal"
                        Case 1
                            TempStr = "Closed By User"
                        Case 2
                            TempStr = "Opened By User"
                        Case 3, 4
                            TempStr = "Closed By"
                        Case 5
                            TempStr = "Failed Closed"
                        Case 6
                            TempStr = "Failed Open"
                        Case 7
                            TempStr = "Cracked Open"
                        Case 8
                            TempStr = "Indeterminent"
                        Case 11
                            TempStr = "Failed - Added Pressure" ' fail and pressurize
                        Case 12
                            TempStr = "PAT - Decoupled"
                        Case Else
                            TempStr = "Unavailable"
                    End Select
                    ' When an output language is set, the base English text is used as the lookup
                    ' key for the translated string. For codes 3 and 4 the translated "Closed By"
                    ' is followed by the closing item. With a junction object, that item is
                    ' FirstClsBy of its JctClosedBy. Without one, it is the translated "Another
                    ' Object".
                    If LanguageObj.OutputLanguage > 0 Then
                        If JctStatus = 3 Or JctStatus = 4 Then
                            If DefIndex > 0 Then
                                TempStr = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By") & " " & FirstClsBy(JctObj(DefIndex).JctClosedBy)
                            Else
                                TempStr = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Closed By") & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, "Another Object")
                            End If
                        Else
                            TempStr = LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_STATUS, TempStr)
                        End If
                    Else
                        ' In the default language the English text stays as it is, and only codes
                        ' 3 and 4 get a suffix. For example, status 4 with DefIndex 7 gives
                        ' "Closed By " followed by FirstClsBy(JctObj(7).JctClosedBy).
                        If JctStatus = 3 Or JctStatus = 4 Then
                            If DefIndex > 0 Then
                                TempStr = TempStr & " " & FirstClsBy(JctObj(DefIndex).JctClosedBy)
                            Else
                                TempStr = TempStr & " Another Object"
                            End If
                        End If
                    End If
                    TempStrArray(JctIndex) = TempStr
                Next

            Case ComponentData.InputVarsENUM.R_InputOptLevelCustomName
                For JctIndex = MinIndex To MaxIndex
                    GetJctIndexOrValueFromOutFile(Index, JctIndex, InputType, 0, False, DefIndex, JctValue)
                    If DefIndex > 0 Then
                        ' Only the discrete and dependent design case optimization levels have a
                        ' custom name. Every other level, including no optimization, shows the
                        ' not-available text.
                        If JctObj(DefIndex).JctOptimizationLevel = GlobalDeclarations.optlevelEnum.optlevelDiscrete Then
                            TempStrArray(JctIndex) = JctObj(DefIndex).SolverCustomName
                        ElseIf JctObj(DefIndex).JctOptimizationLevel = GlobalDeclarations.optlevelEnum.optlevelDependentDesignCase Then
                            TempStrArray(JctIndex) = JctObj(DefIndex).SolverCustomName
                        Else
                            TempStrArray(JctIndex) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(JctIndex) = GetSpecialOutputTextNA()

                    End If
                Next

            Case ComponentData.InputVarsENUM.R_InputJctOptimizationLinking
                For JctIndex = MinIndex To MaxIndex
                    GetJctIndexOrValueFromOutFile(Index, JctIndex, InputType, 0, False, DefIndex, JctValue)
                    If DefIndex > 0 Then
                        If JctObj(DefIndex).JctOptimizationLevel = GlobalDeclarations.optlevelEnum.optlevelDiscrete Then
                            ' For discrete optimization, OptLinking 0 means not linked and -1
                            ' marks the basis junction. Any other value is shown as a junction
                            ' label; for example, OptLinking 12 gives "Linked to J12".
                            Select Case JctObj(DefIndex).OptLinking
                                Case 0
                                    TempStrArray(JctIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Not linked")
                                Case -1
                                    TempStrArray(JctIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Basis junction")
                                Case Else
                                    TempStrArray(JctIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Linked to") & " J" & ToSTR(JctObj(DefIndex).OptLinking)
                            End Select
                        ElseIf JctObj(DefIndex).JctOptimizationLevel = GlobalDeclarations.optlevelEnum.optlevelDependentDesignCase Then
                            ' In the dependent design case only 0 is treated specially. Every
                            ' other OptLinking value, -1 included, is shown as "Dependent Linked
                            ' to J" followed by the number.
                            Select Case JctObj(DefIndex).OptLinking
                                Case 0
                                    TempStrArray(JctIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Not linked")
                                Case Else
                                    TempStrArray(JctIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Dependent Linked to") & " J" & ToSTR(JctObj(DefIndex).OptLinking)
                            End Select
                        Else
                            TempStrArray(JctIndex) = GetSpecialOutputTextNA()
                        End If
                    Else
                        TempStrArray(JctIndex) = GetSpecialOutputTextNA()
                    End If
                Next

            Case ComponentData.InputVarsENUM.R_InputExcessHeadLoss
                For JctIndex = MinIndex To MaxIndex
                    GetJctIndexOrValueFromOutFile(Index, JctIndex, InputType, 0, False, DefIndex, JctValue)
                    If DefIndex > 0 Then
                        ' The text reports the stored LaminarOrNonNewtonianCorrectionWasApplied
                        ' flag of the junction object as a translated Yes or No.
                        If JctObj(DefIndex).LaminarOrNonNewtonianCorrectionWasApplied Then
                            TempStrArray(JctIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Yes")
                        Else
                            TempStrArray(JctIndex) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "No")
                        End If
                    Else
                        TempStrArray(JctIndex) = GetSpecialOutputTextNA()
                    End If
                Next


        End Select
    End Sub


#End Region

End Module
