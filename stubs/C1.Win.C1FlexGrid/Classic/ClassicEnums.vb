' Stand-in for the C1.Win.C1FlexGrid.Classic grid library (the classic-style grid), which can't be
' had here: the enums of its cell interface, outline (subtotal rows) and painting settings. The
' numbers follow the library's own numbering.

Namespace C1.Win.C1FlexGrid.Classic

    ''' <summary>Alignment of the text in a column or its header cells.</summary>
    Public Enum AlignmentSettings
        flexAlignLeftTop = 0
        flexAlignLeftCenter = 1
        flexAlignLeftBottom = 2
        flexAlignCenterTop = 3
        flexAlignCenterCenter = 4
        flexAlignCenterBottom = 5
        flexAlignRightTop = 6
        flexAlignRightCenter = 7
        flexAlignRightBottom = 8
        flexAlignGeneral = 9
    End Enum

    ''' <summary>The cell property that Cell(…) reads or writes.</summary>
    Public Enum CellPropertySettings
        flexcpText = 0
        flexcpAlignment = 2
        flexcpPictureAlignment = 4
        flexcpChecked = 5
        flexcpBackColor = 6
        flexcpForeColor = 7
    End Enum

    ''' <summary>A cell's check box: none, ticked or clear.</summary>
    Public Enum CellCheckedSettings
        flexNoCheckbox = 0
        flexChecked = 1
        flexUnchecked = 2
    End Enum

    ''' <summary>Where a cell's picture (its check box) sits.</summary>
    Public Enum PictureAlignmentSettings
        flexPicAlignLeftTop = 0
        flexPicAlignLeftCenter = 1
        flexPicAlignLeftBottom = 2
        flexPicAlignCenterTop = 3
        flexPicAlignCenterCenter = 4
        flexPicAlignCenterBottom = 5
        flexPicAlignRightTop = 6
        flexPicAlignRightCenter = 7
        flexPicAlignRightBottom = 8
    End Enum

    ''' <summary>Which cells Clear works on.</summary>
    Public Enum ClearWhereSettings
        flexClearEverywhere = 0
        flexClearScrollable = 1
        flexClearSelection = 2
    End Enum

    ''' <summary>What Clear removes: everything, the text only, or the formatting only.</summary>
    Public Enum ClearWhatSettings
        flexClearEverything = 0
        flexClearText = 1
        flexClearFormatting = 2
    End Enum

    ''' <summary>Whether the user may edit cells (text and check boxes).</summary>
    Public Enum EditableSettings
        flexEDNone = 0
        flexEDKbd = 1
        flexEDKbdMouse = 2
    End Enum

    ''' <summary>Painting while cells are set: off, at once, or buffered (on).</summary>
    Public Enum RedrawSettings
        flexRDNone = 0
        flexRDDirect = 1
        flexRDBuffered = 2
    End Enum

    ''' <summary>How the outline (the +/- boxes of subtotal rows) is drawn; None draws none.</summary>
    Public Enum OutlineBarSettings
        flexOutlineBarNone = 0
        flexOutlineBarComplete = 1
        flexOutlineBarSimple = 2
        Simple = 2
        flexOutlineBarSymbols = 3
        flexOutlineBarCompleteLeaf = 4
        flexOutlineBarSymbolsLeaf = 5
    End Enum

    ''' <summary>A subtotal row's state: its rows shown (expanded) or hidden (collapsed).</summary>
    Public Enum CollapsedSettings
        flexOutlineExpanded = 0
        flexOutlineSubtotals = 1
        flexOutlineCollapsed = 2
    End Enum

End Namespace
