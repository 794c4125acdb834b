' Builds localized, human-readable summary lines about optimization and cost settings and appends
' them to a ListBox passed in by the caller. DispGenOptInfo reports the sizing, objective and rate
' options from the module-level optimization and cost settings. DispGenCostInfo reports the energy
' cost and then the distinct cost libraries gathered from unique pipes and junctions, with
' non-default multipliers and discrete-cost flags. Both routines only append lines, so clearing
' the list beforehand is up to the caller. Option Compare Text makes every string "=" below
' case-insensitive, which affects the library de-duplication and the "Fixed Energy Cost" test.
Option Compare Text
Option Strict Off
Option Explicit On
Imports System.Math
Imports DevExpress.XtraEditors.Filtering.Templates
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Taskbar
Imports DevExpress.Charts.Designer.Native

Partial Module SolveMod


    'Summary of active cost and sizing options for general optimization
    'mode which do not need to be displayed by junction or leg (i.e.
    'displayed on simulation tab
    Friend Sub DispGenOptInfo(ByRef List1 As ListBox)
        ' A WinForms ListBox rejects changes to Items while DataSource is set, so the binding is
        ' dropped before any lines are appended.
        If TypeOf (List1) Is AFTListBox Then
            List1.DataSource = Nothing
        End If
        ' Three outcomes: the access-use mode gets only two short lines; otherwise the fuller
        ' sizing summary appears only when APS or ANS is enabled; with neither, nothing is
        ' appended.
        If FORMMDI.gscAccess = gscAccessEnum.gscAccessUse Then
            With List1
                .Items.Add("")
                ' This branch reads the derivative setting from GSCData, while the sizing branch
                ' reads the same slot from OptimizationData. NearInteger rounds the stored real
                ' value to the integer code that GetDerivativeMethodText expects.
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Perturbation Derivative Method") & " = " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, GetDerivativeMethodText(NearInteger(GSCData.DOTCtrlData(20).ParamVal, True), False)))
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Number of Design Variables") & " = " & ToSTR(GetNumDesignVariables()))
            End With
        ElseIf APSEnabled Or ANSEnabled Then
            Dim ii As Integer
            Dim StrObj As String
            Dim StrObj1 As String
            With List1
                .Items.Add("")
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Sizing Type") & " = " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, GetOptimizationLevelText(OptimizationData.OptimizeLevel)))
                ' Below the joint sizing level only the "Sizing Type" line is shown; every other
                ' detail depends on this test.
                If OptimizationData.OptimizeLevel >= optlevelEnum.optlevelJoint Then

                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Sizing Method") & " = " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, GetOptimizationMethodText(OptimizationData.Method, False)))

                    ' The objective line is built in StrObj across several steps but added only
                    ' after the derivative line, so in the list the derivative method comes before
                    ' the objective.
                    StrObj = LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Objective") & " = "
                    If OptimizationData.MinMaxFlag = optmaxflagEnum.optmaxflagMin Then
                        StrObj = StrObj & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Minimize")
                    Else
                        StrObj = StrObj & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Maximize")
                    End If
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Perturbation Derivative Method") & " = " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, GetDerivativeMethodText(NearInteger(OptimizationData.DOTCtrlData(20).ParamVal, True), False)))


                    ' The category name is appended after Minimize/Maximize, giving one line such
                    ' as "Objective = Minimize <category>".
                    StrObj1 = GetObjectiveCategoryName(OptimizationData.ObjectiveCategory)
                    StrObj = StrObj & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, StrObj1)
                    .Items.Add(StrObj)

                    'Show selected objective costs (list of checked objective cost types  from combo box)
                    For ii = 1 To OptimizationData.NumObjectiveCostTypes
                        ' Cost types are stored 1-based, so a count of zero adds no lines. Each
                        ' type is indented ten spaces to appear nested under the objective line.
                        .Items.Add("".PadLeft(10) & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, GetObjectiveCostTypeName(OptimizationData.ObjectiveCostType(ii), False)))
                    Next ii

                    ' System life is omitted unless it has units and a positive value; a life of 0
                    ' shows nothing.
                    If UnitsExist(CostSettings.SystemLifeUnits) And CostSettings.SystemLife > 0.0# Then
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "System Life") & " = " & ToSTR(CostSettings.SystemLife) & " " & GetCustomDisplayUnit(GlobalDeclarations.UnitTypeEnum.unittypeTIME, CostSettings.SystemLifeUnits))
                    End If

                    ' Interest and inflation rates are shown only when above zero, so zero or
                    ' negative rates are left out of the summary.
                    If CostSettings.InterestRate > 0.0# Then
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Interest Rate") & " = " & ToSTR(CostSettings.InterestRate) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "percent per") & " " & CostSettings.RatePerPeriod)
                    End If

                    If CostSettings.InflationRate > 0.0# Then
                        .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Inflation Rate") & " = " & ToSTR(CostSettings.InflationRate) & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "percent per") & " " & CostSettings.RatePerPeriod)
                    End If
                    ' The same design-variable count that the access-use branch labels "Number of
                    ' Design Variables" is labelled here as independent pipe sizes.
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Number of Independent Pipe Sizes") & " = " & ToSTR(GetNumDesignVariables()))
                    .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Number of Design Requirements") & " = " & ToSTR(GetNumConstraints()))
                End If
            End With
        End If
    End Sub

    'Lists all cost libraries used in the current tank and optimization design.
    'Also, gives some information on the use of discrete costs (Scale tables).
    Friend Sub DispGenCostInfo(ByRef List1 As ListBox)

        Dim ipresent As Boolean
        Dim i As Integer
        Dim j As Integer

        If TypeOf (List1) Is AFTListBox Then
            List1.DataSource = Nothing
        End If

        ' With no cost or sizing level active nothing is appended, not even the energy-cost line.
        If CostOrSizingLevel() = optlevelEnum.optlevelNone Then
            Exit Sub
        End If

        Dim numlibs As Integer = 0
        Dim strname As String
        ' An upper bound of -1 makes these empty arrays. Each ReDim Preserve grows them to index
        ' numlibs, so entries are 1-based and index 0 stays unused; the three arrays stay parallel
        ' by index.
        Dim libnames(-1) As String
        Dim libfiles(-1) As String
        Dim libindex(-1) As Integer
        '----- energy costs -----
        With CostSettings
            ' The fixed annual energy cost is listed whether or not the full library list is shown
            ' below.
            If .EnergyCostSource = energycostEnum.energycostFixedAnnual Then
                List1.Items.Add("")
                List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "Fixed Energy Cost") & " = " & ToSTR(.EnergyCostValue) & " " & .EnergyCostUnits & " " & LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "per") & " " & .EnergyCostPerUnits)
            End If
        End With

        If ShowFullCostInfo() Then

            'Get names of all cost database files used in simulation
            'this includes all pipes and all unique pump stations in the system

            '----- pipes ----  
            numlibs = 0
            ' Libraries are de-duplicated by description with a linear search, keeping the file
            ' and index of the first item that uses each one. For example, if pipes 1 and 3 both
            ' use a library described "A", only pipe 1's entry is stored.
            For i = 1 To UniquePipeSet.NumUniquePipes
                With UniquePipeSet.Pipe(i)
                    For j = 1 To .NumCostItems
                        strname = .CostItem(j).CostDBDesc
                        ipresent = False
                        For Unq As Integer = 1 To numlibs
                            If libnames(Unq) = strname Then                     'Unique cost databases, any duplicates are flagged in the code above
                                ipresent = True
                                Exit For
                            End If
                        Next Unq

                        If ipresent = False Then
                            numlibs = numlibs + 1
                            ReDim Preserve libnames(numlibs)
                            ReDim Preserve libfiles(numlibs)
                            ReDim Preserve libindex(numlibs)

                            libnames(numlibs) = strname
                            libfiles(numlibs) = .CostItem(j).CostFileName
                            libindex(numlibs) = .CostItem(j).CostDBIndex
                        End If
                    Next j
                End With
            Next i

            '-----junctions-----
            For i = 1 To MaxJctIndex
                With JctObj(i)
                    For j = 1 To .NumCostItems
                        strname = .CostItem(j).CostDBDesc
                        ' A junction item described "Fixed Energy Cost" is marked as already
                        ' present, so it never appears as a library; with Option Compare Text this
                        ' holds for any letter case.
                        If strname = "Fixed Energy Cost" Then
                            ipresent = True
                        Else
                            ipresent = False
                        End If
                        For Unq As Integer = 1 To numlibs
                            If libnames(Unq) = strname Then                     'Unique cost databases, any duplicates are flagged in the code above
                                ipresent = True
                                Exit For
                            End If
                        Next Unq

                        If ipresent = False Then
                            numlibs = numlibs + 1
                            ReDim Preserve libnames(numlibs)
                            ReDim Preserve libfiles(numlibs)
                            ReDim Preserve libindex(numlibs)

                            libnames(numlibs) = strname
                            libfiles(numlibs) = .CostItem(j).CostFileName
                            libindex(numlibs) = .CostItem(j).CostDBIndex
                        End If
                    Next j
                End With
            Next i

            'Show name of cost library and location if greater than 0
            'Do not print entity or cost type corresponding to libraries
            'since libraries may be used for more than one cost type.
            'If database is user created then just print User as cost database.
            With List1
                .Items.Add("")
                .Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, "The following cost libraries were used") & ":")
                For i = 1 To numlibs
                    ' Only entries with a positive database index get the file name and multiplier
                    ' details; an index of 0 or less prints the bare name.
                    If libindex(i) > 0 Then
                        .Items.Add("".PadLeft(10) & libnames(i) & "    (" & libfiles(i) & ")")

                        'Display any database cost multipliers different from default
                        'of 1.0
                        If ComponentData.DatabaseObj(libindex(i)).DBCategory <> cataUser Then

                            ' The enum itself is the loop variable, running from the pipe-material
                            ' multiplier up to the database's multiplier count. CStr on an enum
                            ' yields its numeric value, which CInteger turns back into the integer
                            ' the header lookup takes.
                            For filetype As globalmultEnum = globalmultEnum.globalmultPipeMaterial To ComponentData.DatabaseObj(libindex(i)).NumUserCostMultipliers
                                ' Only a multiplier exactly equal to 1.0 is skipped; for example,
                                ' 1.05 is listed under its header.
                                If ComponentData.DatabaseObj(libindex(i)).UserCostMultiplier(filetype) <> 1.0# Then
                                    .Items.Add("".PadLeft(15) & ComponentData.PipeCostDatabase.GetGlobalMultiplierHeader(CInteger(CStr(filetype), False), True) & " = " & ToSTR(ComponentData.DatabaseObj(libindex(i)).UserCostMultiplier(filetype)))
                                End If
                            Next filetype

                            ' Only the fully checked state adds the note; any other state returned
                            ' by GetScaleTableFlag adds nothing.
                            If ComponentData.DatabaseObj(libindex(i)).GetScaleTableFlag(scaletableEnum.scaletablePower) = CheckStateEnum.checkstateChecked Then
                                .Items.Add("".PadLeft(15) & "Some or All Pump power scale tables set to use the next higher cost (discrete costs).")
                            End If

                            If ComponentData.DatabaseObj(libindex(i)).GetScaleTableFlag(scaletableEnum.scaletableCv) = CheckStateEnum.checkstateChecked Then
                                .Items.Add("".PadLeft(15) & "Some or All Control valve CV scale tables set to use the next higher cost (discrete costs).")
                            End If

                        End If

                    Else
                        .Items.Add("".PadLeft(10) & libnames(i))
                    End If
                Next i
            End With
        End If
    End Sub

    ''' <summary>
    ''' Walks every solver leg object and reads the junction number for each equation from 1 to
    ''' NEQNS, making two identical passes.
    ''' </summary>
    Private Sub DbgDisplayCurrentResults()
        Dim i As Integer
        Dim j As Integer
        For i = 1 To NumSolverLegObjs
            With SolverLegObj(i)
            End With
        Next i
        For i = 1 To NEQNS
            j = JctNumOfEqn(i)
        Next i
        For i = 1 To NumSolverLegObjs
            With SolverLegObj(i)
            End With
        Next i
        For i = 1 To NEQNS
            j = JctNumOfEqn(i)
        Next i
    End Sub

End Module
