' Stores the jet pump junction's own inputs and serves them to grids, popups, validation and saved
' data. The inputs are three pressure-ratio values, a supply flow, pressure and temperature with
' their units, and a sizing flag with a cost library description. InitializeJctType seeds -1 and
' "None" markers, and the display, popup and validation methods test those markers to decide
' whether a value counts as set. BuildJctTypeData and ParseJctTypeData write and read up to
' thirteen comma-separated fields in one fixed order, and BuildJctTypeScenarioData and
' SetDataOrigin walk that same order by slot number. A list of selected model-data parameter IDs,
' with a snapshot that can be taken and restored, drives the grid header and cell methods.
' JctConnectionsOK and JctPropertiesOK append status lines, which GetPropertyDefinedString pages
' through after a reset call with -2.
Option Strict Off
Option Explicit On

Partial Friend Class JetPump

    ''' <summary>
    ''' Each of the three ratio fields uses -1 (set by InitializeJctType) as "not entered". The grid
    ''' cell and report methods treat any value from zero up as set, while the popup, the edit grid
    ''' and JctPropertiesOK require a value above zero.
    ''' </summary>
    Public PRatioZeroFlowRatio As Single
    Public PRatioMaxFlowRatio As Single
    Public MaxFlowRatio As Single

    ''' <summary>
    ''' Code read by GetFlowUnitFamily to choose the unit family for SupplyFlowUnits. Every method
    ''' that copies the supply flow copies this code together with SupplyFlow and SupplyFlowUnits.
    ''' </summary>
    Public SupplyFlowType As Integer
    Public SupplyFlow As Single
    ''' <summary>
    ''' "None", set by InitializeJctType, marks the supply flow as unspecified. The grid, report and
    ''' validation code test this string rather than the numeric value.
    ''' </summary>
    Public SupplyFlowUnits As String

    ''' <summary>
    ''' Code read by GetPressureUnitFamily: 1 selects family 12 and any other value selects family
    ''' 0.
    ''' </summary>
    Public SupplyPressureType As Integer
    Public SupplyPressure As Single
    ''' <summary>
    ''' Same "None" marker rule as SupplyFlowUnits; JctPropertiesOK judges the supply pressure only
    ''' by this string.
    ''' </summary>
    Public SupplyPressureUnits As String

    Public SupplyTemperature As Single
    ''' <summary>
    ''' "None" marks the temperature unset. FillJctTypeGrid and JctPropertiesOK ask UnitsExist
    ''' instead, and the temperature is only required when IsHeatTransferModeled is true.
    ''' </summary>
    Public SupplyTemperatureUnits As String

    ''' <summary>
    ''' Sizing level. The display code names 5 "Sized", 3 "Cost in Sizing", 2 "Cost Report Only" and
    ''' anything else "None", while ChangeJctSpecificParams accepts only 0, 2 and 3.
    ''' </summary>
    Private mvarOptimizeFlag As Integer
    ''' <summary>
    ''' Written last by BuildJctTypeData and read last by ParseJctTypeData, both only when
    ''' CustomJctDataOnly is False. InitializeJctType sets it to "NA".
    ''' </summary>
    Public JctCostDBDesc As String

    ''' <summary>
    ''' Count of used entries in mvarMDParameters. The array is 1-based, so valid entries run from 1
    ''' to this count and index 0 is never read.
    ''' </summary>
    Private mvarNumMDParameters As Integer
    ''' <summary>
    ''' Selected parameter IDs in insertion order; SetJctTypeMDParam appends at the end and shifts
    ''' later entries down on removal.
    ''' </summary>
    Private mvarMDParameters() As Integer 'Model Data Parameters
    ''' <summary>
    ''' Snapshot of mvarMDParameters taken by MakeTempJctTypeMDSettings and replayed by
    ''' ResetJctTypeMDToTempSettings. It is Nothing while no snapshot is held.
    ''' </summary>
    Private mvarMDStore As DynamicArray

    Public JetPumpSupplyPressure As Single

    ''' <summary>
    ''' InitializeJctType fills these Jct capability flags. For a jet pump it sets cost data,
    ''' special condition and directional type to True and every other flag to False.
    ''' </summary>
    Public JctHasPipeValues As Boolean
    Public JctHasRestrictedArea As Boolean
    Public JctHasCostData As Boolean
    Public JctHasConstraints As Boolean
    ''' <summary>
    ''' Set from JunctionTypeText(18) in the constructor and handed back through InitializeJctType's
    ''' JctName argument.
    ''' </summary>
    Public JctTypeName As String
    ''' <summary>
    ''' Set to 8 by the constructor. When ScenarioAppNum is negative, BuildJctTypeScenarioData uses
    ''' it as both the scenario and the parent data version.
    ''' </summary>
    Public JctTypeVerNum As Integer
    Public JctSupportsSpecialCondition As Boolean
    Public JctHasEvents As Boolean
    Public JctSupportsTransientData As Boolean
    Public JctDirectionalType As Boolean
    ''' <summary>
    ''' Backing field for TransientSpecialCondition; it holds -1 after InitializeJctType.
    ''' </summary>
    Private mvarTransientSpecialCondition As Integer
    Public JctSupportsReferencePressure As Boolean
    ''' <summary>
    ''' Index into JctObj of the owning junction. When it is above zero, the
    ''' TransientSpecialCondition setter also writes the value through to that junction.
    ''' </summary>
    Public ParentJctIndex As Integer
    ''' <summary>
    ''' JctConnectionsOK keeps this equal to the parent's pipe count whether or not the connection
    ''' check passes.
    ''' </summary>
    Public NumJctTypePipes As Integer
    ''' <summary>
    ''' Set to 2 by the constructor and returned through InitializeJctType's MaxNumPipes argument.
    ''' </summary>
    Private mvarMaxNumPipes As Integer
    ''' <summary>
    ''' Number of lines FillJctTypePopUp last produced. Entries 1 to this count in the returned
    ''' array and in ListItemData are valid.
    ''' </summary>
    Public NumJctTypePopUpLines As Integer
    ''' <summary>
    ''' Parallel to the popup text array: ListItemData(n) is the jctjetpumplistItems ID behind popup
    ''' line n. FillJctTypePopUp rebuilds it on every call.
    ''' </summary>
    Private ListItemData() As Integer

    ''' <summary>
    ''' Indexes 0 to 10; SetDataOrigin writes scenario names only into slots 2 to 9, one slot per
    ''' field group.
    ''' </summary>
    Private mvarDataOrigin(10) As String
    Private mvarDataOriginDisplay(10) As String
    ''' <summary>
    ''' Number of status lines stored since the last reset with PrevLineNumber -2; entries start at
    ''' index 1.
    ''' </summary>
    Private mvarNumPropDefs As Integer
    ''' <summary>
    ''' Both arrays are sized 0 to 10 on reset and are not grown when lines are appended, so one
    ''' reset pass holds up to ten lines. JctConnectionsOK adds one line and JctPropertiesOK adds up
    ''' to six.
    ''' </summary>
    Private mvarPropDefString() As String
    Private mvarPropDefStatus() As Integer '1=defined; 0=undefined

    ''' <summary>
    ''' Built on the first read of SpecialConditionOptions and reused after that.
    ''' </summary>
    Private mvarSpecialConditionOptions As Dictionary(Of SpecCondEnum, String)
    ''' <summary>
    ''' IDs 101 to 109 name each jet pump parameter. The same numbers serve as model-data parameter
    ''' IDs, grid RowData values, checked-list item values, dictionary keys and popup ListItemData
    ''' entries.
    ''' </summary>
    Private Enum jctjetpumplistItems
        jctjetpumpSpecialCondition = 101
        jctjetpumpPRatioZero = 102
        jctjetpumpPRatioMax = 103
        jctjetpumpMaxFlow = 104
        jctjetpumpSupplyFlow = 105
        jctjetpumpSupplyPressure = 106
        jctjetpumpSupplyTemp = 107
        jctjetpumplistOptFlag = 108
        jctjetpumplistCostDBDesc = 109
    End Enum

    ''' <summary>
    ''' Returns InString as given; the ByRef argument is not modified.
    ''' </summary>
    Public Function RemoveNonCustomData(ByRef InString As String) As String

        If EXE_Mode Then On Error Resume Next

        RemoveNonCustomData = InString 'Currently no non-custom data stored in junction- reset to this routine if non-custom data is stored

    End Function

    ''' <summary>
    ''' Pages through the status lines recorded by JctConnectionsOK and JctPropertiesOK, with
    ''' PrevLineNumber choosing the mode. A value of -2 clears the list. Any other negative value
    ''' counts the lines whose status equals ReturnStatus (2 matches every line) and returns the
    ''' count in PrevLineNumber. Zero or a line number returns the next matching line after it and
    ''' sets PrevLineNumber to that line, or returns 0 with an empty string once no match remains.
    ''' </summary>
    Public Sub GetPropertyDefinedString(ByRef PrevLineNumber As Integer, ByRef ReturnStatus As Integer _
    , ByRef DefinitionOnly As Boolean, ByRef DefinedString As String)

        Dim StartLine As Integer, LineNum As Integer
        Dim HiddenCount As Integer

        If EXE_Mode Then On Error Resume Next

        ' The reset must come before the validation methods run, because they append after
        ' mvarNumPropDefs and never clear the list themselves.
        If PrevLineNumber = -2 Then
            mvarNumPropDefs = 0
            ReDim mvarPropDefString(10)
            ReDim mvarPropDefStatus(10)

            Exit Sub
        End If

        '***** 'Find next returnStatus %
        If PrevLineNumber < 0 Then
            ' A counting call scans from the first line; a paging call resumes after the line it
            ' returned last time.
            StartLine = 1
        Else
            StartLine = PrevLineNumber + 1
        End If
        If StartLine > mvarNumPropDefs Then
            PrevLineNumber = 0
            DefinedString = ""
            Exit Sub
        Else
            HiddenCount = 0

            For LineNum = StartLine To mvarNumPropDefs
                ' ReturnStatus 2 acts as a wildcard, so every line matches.
                If mvarPropDefStatus(LineNum) = ReturnStatus Or ReturnStatus = 2 Then
                    If PrevLineNumber < 0 Then
                        HiddenCount = HiddenCount + 1
                    Else
                        ' DefinitionOnly returns the bare label. Otherwise " = Defined" or " =
                        ' Undefined" is appended according to the stored status, even when
                        ' ReturnStatus is 2.
                        If DefinitionOnly Then
                            DefinedString = mvarPropDefString(LineNum)
                        Else
                            If mvarPropDefStatus(LineNum) = 0 Then
                                DefinedString = mvarPropDefString(LineNum) & " = Undefined"
                            Else
                                DefinedString = mvarPropDefString(LineNum) & " = Defined"
                            End If
                        End If
                        PrevLineNumber = LineNum 'Passing back next line number here
                        Exit For
                    End If
                Else
                    ' In paging mode, reaching the last line without a match signals the end the
                    ' same way as running past the list: PrevLineNumber 0 and an empty string.
                    If LineNum = mvarNumPropDefs And PrevLineNumber >= 0 Then
                        PrevLineNumber = 0
                        DefinedString = ""
                    End If
                End If
            Next LineNum

            ' Only counting mode gets here with a negative PrevLineNumber, because paging mode
            ' never sets it below 0.
            If PrevLineNumber < 0 Then
                PrevLineNumber = HiddenCount
                DefinedString = ""
            End If

        End If

    End Sub

    ''' <summary>
    ''' Restores the model-data selection from the snapshot taken by MakeTempJctTypeMDSettings; with
    ''' ClearTempOnly it only drops the snapshot. A restore clears the list first and re-adds each
    ''' stored ID through SetJctTypeMDParam. The restored order therefore matches the snapshot, and
    ''' a repeated ID is added only once.
    ''' </summary>
    Public Sub ResetJctTypeMDToTempSettings(Optional ByRef ClearTempOnly As Boolean = False)

        Dim Index As Integer
        If EXE_Mode Then On Error Resume Next

        If ClearTempOnly Then
            mvarMDStore = Nothing
        Else
            Call ClearAllJctTypeMDParams()
            With mvarMDStore
                For Index = 1 To .NumElements
                    ' With Selected True, the ID is added only when MDParamIndex does not already
                    ' find it.
                    Call SetJctTypeMDParam(.Element(Index), True)
                Next Index
            End With
        End If

    End Sub

    ''' <summary>
    ''' Copies the selected IDs 1 to mvarNumMDParameters into a new DynamicArray, replacing any
    ''' earlier snapshot. A later ResetJctTypeMDToTempSettings can then undo selection changes made
    ''' in between.
    ''' </summary>
    Public Sub MakeTempJctTypeMDSettings()

        Dim Index As Integer

        If EXE_Mode Then On Error Resume Next
        mvarMDStore = Nothing
        mvarMDStore = New DynamicArray
        For Index = 1 To mvarNumMDParameters
            Call mvarMDStore.AddElement(mvarMDParameters(Index), -1)
        Next Index

    End Sub

    Public ReadOnly Property NumMDParams() As Integer
        Get
            NumMDParams = mvarNumMDParameters
        End Get
    End Property

    ''' <summary>
    ''' Default property: returns the ID at 1-based position Index, or 0 (the Integer default) when
    ''' Index is outside 1 to NumMDParams.
    ''' </summary>
    Default Public ReadOnly Property MDParam(ByVal Index As Integer) As Integer
        Get
            If EXE_Mode Then On Error Resume Next
            If Index > 0 And Index <= mvarNumMDParameters Then
                MDParam = mvarMDParameters(Index)
            End If
        End Get
    End Property

    Public Property OptimizeFlag() As Integer
        Get
            OptimizeFlag = mvarOptimizeFlag
        End Get
        Set(ByVal Value As Integer)
            If EXE_Mode Then On Error Resume Next
            mvarOptimizeFlag = Value
        End Set
    End Property

    Public Property TransientSpecialCondition() As Integer
        Get
            TransientSpecialCondition = mvarTransientSpecialCondition
        End Get
        Set(ByVal Value As Integer)
            mvarTransientSpecialCondition = Value
            ' Mirrors the value into the owning junction in JctObj. With ParentJctIndex 0 or
            ' below, only the local field changes.
            If ParentJctIndex > 0 Then
                JctObj(ParentJctIndex).TransientSpecialCondition = mvarTransientSpecialCondition
            End If
        End Set
    End Property

    ''' <summary>
    ''' Replaces this object's selected IDs with an element-by-element copy of those held by the
    ''' JetPump in AllJctTypeObj. The new array is separate, so later changes to either list leave
    ''' the other alone.
    ''' </summary>
    Public Sub TransferMDSettings()

        Dim Index As Integer
        Dim AllJctObj As JetPump

        If EXE_Mode Then On Error Resume Next

        AllJctObj = AllJctTypeObj.JJetPump
        mvarNumMDParameters = AllJctObj.NumMDParams
        ReDim mvarMDParameters(mvarNumMDParameters)
        For Index = 1 To mvarNumMDParameters
            mvarMDParameters(Index) = AllJctObj.MDParam(Index)
        Next Index
        AllJctObj = Nothing

    End Sub

    ''' <summary>
    ''' Appends this junction's cells for one model-data column to a tab-separated row in ClipSB,
    ''' each cell starting with a tab. The three supply parameters append two cells, value and unit,
    ''' to match the two header columns LoadJctTypeMDHeader makes for them. An unset value still
    ''' appends its tabs, so later columns stay aligned. IDs with no case here, such as the special
    ''' condition, append nothing.
    ''' </summary>
    Public Sub FillJctTypeMDGrid(ByRef ParentObj As JunctionCommon, ByRef ParamNum As Integer, ByRef ClipSB As System.Text.StringBuilder)

        If EXE_Mode Then On Error Resume Next

        Select Case ParamNum
            Case jctjetpumplistItems.jctjetpumpPRatioZero
                ' The -1 from InitializeJctType fails this test and yields an empty cell; a stored
                ' 0 is written as a value.
                If PRatioZeroFlowRatio >= 0.0# Then
                    ClipSB.Append(vbTab & ToSTR(PRatioZeroFlowRatio))
                Else
                    ClipSB.Append(vbTab)
                End If
            Case jctjetpumplistItems.jctjetpumpPRatioMax
                If PRatioMaxFlowRatio >= 0.0# Then
                    ClipSB.Append(vbTab & ToSTR(PRatioMaxFlowRatio))
                Else
                    ClipSB.Append(vbTab)
                End If
            Case jctjetpumplistItems.jctjetpumpMaxFlow
                If MaxFlowRatio >= 0.0# Then
                    ClipSB.Append(vbTab & ToSTR(MaxFlowRatio))
                Else
                    ClipSB.Append(vbTab)
                End If
            Case jctjetpumplistItems.jctjetpumpSupplyFlow
                If SupplyFlowUnits <> "None" Then
                    ClipSB.Append(vbTab & ToSTR(SupplyFlow))
                    ' The unit cell holds the display name GetCustomDisplayUnit returns for the
                    ' stored unit key, within the family chosen by SupplyFlowType.
                    ClipSB.Append(vbTab & CodeBase.GetCustomDisplayUnit(GetFlowUnitFamily(), SupplyFlowUnits).Trim)
                Else
                    ClipSB.Append(vbTab & vbTab)
                End If
            Case jctjetpumplistItems.jctjetpumpSupplyPressure
                If SupplyPressureUnits <> "None" Then
                    ClipSB.Append(vbTab & ToSTR(SupplyPressure))
                    ClipSB.Append(vbTab & CodeBase.GetCustomDisplayUnit(GetPressureUnitFamily(), SupplyPressureUnits).Trim)
                Else
                    ClipSB.Append(vbTab & vbTab)
                End If
            Case jctjetpumplistItems.jctjetpumpSupplyTemp
                If SupplyTemperatureUnits <> "None" Then
                    ClipSB.Append(vbTab & ToSTR(SupplyTemperature))
                    ClipSB.Append(vbTab & CodeBase.GetCustomDisplayUnit(7, SupplyTemperatureUnits).Trim)
                Else
                    ClipSB.Append(vbTab & vbTab)
                End If
            Case jctjetpumplistItems.jctjetpumplistOptFlag
                If mvarOptimizeFlag = 5 Then
                    ClipSB.Append(vbTab & "Sized")
                ElseIf mvarOptimizeFlag = 3 Then
                    ClipSB.Append(vbTab & "Cost in Sizing")
                ElseIf mvarOptimizeFlag = 2 Then
                    ClipSB.Append(vbTab & "Cost Report Only")
                Else
                    ClipSB.Append(vbTab & "None")
                End If
            Case jctjetpumplistItems.jctjetpumplistCostDBDesc
                ClipSB.Append(vbTab & JctCostDBDesc)
        End Select

    End Sub
    ''' <summary>
    ''' Returns the text of one parameter for a single cell: the value, a space and the display
    ''' unit. Unset ratios, flow and pressure give "Undefined". IDs not handled below, including the
    ''' cost library and the special condition, return vbNullString.
    ''' </summary>
    Public Function GetMDParameterValue(ParentJct As JunctionCommon, ModelDataID As Integer) As String
        GetMDParameterValue = vbNullString
        Select Case ModelDataID
            Case jctjetpumplistItems.jctjetpumpPRatioZero
                If PRatioZeroFlowRatio >= 0.0# Then
                    GetMDParameterValue = ToSTR(PRatioZeroFlowRatio)
                Else
                    GetMDParameterValue = "Undefined"
                End If
            Case jctjetpumplistItems.jctjetpumpPRatioMax
                If PRatioMaxFlowRatio >= 0.0# Then
                    GetMDParameterValue = ToSTR(PRatioMaxFlowRatio)
                Else
                    GetMDParameterValue = "Undefined"
                End If
            Case jctjetpumplistItems.jctjetpumpMaxFlow
                If MaxFlowRatio >= 0.0# Then
                    GetMDParameterValue = ToSTR(MaxFlowRatio)
                Else
                    GetMDParameterValue = "Undefined"
                End If
            Case jctjetpumplistItems.jctjetpumpSupplyFlow
                If SupplyFlowUnits <> "None" Then
                    GetMDParameterValue = ToSTR(SupplyFlow) & " " & CodeBase.GetCustomDisplayUnit(GetFlowUnitFamily(), SupplyFlowUnits).Trim
                Else
                    GetMDParameterValue = "Undefined"
                End If
            Case jctjetpumplistItems.jctjetpumpSupplyPressure
                If SupplyPressureUnits <> "None" Then
                    GetMDParameterValue = ToSTR(SupplyPressure) & " " & CodeBase.GetCustomDisplayUnit(GetPressureUnitFamily(), SupplyPressureUnits).Trim
                Else
                    GetMDParameterValue = "Undefined"
                End If
            Case jctjetpumplistItems.jctjetpumpSupplyTemp
                If SupplyTemperatureUnits <> "None" Then
                    GetMDParameterValue = ToSTR(SupplyTemperature) & " " & CodeBase.GetCustomDisplayUnit(7, SupplyTemperatureUnits).Trim
                Else
                    ' Only the temperature reports "N/A" instead of "Undefined" when its units are
                    ' "None".
                    GetMDParameterValue = "N/A"
                End If
            Case jctjetpumplistItems.jctjetpumplistOptFlag
                If mvarOptimizeFlag = 5 Then
                    GetMDParameterValue = "Sized"
                ElseIf mvarOptimizeFlag = 3 Then
                    GetMDParameterValue = "Cost in Sizing"
                ElseIf mvarOptimizeFlag = 2 Then
                    GetMDParameterValue = "Cost Report Only"
                Else
                    GetMDParameterValue = "None"
                End If
        End Select

    End Function
    ''' <summary>
    ''' Writes header text for one model-data parameter into the next free column or columns of the
    ''' grid's current row and sets their alignment. GridCol is ByRef and advances once per column
    ''' written, so a caller looping over parameters gets consecutive columns. Supply flow, pressure
    ''' and temperature each take two columns, with the value right-aligned and the units
    ''' left-aligned. An ID with no case leaves GridCol unchanged.
    ''' </summary>
    Public Sub LoadJctTypeMDHeader(ByRef LocalGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByRef GridCol As Integer, ByRef ParamNum As Integer)

        Dim LocalSheet As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic
        Dim ColAlignment As C1.Win.C1FlexGrid.TextAlignEnum

        If EXE_Mode Then On Error Resume Next

        LocalSheet = LocalGrid

        Select Case ParamNum
            Case jctjetpumplistItems.jctjetpumpPRatioZero
                GridCol = GridCol + 1
                LocalSheet.Col = GridCol
                LocalSheet.Text = "P Ratio @" & vbNewLine & "Zero Flow"
                ColAlignment = C1.Win.C1FlexGrid.TextAlignEnum.RightBottom
                SetGridColAlignment(LocalGrid, ColAlignment, GridCol, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

            Case jctjetpumplistItems.jctjetpumpPRatioMax
                GridCol = GridCol + 1
                LocalSheet.Col = GridCol
                LocalSheet.Text = "P Ratio @" & vbNewLine & "Max Flow"
                ColAlignment = C1.Win.C1FlexGrid.TextAlignEnum.RightBottom
                SetGridColAlignment(LocalGrid, ColAlignment, GridCol, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

            Case jctjetpumplistItems.jctjetpumpMaxFlow
                GridCol = GridCol + 1
                LocalSheet.Col = GridCol
                LocalSheet.Text = "Max Flow"
                ColAlignment = C1.Win.C1FlexGrid.TextAlignEnum.RightBottom
                SetGridColAlignment(LocalGrid, ColAlignment, GridCol, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

            Case jctjetpumplistItems.jctjetpumpSupplyFlow
                GridCol = GridCol + 1
                LocalSheet.Col = GridCol
                LocalSheet.Text = "Supply Flow"
                ColAlignment = C1.Win.C1FlexGrid.TextAlignEnum.RightBottom
                SetGridColAlignment(LocalGrid, ColAlignment, GridCol, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                GridCol = GridCol + 1
                LocalSheet.Col = GridCol
                LocalSheet.Text = "Supply Flow" & vbNewLine & "Units"
                ColAlignment = C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom
                SetGridColAlignment(LocalGrid, ColAlignment, GridCol, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

            Case jctjetpumplistItems.jctjetpumpSupplyPressure
                GridCol = GridCol + 1
                LocalSheet.Col = GridCol
                LocalSheet.Text = "Supply Pressure"
                ColAlignment = C1.Win.C1FlexGrid.TextAlignEnum.RightBottom
                SetGridColAlignment(LocalGrid, ColAlignment, GridCol, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                GridCol = GridCol + 1
                LocalSheet.Col = GridCol
                LocalSheet.Text = "Supply Pressure" & vbNewLine & "Units"
                ColAlignment = C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom
                SetGridColAlignment(LocalGrid, ColAlignment, GridCol, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

            Case jctjetpumplistItems.jctjetpumpSupplyTemp
                GridCol = GridCol + 1
                LocalSheet.Col = GridCol
                LocalSheet.Text = "Supply Temperature"
                ColAlignment = C1.Win.C1FlexGrid.TextAlignEnum.RightBottom
                SetGridColAlignment(LocalGrid, ColAlignment, GridCol, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)
                GridCol = GridCol + 1
                LocalSheet.Col = GridCol
                LocalSheet.Text = "Supply Temperature" & vbNewLine & "Units"
                ColAlignment = C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom
                SetGridColAlignment(LocalGrid, ColAlignment, GridCol, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

            Case jctjetpumplistItems.jctjetpumplistOptFlag
                GridCol = GridCol + 1
                LocalSheet.Col = GridCol
                LocalSheet.Text = "Sizing" & vbNewLine & "Level"
                ColAlignment = C1.Win.C1FlexGrid.TextAlignEnum.CenterBottom
                SetGridColAlignment(LocalGrid, ColAlignment, GridCol, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

            Case jctjetpumplistItems.jctjetpumplistCostDBDesc
                GridCol = GridCol + 1
                LocalSheet.Col = GridCol
                LocalSheet.Text = "Jct. Cost" & vbNewLine & "Library"
                ColAlignment = C1.Win.C1FlexGrid.TextAlignEnum.LeftBottom
                SetGridColAlignment(LocalGrid, ColAlignment, GridCol, 1, C1.Win.C1FlexGrid.TextAlignEnum.CenterTop)

        End Select

        LocalSheet = Nothing

    End Sub

    ''' <summary>
    ''' Linear search for Param in the selected list; returns its 1-based position, or 0 when it is
    ''' absent. Callers use the result both as a "not selected" test and as the removal index.
    ''' </summary>
    Public Function MDParamIndex(ByRef Param As Integer) As Integer

        Dim Index As Integer

        If EXE_Mode Then On Error Resume Next

        MDParamIndex = 0
        For Index = 1 To mvarNumMDParameters
            If mvarMDParameters(Index) = Param Then
                MDParamIndex = Index
                Exit For
            End If
        Next Index

    End Function

    ''' <summary>
    ''' Adds Param at the end when Selected is True and Param is absent, removes it when Selected is
    ''' False and Param is present, and otherwise leaves the list alone. Removal shifts later
    ''' entries down one place, then shrinks the array. Example: removing 103 from 102, 103, 104
    ''' moves 104 to position 2 and leaves a count of 2.
    ''' </summary>
    Public Sub SetJctTypeMDParam(ByRef Param As Integer, ByRef Selected As Boolean)

        Dim Index As Integer
        Dim index1 As Integer

        If EXE_Mode Then On Error Resume Next

        Index = MDParamIndex(Param)
        If Selected And Index = 0 Then
            'Add
            mvarNumMDParameters = mvarNumMDParameters + 1
            ReDim Preserve mvarMDParameters(mvarNumMDParameters)
            mvarMDParameters(mvarNumMDParameters) = Param
        ElseIf Not Selected And Index > 0 Then
            'Remove
            For index1 = Index + 1 To mvarNumMDParameters
                mvarMDParameters(index1 - 1) = mvarMDParameters(index1)
            Next index1
            mvarNumMDParameters = mvarNumMDParameters - 1
            ReDim Preserve mvarMDParameters(mvarNumMDParameters)
        End If

    End Sub
    ''' <summary>
    ''' Lists the parameters a user can pick, keyed by ID with a display label. Dictionary.Add
    ''' raises an error for a key already present, so the dictionary passed in should not hold these
    ''' IDs yet. The sizing and cost entries appear only when IsAutomatedSizingUsedAny is true.
    ''' </summary>
    Friend Sub GetJctTypeMDParamDictionary(ByRef LocalDictionary As Dictionary(Of Integer, String))
        'Fill the dictionary with an entry for each MD parameter
        If EXE_Mode Then On Error Resume Next
        With LocalDictionary
            .Add(jctjetpumplistItems.jctjetpumpPRatioZero, "P Ratio @ Zero Flow")
            .Add(jctjetpumplistItems.jctjetpumpPRatioMax, "P Ratio @ Max Flow")
            .Add(jctjetpumplistItems.jctjetpumpMaxFlow, "Max Flow Ratio")
            .Add(jctjetpumplistItems.jctjetpumpSupplyFlow, "Supply Flow")
            .Add(jctjetpumplistItems.jctjetpumpSupplyPressure, "Supply Pressure")
            .Add(jctjetpumplistItems.jctjetpumpSupplyTemp, "Supply Temperature")
            .Add(jctjetpumplistItems.jctjetpumpSpecialCondition, "Special Condition")
            If IsAutomatedSizingUsedAny() Then
                .Add(jctjetpumplistItems.jctjetpumplistOptFlag, "Sizing Level")
                .Add(jctjetpumplistItems.jctjetpumplistCostDBDesc, "Cost Library")
            End If
        End With
    End Sub
    ''' <summary>
    ''' True when the ID is in the selected list.
    ''' </summary>
    Friend Function JctTypeMDParamIsSelected(ByVal iMDParam As Integer) As Boolean
        Return (MDParamIndex(iMDParam) > 0)
    End Function
    ''' <summary>
    ''' Sets every row's check box to match the selected list, using each item's Value as the
    ''' parameter ID, so rows whose IDs are not selected get cleared.
    ''' </summary>
    Friend Sub SelectJctTypeMDParamsInListBox(ByVal LocalList As AFTCheckedListBox)
        With LocalList
            For CurRow As Integer = 0 To .AFTList.Count - 1
                .SetItemChecked(CurRow, JctTypeMDParamIsSelected(LocalList.AFTList(CurRow).Value))
            Next
        End With
    End Sub
    ''' <summary>
    ''' Calls BindEnd on the list first. Unlike SelectJctTypeMDParamsInListBox, it only checks rows
    ''' whose ID is selected and never clears a check that is already set.
    ''' </summary>
    Public Sub FillJctTypeMDSelection(ByRef LocalList As AFTCheckedListBox, ByRef InsertLineNum As Integer)

        Dim ListIndex As Integer
        Dim MDParamNum As Integer

        If EXE_Mode Then On Error Resume Next

        With LocalList
            .BindEnd()
        End With
        With LocalList
            For ListIndex = 0 To .AFTList.Count - 1
                MDParamNum = MDParamIndex(.AFTList(ListIndex).Value)
                If MDParamNum > 0 Then .SetItemChecked(ListIndex, True)
            Next ListIndex
        End With

    End Sub

    Public Function GetCustomHeader() As String
        Return "[Jet Pump List]"
    End Function

    ''' <summary>
    ''' Reads fields in exactly the order BuildJctTypeData writes them, advancing IPos past each
    ''' one. The eleven model fields are always read; the sizing flag and cost library follow only
    ''' when CustomJctDataOnly is False.
    ''' </summary>
    Public Sub ParseJctTypeData(ByRef DataString As String, ByRef IPos As Integer, ByRef SepType As Integer, ByRef CustomJctDataOnly As Boolean, ByRef DataStringVersion As Integer, ByRef ErrFlag As Integer _
    , Optional ByRef OrigFileAppNum As appNumbers = appNumbers.appNumberCurrent, Optional ByRef ConvertFromVer As Single = 0.0#)

        Dim tempCostDBStr As String = vbNullString

        If EXE_Mode Then On Error Resume Next

        GetSingleData(DataString, IPos, SepType, PRatioZeroFlowRatio, ErrFlag)
        GetSingleData(DataString, IPos, SepType, PRatioMaxFlowRatio, ErrFlag)
        GetSingleData(DataString, IPos, SepType, MaxFlowRatio, ErrFlag)

        GetIntegerData(DataString, IPos, SepType, SupplyFlowType, ErrFlag)
        GetSingleData(DataString, IPos, SepType, SupplyFlow, ErrFlag)
        GetStringData(DataString, IPos, SepType, SupplyFlowUnits, ErrFlag, True)

        GetIntegerData(DataString, IPos, SepType, SupplyPressureType, ErrFlag)
        GetSingleData(DataString, IPos, SepType, SupplyPressure, ErrFlag)
        GetStringData(DataString, IPos, SepType, SupplyPressureUnits, ErrFlag, True)

        GetSingleData(DataString, IPos, SepType, SupplyTemperature, ErrFlag)
        GetStringData(DataString, IPos, SepType, SupplyTemperatureUnits, ErrFlag, True)

        If Not CustomJctDataOnly Then
            GetIntegerData(DataString, IPos, SepType, mvarOptimizeFlag, ErrFlag)
            GetStringData(DataString, IPos, SepType, tempCostDBStr, ErrFlag, True)
            ' The cost library text passes through AddFluidComma here and through RemoveFluidComma
            ' in BuildJctTypeData; the two calls must stay paired for the description to
            ' round-trip.
            Me.JctCostDBDesc = AddFluidComma(tempCostDBStr, True)
        End If

    End Sub

    ''' <summary>
    ''' Resets a jet pump to its defaults and reports the name, the pipe limit (2) and special
    ''' condition 0 through the ByRef arguments. The -1 ratios and "None" unit strings stored here
    ''' are the markers every display and validation method tests for "unspecified". Changing these
    ''' markers means changing those tests too.
    ''' </summary>
    Public Sub InitializeJctType(ByRef JctName As String, ByRef MaxNumPipes As Integer, ByRef SpcCond As Integer)

        If EXE_Mode Then On Error Resume Next

        JctName = JctTypeName
        MaxNumPipes = mvarMaxNumPipes
        SpcCond = 0

        PRatioZeroFlowRatio = -1.0#
        PRatioMaxFlowRatio = -1.0#
        MaxFlowRatio = -1.0#

        ' Only the type codes come from ComponentData.ParameterData. SupplyFlow, SupplyPressure
        ' and SupplyTemperature keep their current values, which are 0 on a new object.
        SupplyPressureType = ComponentData.ParameterData.PressureType
        SupplyPressureUnits = "None"

        SupplyFlowType = ComponentData.ParameterData.FlowType
        SupplyFlowUnits = "None"

        SupplyTemperatureUnits = "None"

        mvarOptimizeFlag = 0
        JctCostDBDesc = "NA"

        'Load JetPump Type characteristics
        JctHasPipeValues = False
        JctHasRestrictedArea = False
        JctHasCostData = True
        JctHasConstraints = False
        JctSupportsSpecialCondition = True
        JctSupportsTransientData = False
        JctHasEvents = False
        JctDirectionalType = True
        JctSupportsReferencePressure = False

        'Transient Flags
        TransientSpecialCondition = -1

    End Sub

    ''' <summary>
    ''' Writes the fields as one string in which every field, including the first, is preceded by a
    ''' comma: ",zeroRatio,maxRatio,maxFlow,flowType,flow,flowUnits,...". Unit strings are trimmed,
    ''' and numbers go through ToSTR and then CDecimalWrite. With CustomJctDataOnly, the last two
    ''' fields are left off, matching ParseJctTypeData.
    ''' </summary>
    Public Function BuildJctTypeData(Optional ByRef CustomJctDataOnly As Boolean = False) As String

        Dim LocalSB As New System.Text.StringBuilder

        If EXE_Mode Then On Error Resume Next

        ' Appending an empty string leaves the builder empty, so the output begins with the first
        ' comma.
        LocalSB.Append("")

        LocalSB.Append("," & CDecimalWrite(ToSTR(PRatioZeroFlowRatio)))
        LocalSB.Append("," & CDecimalWrite(ToSTR(PRatioMaxFlowRatio)))
        LocalSB.Append("," & CDecimalWrite(ToSTR(MaxFlowRatio)))

        LocalSB.Append("," & CDecimalWrite(ToSTR(SupplyFlowType)))
        LocalSB.Append("," & CDecimalWrite(ToSTR(SupplyFlow)))
        LocalSB.Append("," & SupplyFlowUnits.Trim)

        LocalSB.Append("," & CDecimalWrite(ToSTR(SupplyPressureType)))
        LocalSB.Append("," & CDecimalWrite(ToSTR(SupplyPressure)))
        LocalSB.Append("," & SupplyPressureUnits.Trim)

        LocalSB.Append("," & CDecimalWrite(ToSTR(SupplyTemperature)))
        LocalSB.Append("," & SupplyTemperatureUnits.Trim)

        If Not CustomJctDataOnly Then
            LocalSB.Append("," & CDecimalWrite(ToSTR(mvarOptimizeFlag)))
            LocalSB.Append("," & CodeBase.RemoveFluidComma(JctCostDBDesc, "", True))
        End If

        Return LocalSB.ToString
    End Function

    ''' <summary>
    ''' Copies into this object only the fields whose rows are checked in column 1 of GEGrid, taking
    ''' the values from SourceJct's JetPump. Each row's RowData ID selects the field, and unit
    ''' strings are trimmed on copy. Rows for the special condition, the cost library or any other
    ''' ID copy nothing.
    ''' </summary>
    Public Function CopyJctTypeDataFromGrid(ByRef SourceJct As JunctionCommon, ByRef GEGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic) As Boolean

        Dim LineNum As Integer
        Dim JctType As JetPump

        If EXE_Mode Then On Error Resume Next

        CopyJctTypeDataFromGrid = False

        JctType = SourceJct.JJetPump

        For LineNum = 0 To GEGrid.Rows - 1
            If GEGrid.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpChecked, LineNum, 1) = C1.Win.C1FlexGrid.Classic.CellCheckedSettings.flexChecked Then

                Select Case GEGrid.RowData(LineNum)
                    Case jctjetpumplistItems.jctjetpumpPRatioZero
                        Me.PRatioZeroFlowRatio = JctType.PRatioZeroFlowRatio

                    Case jctjetpumplistItems.jctjetpumpPRatioMax
                        Me.PRatioMaxFlowRatio = JctType.PRatioMaxFlowRatio

                    Case jctjetpumplistItems.jctjetpumpMaxFlow
                        Me.MaxFlowRatio = JctType.MaxFlowRatio

                    Case jctjetpumplistItems.jctjetpumpSupplyFlow
                        Me.SupplyFlowType = JctType.SupplyFlowType
                        Me.SupplyFlow = JctType.SupplyFlow
                        Me.SupplyFlowUnits = JctType.SupplyFlowUnits.Trim

                    Case jctjetpumplistItems.jctjetpumpSupplyPressure
                        Me.SupplyPressureType = JctType.SupplyPressureType
                        Me.SupplyPressure = JctType.SupplyPressure
                        Me.SupplyPressureUnits = JctType.SupplyPressureUnits.Trim

                    Case jctjetpumplistItems.jctjetpumpSupplyTemp
                        Me.SupplyTemperature = JctType.SupplyTemperature
                        Me.SupplyTemperatureUnits = JctType.SupplyTemperatureUnits.Trim

                    Case jctjetpumplistItems.jctjetpumplistOptFlag
                        Me.OptimizeFlag = JctType.OptimizeFlag

                End Select
            End If
        Next LineNum

        JctType = Nothing

    End Function

    ''' <summary>
    ''' Builds the popup lines as a 1-based string array, with the count in NumJctTypePopUpLines and
    ''' each line's ID at the same index in ListItemData. TypeFlag 2 lists every parameter, showing
    ''' unset ones as "Unspecified"; other TypeFlag values list only the set ones. Example: TypeFlag
    ''' 1, special condition 0, only PRatioZeroFlowRatio above zero, and neither sizing nor cost
    ''' info shown gives a single line, so NumLines ends at 1. The function has no declared return
    ''' type, so callers receive the array as Object.
    ''' </summary>
    Public Function FillJctTypePopUp(ByVal TypeFlag As Integer, ByRef Parent As JunctionCommon)

        Dim NumLines As Integer
        Dim UndefText As String
        Dim LocalText() As String

        If EXE_Mode Then On Error Resume Next

        UndefText = "Unspecified"

        ' At most eight lines can be produced (special condition, six parameters, sizing), so a
        ' size of 10 covers indexes 1 to 8.
        Dim MaxTextLines As Integer = 10 'Dim as many as needed; this just saves some lookups
        ReDim LocalText(MaxTextLines)
        ReDim ListItemData(MaxTextLines)
        NumLines = 0

        ' Closed (1) is always listed, None (0) only when TypeFlag is 2, and any other value adds
        ' no line.
        Select Case Parent.SpecialCondition
            Case 0
                If TypeFlag = 2 Then
                    NumLines = NumLines + 1
                    LocalText(NumLines) = "Special Condition: None"
                    ListItemData(NumLines) = jctjetpumplistItems.jctjetpumpSpecialCondition
                End If
            Case 1
                NumLines = NumLines + 1
                LocalText(NumLines) = "Special Condition: Closed"
                ListItemData(NumLines) = jctjetpumplistItems.jctjetpumpSpecialCondition
        End Select

        If PRatioZeroFlowRatio > 0.0# Then
            NumLines = NumLines + 1
            ListItemData(NumLines) = jctjetpumplistItems.jctjetpumpPRatioZero
            LocalText(NumLines) = "P Ratio @ Zero Flow= " & ToSTR(PRatioZeroFlowRatio)
        Else
            If TypeFlag = 2 Then
                NumLines = NumLines + 1
                ListItemData(NumLines) = jctjetpumplistItems.jctjetpumpPRatioZero
                LocalText(NumLines) = "P Ratio @ Zero Flow= " & UndefText
            End If
        End If

        If PRatioMaxFlowRatio > 0.0# Then
            NumLines = NumLines + 1
            ListItemData(NumLines) = jctjetpumplistItems.jctjetpumpPRatioMax
            LocalText(NumLines) = "P Ratio @ Max Flow= " & ToSTR(PRatioMaxFlowRatio)
        Else
            If TypeFlag = 2 Then
                NumLines = NumLines + 1
                ListItemData(NumLines) = jctjetpumplistItems.jctjetpumpPRatioMax
                LocalText(NumLines) = "P Ratio @ Max Flow= " & UndefText
            End If
        End If

        If MaxFlowRatio > 0.0# Then
            NumLines = NumLines + 1
            ListItemData(NumLines) = jctjetpumplistItems.jctjetpumpMaxFlow
            LocalText(NumLines) = "Max Flow Ratio= " & ToSTR(MaxFlowRatio)
        Else
            If TypeFlag = 2 Then
                NumLines = NumLines + 1
                ListItemData(NumLines) = jctjetpumplistItems.jctjetpumpMaxFlow
                LocalText(NumLines) = "Max Flow Ratio= " & UndefText
            End If
        End If

        ' Flow and pressure count as set only when their units are not "None" and their value is
        ' above zero; the temperature only needs units.
        If SupplyFlowUnits <> "None" And SupplyFlow > 0.0# Then
            NumLines = NumLines + 1
            ListItemData(NumLines) = jctjetpumplistItems.jctjetpumpSupplyFlow
            LocalText(NumLines) = "Supply Flow = " & ToSTR(SupplyFlow) & " " & CodeBase.GetCustomDisplayUnit(GetFlowUnitFamily(), SupplyFlowUnits)
        Else
            If TypeFlag = 2 Then
                NumLines = NumLines + 1
                ListItemData(NumLines) = jctjetpumplistItems.jctjetpumpSupplyFlow
                LocalText(NumLines) = "Supply Flow = " & UndefText
            End If
        End If

        If SupplyPressureUnits <> "None" And SupplyPressure > 0.0# Then
            NumLines = NumLines + 1
            ListItemData(NumLines) = jctjetpumplistItems.jctjetpumpSupplyPressure
            LocalText(NumLines) = "Supply Pressure = " & ToSTR(SupplyPressure) & " " & CodeBase.GetCustomDisplayUnit(GetPressureUnitFamily(), SupplyPressureUnits)
        Else
            If TypeFlag = 2 Then
                NumLines = NumLines + 1
                ListItemData(NumLines) = jctjetpumplistItems.jctjetpumpSupplyPressure
                LocalText(NumLines) = "Supply Pressure = " & UndefText
            End If
        End If

        If SupplyTemperatureUnits <> "None" Then
            NumLines = NumLines + 1
            ListItemData(NumLines) = jctjetpumplistItems.jctjetpumpSupplyTemp
            LocalText(NumLines) = "Supply Temperature = " & ToSTR(SupplyTemperature) & " " & CodeBase.GetCustomDisplayUnit(7, SupplyTemperatureUnits)
        Else
            ' An unset temperature is listed only when heat transfer is modeled, matching
            ' JctPropertiesOK, which requires the temperature only then.
            If TypeFlag = 2 And IsHeatTransferModeled() Then
                NumLines = NumLines + 1
                ListItemData(NumLines) = jctjetpumplistItems.jctjetpumpSupplyTemp
                LocalText(NumLines) = "Supply Temperature = " & UndefText
            End If
        End If

        'Optimization-related properties
        If IsAutomatedSizingUsedAny() Then

            ' With automated sizing in use, a sizing line is always added. Flag 3 reads "Cost Used
            ' in Sizing" here, while the grid cell and report text say "Cost in Sizing".
            Select Case mvarOptimizeFlag

                Case 2, 3
                    NumLines = NumLines + 1
                    ListItemData(NumLines) = jctjetpumplistItems.jctjetpumplistOptFlag
                    If mvarOptimizeFlag = 3 Then
                        LocalText(NumLines) = "Sizing Level= Cost Used in Sizing"
                    Else
                        LocalText(NumLines) = "Sizing Level= Cost Report Only"
                    End If

                Case 5
                    NumLines = NumLines + 1
                    ListItemData(NumLines) = jctjetpumplistItems.jctjetpumplistOptFlag
                    LocalText(NumLines) = "Sizing Level= Sized"

                Case Else
                    NumLines = NumLines + 1
                    ListItemData(NumLines) = jctjetpumplistItems.jctjetpumplistOptFlag
                    LocalText(NumLines) = "Sizing Level= None"

            End Select

        ElseIf ShowFullCostInfo() Then

            ' Only flag 2 counts as included in the cost report; flags 3 and 5 show "Not
            ' Included".
            Select Case mvarOptimizeFlag
                Case 2
                    NumLines = NumLines + 1
                    ListItemData(NumLines) = jctjetpumplistItems.jctjetpumplistOptFlag
                    LocalText(NumLines) = "Cost Report= Included"
                Case Else
                    NumLines = NumLines + 1
                    ListItemData(NumLines) = jctjetpumplistItems.jctjetpumplistOptFlag
                    LocalText(NumLines) = "Cost Report= Not Included"
            End Select

        End If

        NumJctTypePopUpLines = NumLines
        Return LocalText

    End Function

    ''' <summary>
    ''' Copies only the sizing flag and writes the field directly instead of going through the
    ''' OptimizeFlag setter.
    ''' </summary>
    Public Sub CopyOptimizationData(ByRef OtherJetPump As JetPump)

        If EXE_Mode Then On Error Resume Next

        With OtherJetPump
            mvarOptimizeFlag = .OptimizeFlag
        End With

    End Sub

    ''' <summary>
    ''' Copies every model field and the sizing flag from OtherJct's JetPump when its JctType is 18,
    ''' the same code the constructor passes to JunctionTypeText for this type's name. Other
    ''' junction types leave this object unchanged. The cost library description is not copied.
    ''' </summary>
    Public Sub CopyJctTypeFrom(ByRef OtherJct As JunctionCommon)

        If EXE_Mode Then On Error Resume Next

        If OtherJct.JctType = 18 Then
            With OtherJct.JJetPump
                'Jet Pump Specific Destination Parameters
                PRatioZeroFlowRatio = .PRatioZeroFlowRatio
                PRatioMaxFlowRatio = .PRatioMaxFlowRatio
                MaxFlowRatio = .MaxFlowRatio
                SupplyFlowType = .SupplyFlowType
                SupplyFlow = .SupplyFlow
                SupplyFlowUnits = .SupplyFlowUnits
                SupplyPressureType = .SupplyPressureType
                SupplyPressure = .SupplyPressure
                SupplyPressureUnits = .SupplyPressureUnits
                SupplyTemperature = .SupplyTemperature
                SupplyTemperatureUnits = .SupplyTemperatureUnits

                Call CopyOptimizationData(OtherJct.JJetPump)

            End With
        End If

    End Sub

    ''' <summary>
    ''' Requires exactly two pipes, one with a positive and one with a negative number, and a
    ''' nonzero first pipe. All three checks run, and the result is appended as a "Pipe Connections"
    ''' status line. Example: pipes 5 and -7 give signs 1 + -1 = 0 and pass; 5 and 7 give 2 and
    ''' fail; 0 and 0 sum to 0 but fail the zero check.
    ''' </summary>
    Public Function JctConnectionsOK(ByRef Parent As JunctionCommon) As Boolean

        JctConnectionsOK = True

        'Check for both pipes connected
        If Parent.NumberOfPipes <> 2 Then JctConnectionsOK = False

        'Check for one inflow and one outflow pipe
        If (Math.Sign(Parent.PipeNumber(1)) + Math.Sign(Parent.PipeNumber(2))) <> 0 Then JctConnectionsOK = False

        'Check for zero or undefined pipe numbers
        If Parent.PipeNumber(1) = 0 Then JctConnectionsOK = False

        If NumJctTypePipes <> Parent.NumberOfPipes Then
            NumJctTypePipes = Parent.NumberOfPipes
        End If

        'Define the status here
        mvarNumPropDefs = mvarNumPropDefs + 1
        mvarPropDefString(mvarNumPropDefs) = "Pipe Connections"
        If JctConnectionsOK = True Then
            mvarPropDefStatus(mvarNumPropDefs) = 1
        Else
            mvarPropDefStatus(mvarNumPropDefs) = 0
        End If

    End Function

    ''' <summary>
    ''' Checks each required parameter and appends one status line per check without stopping at the
    ''' first failure, so GetPropertyDefinedString can list every missing item. The ratios must be
    ''' above zero. Supply pressure and flow are judged only by their units differing from "None",
    ''' not by their values. The supply temperature is checked with UnitsExist, and only when
    ''' IsHeatTransferModeled is true.
    ''' </summary>
    Public Function JctPropertiesOK(ByRef Parent As JunctionCommon, ByRef AllowExtendedResults As Boolean) As Boolean

        JctPropertiesOK = True

        mvarNumPropDefs = mvarNumPropDefs + 1
        mvarPropDefString(mvarNumPropDefs) = "P Ratio @ Zero Flow"
        If PRatioZeroFlowRatio <= 0.0# Then
            JctPropertiesOK = False
            mvarPropDefStatus(mvarNumPropDefs) = 0
        Else
            mvarPropDefStatus(mvarNumPropDefs) = 1
        End If

        mvarNumPropDefs = mvarNumPropDefs + 1
        mvarPropDefString(mvarNumPropDefs) = "P Ratio @ Max Flow"
        If PRatioMaxFlowRatio <= 0.0# Then
            JctPropertiesOK = False
            mvarPropDefStatus(mvarNumPropDefs) = 0
        Else
            mvarPropDefStatus(mvarNumPropDefs) = 1
        End If

        mvarNumPropDefs = mvarNumPropDefs + 1
        mvarPropDefString(mvarNumPropDefs) = "Max Flow Ratio"
        If MaxFlowRatio <= 0.0# Then
            JctPropertiesOK = False
            mvarPropDefStatus(mvarNumPropDefs) = 0
        Else
            mvarPropDefStatus(mvarNumPropDefs) = 1
        End If

        mvarNumPropDefs = mvarNumPropDefs + 1
        mvarPropDefString(mvarNumPropDefs) = "Supply Pressure"
        If SupplyPressureUnits = "None" Then
            JctPropertiesOK = False
            mvarPropDefStatus(mvarNumPropDefs) = 0
        Else
            mvarPropDefStatus(mvarNumPropDefs) = 1
        End If

        'Check for supply flow specification
        mvarNumPropDefs = mvarNumPropDefs + 1
        mvarPropDefString(mvarNumPropDefs) = "Supply Flow"
        If SupplyFlowUnits = "None" Then
            JctPropertiesOK = False
            mvarPropDefStatus(mvarNumPropDefs) = 0
        Else
            mvarPropDefStatus(mvarNumPropDefs) = 1
        End If

        'Check for supply temperature specification
        If IsHeatTransferModeled() Then
            mvarNumPropDefs = mvarNumPropDefs + 1
            mvarPropDefString(mvarNumPropDefs) = "Supply Temperature"
            If Not UnitsExist(SupplyTemperatureUnits) Then
                JctPropertiesOK = False
                mvarPropDefStatus(mvarNumPropDefs) = 0
            Else
                mvarPropDefStatus(mvarNumPropDefs) = 1
            End If
        End If

    End Function

    ''' <summary>
    ''' Compares scenario and parent data field by field, in the field order of BuildJctTypeData.
    ''' Each step reads one string from each side, advancing IPos and ParentPos together, and
    ''' CompareDataString adds its result to the returned string. With ActionType 4, each field
    ''' taken from the scenario gets ScenarioName recorded for its slot through SetDataOrigin.
    ''' ActionType 3 stops after the eleven model fields, leaving the sizing flag and cost library
    ''' unread.
    ''' </summary>
    Public Function BuildJctTypeScenarioData(ByRef ActionType As Integer, ByRef IPos As Integer, ByRef ScenarioString As String, ByRef NumScenarioPipes As Integer _
    , ByRef ParentPos As Integer, ByRef ParentString As String, ByRef NumParentPipes As Integer, ByRef SepType As Integer, ByRef JctTypeDataSource As datasourceEnum _
    , Optional ByRef ScenarioName As String = "", Optional ByRef ScenarioAppNum As Integer = -1, Optional ByRef ScenarioDataVer As Integer = 0 _
    , Optional ByRef ParentAppNum As Integer = 0, Optional ByRef ParentDataVer As Integer = 0) As String

        Dim CompareString As String
        Dim ThisDataSource As datasourceEnum
        Dim TempValueS As String, TempValueP As String
        Dim TempIntegerS As Integer, TempIntegerP As Integer
        Dim LineNum As Integer

        If EXE_Mode Then On Error Resume Next

        CompareString = ""

        If ScenarioAppNum < 0 Then 'If ScenarioAppNum = -1 then ScenarioDataVer and ParentDataVer are also zero (messy)
            'Building data for a file (" "), get the latest version of the scenario code (current app at the moment)
            ScenarioDataVer = JctTypeVerNum
            ParentDataVer = JctTypeVerNum
        End If

        ' Slots 1 to 11 follow the field order in ParseJctTypeData. Changing the field list means
        ' changing both loop bounds and SetDataOrigin.
        For LineNum = 1 To 11
            GetStringData(ScenarioString, IPos, SepType, TempValueS, TempIntegerS, True)
            GetStringData(ParentString, ParentPos, SepType, TempValueP, TempIntegerP, True)
            Call CompareDataString(ActionType, CompareString, TempValueS, TempValueP, ThisDataSource, JctTypeDataSource, TempIntegerS, TempIntegerP, 0)
            If ActionType = 4 And ThisDataSource = datasourceEnum.datasourceScenario Then Call SetDataOrigin(LineNum, ScenarioName)
        Next LineNum

        If ActionType <> 3 Then
            For LineNum = 12 To 13
                GetStringData(ScenarioString, IPos, SepType, TempValueS, TempIntegerS, True)
                GetStringData(ParentString, ParentPos, SepType, TempValueP, TempIntegerP, True)
                Call CompareDataString(ActionType, CompareString, TempValueS, TempValueP, ThisDataSource, JctTypeDataSource, TempIntegerS, TempIntegerP, 0)
                If ActionType = 4 And ThisDataSource = datasourceEnum.datasourceScenario Then Call SetDataOrigin(LineNum, ScenarioName)
            Next LineNum
        End If

        Return CompareString

    End Function
    ''' <summary>
    ''' Maps a field slot to an origin entry, with multi-field groups sharing one entry. For
    ''' example, slots 4, 5 and 6 (flow type, flow, flow units) all write mvarDataOrigin(5), and
    ''' slot 13 writes entry 9. Slots outside 1 to 13 change nothing.
    ''' </summary>
    Public Sub SetDataOrigin(ByRef SlotNumber As Integer, ByRef ScenarioName As String)

        If EXE_Mode Then On Error Resume Next

        Select Case SlotNumber
            Case 1 'P Ratio @ Zero Flow
                mvarDataOrigin(2) = ScenarioName
            Case 2 'P Ratio @ Max Flow
                mvarDataOrigin(3) = ScenarioName
            Case 3 'Max Flow Ratio
                mvarDataOrigin(4) = ScenarioName
            Case 4 To 6 'Supply Flow
                mvarDataOrigin(5) = ScenarioName
            Case 7 To 9 'Supply Pressure
                mvarDataOrigin(6) = ScenarioName
            Case 10, 11 'Supply Temperature
                mvarDataOrigin(7) = ScenarioName
            Case 12 'Opt Flag
                mvarDataOrigin(8) = ScenarioName
            Case 13 'CostDB
                mvarDataOrigin(9) = ScenarioName
        End Select

    End Sub

    ''' <summary>
    ''' Sets the type name, the two-pipe limit, an empty selection and data version 8; New calls it.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()

        JctTypeName = JunctionTypeText(18)
        mvarMaxNumPipes = 2
        mvarNumMDParameters = 0

        JctTypeVerNum = 8

    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize_Renamed()
    End Sub
    ''' <summary>
    ''' Builds the default selection: the first NumBefore IDs from CommonArray, then five jet pump
    ''' IDs, then the next NumAfter IDs from CommonArray. Example: NumBefore 2 and NumAfter 1 give
    ''' eight entries: CommonArray(1) and CommonArray(2), IDs 102 to 106, then CommonArray(3).
    ''' Supply temperature, sizing and cost are not in the default. CommonArray must hold at least
    ''' NumBefore + NumAfter entries starting at index 1.
    ''' </summary>
    Public Sub SetMDDefaults(ByRef CommonArray() As Integer, ByRef NumBefore As Integer, ByRef NumAfter As Integer)

        Dim NumNew As Integer, Index As Integer

        If EXE_Mode Then On Error Resume Next

        NumNew = 5

        mvarNumMDParameters = NumBefore + NumNew + NumAfter
        ReDim mvarMDParameters(mvarNumMDParameters)
        For Index = 1 To NumBefore
            mvarMDParameters(Index) = CommonArray(Index)
        Next Index
        mvarMDParameters(NumBefore + 1) = jctjetpumplistItems.jctjetpumpPRatioZero
        mvarMDParameters(NumBefore + 2) = jctjetpumplistItems.jctjetpumpPRatioMax
        mvarMDParameters(NumBefore + 3) = jctjetpumplistItems.jctjetpumpMaxFlow
        mvarMDParameters(NumBefore + 4) = jctjetpumplistItems.jctjetpumpSupplyFlow
        mvarMDParameters(NumBefore + 5) = jctjetpumplistItems.jctjetpumpSupplyPressure
        For Index = 1 To NumAfter
            mvarMDParameters(NumBefore + NumNew + Index) = CommonArray(NumBefore + Index)
        Next Index

    End Sub

    ''' <summary>
    ''' Empties the selection. The array keeps indexes 0 and 1, but with a count of 0 neither is
    ''' read.
    ''' </summary>
    Public Sub ClearAllJctTypeMDParams()

        If EXE_Mode Then On Error Resume Next

        mvarNumMDParameters = 0
        ReDim mvarMDParameters(1)

    End Sub
    ''' <summary>
    ''' Releases the model-data snapshot.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()
        mvarMDStore = Nothing
    End Sub
    Public Sub SetupInitialSolverData(ByRef SolverType As analysisTypeEnum)
    End Sub
    Public Sub SetupTransientData(Optional ByRef ClearMessagesFlag As Boolean = True)
    End Sub

    Public Sub TransientUpdate()
    End Sub
    ''' <summary>
    ''' Maps SupplyFlowType 0, 1 and 2 to unit families 4, 5 and 3 for GetCustomDisplayUnit. Any
    ''' other code returns 0, the Integer default.
    ''' </summary>
    Private Function GetFlowUnitFamily() As Integer

        If SupplyFlowType = 0 Then
            GetFlowUnitFamily = 4
        ElseIf SupplyFlowType = 1 Then
            GetFlowUnitFamily = 5
        ElseIf SupplyFlowType = 2 Then
            GetFlowUnitFamily = 3
        End If

    End Function
    Private Function GetPressureUnitFamily() As Integer
        If SupplyPressureType = 1 Then 'Gauge
            Return 12
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Adds the edit-grid rows in three sections. "Jet Pump Model" shows each parameter's value or
    ''' "Unspecified". "Optional" holds the common junction rows and the special condition. "Cost"
    ''' appears only when ShowFullCostInfo is true. The row IDs passed here are the ones
    ''' CopyJctTypeDataFromGrid switches on.
    ''' </summary>
    Public Function FillJctTypeGrid(ByRef GEGrid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByRef Parent As JunctionCommon)

        Dim HasChecked As Boolean
        Dim UndefText As String
        Dim SectionHeader As Boolean

        If EXE_Mode Then On Error Resume Next

        UndefText = "Unspecified"

        SectionHeader = AddCheckBoxGridHeaderSection(GEGrid, "Jet Pump Model", 0, 0, False)

        If PRatioZeroFlowRatio > 0.0# Then
            HasChecked = AddCheckBoxGridRow(GEGrid, "P Ratio @ Zero Flow", ToSTR(PRatioZeroFlowRatio), 0, jctjetpumplistItems.jctjetpumpPRatioZero, "", False, "")
        Else
            HasChecked = AddCheckBoxGridRow(GEGrid, "P Ratio @ Zero Flow", UndefText, 0, jctjetpumplistItems.jctjetpumpPRatioZero, "", False, "")
        End If
        If PRatioMaxFlowRatio > 0.0# Then
            HasChecked = AddCheckBoxGridRow(GEGrid, "P Ratio @ Max Flow", ToSTR(PRatioMaxFlowRatio), 0, jctjetpumplistItems.jctjetpumpPRatioMax, "", False, "")
        Else
            HasChecked = AddCheckBoxGridRow(GEGrid, "P Ratio @ Max Flow", UndefText, 0, jctjetpumplistItems.jctjetpumpPRatioMax, "", False, "")
        End If
        If MaxFlowRatio > 0.0# Then
            HasChecked = AddCheckBoxGridRow(GEGrid, "Max Flow Ratio", ToSTR(MaxFlowRatio), 0, jctjetpumplistItems.jctjetpumpMaxFlow, "", False, "")
        Else
            HasChecked = AddCheckBoxGridRow(GEGrid, "Max Flow Ratio", UndefText, 0, jctjetpumplistItems.jctjetpumpMaxFlow, "", False, "")
        End If
        ' Flow and pressure use UnitsExist here, where the popup compares with "None"; both also
        ' need a value above zero.
        If UnitsExist(SupplyFlowUnits) And SupplyFlow > 0.0# Then
            HasChecked = AddCheckBoxGridRow(GEGrid, "Supply Flow", ToSTR(SupplyFlow) & " " & CodeBase.GetCustomDisplayUnit(GetFlowUnitFamily(), SupplyFlowUnits), 0, jctjetpumplistItems.jctjetpumpSupplyFlow, "", False, "")
        Else
            HasChecked = AddCheckBoxGridRow(GEGrid, "Supply Flow", UndefText, 0, jctjetpumplistItems.jctjetpumpSupplyFlow, "", False, "")
        End If
        If UnitsExist(SupplyPressureUnits) And SupplyPressure > 0.0# Then
            HasChecked = AddCheckBoxGridRow(GEGrid, "Supply Pressure", ToSTR(SupplyPressure) & " " & CodeBase.GetCustomDisplayUnit(GetPressureUnitFamily(), SupplyPressureUnits), 0, jctjetpumplistItems.jctjetpumpSupplyPressure, "", False, "")
        Else
            HasChecked = AddCheckBoxGridRow(GEGrid, "Supply Pressure", UndefText, 0, jctjetpumplistItems.jctjetpumpSupplyPressure, "", False, "")
        End If
        If UnitsExist(SupplyTemperatureUnits) Then
            HasChecked = AddCheckBoxGridRow(GEGrid, "Supply Temperature", ToSTR(SupplyTemperature) & " " & CodeBase.GetCustomDisplayUnit(7, SupplyTemperatureUnits), 0, jctjetpumplistItems.jctjetpumpSupplyTemp, "", False, "")
        Else
            If IsHeatTransferModeled() Then
                HasChecked = AddCheckBoxGridRow(GEGrid, "Supply Temperature", UndefText, 0, jctjetpumplistItems.jctjetpumpSupplyTemp, "", False, "")
            End If
        End If

        SectionHeader = AddCheckBoxGridHeaderSection(GEGrid, "Optional", 0, 0, False)
        Call Parent.FillEditGridJctCommon(GEGrid, Parent, False)

        ' Special condition values other than 0 and 1 add no row.
        Select Case Parent.SpecialCondition
            Case 0
                HasChecked = AddCheckBoxGridRow(GEGrid, "Special Condition", "None", 0, jctjetpumplistItems.jctjetpumpSpecialCondition, "", False, "")
            Case 1
                HasChecked = AddCheckBoxGridRow(GEGrid, "Special Condition", "Closed", 0, jctjetpumplistItems.jctjetpumpSpecialCondition, "", False, "")
        End Select

        If ShowFullCostInfo() Then
            SectionHeader = AddCheckBoxGridHeaderSection(GEGrid, "Cost", 0, 0, False)
            Select Case mvarOptimizeFlag
                ' As in the popup, only flag 2 shows as included.
                Case 2
                    HasChecked = AddCheckBoxGridRow(GEGrid, "Cost Report", "Included", 0, jctjetpumplistItems.jctjetpumplistOptFlag, "", False, "")
                Case Else
                    HasChecked = AddCheckBoxGridRow(GEGrid, "Cost Report", "Not Included", 0, jctjetpumplistItems.jctjetpumplistOptFlag, "", False, "")
            End Select
        End If

    End Function

    Public Sub TransferSolverValuesToUser(ByRef solverValueType As solverValueTypeEnum, Optional ByRef GSCParameter As Integer = 0, Optional ByRef ResetFlag As Boolean = False)
    End Sub

    Public Sub TransferXTSAndGSCValuesToSolver(ByRef solverValueType As solverValueTypeEnum, Optional ByRef GSCParameter As Integer = 0, Optional ByRef ValueToSet As Single = Nothing)
    End Sub

    ''' <summary>
    ''' Returns 0 and empty units for every solver value type.
    ''' </summary>
    Public Function GetSolverValueInUserUnits(ByRef solverValueType As solverValueTypeEnum, Optional ByRef GSCParameter As Integer = 0, Optional ByRef ReturnUnits As String = "", Optional ByRef SolverValue As Single = Nothing) As Single
        ReturnUnits = ""
        Return 0.0
    End Function

    ''' <summary>
    ''' Applies one API change to a jet pump parameter and returns an error code. A special
    ''' condition of 0 or 1 is accepted but not stored here; other values are invalid. A
    ''' sizing-level change is rejected outright when the current flag is -1. Otherwise
    ''' ChangeIntegerValue derives the new level from ChangeCode and NewIntParam, and only 0, 2 or 3
    ''' is stored. Example: with flag 2, a request for 5 returns chngerrParamValueInvalid and the
    ''' flag stays 2.
    ''' </summary>
    Public Function ChangeJctSpecificParams(ByRef PrameterID As ChangeParamsEnum, ByRef ChangeCode As ChangeCodeEnum _
    , ByRef NewSingleParam As Single, ByRef NewIntParam As Integer, ByRef NewStringParam As String, Optional ByVal SetInfo As APISetInfo = Nothing, Optional ByVal NewUnitsParam As String = Nothing) As ChangeObjErrorEnum

        Dim tempOptLevel As Integer

        If EXE_Mode Then On Error Resume Next

        ChangeJctSpecificParams = ChangeObjErrorEnum.chngerrNone

        Select Case PrameterID

            Case ChangeParamsEnum.prmPipeSpecialCond
                'Must be 0 or 1
                Select Case NewIntParam
                    Case 0, 1
                        'Do nothing right now
                        ChangeJctSpecificParams = ChangeObjErrorEnum.chngerrNone
                    Case Else
                        ChangeJctSpecificParams = ChangeObjErrorEnum.chngerrParamValueInvalid
                End Select

            Case ChangeParamsEnum.prmPipeOptLevel

                If OptimizeFlag <> -1 Then

                    tempOptLevel = OptimizeFlag

                    Call ChangeIntegerValue(ChangeCode, NewIntParam, tempOptLevel, ChangeJctSpecificParams)

                    ' ChangeIntegerValue may already have set an error, so only a clean result
                    ' reaches the range check.
                    If ChangeJctSpecificParams = ChangeObjErrorEnum.chngerrNone Then

                        Select Case tempOptLevel

                            Case 0, 2, 3

                                OptimizeFlag = tempOptLevel

                            Case Else

                                ChangeJctSpecificParams = ChangeObjErrorEnum.chngerrParamValueInvalid

                        End Select

                    End If

                Else

                    ChangeJctSpecificParams = ChangeObjErrorEnum.chngerrParamValueInvalid

                End If

            Case Else
                ChangeJctSpecificParams = ChangeObjErrorEnum.chngerrInvalidParamID
        End Select

    End Function
    ''' <summary>
    ''' Returns the parameter ID unchanged.
    ''' </summary>
    Public Function ConvertI4MDParam(ByVal OldI4Param As Integer) As Integer
        ConvertI4MDParam = OldI4Param
    End Function

    ''' <summary>
    ''' Built on first read. Every later read returns the same dictionary instance, so a caller that
    ''' edits it changes what later callers see.
    ''' </summary>
    Public ReadOnly Property SpecialConditionOptions As Dictionary(Of SpecCondEnum, String)
        Get
            If mvarSpecialConditionOptions Is Nothing Then
                mvarSpecialConditionOptions = New Dictionary(Of SpecCondEnum, String)
                With mvarSpecialConditionOptions
                    .Add(SpecCondEnum.SPECIAL_NONE, "None")
                    .Add(SpecCondEnum.SPECIAL_CLOSED, "Closed")
                End With
            End If
            Return mvarSpecialConditionOptions
        End Get
    End Property

    ''' <summary>Pressure rise across the jet pump from the last solver pass, in psi (SolveMod).</summary>
    Public DP As Double

    ''' <summary>SupplyFlowType codes: 0 volumetric, 1 mass.</summary>
    Public Enum SupplyFlowTypeEnum
        ''' <summary>
        ''' GetFlowUnitFamily maps this code to unit family 4.
        ''' </summary>
        SupplyFlowTypeVolumetric = 0
        ''' <summary>
        ''' GetFlowUnitFamily maps this code to unit family 5.
        ''' </summary>
        SupplyFlowTypeMass = 1
    End Enum

    ''' <summary>SupplyPressureType codes: 0 head (HGL), 1 pressure.</summary>
    Public Enum SupplyPressureTypeEnum
        ''' <summary>
        ''' GetPressureUnitFamily returns family 0 for this code.
        ''' </summary>
        supplyhead = 0
        ''' <summary>
        ''' GetPressureUnitFamily returns family 12 for this code, which its own comment labels
        ''' Gauge.
        ''' </summary>
        supplypressure = 1
    End Enum

    ''' <summary>The supply (motive) mass flow (lbm/s) the solver uses, from SupplyFlow and SupplyFlowType; 0 without flow units.</summary>
    Friend FlowSolver As Double

    ''' <summary>Which pipe's area the jet pump's losses are based on (BaseAreaTypeEnum, as JunctionTypeBase.BaseAreaType); 0 = upstream.</summary>
    Public BaseAreaType As Integer

End Class
