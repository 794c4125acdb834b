' Stand-in for the C1.Win.C1FlexGrid grid library, which can't be had here: the enums the
' program sets on its grids, with the merging and edit option enums and those the output tables
' use (column dragging, check box states). The numbers follow the library's own numbering. The
' designer stores edit options as one combined number.

Namespace C1.Win.C1FlexGrid

    ''' <summary>Where a cell's text sits: three across by three down, or "general" (numbers right,
    ''' other text left).</summary>
    Public Enum TextAlignEnum
        LeftTop = 0
        LeftCenter = 1
        LeftBottom = 2
        CenterTop = 3
        CenterCenter = 4
        CenterBottom = 5
        RightTop = 6
        RightCenter = 7
        RightBottom = 8
        GeneralTop = 9
        GeneralCenter = 10
        GeneralBottom = 11
    End Enum

    ''' <summary>Whether clicking a column header sorts the grid. The stand-in keeps the setting only.</summary>
    Public Enum AllowSortingEnum
        None = 0
        Free = 1
        SingleColumn = 2
        RestrictedGroup = 3
        MultiColumn = 4
    End Enum

    ''' <summary>When the current cell is painted highlighted.</summary>
    Public Enum HighLightEnum
        Never = 0
        Always = 1
        WithFocus = 2
    End Enum

    ''' <summary>When the cell buttons of a column with a button list are shown.</summary>
    Public Enum ShowButtonsEnum
        WhenEditing = 0
        Always = 1
        WithFocus = 2
    End Enum

    ''' <summary>Where a sort glyph is shown in a header. The stand-in keeps the setting only.</summary>
    Public Enum ShowSortPositionEnum
        None = 0
        Left = 1
        Right = 2
    End Enum

    ''' <summary>Which cells with equal text may be merged.</summary>
    Public Enum AllowMergingEnum
        None = 0
        Free = 1
        RestrictRows = 2
        RestrictCols = 3
        RestrictAll = 4
        FixedOnly = 5
        Spill = 6
        Custom = 7
        Nodes = 8
    End Enum

    ''' <summary>Edit options, combined as flags.</summary>
    <Flags>
    Public Enum EditFlags
        None = 0
        AutoSearch = 1
        MultiCheck = 2
        CycleOnDoubleClick = 4
        UseNumericEditor = 8
        DelayedCommit = 16
        ExitOnLeftRightKeys = 32
        EditOnRequest = 64
        All = 127
    End Enum

    ''' <summary>Whether the user may drag columns or rows to new places. The stand-in keeps the setting only.</summary>
    Public Enum AllowDraggingEnum
        None = 0
        Columns = 1
        Rows = 2
        Both = 3
    End Enum

    ''' <summary>A check box state: none, ticked, clear, and the three-state forms.</summary>
    Public Enum CheckEnum
        None = 0
        Checked = 1
        Unchecked = 2
        TSChecked = 3
        TSUnchecked = 4
        TSGrayed = 5
    End Enum

End Namespace
