' Fills and arranges the output window: it writes system-property lines into a list box, finds tab
' pages, checks which junction types and output groups are shown, copies the selection to the
' clipboard, and sets which general, pipe and junction output controls are visible. It also keeps
' the junction delta records (JctDeltas with NumJctDeltas) by formatting them, retagging them and
' purging ones whose junctions are gone. The routines share module-level state: FORMOutput,
' JctObj, PipeOutputParams, JctOutputParams and JctDeltas. ArrangeFormOutput calls
' SizeOutputGrids, which then calls SetGeneralToTab, SetPipeGridToTab and SetJctGridToTab. Option
' Compare Text makes every string "=" here case-insensitive, including the tab caption and name
' matches.
Option Compare Text

Imports C1.Win.C1FlexGrid
Imports DevExpress.Utils.VisualEffects
Imports C1.Win.C1FlexGrid.Classic
Imports System.Text.RegularExpressions
Imports DevExpress.Utils.Controls
Imports System.ServiceModel

Partial Module Output_Mod

    ''' <summary>
    ''' Appends lines describing the system-wide properties to List1: ambient pressure according to
    ''' its variation mode, gravity, and the laminar and turbulent Reynolds thresholds. Existing
    ''' items are kept and new lines go after them.
    ''' </summary>
    Friend Sub GeneralSystemInfo(ByRef List1 As ListBox)

        Dim Index As Integer
        Dim RowText As String
        Dim Tabs(0) As Integer
        ' When EXE_Mode is set, a runtime error skips to the next statement and does not throw.
        ' The same guard is used throughout this module.
        If EXE_Mode Then On Error Resume Next
        ' A single tab stop makes the tab-separated elevation and pressure table below line up in
        ' two columns. Index holds the return value briefly and is then reused as the loop
        ' counter.
        Tabs(0) = 50
        Index = SetTabStopsInListBox(List1, Tabs)
        List1.Items.Add(" ")
        With SystemData
            ' Any variation mode not listed here adds no pressure lines.
            Select Case .AmbientPressureVariation
                Case AmbientPressureVariationEnum.ConstantPressure
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Ambient Pressure (constant)") & "= " & .AmbientPressure.ToString & " " & GetCustomDisplayUnit(UnitsTypeEnum.unitstypePressure, .AmbientPressureUnits))
                Case AmbientPressureVariationEnum.SubZeroDensity
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Ambient Pressure (above zero elevation)") & "= " & .AmbientPressure.ToString & " " & GetCustomDisplayUnit(UnitsTypeEnum.unitstypePressure, .AmbientPressureUnits))
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Sub-zero Elevation Density") & "= " & .AmbientPressSubZeroDensity.ToString & " " & GetCustomDisplayUnit(UnitsTypeEnum.unitstypeDensity, .AmbientPressSubZeroDensityUnits))
                ' Table mode writes a title, a header row, a units row and then one tab-separated
                ' elevation/pressure row per data point. A table with zero points shows only the
                ' three heading lines.
                Case AmbientPressureVariationEnum.UseTable
                    List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Ambient Pressure Varies By Elevation"))
                    RowText = LanguageObj.GetLangString(LangGroupEnum.langgroupGRAPH_INFO, "Elevation") & vbTab & LanguageObj.GetLangString(LangGroupEnum.langgroupGENERAL, "Pressure")
                    List1.Items.Add(RowText)
                    ' Only Y column 1 of the table is used, for both the unit and the values.
                    RowText = GetCustomDisplayUnit(UnitsTypeEnum.unitsElevation, .AmbientPressureTable.XUnits) & vbTab & GetCustomDisplayUnit(UnitsTypeEnum.unitstypePressure, .AmbientPressureTable.YUnits(1))
                    List1.Items.Add(RowText)
                    For Index = 1 To .AmbientPressureTable.NumDataPoints
                        RowText = CommonStrings.ToSTR(.AmbientPressureTable.XValue(Index)) & vbTab & CommonStrings.ToSTR(.AmbientPressureTable.YValue(Index, 1))
                        List1.Items.Add(RowText)
                    Next Index
            End Select
            ' Exact equality picks the singular unit only for exactly 1.0. For example 1.0 gives
            ' "1 g", while 0.5 or 2 gives "g's".
            If .Gravity = 1.0# Then
                List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Gravitational Acceleration") & "= " & CStr(.Gravity) & " g")
            Else
                List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Gravitational Acceleration") & "= " & CStr(.Gravity) & " g's")
            End If

            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Turbulent Flow Above Reynolds Number") & "= " & CStr(.ReTransTurb))
            List1.Items.Add(LanguageObj.GetLangString(LangGroupEnum.langgroupSYSTEM_PROPERTIES, "Laminar Flow Below Reynolds Number") & "= " & CStr(.ReTransLam))
        End With

    End Sub

    Friend Sub GeneralPFAInfo(ByRef List1 As ListBox, ByVal AddBlankLine As Boolean)

    End Sub

    ''' <summary>
    ''' Returns the one-based position of the first page whose caption equals TabKey, or whose Tag
    ''' equals TabTag when no key is given. It returns 0 when nothing matches.
    ''' </summary>
    Friend Function GetTabIndex(ByRef LocalTab As TabControl, Optional ByRef TabTag As Integer = -9999, Optional ByRef TabKey As String = "") As Integer

        Dim Index As Integer

        If EXE_Mode Then On Error Resume Next

        GetTabIndex = 0

        With LocalTab
            For Index = 1 To .TabPages.Count
                ' A non-empty TabKey takes precedence, and TabTag is then ignored even if it was
                ' supplied.
                If Not String.IsNullOrEmpty(TabKey) Then
                    ' The loop is one-based, so page Index-1 is tested. A match on the third page
                    ' returns 3.
                    If .TabPages(Index - 1).Text = TabKey Then
                        GetTabIndex = Index
                        Exit For
                    End If
                Else
                    ' -9999 is the "no tag given" default. With neither argument supplied the loop
                    ' matches nothing and the result stays 0.
                    If TabTag > -9999 Then
                        If .TabPages(Index - 1).Tag = TabTag Then
                            GetTabIndex = Index
                            Exit For
                        End If
                    End If
                End If
            Next Index

        End With

    End Function
    ''' <summary>
    ''' Same search on an AFTTab, but it matches the page Name rather than its caption and returns
    ''' the zero-based page index. A match on the first page and no match both return 0.
    ''' </summary>
    Friend Function GetTabIndex(ByRef LocalTab As AFTTab, Optional ByRef TabTag As Integer = -9999, Optional ByRef TabName As String = "") As Integer

        Dim Index As Integer

        If EXE_Mode Then On Error Resume Next

        GetTabIndex = 0

        With LocalTab
            For Index = 0 To LocalTab.TabPages.Count - 1
                If Not String.IsNullOrEmpty(TabName) Then
                    If .TabPages(Index).Name = TabName Then
                        GetTabIndex = Index
                        Exit For
                    End If
                Else
                    If TabTag > -9999 Then
                        If .TabPages(Index).Tag = TabTag Then
                            GetTabIndex = Index
                            Exit For
                        End If
                    End If
                End If
            Next Index

        End With

    End Function

    ''' <summary>
    ''' True only when some junction in JctObj has type JctType and is flagged as shown in the
    ''' requested window, Output or Model Data. Any other WindowType always yields False.
    ''' </summary>
    Friend Function IsAtleastOneShown(ByRef JctType As Integer, ByRef WindowType As Integer) As Boolean

        Dim Index As Integer

        If EXE_Mode Then On Error Resume Next

        'purpose is to determine if a sub-type of this jct type is selected

        If NumberOfComponentTypes(JctType) = 0 Then
            ' When no component of this type exists, the result is False and JctObj is not
            ' scanned.
            IsAtleastOneShown = False
        Else
            IsAtleastOneShown = False
            ' Scans slots 1 through MaxJctIndex and stops at the first junction of the type that
            ' is flagged visible.
            For Index = 1 To MaxJctIndex
                With JctObj(Index)
                    If .JctType = JctType Then
                        'one of this jct type
                        Select Case WindowType
                            Case GlobalDeclarations.WindowTypeEnum.windowOutput
                                If .ShowInOutput Then IsAtleastOneShown = True
                            Case GlobalDeclarations.WindowTypeEnum.windowModelData
                                If .ShowInModelData Then IsAtleastOneShown = True
                        End Select
                        If IsAtleastOneShown Then Exit For
                    End If
                End With
            Next Index
        End If

    End Function

    ''' <summary>
    ''' Reports whether any pipe or junction output parameter belongs to Group and is displayable.
    ''' Any PipeOrJct value other than the pipe type searches the junction parameters.
    ''' </summary>
    Friend Function IsOutputGroupUsed(ByRef Group As Integer, ByRef PipeOrJct As objtypesEnum) As Boolean

        Dim Index As Integer

        If EXE_Mode Then On Error Resume Next

        IsOutputGroupUsed = False
        If PipeOrJct = objtypesEnum.objtypePipe Then
            For Index = 1 To MaxPipeOutputParam
                With PipeOutputParams(Index)
                    ' A negative DisplayStatus excludes a parameter, so a group whose members are
                    ' all negative counts as unused.
                    If (.OutputGroup = Group) And (.DisplayStatus >= 0) Then
                        IsOutputGroupUsed = True
                        Exit For
                    End If
                End With
            Next Index
        Else
            For Index = 1 To MaxJctOutputParam
                With JctOutputParams(Index)
                    If (.OutputGroup = Group) And (.DisplayStatus >= 0) Then
                        IsOutputGroupUsed = True
                        Exit For
                    End If
                End With
            Next Index
        End If


    End Function

    ''' <summary>
    ''' Maps an output group to a fixed English label; the labels are not passed through
    ''' LanguageObj. A group value not listed leaves the result as Nothing.
    ''' </summary>
    Friend Function GetOutputGroupName(ByRef Group As Integer) As String

        Select Case Group
            Case OutputParameter.OutputGroupEnum.outputGroupPressure : GetOutputGroupName = "Pressure"
            Case OutputParameter.OutputGroupEnum.outputGroupFlow : GetOutputGroupName = "Flow"
            Case OutputParameter.OutputGroupEnum.outputGroupTemperature : GetOutputGroupName = "Temperature"
            Case OutputParameter.OutputGroupEnum.outputGroupEnthalpy : GetOutputGroupName = "Enthalpy"
            Case OutputParameter.OutputGroupEnum.outputGroupDensity : GetOutputGroupName = "Density"
            Case OutputParameter.OutputGroupEnum.outputGroupEntropy : GetOutputGroupName = "Entropy"
            Case OutputParameter.OutputGroupEnum.outputGroupTransport : GetOutputGroupName = "Transport"
            Case OutputParameter.OutputGroupEnum.outputGroupFluid : GetOutputGroupName = "Fluid"
            Case OutputParameter.OutputGroupEnum.outputGroupGeometry : GetOutputGroupName = "Geometry"
            Case OutputParameter.OutputGroupEnum.outputGroupThermal : GetOutputGroupName = "Thermal"
            Case OutputParameter.OutputGroupEnum.outputGroupSizing : GetOutputGroupName = "Sizing"
            Case OutputParameter.OutputGroupEnum.outputGroupOther : GetOutputGroupName = "Other"
        End Select

    End Function

    ''' <summary>
    ''' Copies the current selection of FORMOutput's active control to the clipboard as text. For a
    ''' list box that is the selected rows, one per line. For a classic FlexGrid it is the selected
    ''' block, with cells separated by tabs and rows ended by newlines.
    ''' </summary>
    Friend Sub OutputEditCopy()

        Dim Text As String
        Dim RowIndex As Integer
        Dim ColIndex As Integer
        Dim sStart As Integer
        Dim eStart As Integer
        Dim sCol As Integer
        Dim eCol As Integer

        If EXE_Mode Then On Error Resume Next

        ' Demo option 1 blocks copying, and the clipboard is left untouched in that case.
        If DemoType = 1 Then
            Text = "You cannot copy output to clipboard in Demo Option 1."
            ShowMessage(Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            Dim sb As New System.Text.StringBuilder
            If TypeOf FORMOutput.ActiveControl Is ListBox Then
                With CType(FORMOutput.ActiveControl, ListBox)
                    For RowIndex = 0 To .Items.Count - 1
                        ' Items are tested in display order, so the copied lines keep list order
                        ' whatever order they were selected in.
                        If .SelectedIndices.Contains(RowIndex) Then
                            sb.Append(.Items.Item(RowIndex).ToString & vbNewLine)
                        End If
                    Next RowIndex
                End With
            ElseIf TypeOf FORMOutput.ActiveControl Is C1FlexGridClassic Then
                With CType(FORMOutput.ActiveControl, C1FlexGridClassic)
                    Cursor.Current = Cursors.WaitCursor
                    ' Row and RowSel can be in either order, depending on which way the user
                    ' dragged. For example Row=5, RowSel=2 gives rows 2 to 5.
                    sStart = .Row
                    eStart = .RowSel
                    If sStart > eStart Then sStart = .RowSel : eStart = .Row
                    ' A selection from row 1 to the last row is widened to include header row 0,
                    ' so the copied block carries its column titles.
                    If (sStart = 1) And (eStart = (.Rows - 1)) Then
                        'user selected column headers and all data, so
                        ' start at first row
                        sStart = 0
                    End If
                    sCol = .Col
                    eCol = .ColSel
                    If sCol > eCol Then sCol = .ColSel : eCol = .Col
                    ' The same widening applies to columns: a span from 1 to the last column also
                    ' takes column 0.
                    If (sCol = 1) And (eCol = (.Cols - 1)) Then
                        'user selected all columns, so start at first col
                        sCol = 0
                    End If
                    For RowIndex = sStart To eStart
                        ' Hidden rows inside the range are skipped entirely, so they produce no
                        ' blank line.
                        If Not .RowHidden(RowIndex) Then
                            For ColIndex = sCol To eCol
                                ' Header cells are passed through RemoveNotesCRLF with a space,
                                ' keeping each header on one line so the pasted rows stay aligned.
                                If RowIndex = 0 Then
                                    sb.Append(RemoveNotesCRLF(.TextMatrix(RowIndex, ColIndex), " ", True))
                                Else
                                    sb.Append(.TextMatrix(RowIndex, ColIndex))
                                End If
                                ' A tab goes between cells and a newline goes after the last
                                ' selected column. For columns 0 to 2 a row becomes
                                ' "a<TAB>b<TAB>c" plus a newline.
                                If ColIndex < eCol Then
                                    sb.Append(vbTab)
                                Else
                                    sb.Append(vbNewLine)
                                End If
                            Next ColIndex
                        End If
                    Next RowIndex
                    Cursor.Current = Cursors.Default
                End With
            End If
            ' The clipboard is always cleared. If nothing was gathered, or the active control was
            ' neither a list box nor a grid, it ends up empty.
            My.Computer.Clipboard.Clear()
            If sb.Length > 0 Then My.Computer.Clipboard.SetText(sb.ToString)
        End If

    End Sub

    ''' <summary>
    ''' Returns the OutputCtrlName of the pipe output parameter at Index in PipeOutputParams.
    ''' </summary>
    Public Function PipeParameterText(ByVal Index As Integer) As String
        PipeParameterText = PipeOutputParams(Index).OutputCtrlName
    End Function

    ''' <summary>
    ''' Updates the DisplayStatus of the parameters in LocalOutputParams(1..NumParams) from the
    ''' entries in LocalDisplay(1..NumShown), which refer to parameters by ParamID.
    ''' </summary>
    Friend Sub SetOutputParamDisplayStatus(ByRef LocalOutputParams() As OutputParameter, ByRef NumParams As Integer, ByRef LocalDisplay() As OutputDisplayStruct, ByRef NumShown As Integer)

        'maintains parameter status relative to A selected or A Changed
        Dim Index As Integer
        Dim ID As Integer

        If EXE_Mode Then On Error Resume Next

        'first, clear all previously selected parameters
        For Index = 1 To NumParams
            With LocalOutputParams(Index)
                ' Only positive statuses are reset. Zero and negative statuses are left as they
                ' are, and IsOutputGroupUsed treats negative ones as excluded.
                If .DisplayStatus > 0 Then .DisplayStatus = 0
            End With
        Next Index

        'now set status flags according to LocalDisplay flags

        For Index = 1 To NumShown
            ' ParamID is used directly as an index into LocalOutputParams, so it must lie in
            ' 1..NumParams.
            ID = LocalDisplay(Index).ParamID
            With LocalOutputParams(ID)
                ' After the reset above, each listed parameter with status 0 becomes 1. A status
                ' of 2 results only when the same ParamID appears again later in LocalDisplay, and
                ' negative statuses do not change.
                If .DisplayStatus = 0 Then
                    'newly selected parameter
                    .DisplayStatus = 1
                ElseIf .DisplayStatus = 1 Then
                    'previously selected parameter
                    .DisplayStatus = 2
                End If
            End With
        Next Index


    End Sub

    ''' <summary>
    ''' Sets which output controls of FORMOutput are visible for the three areas. Each tab page's
    ''' Tag selects which grid it controls. The routine then refreshes the tab contents of each
    ''' shown area and applies borders.
    ''' </summary>
    Public Sub SizeOutputGrids(ByRef ShowGeneralArea As Boolean, ByRef ShowPipeArea As Boolean, ByRef ShowJunctionArea As Boolean)

        Dim NumVisible As Integer
        Dim GridIndex As Integer
        Dim sngHeight As Single
        Dim tagValue As Integer
        Dim IsTransient As Boolean
        Dim TransShift As Single

        FORMOutput.s1.Visible = ShowGeneralArea
        FORMOutput.s2.Visible = ShowPipeArea

        If EXE_Mode Then On Error Resume Next

        Dim IsLevel1 As Boolean
        Dim IsLevel2 As Boolean
        Dim IsSolids As Boolean
        Dim IsTransientFM As Boolean

        IsLevel1 = False : IsLevel2 = False : IsTransientFM = False
        IsSolids = False
        ' With these flags fixed as set here, every test that needs IsLevel2, IsSolids or
        ' IsTransientFM is False. The sonic choking list, PFA list, internal and composition
        ' grids, and the pipe transient slider and buttons therefore stay hidden.
        IsLevel1 = True

        ' The transient XTS analysis needs both XTSEnabled and that analysis type. It reserves
        ' TransShift of the client height for the time-step controls.
        If XTSEnabled And (FORMMDI.AnalysisType = analysisTypeEnum.analysisTypeTransientXTS) Then
            IsTransient = True
            TransShift = 22.0#
        Else
            IsTransient = False
            TransShift = 0.0#
        End If

        NumVisible = 0

        If ShowGeneralArea = True Then NumVisible = NumVisible + 1
        If ShowPipeArea = True Then NumVisible = NumVisible + 1
        If ShowJunctionArea = True Then NumVisible = NumVisible + 1
        With FORMOutput
            ' The client height minus TransShift is divided equally among the visible areas. For
            ' example, a height of 622 in transient mode with all three areas shown gives (622 -
            ' 22) / 3 = 200.
            sngHeight = (.ClientRectangle.Height - TransShift) / NumVisible

            .P1.Visible = ShowGeneralArea
            .TAB_GeneralOutput.Visible = ShowGeneralArea
            .LST_GeneralOutput.Visible = ShowGeneralArea
            .TREE_Warnings.Visible = ShowGeneralArea
            .TREE_DesignAlerts.Visible = ShowGeneralArea
            .LST_SonicChoking.Visible = ShowGeneralArea And (IsLevel2 Or IsSolids)
            If IsTransientFM Or IsSolids Then
                If FORMMDI.pfaAccess = pfaAccessEnum.pfaAccessUse Then
                    .LST_PFA.Visible = ShowGeneralArea
                Else
                    .LST_PFA.Visible = False
                End If
            Else
                .LST_PFA.Visible = False
            End If
            ' The event message lists follow ShowGeneralArea only when their Tag is "1". Otherwise
            ' their current visibility is kept.
            If .LST_EventMessagesByJct.Tag = "1" Then
                .LST_EventMessagesByJct.Visible = ShowGeneralArea
            End If
            If .LST_EventMessagesByTime.Tag = "1" Then
                .LST_EventMessagesByTime.Visible = ShowGeneralArea
            End If

            .P2.Visible = ShowPipeArea
            .TAB_PipeOutput.Visible = ShowPipeArea
            ' The pipe transient slider and its buttons are hidden first. Only a page tagged -7
            ' can show them again in the loop below.
            .SLD_TransientGrid.Visible = False
            .pnlPipeTimeSlider.Visible = False
            .BTN_TransientGrid_BackOne.Visible = False
            .BTN_TransientGrid_ForwardOne.Visible = False
            .BTN_TransientGrid_ToBeginning.Visible = False
            .BTN_TransientGrid_ToEnd.Visible = False

            ' Each tab page's Tag, converted by CInteger, picks the grid it controls. Negative
            ' tags are special pages.
            For GridIndex = 0 To .TAB_PipeOutput.TabPages.Count - 1
                tagValue = CInteger(.TAB_PipeOutput.TabPages(GridIndex).Tag, False)
                Select Case tagValue
                    Case -1
                        .GRD_PipeInternal.Visible = ShowPipeArea And (IsLevel2 Or IsSolids)

                    Case -2
                        .GRD_PipeComposition.Visible = ShowPipeArea And (IsLevel2 Or IsSolids)

                    Case -3 : .GRD_PipeConstraints.Visible = ShowPipeArea
                    Case -4 : .GRD_PipeOptOutput.Visible = ShowPipeArea
                    Case -5 : .GRD_PipeDBSource.Visible = ShowPipeArea
                    Case -6 : .GRD_PipeHeatTransfer.Visible = ShowPipeArea
                    Case -7
                        .GRD_TransientPipeOutput.Visible = ShowPipeArea
                        .SLD_TransientGrid.Visible = ShowPipeArea And (IsTransientFM Or IsSolids)
                        .pnlPipeTimeSlider.Visible = ShowPipeArea And (IsTransientFM Or IsSolids)
                        .BTN_TransientGrid_BackOne.Visible = ShowPipeArea And (IsTransientFM Or IsSolids)
                        .BTN_TransientGrid_ForwardOne.Visible = ShowPipeArea And (IsTransientFM Or IsSolids)
                        .BTN_TransientGrid_ToBeginning.Visible = ShowPipeArea And (IsTransientFM Or IsSolids)
                        .BTN_TransientGrid_ToEnd.Visible = ShowPipeArea And (IsTransientFM Or IsSolids)
                    Case -10
                        .GRD_TransientPipeMaxMin.Visible = ShowPipeArea
                    Case -11
                        .GRD_ForceSummary.Visible = ShowPipeArea
                    ' Every tag not listed, including zero and positive tags, maps to the single
                    ' main pipe output grid.
                    Case Else
                        .GRD_PipeOutput.Visible = ShowPipeArea
                End Select
            Next GridIndex

            .P3.Visible = ShowJunctionArea
            .TAB_JunctionOutput.Visible = ShowJunctionArea
            For GridIndex = 0 To .TAB_JunctionOutput.TabPages.Count - 1
                tagValue = CInteger(.TAB_JunctionOutput.TabPages(GridIndex).Tag, False)
                If tagValue = -1 Then
                    .GRD_JunctionLoss.Visible = ShowJunctionArea
                ElseIf tagValue = -2 Then
                    .GRD_JctComposition.Visible = ShowJunctionArea And (IsLevel2 Or IsSolids)
                ElseIf tagValue = -5 Then
                    .GRD_JunctionDBSource.Visible = ShowJunctionArea
                ElseIf tagValue = -7 Then
                    .GRD_JunctionTransient.Visible = ShowJunctionArea
                ElseIf tagValue <= -300 Then
                    tagValue = Math.Abs(tagValue + 300)
                    .GRDLST_JunctionConstraints(tagValue).Visible = ShowJunctionArea
                Else
                    ' Remaining tags, such as 0 for GRDLST_JunctionOutput(0), index the junction
                    ' output grid array directly.
                    .GRDLST_JunctionOutput(tagValue).Visible = ShowJunctionArea
                End If
            Next GridIndex

            .PIC_TimeStep.Visible = IsTransient
            If IsTransient Then
                .LBL_TimeStep.Visible = True
                .SLD_TimeStep.Visible = True
                .BTN_TimeStep_ToBeginning.Visible = True
                .BTN_TimeStep_BackOne.Visible = True
                .BTN_TimeStep_ForwardOne.Visible = True
                .BTN_TimeStep_ToEnd.Visible = True
            End If
        End With


        ' Tab contents are refreshed only for the shown areas, after their visibility has been set
        ' above.
        If ShowGeneralArea Then
            Call SetGeneralToTab(WindowTypeEnum.windowOutput)
        End If
        If ShowPipeArea Then
            Call SetPipeGridToTab(WindowTypeEnum.windowOutput)
        End If
        If ShowJunctionArea Then
            Call SetJctGridToTab(WindowTypeEnum.windowOutput)
        End If

        If IsTransient Then
            FORMOutput.PIC_TimeStep.Visible = True
        Else
            FORMOutput.PIC_TimeStep.Visible = False
        End If

        ' GridIndex is reused here as the border argument passed to SetControlBorders for all
        ' three tab controls.
        GridIndex = 3
        Call SetControlBorders(FORMOutput.TAB_GeneralOutput, GridIndex)
        Call SetControlBorders(FORMOutput.TAB_JunctionOutput, GridIndex)
        Call SetControlBorders(FORMOutput.TAB_PipeOutput, GridIndex)

    End Sub

    ''' <summary>
    ''' Shows the directions label when there is nothing to display. Otherwise it shows all three
    ''' output areas and hides the main pipe grid and the first junction grid when they have no data
    ''' rows.
    ''' </summary>
    Public Sub ArrangeFormOutput()

        'called when output form is resized, enlarged, etc

        If FORMOutput Is Nothing Then Exit Sub

        ' The directions label appears only when there is no output and no multi-scenario warning.
        ' Either one of those is enough to lay out the grids instead.
        If (OutputData.IsThereOutput = 0) AndAlso (Not SolveMod.MultiScenarioOutputWarningExists) Then
            FORMOutput.LBL_Directions.Visible = True
        Else
            FORMOutput.LBL_Directions.Visible = False
            SizeOutputGrids(True, True, True)

            ' A grid with fewer than 2 rows or 2 columns holds at most its headings, so it is
            ' hidden after SizeOutputGrids has made it visible.
            If (FORMOutput.GRD_PipeOutput.Cols < 2) Or (FORMOutput.GRD_PipeOutput.Rows < 2) Then FORMOutput.GRD_PipeOutput.Visible = False
            If (FORMOutput.GRDLST_JunctionOutput(0).Cols < 2) Or (FORMOutput.GRDLST_JunctionOutput(0).Rows < 2) Then FORMOutput.GRDLST_JunctionOutput(0).Visible = False

        End If

        ' Print formatting is set up on both branches, after the visibility changes.
        Call FORMOutput.SetupPrintFormatting()

    End Sub

    ''' <summary>
    ''' Formats JctDeltas(Index) as the delta symbol, its display unit, and the upstream and
    ''' downstream junctions. The sign of each stored junction number marks the side: positive gives
    ''' "(in)", and zero or negative gives "(out)".
    ''' </summary>
    Public Function BuildDeltaString(ByRef Index As Integer) As String

        'given a delta, build a user string for printing, listing or displaying

        If EXE_Mode Then On Error Resume Next

        BuildDeltaString = GetDeltaSymbol(JctDeltas(Index).DeltaType)

        ' DeltaType also serves as the index into JctOutputParams for the unit type. The stored
        ' unit text is trimmed before it is converted.
        BuildDeltaString = BuildDeltaString & " (" & GetCustomDisplayUnit(JctOutputParams(JctDeltas(Index).DeltaType).UnitType, JctDeltas(Index).JctDeltaUnits.Trim) & ") "

        ' Example: UpJct = -5 and DownJct = 12 give "... J5(out)->J12(in)". The absolute value is
        ' printed and the sign only chooses the suffix.
        BuildDeltaString = BuildDeltaString & "J" & CommonStrings.ToSTR(Math.Abs(JctDeltas(Index).UpJct))
        If JctDeltas(Index).UpJct > 0 Then
            BuildDeltaString = BuildDeltaString & "(in)"
        Else
            BuildDeltaString = BuildDeltaString & "(out)"
        End If
        BuildDeltaString = BuildDeltaString & "->"
        BuildDeltaString = BuildDeltaString & "J" & CommonStrings.ToSTR(Math.Abs(JctDeltas(Index).DownJct))
        If JctDeltas(Index).DownJct > 0 Then
            BuildDeltaString = BuildDeltaString & "(in)"
        Else
            BuildDeltaString = BuildDeltaString & "(out)"
        End If


    End Function

    ''' <summary>
    ''' Renumbers every delta end that refers to junction OldTagValue so it refers to NewTagValue,
    ''' keeping the in/out sign. It then asks ScenarioMgr to make the same change on the inactive
    ''' alternates.
    ''' </summary>
    Public Sub ChangeJctDeltas(ByRef OldTagValue As Integer, ByRef NewTagValue As Integer)

        If EXE_Mode Then On Error Resume Next

        Dim DeltaIndex As Integer
        For DeltaIndex = 1 To NumJctDeltas
            'handle up jct
            If Math.Abs(JctDeltas(DeltaIndex).UpJct) = OldTagValue Then
                ' Example: UpJct = -7 with OldTagValue 7 and NewTagValue 12 becomes 12 * -1 = -12,
                ' so the "(out)" side is preserved.
                JctDeltas(DeltaIndex).UpJct = NewTagValue * Math.Sign(JctDeltas(DeltaIndex).UpJct)
            End If
            If Math.Abs(JctDeltas(DeltaIndex).DownJct) = OldTagValue Then
                JctDeltas(DeltaIndex).DownJct = NewTagValue * Math.Sign(JctDeltas(DeltaIndex).DownJct)
            End If
        Next DeltaIndex

        'if we are in an EDIT mode and changing alternate jct tags, have ScenarioMgr
        ' make jct deltas changes to all inactive jct alternates
        ScenarioMgr.ChangeJctDeltaTags(OldTagValue, NewTagValue)

    End Sub

    ''' <summary>
    ''' Compacts JctDeltas in place, removing each record whose upstream or downstream junction no
    ''' longer resolves through JctIndexFromTag. NumJctDeltas is then reduced by the number removed.
    ''' </summary>
    Public Sub CheckJctDeltas()

        'this should be called whenever ANY delete is made
        ' this will verify that the delta jct records are still
        ' consistent

        Dim DeltaIndex As Integer
        Dim NumDeleted As Integer
        Dim Index As Integer
        Dim OverallDeleteStatus As Integer

        'note: call this AFTER the deletes, NOT before

        NumDeleted = 0

        'check all delta jcts
        For DeltaIndex = 1 To NumJctDeltas
            OverallDeleteStatus = 0
            ' DeltaIndex - NumDeleted is the current record's slot after earlier removals shifted
            ' the array down. With 3 records and record 1 invalid, the next pass (DeltaIndex=2,
            ' NumDeleted=1) checks slot 1, which now holds the old record 2.
            If JctIndexFromTag(Math.Abs(JctDeltas(DeltaIndex - NumDeleted).UpJct)) = 0 Then
                'invalid
                OverallDeleteStatus = -1
            End If
            If JctIndexFromTag(Math.Abs(JctDeltas(DeltaIndex - NumDeleted).DownJct)) = 0 Then
                'invalid
                OverallDeleteStatus = -1
            End If
            If OverallDeleteStatus <> 0 Then
                'copy down the array
                For Index = DeltaIndex + 1 To NumJctDeltas
                    JctDeltas(Index - NumDeleted - 1).DeltaType = JctDeltas(Index - NumDeleted).DeltaType
                    JctDeltas(Index - NumDeleted - 1).JctDeltaUnits = JctDeltas(Index - NumDeleted).JctDeltaUnits
                    JctDeltas(Index - NumDeleted - 1).UpJct = JctDeltas(Index - NumDeleted).UpJct
                    JctDeltas(Index - NumDeleted - 1).DownJct = JctDeltas(Index - NumDeleted).DownJct
                Next Index
                NumDeleted = NumDeleted + 1
            End If

        Next DeltaIndex

        ' Only the count shrinks here. Slots past the new NumJctDeltas are not cleared.
        NumJctDeltas = NumJctDeltas - NumDeleted

    End Sub

End Module
