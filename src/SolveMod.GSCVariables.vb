' Fills the output form's GSC Variables grid with one row per applied variable, showing its
' number, object type, object, parameter, value and units. Rows are built first as tab-separated
' text in StringBuilders and then pasted into the grid one row at a time through Clip. After that,
' the header text, alignments and sizes are set. Values come either from the current scenario's
' output transient file at a time step, or from the user-entered value. In setup mode the grid is
' also placed on a new tab page, and nothing runs unless GSC access is at the use level.
#Region "Imports"
Imports System.IO
Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid
Imports System.Text
Imports System.Runtime.Serialization.Formatters.Binary
Imports Microsoft.Win32
Imports DevExpress.Utils.Frames
Imports DevExpress.XtraTreeList
Imports System.Reflection
Imports DevExpress.XtraGrid.Blending
Imports DevExpress.LookAndFeel
#End Region

Partial Module SolveMod

#Region "Variable Declarations"

#End Region


#Region "Display Procedures"

    ''' <summary>
    ''' Both parameters are ByRef, so a variable passed as TimeStep gets back the value resolved
    ''' below: -1 for steady analysis, or the form's current step. SetupOutput True means a first
    ''' build that adds a tab page. False means a refresh of the existing grid with redraw
    ''' suspended.
    ''' </summary>
    Friend Sub DispGenGSCVariables(Optional ByRef SetupOutput As Boolean = True, Optional ByRef TimeStep As Integer = -1)
        'Output of GSC variables
        Dim TempStringList As New List(Of StringBuilder)
        Dim NumRows, NumCols As Integer
        Dim T1, VUnits As String
        Dim htcont, bmp As Integer
        Dim VarVal As Double
        Dim GSCVar As GSCVariable
        Dim UseSoln As Boolean
        Dim VarNum As Integer
        Dim trow, VarStart As Integer
        Dim R, C As Integer
        ' OKT stays 0 when no scenario entry matches the current scenario, and the range check
        ' later then falls back to the user's value.
        Dim OKT As Integer        'Index for output object for this scenario
        '
        If FORMMDI.gscAccess <> gscAccessEnum.gscAccessUse Then Exit Sub
        ' Solution values are read when a step is given or output comes only from the file. The
        ' matching scenario's transient file index is found by comparing each scenario index with
        ' the current scenario number.
        If TimeStep >= 0 Or UseOutputFileOnly Then  'We are doing a trasient output display
            UseSoln = True
            For bmp = 1 To MSOutputNumScenarios
                If MSOutputScenarioIndex(bmp) = ScenarioMgr.CurrentNumber Then
                    OKT = MSOutputTransFileIndex(bmp)
                    Exit For
                End If
            Next bmp
        Else 'We are doing steady state (current) display
            UseSoln = False
        End If

        'Define Step here
        If FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeSteady Then   'check steady state or transient
            ' Steady analysis discards any passed step, so the column 0 header shows only the
            ' variable label.
            TimeStep = -1
        Else       'transient display
            ' Example: a transient run called with the defaults while UseOutputFileOnly is set
            ' gives UseSoln True and TimeStep taken from FORMOutput.CurrentStep.
            If TimeStep = -1 And UseSoln Then
                TimeStep = FORMOutput.CurrentStep
            End If
        End If

        ' Row 0 is the header, so 3 applied variables give 4 grid rows.
        NumRows = GSCManager.NumAppliedVariables + 1
        NumCols = 6

        Dim gridRef = FORMOutput.GRD_GSCVariables
        'grid definition
        If SetupOutput Then
            ' Setup mode hides the grid while it is filled. Refresh mode turns off redraw until
            ' the end of the routine.
            gridRef.Redraw = RedrawSettings.flexRDDirect
            gridRef.Visible = False
        Else
            gridRef.Redraw = RedrawSettings.flexRDNone  'False
        End If

        gridRef.Rows = NumRows
        ' With no applied variables the grid is collapsed and disabled. Redraw is restored here in
        ' refresh mode because the restore at the end is not reached on this path.
        If NumRows = 1 Then 'no rows added
            gridRef.Height = 15
            gridRef.Enabled = False
            If SetupOutput = False Then gridRef.Redraw = RedrawSettings.flexRDDirect
        Else
            ' One builder is made per grid row, with index 0 matching the header row. That builder
            ' is never filled or pasted, so indices match row numbers.
            For X As Integer = 0 To GSCManager.NumAppliedVariables
                TempStringList.Add(New StringBuilder())
            Next
            gridRef.Cols = NumCols
            gridRef.Dock = DockStyle.Fill
            gridRef.InitAFTGrid(FORMOutput.Name, True)
            gridRef.Enabled = True
            ' From here on the grid is reached through FORMOutput directly.
            gridRef = Nothing

            ' The general output tab is hidden, and a page holding the grid is added to it.
            If SetupOutput Then
                Dim tTab As AFTTab = FORMOutput.TAB_GeneralOutput
                tTab.Visible = False

                Dim newTabPage As New AFTTabPage()
                With newTabPage
                    .Name = "GSC_Variables"
                    .Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "GSC Variables")
                    .Tag = "GSC Variables"
                    .Controls.Add(FORMOutput.GRD_GSCVariables)
                    .BackColor = SystemColors.Control
                End With
                tTab.TabPages.Add(newTabPage)
                tTab = Nothing
            End If

            ' VarStart counts only applied variables, so the grid rows stay consecutive while
            ' RowData keeps the real variable number. Example: with variables 1 to 5 where 2 and 4
            ' are applied, rows 1 and 2 get RowData 2 and 4.
            If GSCManager.NumAppliedVariables > 0 Then
                VarStart = 0
                'add rows
                For VarNum = 1 To GSCManager.NumVariables
                    GSCVar = GSCManager.VariableObj(VarNum)
                    If GSCVar.Apply = True Then
                        VarStart = VarStart + 1 'increment for next variable found
                        TempStringList(VarStart).Append(ToSTR(VarNum))
                        ' A positive ObjectType is a junction kind, looked up through
                        ' JunctionTypeText. Zero is handled as a pipe.
                        If GSCVar.ObjectType > 0 Then
                            TempStringList(VarStart).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupJCT_TYPE, JunctionTypeText(GSCVar.ObjectType)))
                            TempStringList(VarStart).Append(vbTab).Append(JctObj(GSCVar.ObjectIndex).NumberAndName(True, 2, True))  'write object number and name (number removed if hidden)
                        Else
                            TempStringList(VarStart).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pipe"))
                            TempStringList(VarStart).Append(vbTab).Append(PipeObj(GSCVar.ObjectIndex).NumberAndName(True, 2, True)) 'write object number and name (number removed if hidden)
                        End If
                        TempStringList(VarStart).Append(vbTab).Append(LanguageObj.GetLangString(LangGroupEnum.langgroupOPTIMIZATION, GetGSCVarText(GSCVar.ObjectType, GSCVar.ParameterType)))
                        If UseSoln Then 'we are writing the current time value in the grid 
                            'read from appropriate solver  
                            If OKT > 0 And OKT <= MSOutputNumScenarios Then
                                VarVal = MSOutputTransFile(OKT).GetSingleValue(TransObjTypeEnum.TransObjTypeVariable, VarNum, 1, 0.0, TimeStep, GSCVar.VariableUserUnits, False, 0)
                                ' For these object and parameter combinations the file value is
                                ' divided by 100 before display, so a stored 75 shows as 0.75.
                                If GSCVar.ObjectType = 0 Then  'pipe variable 
                                    If GSCVar.ParameterType = 2 Then
                                        VarVal = VarVal / 100.0#
                                    ElseIf GSCVar.ParameterType = 3 Then
                                        VarVal = VarVal / 100.0#
                                    End If
                                ElseIf GSCVar.ObjectType = 8 Then
                                    If GSCVar.ParameterType = 3 Then	 'zhet curve
                                        VarVal = VarVal / 100.0#
                                    End If
                                End If
                            Else  'No solver to read from (steady state)
                                VarVal = GSCVar.VariableValueUser
                            End If

                        Else 'we are writing the user's value in the grid
                            VarVal = GSCVar.VariableValueUser
                        End If
                        ' The same value is passed for all three numeric arguments. An empty field
                        ' follows so that the units text fills the last column.
                        TempStringList(VarStart).Append(vbTab).Append(FormattedNumber(VarVal, VarVal, VarVal, -1))
                        TempStringList(VarStart).Append(vbTab)

                        VUnits = GSCVar.VariableUserUnits
                        ' Known units show their custom display text. Otherwise special output
                        ' text is written in the units column.
                        If UnitsExist(VUnits) Then
                            TempStringList(VarStart).Append(GetCustomDisplayUnit(VUnits))
                        Else
                            TempStringList(VarStart).Append(GetSpecialOutputText(GetSpecialOutputFlags(3, False)))
                        End If
                        'store the RowData
                        FORMOutput.GRD_GSCVariables.RowData(VarStart) = VarNum
                    End If
                    GSCVar = Nothing
                Next
            End If
            ' Resets the Err object so that no earlier error state is left after the fill loop.
            Err.Clear()

            'Add everything at once
            With FORMOutput.GRD_GSCVariables
                ' Each row is selected across all six columns, and Clip spreads its six
                ' tab-separated fields into cells 0 to 5 in order. Adding a field means raising
                ' NumCols to match.
                For trow = 1 To NumRows - 1
                    .InitCellDataStructForRow(trow)
                    .Row = trow
                    .RowSel = trow
                    .Col = 0
                    .ColSel = NumCols - 1
                    .Clip = TempStringList(trow).ToString
                Next
            End With

            R = 0
            C = 0
            ' Only the alignment of column 0 is set here. Its header text is written after
            ' autosizing, because it depends on the time step.
            SetGridColAlignment(FORMOutput.GRD_GSCVariables, TextAlignEnum.CenterBottom, C, 1, TextAlignEnum.CenterCenter)
            C = 1
            FORMOutput.GRD_GSCVariables.TextMatrix(R, C) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Object") & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Type") 'also preceeded by object and number
            SetGridColAlignment(FORMOutput.GRD_GSCVariables, TextAlignEnum.LeftBottom, C, 1, TextAlignEnum.CenterTop)
            C = 2
            FORMOutput.GRD_GSCVariables.TextMatrix(R, C) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Object") 'also preceeded by object and number
            SetGridColAlignment(FORMOutput.GRD_GSCVariables, TextAlignEnum.LeftBottom, C, 1, TextAlignEnum.CenterTop)

            C = 3
            FORMOutput.GRD_GSCVariables.TextMatrix(R, C) = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Parameter")
            SetGridColAlignment(FORMOutput.GRD_GSCVariables, TextAlignEnum.LeftBottom, C, 1, TextAlignEnum.CenterTop)

            C = 4
            FORMOutput.GRD_GSCVariables.TextMatrix(R, C) = "Value"
            SetGridColAlignment(FORMOutput.GRD_GSCVariables, TextAlignEnum.RightBottom, C, 1, TextAlignEnum.CenterTop)

            C = 5
            FORMOutput.GRD_GSCVariables.TextMatrix(R, C) = "Units"
            SetGridColAlignment(FORMOutput.GRD_GSCVariables, TextAlignEnum.LeftBottom, C, 1, TextAlignEnum.CenterTop)

            'make columns autosize
            For C = 1 To FORMOutput.GRD_GSCVariables.Cols - 1
                FORMOutput.GRD_GSCVariables.AutoSizeCols()
            Next C

            'now format columns and rows
            FORMOutput.GRD_GSCVariables.Row = 0
            FORMOutput.GRD_GSCVariables.Col = 0
            ' A step of 0 or more gives a three-line header with the time text for that step above
            ' the variable label.
            If TimeStep < 0 Then
                FORMOutput.GRD_GSCVariables.Text = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Variable")
            Else
                T1 = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Time") & ":" 'first get time
                T1 = T1 & vbCrLf & FORMOutput.CurrentTimeText(TimeStep, False)
                T1 = T1 & vbCrLf & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Variable") 'also preceeded by object and number
                FORMOutput.GRD_GSCVariables.Text = T1
            End If

            htcont = NumRows - 1
            For htcont = 1 To htcont
                FORMOutput.GRD_GSCVariables.Row = htcont
            Next htcont
            ' Column 0 is sized again here, after its possibly multi-line header has been set.
            FORMOutput.GRD_GSCVariables.AutoSizeCol(0)
            ' Row and Col set to -1 leave no current cell, and TopRow and LeftCol scroll back to
            ' the first data cell.
            FORMOutput.GRD_GSCVariables.Row = -1
            FORMOutput.GRD_GSCVariables.Col = -1
            FORMOutput.GRD_GSCVariables.TopRow = 1
            FORMOutput.GRD_GSCVariables.LeftCol = 1
            ' Restores the redraw that was turned off at the start of a refresh, so the finished
            ' grid is painted once.
            If SetupOutput = False Then FORMOutput.GRD_GSCVariables.Redraw = RedrawSettings.flexRDDirect  ' = True
        End If
    End Sub


#End Region

End Module
