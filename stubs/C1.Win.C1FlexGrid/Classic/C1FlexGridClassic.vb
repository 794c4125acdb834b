' Stand-in for the C1.Win.C1FlexGrid.Classic grid library (the classic-style grid), which can't be
' had here: the classic cell interface (Rows/Cols counts, TextMatrix, Cell(…), RowData, Row/Col,
' AddItem/RemoveItem, Clear, column widths and alignment) over the stand-in grid control; the
' cell editor (Editor, EditText, FinishEditing), Clear by flags, and the designer's style and
' word-wrap settings; the selection switches, the edit options and the merging settings
' (AllowMerging, MergeRow); the selected block (Row..RowSel, Col..ColSel) with Select, Clip and
' CellBackColor, hidden rows, the outline (subtotal rows with +/- boxes that collapse the rows
' below them), column numbers (ColData), LeftCol, column auto-sizing and the column-dragging setting.

Namespace C1.Win.C1FlexGrid.Classic

    ''' <summary>
    ''' The grid with the classic interface. Rows and columns are numbered from 0 and include the
    ''' fixed (header) rows and columns; a new grid has 50 rows, 10 columns, one fixed row and one
    ''' fixed column, and the current cell (1, 1).
    ''' </summary>
    Partial Public Class C1FlexGridClassic
        Inherits C1.Win.C1FlexGrid.C1FlexGridBase

        Private mEditable As EditableSettings = EditableSettings.flexEDNone

        '=== Size ===============================================================================

        ''' <summary>The number of rows, fixed rows included. Setting it adds or drops rows at the end.</summary>
        Public Property Rows As Integer
            Get
                Return RowCount
            End Get
            Set(ByVal Value As Integer)
                SetSize(Value, ColCount)
            End Set
        End Property

        ''' <summary>The number of columns, fixed columns included.</summary>
        Public Property Cols As Integer
            Get
                Return ColCount
            End Get
            Set(ByVal Value As Integer)
                SetSize(RowCount, Value)
            End Set
        End Property

        Public Property FixedRows As Integer
            Get
                Return FixedRowCount
            End Get
            Set(ByVal Value As Integer)
                FixedRowCount = Value
            End Set
        End Property

        Public Property FixedCols As Integer
            Get
                Return FixedColCount
            End Get
            Set(ByVal Value As Integer)
                FixedColCount = Value
            End Set
        End Property

        ''' <summary>
        ''' The designer's column description "count,fixed,…": the first number sets Cols and the
        ''' second FixedCols; the rest is not used by this stand-in.
        ''' </summary>
        Public Property ColumnInfo As String
            Get
                Return CStr(ColCount) & "," & CStr(FixedColCount) & ",0,0,0," & CStr(DefaultColWidth) & ",Columns:"
            End Get
            Set(ByVal Value As String)
                If Value Is Nothing Then Exit Property
                Dim Parts() As String = Value.Split(","c)
                Dim N As Integer
                If Parts.Length > 0 AndAlso Integer.TryParse(Parts(0), N) Then Cols = N
                If Parts.Length > 1 AndAlso Integer.TryParse(Parts(1), N) Then FixedCols = N
            End Set
        End Property

        ''' <summary>Adds a row at the end (or before row Index); Item holds the cell texts from
        ''' column 0 on, separated by tabs. Returns the new row.</summary>
        Public Function AddItem(ByVal Item As String, Optional ByVal Index As Integer = -1) As Row
            Dim R As Integer = InsertRow(Index)
            Dim Texts() As String = If(Item, "").Split(ControlChars.Tab)
            For C As Integer = 0 To Math.Min(Texts.Length, ColCount) - 1
                GetCell(R, C).Text = Texts(C)
            Next
            CellChanged()
            Return New Row(R)
        End Function

        ''' <summary>Removes row Index; the rows below move up.</summary>
        Public Sub RemoveItem(ByVal Index As Integer)
            DeleteRow(Index)
        End Sub

        ''' <summary>Clears text and/or formatting everywhere, in the scrollable cells only, or in the
        ''' current cell. Row numbers (RowData), sizes and column settings stay.</summary>
        Public Sub Clear(Optional ByVal Where As ClearWhereSettings = ClearWhereSettings.flexClearEverywhere,
                         Optional ByVal What As ClearWhatSettings = ClearWhatSettings.flexClearEverything)
            For R As Integer = 0 To RowCount - 1
                For C As Integer = 0 To ColCount - 1
                    Dim InRange As Boolean
                    Select Case Where
                        Case ClearWhereSettings.flexClearScrollable
                            InRange = Not IsFixedCell(R, C)
                        Case ClearWhereSettings.flexClearSelection
                            InRange = (R = Row AndAlso C = Col)
                        Case Else
                            InRange = True
                    End Select
                    If InRange Then
                        Dim Cell As CellInfo = GetCell(R, C)
                        If What <> ClearWhatSettings.flexClearFormatting Then Cell.Text = ""
                        If What <> ClearWhatSettings.flexClearText Then Cell.ClearFormatting()
                    End If
                Next
            Next
            EndEdit(False)
            CellChanged()
        End Sub

        '=== Cells ==============================================================================

        ''' <summary>The text of cell (Row, Col).</summary>
        Public Property TextMatrix(ByVal Row As Integer, ByVal Col As Integer) As String
            Get
                Return GetCellText(Row, Col)
            End Get
            Set(ByVal Value As String)
                SetCellText(Row, Col, Value)
            End Set
        End Property

        ''' <summary>The text of the current cell (Row, Col).</summary>
        Public Overrides Property Text As String
            Get
                If Not IsCell(CursorRow, CursorCol) Then Return ""
                Return GetCellText(CursorRow, CursorCol)
            End Get
            Set(ByVal Value As String)
                If Not IsCell(CursorRow, CursorCol) Then Exit Property
                SetCellText(CursorRow, CursorCol, Value)
            End Set
        End Property

        ''' <summary>
        ''' One property of cell (Row1, Col1), or sets it for every cell of the block Row1..Row2,
        ''' Col1..Col2 (a text with tabs is spread over the block's cells, see BlockText). The value's kind depends on the property, as in the library: String for
        ''' flexcpText, CellCheckedSettings for flexcpChecked, AlignmentSettings for flexcpAlignment,
        ''' PictureAlignmentSettings for flexcpPictureAlignment, Color for the colours.
        ''' </summary>
        Public Property Cell(ByVal Setting As CellPropertySettings, ByVal Row1 As Integer, ByVal Col1 As Integer,
                             Optional ByVal Row2 As Integer = -1, Optional ByVal Col2 As Integer = -1) As Object
            Get
                Dim Info As CellInfo = GetCell(Row1, Col1)
                Select Case Setting
                    Case CellPropertySettings.flexcpText
                        Return Info.Text
                    Case CellPropertySettings.flexcpChecked
                        Return CType(Info.Checked, CellCheckedSettings)
                    Case CellPropertySettings.flexcpAlignment
                        Return ToAlignmentSettings(EffectiveAlignment(Row1, Col1))
                    Case CellPropertySettings.flexcpPictureAlignment
                        Return CType(Info.PictureAlignment, PictureAlignmentSettings)
                    Case CellPropertySettings.flexcpBackColor
                        Return Info.BackColor
                    Case CellPropertySettings.flexcpForeColor
                        Return Info.ForeColor
                    Case Else
                        Throw New ArgumentOutOfRangeException("Setting")
                End Select
            End Get
            Set(ByVal Value As Object)
                If Row2 < 0 Then Row2 = Row1
                If Col2 < 0 Then Col2 = Col1
                For R As Integer = Math.Min(Row1, Row2) To Math.Max(Row1, Row2)
                    For C As Integer = Math.Min(Col1, Col2) To Math.Max(Col1, Col2)
                        Dim Info As CellInfo = GetCell(R, C)
                        Select Case Setting
                            Case CellPropertySettings.flexcpText
                                Info.Text = BlockText(If(Value Is Nothing, "", CStr(Value)), R - Math.Min(Row1, Row2), C - Math.Min(Col1, Col2))
                            Case CellPropertySettings.flexcpChecked
                                Info.Checked = CInt(Value)
                            Case CellPropertySettings.flexcpAlignment
                                Info.Alignment = CInt(ToTextAlign(CType(CInt(Value), AlignmentSettings)))
                            Case CellPropertySettings.flexcpPictureAlignment
                                Info.PictureAlignment = CInt(Value)
                            Case CellPropertySettings.flexcpBackColor
                                Info.BackColor = If(Value Is Nothing, Color.Empty, CType(Value, Color))
                            Case CellPropertySettings.flexcpForeColor
                                Info.ForeColor = If(Value Is Nothing, Color.Empty, CType(Value, Color))
                            Case Else
                                Throw New ArgumentOutOfRangeException("Setting")
                        End Select
                    Next
                Next
                CellChanged()
            End Set
        End Property

        ''' <summary>
        ''' The text a block's cell (Line, Column) gets from a text set on the whole block: text with
        ''' tabs and carriage returns is spread over the block as Clip spreads it ("" where it runs
        ''' short); other text goes into every cell.
        ''' </summary>
        Private Shared Function BlockText(ByVal Text As String, ByVal Line As Integer, ByVal Column As Integer) As String
            If Text.IndexOf(ControlChars.Tab) < 0 AndAlso Text.IndexOf(ControlChars.Cr) < 0 Then Return Text
            Dim Lines() As String = Text.Replace(vbCrLf, vbCr).Split(ControlChars.Cr)
            If Line >= Lines.Length Then Return ""
            Dim Texts() As String = Lines(Line).Split(ControlChars.Tab)
            Return If(Column < Texts.Length, Texts(Column), "")
        End Function

        ''' <summary>The number the program keeps with a row (an index of what the row shows).</summary>
        Public Property RowData(ByVal Row As Integer) As Integer
            Get
                Return GetRow(Row).Data
            End Get
            Set(ByVal Value As Integer)
                GetRow(Row).Data = Value
            End Set
        End Property

        '=== Current cell and scrolling =========================================================

        ''' <summary>The current row; changing it raises RowColChange.</summary>
        Public Property Row As Integer
            Get
                Return CursorRow
            End Get
            Set(ByVal Value As Integer)
                CursorRow = Value
            End Set
        End Property

        ''' <summary>The current column; changing it raises RowColChange.</summary>
        Public Property Col As Integer
            Get
                Return CursorCol
            End Get
            Set(ByVal Value As Integer)
                CursorCol = Value
            End Set
        End Property

        ''' <summary>The first scrollable row shown.</summary>
        Public Property TopRow As Integer
            Get
                Return TopRowCore
            End Get
            Set(ByVal Value As Integer)
                TopRowCore = Value
            End Set
        End Property

        ''' <summary>The last row shown (at least partly).</summary>
        Public ReadOnly Property BottomRow As Integer
            Get
                Return BottomRowCore
            End Get
        End Property

        '=== Columns and rows ===================================================================

        ''' <summary>The alignment of the scrollable cells of column Col.</summary>
        Public Property ColAlignment(ByVal Col As Integer) As AlignmentSettings
            Get
                Return ToAlignmentSettings(GetCol(Col).Alignment)
            End Get
            Set(ByVal Value As AlignmentSettings)
                GetCol(Col).Alignment = ToTextAlign(Value)
                CellChanged()
            End Set
        End Property

        ''' <summary>The alignment of the fixed (header) cells of column Col.</summary>
        Public Property FixedAlignment(ByVal Col As Integer) As AlignmentSettings
            Get
                Return ToAlignmentSettings(GetCol(Col).FixedAlignment)
            End Get
            Set(ByVal Value As AlignmentSettings)
                GetCol(Col).FixedAlignment = ToTextAlign(Value)
                CellChanged()
            End Set
        End Property

        ''' <summary>The width of column Col in pixels (-1 = the default width).</summary>
        Public Property ColWidth(ByVal Col As Integer) As Integer
            Get
                Return ColWidthOf(Col)
            End Get
            Set(ByVal Value As Integer)
                GetCol(Col).Width = Value
                ModelChanged()
            End Set
        End Property

        ''' <summary>The height of row Row in pixels (-1 = the default height).</summary>
        Public Property RowHeight(ByVal Row As Integer) As Integer
            Get
                Return RowHeightOf(Row)
            End Get
            Set(ByVal Value As Integer)
                GetRow(Row).Height = Value
                ModelChanged()
            End Set
        End Property

        ''' <summary>
        ''' The choices of column Col's cells. "..." gives each cell a button that raises
        ''' CellButtonClick; "" none. Other lists are kept but not offered by this stand-in.
        ''' </summary>
        Public Property ColComboList(ByVal Col As Integer) As String
            Get
                Return GetCol(Col).ComboList
            End Get
            Set(ByVal Value As String)
                GetCol(Col).ComboList = If(Value, "")
                CellChanged()
            End Set
        End Property

        ''' <summary>Widens or narrows columns Col1..Col2 (only Col1 when Col2 is left out) to fit their text.</summary>
        Public Shadows Sub AutoSize(ByVal Col1 As Integer, Optional ByVal Col2 As Integer = -1)
            AutoSizeCols(Col1, If(Col2 < 0, Col1, Col2))
        End Sub

        ''' <summary>Sets the height of row Row to fit its tallest (multi-line) cell.</summary>
        Public Sub AutoSizeRow(ByVal Row As Integer)
            AutoSizeRows(Row, Row)
        End Sub

        '=== Behaviour ==========================================================================

        ''' <summary>Whether the user may tick check boxes and edit cell text.</summary>
        Public Property Editable As EditableSettings
            Get
                Return mEditable
            End Get
            Set(ByVal Value As EditableSettings)
                mEditable = Value
                AllowEditing = (Value <> EditableSettings.flexEDNone)
            End Set
        End Property

        ''' <summary>Painting on or off while many cells are set.</summary>
        Public Property Redraw As Boolean
            Get
                Return RedrawEnabled
            End Get
            Set(ByVal Value As Boolean)
                RedrawEnabled = Value
            End Set
        End Property

        Public Property OutlineCol As Integer = -1

        '=== Alignment names ====================================================================

        ''' <summary>The grid alignment for a classic alignment (same numbers; "general" is general-center).</summary>
        Private Shared Function ToTextAlign(ByVal Value As AlignmentSettings) As C1.Win.C1FlexGrid.TextAlignEnum
            If Value = AlignmentSettings.flexAlignGeneral Then Return C1.Win.C1FlexGrid.TextAlignEnum.GeneralCenter
            Return CType(CInt(Value), C1.Win.C1FlexGrid.TextAlignEnum)
        End Function

        Private Shared Function ToAlignmentSettings(ByVal Value As C1.Win.C1FlexGrid.TextAlignEnum) As AlignmentSettings
            If Value >= C1.Win.C1FlexGrid.TextAlignEnum.GeneralTop Then Return AlignmentSettings.flexAlignGeneral
            Return CType(CInt(Value), AlignmentSettings)
        End Function

        Private mStyleInfo As String = ""
        Private mWordWrap As Boolean

        ''' <summary>The control that edits a cell (a text box); shown only while a cell is edited.</summary>
        Public ReadOnly Property Editor As Control
            Get
                Return EditorBox
            End Get
        End Property

        ''' <summary>The text in the cell editor while a cell is edited; "" otherwise.</summary>
        Public Property EditText As String
            Get
                If Not IsEditing Then Return ""
                Return EditorBox.Text
            End Get
            Set(ByVal Value As String)
                If IsEditing Then EditorBox.Text = Value
            End Set
        End Property

        ''' <summary>Ends the edit of the current cell, writing its text (after ValidateEdit).</summary>
        Public Sub FinishEditing()
            EndEdit(True)
        End Sub

        ''' <summary>Clears the grid's cells: Content the text, Style the formatting (All both).</summary>
        Public Sub Clear(ByVal Flags As C1.Win.C1FlexGrid.ClearFlags)
            Dim What As ClearWhatSettings
            If (Flags And C1.Win.C1FlexGrid.ClearFlags.Content) <> 0 And (Flags And C1.Win.C1FlexGrid.ClearFlags.Style) <> 0 Then
                What = ClearWhatSettings.flexClearEverything
            ElseIf (Flags And C1.Win.C1FlexGrid.ClearFlags.Style) <> 0 Then
                What = ClearWhatSettings.flexClearFormatting
            ElseIf (Flags And C1.Win.C1FlexGrid.ClearFlags.Content) <> 0 Then
                What = ClearWhatSettings.flexClearText
            Else
                Exit Sub
            End If
            Clear(ClearWhereSettings.flexClearEverywhere, What)
        End Sub

        ''' <summary>The designer's cell styles, kept as given; the grid draws with its own styles.</summary>
        Public Property StyleInfo As String
            Get
                Return mStyleInfo
            End Get
            Set(ByVal Value As String)
                mStyleInfo = If(Value, "")
            End Set
        End Property

        ''' <summary>Kept for the designer: texts with line breaks are always drawn on several lines.</summary>
        Public Property WordWrap As Boolean
            Get
                Return mWordWrap
            End Get
            Set(ByVal Value As Boolean)
                mWordWrap = Value
            End Set
        End Property

        Private mMergeRows As New HashSet(Of Integer)

        ''' <summary>True: a click on a fixed cell selects its whole row or column. Kept as set.</summary>
        Public Property AllowBigSelection As Boolean = True

        ''' <summary>True: the user may select a range of cells. Kept as set.</summary>
        Public Property AllowSelection As Boolean = True

        ''' <summary>How cells are edited (EditFlags). Kept as set.</summary>
        Public Property EditOptions As C1.Win.C1FlexGrid.EditFlags = C1.Win.C1FlexGrid.EditFlags.All

        ''' <summary>Which cells with equal text may be merged. Kept as set: the stand-in draws every cell alone.</summary>
        Public Property AllowMerging As C1.Win.C1FlexGrid.AllowMergingEnum = C1.Win.C1FlexGrid.AllowMergingEnum.None

        ''' <summary>True: equal neighbouring cells of row Row may merge (as AllowMerging allows).</summary>
        Public Property MergeRow(ByVal Row As Integer) As Boolean
            Get
                Return mMergeRows.Contains(Row)
            End Get
            Set(ByVal Value As Boolean)
                If Value Then mMergeRows.Add(Row) Else mMergeRows.Remove(Row)
            End Set
        End Property

        Private mRowSel As Integer = 1
        Private mColSel As Integer = 1
        Private mSelecting As Boolean
        Private ReadOnly mColData As New Dictionary(Of Integer, Double)
        Private Const OutlineBoxSize As Integer = 9

        Public Sub New()
            MyBase.New()
            AddHandler RowColChange, AddressOf ResetSelection
            mRowSel = CursorRow
            mColSel = CursorCol
        End Sub

        ''' <summary>A new current cell starts a new selection of that cell alone.</summary>
        Private Sub ResetSelection(ByVal sender As Object, ByVal e As EventArgs)
            mRowSel = CursorRow
            mColSel = CursorCol
        End Sub

        '=== Selection ==========================================================================

        ''' <summary>The row at the other end of the selected block from Row (above or below it).</summary>
        Public Property RowSel As Integer
            Get
                Return mRowSel
            End Get
            Set(ByVal Value As Integer)
                If Value < -1 OrElse Value >= RowCount Then Throw New ArgumentOutOfRangeException("RowSel")
                mRowSel = Value
                CellChanged()
            End Set
        End Property

        ''' <summary>The column at the other end of the selected block from Col (left or right of it).</summary>
        Public Property ColSel As Integer
            Get
                Return mColSel
            End Get
            Set(ByVal Value As Integer)
                If Value < -1 OrElse Value >= ColCount Then Throw New ArgumentOutOfRangeException("ColSel")
                mColSel = Value
                CellChanged()
            End Set
        End Property

        ''' <summary>Makes (Row1, Col1) the current cell and selects the block to (Row2, Col2); left out, the cell alone.</summary>
        Public Overloads Sub [Select](ByVal Row1 As Integer, ByVal Col1 As Integer, Optional ByVal Row2 As Integer = -1, Optional ByVal Col2 As Integer = -1)
            Row = Row1
            Col = Col1
            RowSel = If(Row2 < 0, Row1, Row2)
            ColSel = If(Col2 < 0, Col1, Col2)
        End Sub

        ''' <summary>The selected block's first and last row and column, in order.</summary>
        Private Sub SelectedBlock(ByRef R1 As Integer, ByRef C1 As Integer, ByRef R2 As Integer, ByRef C2 As Integer)
            R1 = Math.Min(CursorRow, mRowSel) : R2 = Math.Max(CursorRow, mRowSel)
            C1 = Math.Min(CursorCol, mColSel) : C2 = Math.Max(CursorCol, mColSel)
        End Sub

        ''' <summary>
        ''' The text of the selected block, cells separated by tabs and rows by carriage returns.
        ''' Setting it fills the block from its top left cell with such text (what does not fit is dropped).
        ''' </summary>
        Public Property Clip As String
            Get
                Dim R1, C1, R2, C2 As Integer
                SelectedBlock(R1, C1, R2, C2)
                If R1 < 0 OrElse C1 < 0 Then Return ""
                Dim Text As New System.Text.StringBuilder
                For R As Integer = R1 To R2
                    If R > R1 Then Text.Append(ControlChars.Cr)
                    For C As Integer = C1 To C2
                        If C > C1 Then Text.Append(ControlChars.Tab)
                        Text.Append(GetCellText(R, C))
                    Next
                Next
                Return Text.ToString
            End Get
            Set(ByVal Value As String)
                Dim R1, C1, R2, C2 As Integer
                SelectedBlock(R1, C1, R2, C2)
                If R1 < 0 OrElse C1 < 0 Then Exit Property
                Dim Lines() As String = If(Value, "").Replace(vbCrLf, vbCr).Split(ControlChars.Cr)
                For i As Integer = 0 To Math.Min(Lines.Length - 1, R2 - R1)
                    Dim Texts() As String = Lines(i).Split(ControlChars.Tab)
                    For j As Integer = 0 To Math.Min(Texts.Length - 1, C2 - C1)
                        GetCell(R1 + i, C1 + j).Text = Texts(j)
                    Next
                Next
                CellChanged()
            End Set
        End Property

        ''' <summary>The back colour of the current cell; setting it colours the whole selected block.</summary>
        Public Property CellBackColor As Color
            Get
                If Not IsCell(CursorRow, CursorCol) Then Return Color.Empty
                Return GetCell(CursorRow, CursorCol).BackColor
            End Get
            Set(ByVal Value As Color)
                Dim R1, C1, R2, C2 As Integer
                SelectedBlock(R1, C1, R2, C2)
                If R1 < 0 OrElse C1 < 0 Then Exit Property
                For R As Integer = R1 To R2
                    For C As Integer = C1 To C2
                        GetCell(R, C).BackColor = Value
                    Next
                Next
                CellChanged()
            End Set
        End Property

        '=== Rows, columns, scrolling ===========================================================

        ''' <summary>The first scrollable column shown.</summary>
        Public Property LeftCol As Integer
            Get
                Return LeftColCore
            End Get
            Set(ByVal Value As Integer)
                LeftColCore = Value
            End Set
        End Property

        ''' <summary>Whether row Row is hidden.</summary>
        Public Property RowHidden(ByVal Row As Integer) As Boolean
            Get
                Return GetRow(Row).Hidden
            End Get
            Set(ByVal Value As Boolean)
                SetRowHidden(Row, Value)
            End Set
        End Property

        ''' <summary>A number the program keeps with column Col (a unit index or a conversion factor).</summary>
        Public Property ColData(ByVal Col As Integer) As Double
            Get
                Dim Value As Double
                If mColData.TryGetValue(Col, Value) Then Return Value
                Return 0
            End Get
            Set(ByVal Value As Double)
                GetCol(Col)
                mColData(Col) = Value
            End Set
        End Property

        ''' <summary>Sets the width of column Col to fit its text.</summary>
        Public Sub AutoSizeCol(ByVal Col As Integer)
            AutoSizeCols(Col, Col)
        End Sub

        ''' <summary>Sets the width of every column to fit its text.</summary>
        Public Overloads Sub AutoSizeCols()
            AutoSizeCols(0, ColCount - 1)
        End Sub

        ''' <summary>Whether the user may drag columns or rows. Kept only; this stand-in does not drag.</summary>
        Public Property AllowDragging As C1.Win.C1FlexGrid.AllowDraggingEnum = C1.Win.C1FlexGrid.AllowDraggingEnum.None

        '=== Outline ============================================================================

        ''' <summary>How the outline is drawn in column OutlineCol (0 when OutlineCol is -1).</summary>
        Public Property OutlineBar As OutlineBarSettings = OutlineBarSettings.flexOutlineBarNone

        ''' <summary>Whether row Row is a subtotal (outline node) row: the rows below it, up to the next
        ''' subtotal row, are its children.</summary>
        Public Property IsSubtotal(ByVal Row As Integer) As Boolean
            Get
                Return GetRow(Row).Subtotal
            End Get
            Set(ByVal Value As Boolean)
                GetRow(Row).Subtotal = Value
                If Not Value Then GetRow(Row).Collapsed = False
                CellChanged()
            End Set
        End Property

        ''' <summary>A subtotal row's state; collapsing hides its child rows, expanding shows them.</summary>
        Public Property IsCollapsed(ByVal Row As Integer) As CollapsedSettings
            Get
                Return If(GetRow(Row).Collapsed, CollapsedSettings.flexOutlineCollapsed, CollapsedSettings.flexOutlineExpanded)
            End Get
            Set(ByVal Value As CollapsedSettings)
                Dim Info As RowInfo = GetRow(Row)
                If Not Info.Subtotal Then Exit Property
                Info.Collapsed = (Value = CollapsedSettings.flexOutlineCollapsed)
                Dim R As Integer = Row + 1
                Do While R < RowCount AndAlso Not GetRow(R).Subtotal
                    SetRowHidden(R, Info.Collapsed)
                    R += 1
                Loop
                CellChanged()
            End Set
        End Property

        Private ReadOnly Property OutlineColumn As Integer
            Get
                Return If(OutlineCol < 0, 0, OutlineCol)
            End Get
        End Property

        ''' <summary>The +/- box of a subtotal row's outline cell.</summary>
        Private Function OutlineBox(ByVal CellRect As Rectangle) As Rectangle
            Return New Rectangle(CellRect.Left + 2, CellRect.Top + (CellRect.Height - OutlineBoxSize) \ 2, OutlineBoxSize, OutlineBoxSize)
        End Function

        '=== Painting and mouse =================================================================

        ''' <summary>A subtotal row's outline cell draws its text right of the +/- box.</summary>
        Protected Overrides Function TextIndent(ByVal Row As Integer, ByVal Col As Integer) As Integer
            If OutlineBar <> OutlineBarSettings.flexOutlineBarNone AndAlso Col = OutlineColumn AndAlso GetRow(Row).Subtotal Then Return OutlineBoxSize + 3
            Return 0
        End Function

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim R1, C1, R2, C2 As Integer
            SelectedBlock(R1, C1, R2, C2)
            If R1 >= 0 AndAlso C1 >= 0 AndAlso (R1 <> R2 OrElse C1 <> C2) Then
                Using Shade As New SolidBrush(Color.FromArgb(70, SystemColors.Highlight))
                    For R As Integer = R1 To R2
                        For C As Integer = C1 To C2
                            Dim Rect As Rectangle = CellRectangle(R, C)
                            If Not Rect.IsEmpty AndAlso Rect.Height > 0 Then e.Graphics.FillRectangle(Shade, Rect)
                        Next
                    Next
                End Using
            End If
            If OutlineBar = OutlineBarSettings.flexOutlineBarNone OrElse OutlineColumn >= ColCount Then Exit Sub
            For R As Integer = 0 To RowCount - 1
                If Not GetRow(R).Subtotal OrElse GetRow(R).Hidden Then Continue For
                Dim Rect As Rectangle = CellRectangle(R, OutlineColumn)
                If Rect.IsEmpty OrElse Rect.Height < OutlineBoxSize Then Continue For
                Dim Box As Rectangle = OutlineBox(Rect)
                e.Graphics.FillRectangle(SystemBrushes.Window, Box)
                e.Graphics.DrawRectangle(SystemPens.ControlDark, Box)
                Dim Mid As Integer = Box.Top + OutlineBoxSize \ 2
                e.Graphics.DrawLine(SystemPens.ControlText, Box.Left + 2, Mid, Box.Right - 2, Mid)
                If GetRow(R).Collapsed Then
                    Dim Centre As Integer = Box.Left + OutlineBoxSize \ 2
                    e.Graphics.DrawLine(SystemPens.ControlText, Centre, Box.Top + 2, Centre, Box.Bottom - 2)
                End If
            Next
        End Sub

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If e.Button = MouseButtons.Left AndAlso OutlineBar <> OutlineBarSettings.flexOutlineBarNone Then
                Dim Hit As Point = HitTest(e.Location)
                If Hit.Y >= 0 AndAlso Hit.X = OutlineColumn AndAlso GetRow(Hit.Y).Subtotal Then
                    If OutlineBox(CellRectangle(Hit.Y, Hit.X)).Contains(e.Location) Then
                        IsCollapsed(Hit.Y) = If(GetRow(Hit.Y).Collapsed, CollapsedSettings.flexOutlineExpanded, CollapsedSettings.flexOutlineCollapsed)
                        Exit Sub
                    End If
                End If
            End If
            MyBase.OnMouseDown(e)
            mSelecting = (e.Button = MouseButtons.Left)
        End Sub

        ''' <summary>Dragging with the left button down extends the selection to the cell under the mouse.</summary>
        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If Not mSelecting OrElse e.Button <> MouseButtons.Left Then Exit Sub
            Dim Hit As Point = HitTest(e.Location)
            If Hit.Y < FixedRowCount OrElse Hit.X < FixedColCount Then Exit Sub
            If Hit.Y <> mRowSel OrElse Hit.X <> mColSel Then
                mRowSel = Hit.Y
                mColSel = Hit.X
                CellChanged()
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            mSelecting = False
        End Sub

    End Class

End Namespace
