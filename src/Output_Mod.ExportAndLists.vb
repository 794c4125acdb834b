' Exports the tables shown on the input and output windows to a delimited text file, and holds
' small helpers for output setup: a database default lookup, delta symbol text, parameter-use
' tests, visual report check states, a numeric-text test and unit combo and dictionary loaders.
' ExportOutput picks a print format from the active window and walks its General, Pipe, Junction
' and Special groups. It hands each selected tab's first control to ExportList, ExportGrid or
' ExportTree. When model data is wanted along with output, it writes the input sections first,
' switches to the output window and jumps back to write the output sections. The check-state
' functions read the VisualOutput group arrays, and the combo loaders wrap their filling in
' BindStart and BindEnd.
Option Compare Text
Option Strict Off
Option Explicit On

Imports GraphicUnits
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Data.OleDb
Imports EGIS.ShapeFileLib
Imports TN_Diagram
Imports System.Collections.Generic
Imports System.Linq
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraTreeList.Nodes
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraGrid.Columns
Imports System.Web.HttpUtility
Imports DevExpress.XlReport.Model
Imports DevExpress.Office.Model

Partial Module Output_Mod
    ''' <summary>
    ''' Writes each selected and shown section of the chosen print format to FileName, with
    ''' Separator and Quote passed on to the list and grid exporters. BatchFlagExportOutput only
    ''' skips the "Multiple Losses" junction tab.
    ''' </summary>
    Public Sub ExportOutput(ByVal FileName As String, ByVal Separator As String, ByVal Quote As String, Optional BatchFlagExportOutput As Boolean = False)
        Dim FileHandle As Integer
        Dim JProperties As PrintFormatProps
        ' The output window's format is the default, and the Select below replaces it according to
        ' which window is active.
        JProperties = FORMOutput.PrintFormat

        ' In error-trapped EXE mode a failing statement is skipped and the export carries on with
        ' the next one.
        If EXE_Mode And ErrorTrap Then On Error Resume Next

        ' FormerActiveForm later picks the pipe heading wording and decides whether a second pass
        ' over the output sections runs.
        Dim FormerActiveForm = FORMMDI.PrimaryWindowActive

        Dim HeadPre As String = ""
        Dim HeadPost As String = ""
        FileHandle = FreeFile()

        ' OpenMode.Output creates the file or overwrites it, and the handle stays open until
        ' FileClose at the end.
        FileOpen(FileHandle, FileName, OpenMode.Output)

        Dim FormerActiveFormNeedsReset As Boolean
        Dim ModelDataPrintingNeedsConitnue As Boolean
        Dim PipeDataPrinted As Boolean = False
        Dim ModelReferenceInfoPrinted As Boolean = False
        FormerActiveFormNeedsReset = False
        ModelDataPrintingNeedsConitnue = False


        ' Input active means the input format is used. Output active with PrintModelDataExtra set
        ' switches to the input window first and flags a later output pass. Any other value keeps
        ' the output format read above.
        Select Case FormerActiveForm
            Case ActiveFormIsAInput
                Dim ActiveForm = FORMInput
                FORMMDI.SetActiveForm(FORMInput)
                JProperties = ActiveForm.PrintFormat
                ActiveForm = Nothing

            Case ActiveFormIsAOutput

                If FORMOutput.PrintFormat.PrintModelDataExtra Then
                    FormerActiveForm = ActiveFormIsAInput
                    Dim ActiveForm = FORMInput
                    FORMMDI.SetActiveForm(FORMInput)
                    JProperties = ActiveForm.PrintFormat
                    ActiveForm = Nothing

                    ModelDataPrintingNeedsConitnue = True
                Else
                    ' SetupPrintFormatting runs before PrintFormat is read, so the export uses the
                    ' format it leaves behind.
                    FORMOutput.SetupPrintFormatting()
                    JProperties = FORMOutput.PrintFormat
                End If

        End Select

        Dim Message As String
        Dim AsteriskCount As Integer
        Dim Asterisk As String

        If ModelDataPrintingNeedsConitnue Then
            Asterisk = "="
            Message = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "BEGINNING OF INPUT DATA")
            ' Banner width follows the message: a 23-character message framed as "== message =="
            ' is 29 characters long, so the rule lines above and below are 29 "=" characters.
            Message = New String(CChar(Asterisk), 2) & " " & Message & " " & New String(CChar(Asterisk), 2)
            AsteriskCount = Message.Length
            Asterisk = New String(CChar(Asterisk), AsteriskCount)

            PrintLine(FileHandle, Asterisk)
            PrintLine(FileHandle, Message)
            PrintLine(FileHandle, Asterisk)
            PrintLine(FileHandle)
            PrintLine(FileHandle)
        End If

' Jump target for the second pass, which repeats every group loop with the output window's format.
Start:
        For Each PropInfo In JProperties.General.Values
            If PropInfo.Selected And PropInfo.Show Then
                ' A Warnings section whose list item or top-level tree row reads "No Warnings" is
                ' skipped whole, heading included. For a tree only the first column of top-level
                ' nodes is checked.
                If PropInfo.Text = "Warnings" Then
                    If TypeOf PropInfo.TabPage.Controls(0) Is ListBox Then
                        Dim Box As ListBox = CType(PropInfo.TabPage.Controls(0), ListBox)
                        For Each Entry As String In Box.Items
                            If Entry = "No Warnings" Then GoTo NextGeneral 'No warnings do exist.. can go for this
                        Next Entry
                    ElseIf TypeOf PropInfo.TabPage.Controls(0) Is TreeList Then
                        Dim treeList As TreeList = CType(PropInfo.TabPage.Controls(0), TreeList)
                        For Each node As TreeListNode In treeList.Nodes
                            Dim nodeValue As String = node.GetDisplayText(0)
                            If nodeValue = "No Warnings" Then GoTo NextGeneral 'No warnings do exist.. can go for this
                        Next
                    End If
                End If

                ' Model reference information is printed as its heading plus the
                ' OutputData.OutputReference text, not as a control export.
                If PropInfo.Text <> "Model Reference Information" Then
                    PrintLine(FileHandle)
                    PrintLine(FileHandle, PropInfo.Text)
                    PrintLine(FileHandle)

                    ' A section whose tab has no controls gets its heading and nothing else.
                    If PropInfo.TabPage.Controls.Count > 0 Then
                        If TypeOf PropInfo.TabPage.Controls(0) Is ListBox Then
                            Dim ListControl As ListBox
                            ListControl = CType(PropInfo.TabPage.Controls(0), ListBox)
                            ExportList(FileHandle, ListControl, Separator, Quote)
                            PrintLine(FileHandle)
                        ElseIf TypeOf PropInfo.TabPage.Controls(0) Is C1.Win.C1FlexGrid.Classic.C1FlexGridClassic Then
                            Dim GridControl As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
                            GridControl = CType(PropInfo.TabPage.Controls(0), C1.Win.C1FlexGrid.Classic.C1FlexGridClassic)
                            ExportGrid(FileHandle, GridControl, Separator, Quote)
                            PrintLine(FileHandle)
                        ElseIf TypeOf PropInfo.TabPage.Controls(0) Is TreeList Then
                            Dim treeControl As TreeList
                            treeControl = CType(PropInfo.TabPage.Controls(0), TreeList)
                            ExportTree(FileHandle, treeControl, Quote)
                            PrintLine(FileHandle)
                        Else
                            ' A control of any other type is written as its quoted type name, so
                            ' the section still shows up in the file.
                            PrintLine(FileHandle, Quote & TypeName(PropInfo.TabPage.Controls(0)) & Quote)
                            PrintLine(FileHandle)
                        End If
                    End If
                Else
                    If PropInfo.Selected Then
                        PrintLine(FileHandle, HeadPre & PropInfo.Text & HeadPost)
                        PrintLine(FileHandle)
                        PrintLine(FileHandle, OutputData.OutputReference)
                        PrintLine(FileHandle)
                        ModelReferenceInfoPrinted = True
                    End If
                End If
            End If
NextGeneral:
        Next

        ' Pipe headings are printed only outside BatchMode. The "Pipes" tab reads "Pipe Input
        ' Table" on the input pass and "Pipe Output Table" once FormerActiveForm has switched for
        ' the output pass.
        For Each PropInfo In JProperties.Pipe.Values
            If PropInfo.Selected And PropInfo.Show Then
                If PropInfo.TabPage.Controls.Count > 0 Then
                    PrintLine(FileHandle)
                    If BatchMode = False Then
                        If PropInfo.TabPage.Text = "Pipes" Then
                            If FormerActiveForm = ActiveFormIsAInput Then
                                PrintLine(FileHandle, HeadPre & "Pipe Input Table" & HeadPost)
                            Else
                                PrintLine(FileHandle, HeadPre & "Pipe Output Table" & HeadPost)
                            End If
                        Else
                            PrintLine(FileHandle, HeadPre & PropInfo.TabPage.Text & HeadPost)
                        End If
                        PrintLine(FileHandle)
                    End If
                    ' A list section is followed by three blank lines and a grid by one blank line
                    ' outside batch mode. Other control types get nothing beyond the heading.
                    If TypeOf PropInfo.TabPage.Controls(0) Is ListBox Then
                        Dim ListControl As ListBox
                        ListControl = CType(PropInfo.TabPage.Controls(0), ListBox)
                        ExportList(FileHandle, ListControl, Separator, Quote)
                        PrintLine(FileHandle)
                        PrintLine(FileHandle)
                        PrintLine(FileHandle)
                    ElseIf TypeOf PropInfo.TabPage.Controls(0) Is C1.Win.C1FlexGrid.Classic.C1FlexGridClassic Then
                        Dim GridControl As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
                        GridControl = CType(PropInfo.TabPage.Controls(0), C1.Win.C1FlexGrid.Classic.C1FlexGridClassic)
                        ExportGrid(FileHandle, GridControl, Separator, Quote)
                        If BatchMode = False Then
                            PrintLine(FileHandle)
                        End If
                    End If
                End If
            End If
        Next

        ' Junction headings: "All Junctions" and "Transient" have fixed titles, and any other tab
        ' named X is titled "X Table".
        For Each PropInfo In JProperties.Junction.Values
            If PropInfo.Selected And PropInfo.Show Then
                If BatchFlagExportOutput And PropInfo.TabPage.Text = "Multiple Losses" Then Continue For
                If PropInfo.TabPage.Controls.Count > 0 Then
                    If BatchMode = False Then
                        PrintLine(FileHandle)
                        If PropInfo.TabPage.Text = "All Junctions" Then
                            PrintLine(FileHandle, HeadPre & "All Junction Table" & HeadPost)
                        ElseIf PropInfo.TabPage.Text = "Transient" Then
                            PrintLine(FileHandle, HeadPre & "Junction Transient Data" & HeadPost)
                        Else
                            PrintLine(FileHandle, HeadPre & PropInfo.TabPage.Text & " Table" & HeadPost)
                        End If
                        PrintLine(FileHandle)
                    End If
                    If TypeOf PropInfo.TabPage.Controls(0) Is ListBox Then
                        Dim ListControl As ListBox
                        ListControl = CType(PropInfo.TabPage.Controls(0), ListBox)
                        ExportList(FileHandle, ListControl, Separator, Quote)
                        PrintLine(FileHandle)
                    ElseIf TypeOf PropInfo.TabPage.Controls(0) Is C1.Win.C1FlexGrid.Classic.C1FlexGridClassic Then
                        Dim GridControl As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
                        GridControl = CType(PropInfo.TabPage.Controls(0), C1.Win.C1FlexGrid.Classic.C1FlexGridClassic)
                        ExportGrid(FileHandle, GridControl, Separator, Quote)
                        If BatchMode = False Then PrintLine(FileHandle)
                    End If
                    ' Outside batch mode each junction section ends with two more blank lines,
                    ' after any the control branch wrote.
                    If BatchMode = False Then
                        PrintLine(FileHandle)
                        PrintLine(FileHandle)

                    End If
                End If
            End If
        Next

        ' The sizing summary is written only when automated sizing is used and the summary form
        ' exists.
        If IsAutomatedSizingUsedAny() And FormSizingSummary IsNot Nothing Then
            For Each PropInfo In JProperties.Special.Values
                If PropInfo.Selected And PropInfo.Show Then
                    If PropInfo.Text = "Sizing Summary" Then
                        PrintLine(FileHandle)
                        PrintLine(FileHandle, HeadPre & "Sizing Summary" & HeadPost)
                        PrintLine(FileHandle)

                        Dim treeData As String = FormSizingSummary.BuildTreeData()

                        ' BuildTreeData text is split on CR and each piece has its LF removed, so
                        ' CRLF line endings give clean rows. Tabs become closing quote, separator
                        ' and opening quote: with a quote of " and a separator of ",", A<tab>B is
                        ' written as "A","B".
                        For Each value As String In treeData.Split(vbCr)
                            PrintLine(FileHandle, Quote & value.Replace(Convert.ToChar(10), "").Replace(vbTab, Quote & Separator & Quote) & Quote)
                        Next
                        PrintLine(FileHandle)
                    End If

                End If
            Next
        End If

        ' After the input pass, when extra model data was asked for, this prints the output
        ' banner, loads the output format and jumps back to Start. Setting PipeDataPrinted and
        ' changing FormerActiveForm each keep a third pass from running.
        If FormerActiveForm = ActiveFormIsAInput Then
            If ModelDataPrintingNeedsConitnue Then
                If FORMOutput.PrintFormat.PrintModelDataExtra And Not PipeDataPrinted Then
                    PrintLine(FileHandle)
                    PrintLine(FileHandle)
                    Asterisk = "="
                    Message = LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "BEGINNING OF OUTPUT DATA")
                    Message = New String(CChar(Asterisk), 2) & " " & Message & " " & New String(CChar(Asterisk), 2)
                    AsteriskCount = Message.Length
                    Asterisk = New String(CChar(Asterisk), AsteriskCount)

                    PrintLine(FileHandle, Asterisk)
                    PrintLine(FileHandle, Message)
                    PrintLine(FileHandle, Asterisk)
                    PrintLine(FileHandle)
                    PrintLine(FileHandle)
                    PrintLine(FileHandle)
                    PipeDataPrinted = True


                    ' The output window becomes active again, matching the window that was active
                    ' when the export began.
                    FORMMDI.SetActiveForm(FORMOutput)
                    FormerActiveForm = ActiveFormIsAOutput
                    JProperties = FORMOutput.PrintFormat
                    GoTo Start
                End If
            End If

        End If

        FileClose(FileHandle)

    End Sub

    ''' <summary>
    ''' Scans databases 1 to NumDatabases in order, and the first whose entry at Index is positive
    ''' supplies DBDefault and DBIndex. For example, if database 1 holds 0 and database 2 holds 5,
    ''' the result is DBDefault 5 and DBIndex 2. When none is positive, DBDefault is 0 and DBIndex
    ''' keeps the caller's value.
    ''' </summary>
    Public Sub GetDBDefault(ByVal Index As Integer, ByRef DBDefault As Integer, ByRef DBIndex As Integer)
        Dim CurDatabase As Integer

        DBDefault = 0

        For CurDatabase = 1 To NumDatabases
            If DatabaseObj(CurDatabase)(Index) > 0 Then
                DBDefault = DatabaseObj(CurDatabase)(Index)
                DBIndex = CurDatabase
                Exit For
            End If
        Next

    End Sub
    ''' <summary>
    ''' Maps six fixed type codes to short difference labels, and any other code gives an empty
    ''' string. DeltaType is read only.
    ''' </summary>
    Public Function GetDeltaSymbol(ByRef DeltaType As Integer) As String

        Select Case DeltaType
            Case 1
                GetDeltaSymbol = "dP"
            Case 3
                GetDeltaSymbol = "dPo"
            Case 7
                GetDeltaSymbol = "dHGL"
            Case 9
                GetDeltaSymbol = "dEGL"
            Case 14
                GetDeltaSymbol = "dT"
            Case 36
                GetDeltaSymbol = "dEl"
            Case Else
                GetDeltaSymbol = ""
        End Select
    End Function
    ''' <summary>
    ''' The Integer result gets the True or False conversion, so a positive DisplayStatus yields -1
    ''' and anything else yields 0.
    ''' </summary>
    Public Function IsJctOutputParameterUsed(ByVal Index As Integer) As Integer
        If EXE_Mode Then On Error Resume Next

        If JctOutputParams(Index).DisplayStatus > 0 Then
            IsJctOutputParameterUsed = True
        Else
            IsJctOutputParameterUsed = False
        End If

    End Function
    ''' <summary>
    ''' Pipe counterpart of the junction test above, returning -1 for a positive DisplayStatus and 0
    ''' otherwise.
    ''' </summary>
    Public Function IsPipeOutputParameterUsed(ByVal Index As Integer) As Integer
        If EXE_Mode Then On Error Resume Next

        If PipeOutputParams(Index).DisplayStatus > 0 Then
            IsPipeOutputParameterUsed = True
        Else
            IsPipeOutputParameterUsed = False
        End If

    End Function
    ''' <summary>
    ''' Returns TSChecked when ParamID is listed in the visual report group for InOutType. For
    ''' InOutType 1 or 2 with FilterType 0, a parameter that uses units must also match the display
    ''' units at DisplayOrderParamIndex, so DisplayOrderGroup has to be supplied in those cases.
    ''' </summary>
    Friend Function GetVRParameterCheckEnum(ByRef InOutType As Integer, ByRef FilterType As Integer, ByVal GroupEnum As OutputParamGroupEnum, ByVal ParamGroup() As OutputParameter, ByRef ParamID As Integer, Optional ByVal DisplayOrderParamIndex As Integer = 0, Optional ByVal DisplayOrderGroup() As OutputDisplayStruct = Nothing) As C1.Win.C1FlexGrid.CheckEnum
        If EXE_Mode Then On Error Resume Next

        With VisualOutput
            Dim NumPar = .GetVRNumGroupArray(GroupEnum)
            Dim ParID = .GetVRParamIDGroupArray(GroupEnum)
            Dim Unts = .GetVRUnitsGroupArray(GroupEnum)

            ' The group list is 1-based, and a count of zero skips the loop and returns
            ' TSUnchecked.
            Dim j = NumPar(InOutType)
            For i = 1 To j

                If InOutType = 1 And FilterType = 0 Then

                    If ParID(InOutType, i) = ParamID Then
                        If ParamGroup(ParamID).UsesUnits Then
                            If Unts(InOutType, i) = DisplayOrderGroup(DisplayOrderParamIndex).OutputDisplayUnits Then
                                Return C1.Win.C1FlexGrid.CheckEnum.TSChecked
                            End If
                        Else
                            Return C1.Win.C1FlexGrid.CheckEnum.TSChecked
                        End If
                    End If
                ElseIf InOutType = 2 And FilterType = 0 Then ' i.e. Output Type of Limits

                    ' LowerLoc is reset on every pass, so it only records whether this entry's ID
                    ' matched ParamID.
                    Dim LowerLoc As Integer = 0
                    If ParID(InOutType, i) = ParamID Then
                        LowerLoc = i
                    End If
                    If LowerLoc > 0 Then
                        ' Absolute values index the parameter and display-order arrays here, so a
                        ' negative ParamID or index still finds its row.
                        If ParamGroup(System.Math.Abs(ParamID)).UsesUnits Then
                            If Unts(InOutType, i) = DisplayOrderGroup(System.Math.Abs(DisplayOrderParamIndex)).OutputDisplayUnits Then
                                Return C1.Win.C1FlexGrid.CheckEnum.TSChecked
                            End If
                        Else
                            Return C1.Win.C1FlexGrid.CheckEnum.TSChecked
                        End If
                    End If
                Else

                    ' Other type and filter combinations need only an ID match, with no unit
                    ' check.
                    If ParID(InOutType, i) = ParamID Then

                        Return C1.Win.C1FlexGrid.CheckEnum.TSChecked
                    End If

                End If
            Next i
        End With
        ' Reached when no entry matched.
        Return C1.Win.C1FlexGrid.CheckEnum.TSUnchecked
    End Function
    ''' <summary>
    ''' For the design requirement kind in DRType, scans constraint sets 1 to NumConstraintSets of
    ''' that kind and returns TSChecked if any slot for InOutType holds DRIndex. An unmatched DRType
    ''' or no hit gives TSUnchecked.
    ''' </summary>
    Friend Function GetVRParameterDesignRequirementCheckEnum(ByRef InOutType As Integer, ByVal DRType As DesignRequirementTypeEnum, ByVal DRIndex As Integer) As C1.Win.C1FlexGrid.CheckEnum
        With VisualOutput
            Select Case DRType
                Case Is = DesignRequirementTypeEnum.DesReqsPipes
                    For i = 1 To PipeConstraints.NumConstraintSets
                        If .PipeDesignRequirements(InOutType, i) = DRIndex Then
                            Return C1.Win.C1FlexGrid.CheckEnum.TSChecked
                        End If
                    Next i

                Case Is = DesignRequirementTypeEnum.DesReqsJcts
                    For i = 1 To JctConstraints.NumConstraintSets
                        If .JctDesignRequirements(InOutType, i) = DRIndex Then
                            Return C1.Win.C1FlexGrid.CheckEnum.TSChecked
                        End If
                    Next i

                Case Is = DesignRequirementTypeEnum.DesReqsPmps
                    For i = 1 To PumpConstraints.NumConstraintSets
                        If .PumpDesignRequirements(InOutType, i) = DRIndex Then
                            Return C1.Win.C1FlexGrid.CheckEnum.TSChecked
                        End If
                    Next i

                Case Is = DesignRequirementTypeEnum.DesReqsValves
                    For i = 1 To CVConstraints.NumConstraintSets
                        If .ValveDesignRequirements(InOutType, i) = DRIndex Then
                            Return C1.Win.C1FlexGrid.CheckEnum.TSChecked
                        End If
                    Next i
            End Select
        End With

        Return C1.Win.C1FlexGrid.CheckEnum.TSUnchecked
    End Function
    ''' <summary>
    ''' Counts the report entries whose parameter uses units. The absolute value of each stored ID
    ''' is used, so entries with IDs 3, -5 and 7, where only 3 and 5 use units, count as 2.
    ''' </summary>
    Friend Function NumUnitsInVR(ByVal GroupEnum As OutputParamGroupEnum, ByRef InOutType As Integer) As Integer

        If EXE_Mode Then On Error Resume Next

        Dim i, j As Integer
        Dim FullArray() As OutputParameter

        With VisualOutput
            Dim NumPar = .GetVRNumGroupArray(GroupEnum)
            Dim ParID = .GetVRParamIDGroupArray(GroupEnum)
            Dim Unts = .GetVRUnitsGroupArray(GroupEnum)
            FullArray = GetOutputParamGroupFromGroupNumber(GroupEnum)

            NumUnitsInVR = 0
            j = NumPar(InOutType)
            For i = 1 To j
                If FullArray(System.Math.Abs(ParID(InOutType, i))).UsesUnits Then
                    NumUnitsInVR = NumUnitsInVR + 1
                End If
            Next i

        End With

    End Function

    ''' <summary>
    ''' Returns -1 when any character's code from AFTtoAsc lies outside the digits and . - + e E,
    ''' and 0 otherwise. Null or empty input gives 0, "1.5e-3" gives 0 and "12a" gives -1. Only the
    ''' characters are checked, not their order, so "+-e" also gives 0.
    ''' </summary>
    Public Function IsText(ByVal CheckString As String) As Integer
        Dim i As Integer
        IsText = False

        If String.IsNullOrEmpty(CheckString) Then
            IsText = False
            Exit Function
        End If

        For i = 0 To CheckString.Length - 1
            If AFTtoAsc(CheckString.Substring(i, 1)) < AFTtoAsc("0") Or AFTtoAsc(CheckString.Substring(i, 1)) > AFTtoAsc("9") Then
                If (AFTtoAsc(CheckString.Substring(i, 1)) <> AFTtoAsc(".") And AFTtoAsc(CheckString.Substring(i, 1)) <> AFTtoAsc("-") And AFTtoAsc(CheckString.Substring(i, 1)) <> AFTtoAsc("+") And AFTtoAsc(CheckString.Substring(i, 1)) <> AFTtoAsc("e") And AFTtoAsc(CheckString.Substring(i, 1)) <> AFTtoAsc("E")) Then
                    IsText = True
                    Exit Function
                End If
            End If
        Next i

    End Function
    ''' <summary>
    ''' Returns the OutputCtrlName of the junction output parameter at Index.
    ''' </summary>
    Public Function JctParameterText(ByVal Index As Integer) As String
        JctParameterText = JctOutputParams(Index).OutputCtrlName
    End Function
    ''' <summary>
    ''' A UnitType of -1 means the parameter has no units. The combo is then left unfilled, and
    ''' only BindEnd runs.
    ''' </summary>
    Public Sub LoadPipeComboBox(ByRef Combo As AFTUnitComboBox, ByVal Index As Integer, ByVal Units As String)

        Dim UnitType As Integer
        Dim OutputParamData As OutputParameter


        If EXE_Mode Then On Error Resume Next


        ' BindStart is paired with BindEnd on both paths. Here the unit selection happens after
        ' binding ends, and only when UnitsExist(Units) holds, otherwise the combo keeps whatever
        ' loading left selected.
        Combo.BindStart()
        OutputParamData = PipeOutputParams(Index)
        UnitType = OutputParamData.UnitType
        If UnitType = -1 Then Combo.BindEnd() : GoTo ExitProc


        Call LoadUnitsInCombo(Combo, UnitType)

        Combo.BindEnd()

        If UnitsExist(Units) Then
            Call Change_ComboBox_ListIndex(Combo, Units)
        End If
ExitProc:
        OutputParamData = Nothing

    End Sub
    ''' <summary>
    ''' Returns the unit dictionary for the pipe parameter's unit type. For UnitType -1 the function
    ''' value is never assigned, so the caller gets Nothing.
    ''' </summary>
    Public Function LoadPipeList(ByVal Index As Integer, ByVal Units As String) As Dictionary(Of Integer, String)

        Dim UnitType As Integer
        Dim OutputParamData As OutputParameter


        If EXE_Mode Then On Error Resume Next

        OutputParamData = PipeOutputParams(Index)
        UnitType = OutputParamData.UnitType

        If UnitType = -1 Then GoTo ExitProc


        LoadPipeList = LoadUnitsInDictionary(UnitType)

ExitProc:
        OutputParamData = Nothing

    End Function
    ''' <summary>
    ''' Same flow as LoadPipeComboBox, but the unit type comes from the pipe transient output
    ''' parameter table.
    ''' </summary>
    Public Sub LoadPipeTransientOutputComboBox(ByRef Combo As AFTUnitComboBox, ByVal Index As Integer, ByVal Units As String)

        Dim UnitType As Integer
        Dim TransientOutputParamData As OutputParameter

        If EXE_Mode Then On Error Resume Next

        Combo.BindStart()

        TransientOutputParamData = PipeTransOutputParams(Index)
        UnitType = TransientOutputParamData.UnitType
        If UnitType = -1 Then Combo.BindEnd() : GoTo ExitProc

        Call LoadUnitsInCombo(Combo, UnitType)


        Combo.BindEnd()

        If UnitsExist(Units) Then
            Call Change_ComboBox_ListIndex(Combo, Units)
        End If
ExitProc:
        TransientOutputParamData = Nothing
    End Sub
    ''' <summary>
    ''' BindEnd sits after ExitProc, so it runs on every path, including UnitType -1. Units are
    ''' selected before binding ends.
    ''' </summary>
    Public Sub LoadJctComboBox(ByRef Combo As AFTUnitComboBox, ByVal Index As Integer, ByVal Units As String)
        Dim UnitType As Integer
        Dim OutputParamData As OutputParameter


        If EXE_Mode Then On Error Resume Next

        Combo.BindStart()

        ' The unit type is read from the junction output parameter table, and -1 skips straight to
        ' the shared exit.
        OutputParamData = JctOutputParams(Index)
        UnitType = OutputParamData.UnitType
        If UnitType = -1 Then GoTo ExitProc


        Call LoadUnitsInCombo(Combo, UnitType)

        If UnitsExist(Units) Then
            Call Change_ComboBox_ListIndex(Combo, Units)
        End If
ExitProc:
        OutputParamData = Nothing
        Combo.BindEnd()
    End Sub

End Module
