' Writes the column header captions of a model-data grid for tank junctions, and keeps the list of
' model-data parameter codes those headers are built from. LoadJctTypeMDHeader is called once per
' parameter code. Each call appends one or more header cells to the right of the caller's running
' column counter and hands the advanced counter back. ClearAllJctTypeMDParams empties the
' parameter list. TransferMDSettings replaces it with the list held by the shared tank object in
' AllJctTypeObj, so the header code reads whichever list was set last.
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid.Classic
Imports C1.Win.C1FlexGrid
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid
Imports DevExpress.XtraTreeList
Imports System
Imports DevExpress.XtraEditors

Partial Friend Class Tank

    '#######################################################################################
    '### GRID PROCS  #######################################################################
    '#######################################################################################

    Public Sub LoadJctTypeMDHeader(ByRef LocalGrid As C1FlexGridClassic, ByRef GridCol As Integer, ByRef ParamNum As Integer)
        ' When EXE_Mode is true, a failing statement is skipped and the next one runs, so a bad
        ' caption or alignment call leaves a partly built header instead of stopping the load;
        ' otherwise the error goes back to the caller.
        If EXE_Mode Then On Error Resume Next
        ' Loop counter for the per-pipe cases 108 and 109, which label pipes 1 through
        ' mvarMaxNumPipes.
        Dim j As Integer
        ' Captions are written through the classic Col/Text pair, so each lands in the grid's
        ' current row. The caller must have that row set to the header row before calling.
        With LocalGrid
            ' Each case adds columns only by first incrementing GridCol, which is ByRef, so the
            ' caller's counter always ends on the last column written. A code with no matching
            ' case adds nothing and leaves GridCol unchanged. For example, entering with GridCol =
            ' 5, case 103 writes columns 6 and 7 and returns 7.
            Select Case ParamNum
                Case 103
                    ' Paired cases like this one write a value column and then its units column.
                    ' Codes matched in this Select get one column (flags and names) or two (a
                    ' value plus its units), and cases 108 and 109 get a count that depends on the
                    ' pipe count. The caller's column layout must expect the same count for each
                    ' code.
                    GridCol = GridCol + 1
                    ' Col must be moved before Text is set, because Text writes into whatever cell
                    ' is current.
                    .Col = GridCol
                    .Text = "Surface" & vbCrLf & "Pressure"
                    ' Value columns pass RightBottom and units columns pass LeftBottom, so numbers
                    ' line up on the right and unit names on the left. Yes/no style flags such as
                    ' cases 106, 107, 111 and 112 pass CenterBottom.
                    SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    ' Every header cell written here gets its fixed-cell alignment set to
                    ' center-top, whatever alignment the column's data uses.
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Surface" & vbCrLf & "Pressure Units"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.LeftBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                ' Single-column case: GridCol advances by exactly one.
                Case 114
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Tank Model"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 115
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Liquid Elev."
                    SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Liquid Elev." & vbCrLf & "Units"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.LeftBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                ' The fluid column is text, so it uses left alignment even though it has no
                ' separate units column.
                Case 110
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Fluid"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.LeftBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 116
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Known Parameters" & vbCrLf & "Initially"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 117
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Tank Bottom" & vbCrLf & "Elev."
                    SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Tank Bottom" & vbCrLf & "Elev. Units"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.LeftBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 118
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Tank Height"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Tank Height" & vbCrLf & "Units"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.LeftBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 119
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Tank Area"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Tank Area" & vbCrLf & "Units"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.LeftBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 120
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Polytropic" & vbCrLf & "Constant"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 130
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Max Pressure"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Max Pressure" & vbCrLf & "Units"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.LeftBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 131
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Min Pressure"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Min Pressure" & vbCrLf & "Units"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.LeftBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 104
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Density"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Density" & vbCrLf & "Units"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.LeftBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 134
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Update Dens. With Temp."
                    SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 105
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Temperature"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Temperature" & vbCrLf & "Units"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.LeftBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 106
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Balance" & vbCrLf & "Energy"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.CenterBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 107
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Balance" & vbCrLf & "Concentration"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.CenterBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 108
                    ' One column per possible pipe, numbered from 1. With mvarMaxNumPipes = 3 and
                    ' GridCol entering at 10, the headers go in columns 11, 12 and 13 and GridCol
                    ' returns as 13. If mvarMaxNumPipes is 0 or less, the loop body never runs and
                    ' no column is added.
                    For j = 1 To mvarMaxNumPipes
                        GridCol = GridCol + 1
                        .Col = GridCol
                        .Text = "(Pipe #" & ToSTR(j) & ")" & vbCrLf & "K In, K Out"
                        SetGridColAlignment(LocalGrid, TextAlignEnum.LeftBottom, GridCol, 1, TextAlignEnum.CenterTop)
                        .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    Next j
                Case 109
                    ' Same per-pipe numbering as case 108, but the pipes share one units column
                    ' written after the loop. With 3 pipes this case adds 4 columns in total; with
                    ' 0 pipes it adds only the units column.
                    For j = 1 To mvarMaxNumPipes
                        GridCol = GridCol + 1
                        .Col = GridCol
                        .Text = "(Pipe #" & ToSTR(j) & ")" & vbCrLf & "Depth/Elev."
                        SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                        .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    Next j
                    ' The single shared units column comes after all the per-pipe value columns,
                    ' so its position shifts with mvarMaxNumPipes.
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Pipe Depth/" & vbCrLf & "Elev. Units"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.LeftBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 111
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Depth As" & vbCrLf & "Elevation"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.CenterBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 121
                    ' Each transient case (121 through 129) adds its column only when
                    ' ShowTransientFeatures() is true. When it is false, GridCol is left
                    ' untouched, and the caller's layout must not reserve a column for these
                    ' codes.
                    If ShowTransientFeatures() Then
                        GridCol = GridCol + 1
                        .Col = GridCol
                        .Text = "Transient" & vbCrLf & "Model"
                        SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                        .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    End If
                Case 122
                    If ShowTransientFeatures() Then
                        GridCol = GridCol + 1
                        .Col = GridCol
                        .Text = "First Transient" & vbCrLf & "Data Exists"
                        SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                        .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    End If
                Case 123
                    If ShowTransientFeatures() Then
                        GridCol = GridCol + 1
                        .Col = GridCol
                        .Text = "Second Transient" & vbCrLf & "Data Exists"
                        SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                        .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    End If
                Case 124
                    If ShowTransientFeatures() Then
                        GridCol = GridCol + 1
                        .Col = GridCol
                        .Text = "Absolute" & vbCrLf & "Transient Data"
                        SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                        .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    End If
                Case 125
                    If ShowTransientFeatures() Then
                        GridCol = GridCol + 1
                        .Col = GridCol
                        .Text = "Transient" & vbCrLf & "Special Condition"
                        SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                        .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    End If
                Case 126
                    If ShowTransientFeatures() Then
                        GridCol = GridCol + 1
                        .Col = GridCol
                        .Text = "Repeat" & vbCrLf & "Transient"
                        SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                        .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    End If
                Case 127
                    If ShowTransientFeatures() Then
                        GridCol = GridCol + 1
                        .Col = GridCol
                        .Text = "Transient" & vbCrLf & "Start"
                        SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                        .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    End If
                Case 128
                    If ShowTransientFeatures() Then
                        GridCol = GridCol + 1
                        .Col = GridCol
                        .Text = "First" & vbCrLf & "Event"
                        SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                        .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    End If
                Case 129
                    If ShowTransientFeatures() Then
                        GridCol = GridCol + 1
                        .Col = GridCol
                        .Text = "Second" & vbCrLf & "Event"
                        SetGridColAlignment(LocalGrid, TextAlignEnum.RightBottom, GridCol, 1, TextAlignEnum.CenterTop)
                        .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                    End If
                ' Sizing and cost columns come last in this Select, but the order of columns on
                ' screen follows the order in which the caller passes codes, not the order of
                ' these cases.
                Case 112
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Sizing" & vbCrLf & "Level"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.CenterBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
                Case 113
                    GridCol = GridCol + 1
                    .Col = GridCol
                    .Text = "Jct. Cost" & vbCrLf & "Library"
                    SetGridColAlignment(LocalGrid, TextAlignEnum.LeftBottom, GridCol, 1, TextAlignEnum.CenterTop)
                    .FixedAlignment(GridCol) = AlignmentSettings.flexAlignCenterTop
            End Select
        End With
    End Sub

    '#######################################################################################
    '### METHODS  ##########################################################################
    '#######################################################################################

    Public Sub ClearAllJctTypeMDParams()
        ' Same error handling as the header routine: in EXE_Mode a failure is skipped rather than
        ' raised.
        If EXE_Mode Then On Error Resume Next
        ' Loops that run from 1 to this count do nothing after the reset, so the emptied list
        ' reads as having no parameters.
        mvarNumMDParameters = 0
        ' The array is reallocated with indices 0 and 1 rather than erased, so later code can
        ' still index it, but every old entry is discarded.
        ReDim mvarMDParameters(1)
    End Sub

    ''' <summary>
    ''' Replaces this object's parameter list with the one held by the shared tank object, keeping
    ''' the same 1-based layout.
    ''' </summary>
    Public Sub TransferMDSettings()
        If EXE_Mode Then On Error Resume Next
        Dim JT As Tank
        Dim i As Integer
        ' The source is the shared tank object held in AllJctTypeObj, so every tank that calls
        ' this picks up the same parameter list.
        JT = AllJctTypeObj.JTank
        mvarNumMDParameters = JT.NumMDParams
        ' ReDim without Preserve drops the current entries before the copy. Bounds run from 0 to
        ' the count, and only 1 through the count are filled, so index 0 stays unused. If the
        ' count is 0, the array keeps just index 0 and the loop below does not run.
        ReDim mvarMDParameters(mvarNumMDParameters)
        ' Entries are copied one at a time through MDParam, so position i here holds the same code
        ' as position i in the source. For example, a source count of 4 gives entries 1 to 4 in
        ' the same order.
        For i = 1 To mvarNumMDParameters
            mvarMDParameters(i) = JT.MDParam(i)
        Next
        ' Only the local reference is cleared. The shared object itself stays in AllJctTypeObj.
        JT = Nothing
    End Sub

End Class
