' Stand-in for the C1.Win.C1FlexGrid grid library, which can't be had here: the grid control
' itself, built on WinForms. It keeps its own cell model (rows, columns, fixed rows and columns,
' text, check boxes, alignment and colours per cell, a number per row), paints it, scrolls it,
' and lets the user pick cells, tick check boxes, edit text and press cell buttons. It also
' holds the events of the cell editor (set up, keys, validation, end of edit), the mouse-down
' that comes before the grid's own handling, the flags of Clear, and what a row keeps for the
' outline (subtotal rows that collapse the rows below them) and for hidden rows.
' The classic cell interface the program calls is C1.Win.C1FlexGrid.Classic.C1FlexGridClassic.

Namespace C1.Win.C1FlexGrid

    ''' <summary>
    ''' The grid control: a cell model and its painting and mouse/keyboard handling. Rows and
    ''' columns are numbered from 0; the first FixedRows rows and FixedCols columns are headers
    ''' that stay in place while the rest scrolls.
    ''' </summary>
    Partial Public Class C1FlexGridBase
        Inherits Control
        Implements System.ComponentModel.ISupportInitialize

        ''' <summary>One cell: its text and its own formatting (Nothing/-1 = the column's).</summary>
        Protected Class CellInfo
            Public Text As String = ""
            Public Checked As Integer = 0
            Public Alignment As Integer = -1
            Public PictureAlignment As Integer = 1
            Public BackColor As Color = Color.Empty
            Public ForeColor As Color = Color.Empty

            Public Sub ClearFormatting()
                Checked = 0
                Alignment = -1
                PictureAlignment = 1
                BackColor = Color.Empty
                ForeColor = Color.Empty
            End Sub
        End Class

        ''' <summary>One row: its cells, the number the program keeps with it and its height (-1 = default).</summary>
        Partial Protected Class RowInfo
            Public ReadOnly Cells As New List(Of CellInfo)
            Public Data As Integer
            Public Height As Integer = -1

            ''' <summary>The row is hidden (drawn with no height); SavedHeight is its height to restore.</summary>
            Public Hidden As Boolean
            Public SavedHeight As Integer = -1
            ''' <summary>The row is a subtotal (outline node) row; Collapsed hides the rows below it up to the next one.</summary>
            Public Subtotal As Boolean
            Public Collapsed As Boolean
        End Class

        ''' <summary>One column: width (-1 = default), alignment of its cells and header cells, button list.</summary>
        Protected Class ColInfo
            Public Width As Integer = -1
            Public Alignment As TextAlignEnum = TextAlignEnum.GeneralCenter
            Public FixedAlignment As TextAlignEnum = TextAlignEnum.GeneralCenter
            Public ComboList As String = ""
        End Class

        Protected ReadOnly RowList As New List(Of RowInfo)
        Protected ReadOnly ColList As New List(Of ColInfo)

        Private mFixedRows As Integer = 1
        Private mFixedCols As Integer = 1
        Private mRow As Integer = -1
        Private mCol As Integer = -1
        Private mTopRow As Integer = 1
        Private mLeftCol As Integer = 1
        Private mRedraw As Boolean = True
        Private mInitializing As Boolean

        Private ReadOnly VScroll As New VScrollBar
        Private ReadOnly HScroll As New HScrollBar
        Private WithEvents EditBox As New TextBox
        Private EditRow As Integer = -1
        Private EditCol As Integer = -1

        Private Const CheckSize As Integer = 13
        Private Const ButtonWidth As Integer = 16

        ''' <summary>Raised when the current cell (Row, Col) changes.</summary>
        Public Event RowColChange As EventHandler
        ''' <summary>Raised before a cell's text or check box is changed by the user; Cancel stops it.</summary>
        Public Event BeforeEdit As RowColEventHandler
        ''' <summary>Raised when the user presses a cell's "..." button.</summary>
        Public Event CellButtonClick As RowColEventHandler

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or
                     ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
            BackColor = SystemColors.Window
            VScroll.Dock = DockStyle.Right
            VScroll.Visible = False
            HScroll.Dock = DockStyle.Bottom
            HScroll.Visible = False
            EditBox.Visible = False
            EditBox.BorderStyle = BorderStyle.None
            Controls.Add(VScroll)
            Controls.Add(HScroll)
            Controls.Add(EditBox)
            AddHandler VScroll.ValueChanged, Sub() TopRowCore = VScroll.Value + mFixedRows
            AddHandler HScroll.ValueChanged, Sub() LeftColCore = HScroll.Value + mFixedCols
            SetSize(50, 10)
            mRow = 1
            mCol = 1
        End Sub

        '=== Settings kept for the designer and the program ====================================

        Public Property ExtendLastCol As Boolean
        Public Property GridColor As Color = Color.LightGray
        Public Property GridColorFixed As Color = SystemColors.ControlDark
        Public Property HighLight As HighLightEnum = HighLightEnum.Always
        Public Property ShowButtons As ShowButtonsEnum = ShowButtonsEnum.WhenEditing
        Public Property ShowSortPosition As ShowSortPositionEnum = ShowSortPositionEnum.None
        Public Property AllowSorting As AllowSortingEnum = AllowSortingEnum.None
        Public Property TreeColor As Color = Color.DarkGray
        Public Property NodeOpenPicture As Image
        Public Property NodeClosedPicture As Image
        ''' <summary>The user may tick check boxes and edit text (the classic Editable setting).</summary>
        Protected Property AllowEditing As Boolean

        ''' <summary>The default height of a row in pixels.</summary>
        Protected ReadOnly Property DefaultRowHeight As Integer
            Get
                Return Font.Height + 4
            End Get
        End Property

        Protected ReadOnly Property DefaultColWidth As Integer
            Get
                Return 64
            End Get
        End Property

        '=== Size of the model ==================================================================

        Protected ReadOnly Property RowCount As Integer
            Get
                Return RowList.Count
            End Get
        End Property

        Protected ReadOnly Property ColCount As Integer
            Get
                Return ColList.Count
            End Get
        End Property

        ''' <summary>Gives the grid NumRows rows and NumCols columns, keeping the cells that stay.</summary>
        Protected Sub SetSize(ByVal NumRows As Integer, ByVal NumCols As Integer)
            If NumRows < 0 Then NumRows = 0
            If NumCols < 0 Then NumCols = 0
            EndEdit(True)
            Do While RowList.Count > NumRows
                RowList.RemoveAt(RowList.Count - 1)
            Loop
            Do While RowList.Count < NumRows
                RowList.Add(New RowInfo)
            Loop
            Do While ColList.Count > NumCols
                ColList.RemoveAt(ColList.Count - 1)
            Loop
            Do While ColList.Count < NumCols
                ColList.Add(New ColInfo)
            Loop
            For Each R As RowInfo In RowList
                Do While R.Cells.Count > NumCols
                    R.Cells.RemoveAt(R.Cells.Count - 1)
                Loop
                Do While R.Cells.Count < NumCols
                    R.Cells.Add(New CellInfo)
                Loop
            Next
            If mFixedRows > NumRows Then mFixedRows = NumRows
            If mFixedCols > NumCols Then mFixedCols = NumCols
            KeepCursorInGrid()
            ModelChanged()
        End Sub

        Protected Property FixedRowCount As Integer
            Get
                Return mFixedRows
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then Value = 0
                If Value > RowList.Count Then SetSize(Value, ColList.Count)
                mFixedRows = Value
                KeepCursorInGrid()
                ModelChanged()
            End Set
        End Property

        Protected Property FixedColCount As Integer
            Get
                Return mFixedCols
            End Get
            Set(ByVal Value As Integer)
                If Value < 0 Then Value = 0
                If Value > ColList.Count Then SetSize(RowList.Count, Value)
                mFixedCols = Value
                KeepCursorInGrid()
                ModelChanged()
            End Set
        End Property

        ''' <summary>Inserts a row at Index (at the end when Index is out of range); returns its number.</summary>
        Protected Function InsertRow(ByVal Index As Integer) As Integer
            EndEdit(True)
            Dim R As New RowInfo
            For C As Integer = 1 To ColList.Count
                R.Cells.Add(New CellInfo)
            Next
            If Index < 0 OrElse Index > RowList.Count Then Index = RowList.Count
            RowList.Insert(Index, R)
            If mRow >= Index AndAlso mRow < RowList.Count - 1 AndAlso Index < RowList.Count - 1 Then mRow += 1
            KeepCursorInGrid()
            ModelChanged()
            Return Index
        End Function

        Protected Sub DeleteRow(ByVal Index As Integer)
            If Index < 0 OrElse Index >= RowList.Count Then Throw New ArgumentOutOfRangeException("Index")
            EndEdit(True)
            RowList.RemoveAt(Index)
            If Index < mFixedRows Then mFixedRows -= 1
            KeepCursorInGrid()
            ModelChanged()
        End Sub

        '=== Cells ==============================================================================

        ''' <summary>True when (Row, Col) is a cell of the grid.</summary>
        Protected Function IsCell(ByVal Row As Integer, ByVal Col As Integer) As Boolean
            Return RowList IsNot Nothing AndAlso Row >= 0 AndAlso Row < RowList.Count AndAlso Col >= 0 AndAlso Col < ColList.Count
        End Function

        Protected Function GetCell(ByVal Row As Integer, ByVal Col As Integer) As CellInfo
            If Row < 0 OrElse Row >= RowList.Count Then Throw New ArgumentOutOfRangeException("Row")
            If Col < 0 OrElse Col >= ColList.Count Then Throw New ArgumentOutOfRangeException("Col")
            Return RowList(Row).Cells(Col)
        End Function

        Protected Function GetRow(ByVal Row As Integer) As RowInfo
            If Row < 0 OrElse Row >= RowList.Count Then Throw New ArgumentOutOfRangeException("Row")
            Return RowList(Row)
        End Function

        Protected Function GetCol(ByVal Col As Integer) As ColInfo
            If Col < 0 OrElse Col >= ColList.Count Then Throw New ArgumentOutOfRangeException("Col")
            Return ColList(Col)
        End Function

        ''' <summary>The text of a cell; a value set for a cell being edited ends the edit.</summary>
        Protected Function GetCellText(ByVal Row As Integer, ByVal Col As Integer) As String
            Return GetCell(Row, Col).Text
        End Function

        Protected Sub SetCellText(ByVal Row As Integer, ByVal Col As Integer, ByVal Value As String)
            GetCell(Row, Col).Text = If(Value, "")
            CellChanged()
        End Sub

        Protected Function IsFixedCell(ByVal Row As Integer, ByVal Col As Integer) As Boolean
            Return Row < mFixedRows OrElse Col < mFixedCols
        End Function

        ''' <summary>The alignment a cell is drawn with: its own, else its column's (header or body).</summary>
        Protected Function EffectiveAlignment(ByVal Row As Integer, ByVal Col As Integer) As TextAlignEnum
            Dim Cell As CellInfo = GetCell(Row, Col)
            If Cell.Alignment >= 0 Then Return CType(Cell.Alignment, TextAlignEnum)
            If Row < mFixedRows Then Return ColList(Col).FixedAlignment
            Return ColList(Col).Alignment
        End Function

        ''' <summary>Repaints after a change to cell contents or formatting (unless painting is off).</summary>
        Protected Sub CellChanged()
            If mRedraw AndAlso Not mInitializing Then Invalidate()
        End Sub

        ''' <summary>Painting on (True) or off (False); turning it on repaints.</summary>
        Protected Property RedrawEnabled As Boolean
            Get
                Return mRedraw
            End Get
            Set(ByVal Value As Boolean)
                mRedraw = Value
                If Value Then ModelChanged()
            End Set
        End Property

        '=== Row and column sizes ===============================================================

        Protected Function RowHeightOf(ByVal Row As Integer) As Integer
            Dim H As Integer = RowList(Row).Height
            ' A header row of the default height is as high as its cell with the most lines.
            If H < 0 AndAlso Row < mFixedRows Then
                For Each Cell As CellInfo In RowList(Row).Cells
                    H = Math.Max(H, TextRenderer.MeasureText(Cell.Text, Font).Height + 4)
                Next
            End If
            Return If(H < 0, DefaultRowHeight, H)
        End Function

        Protected Function ColWidthOf(ByVal Col As Integer) As Integer
            Dim W As Integer = ColList(Col).Width
            Return If(W < 0, DefaultColWidth, W)
        End Function

        ''' <summary>Sets the width of the columns Col1..Col2 to fit the widest cell in each.</summary>
        Protected Sub AutoSizeCols(ByVal Col1 As Integer, ByVal Col2 As Integer)
            If Col2 < Col1 Then Col2 = Col1
            For C As Integer = Math.Max(Col1, 0) To Math.Min(Col2, ColList.Count - 1)
                Dim Widest As Integer = 0
                For R As Integer = 0 To RowList.Count - 1
                    Dim Cell As CellInfo = RowList(R).Cells(C)
                    Dim W As Integer = TextRenderer.MeasureText(Cell.Text, Font).Width
                    If Cell.Checked <> 0 Then W += CheckSize + 4
                    If R >= mFixedRows AndAlso HasCellButton(C) Then W += ButtonWidth
                    If W > Widest Then Widest = W
                Next
                ColList(C).Width = Widest + 8
            Next
            ModelChanged()
        End Sub

        ''' <summary>Sets the height of the rows Row1..Row2 to fit their tallest (multi-line) cell.</summary>
        Protected Sub AutoSizeRows(ByVal Row1 As Integer, ByVal Row2 As Integer)
            If Row2 < Row1 Then Row2 = Row1
            For R As Integer = Math.Max(Row1, 0) To Math.Min(Row2, RowList.Count - 1)
                Dim Tallest As Integer = DefaultRowHeight
                For C As Integer = 0 To ColList.Count - 1
                    Dim H As Integer = TextRenderer.MeasureText(RowList(R).Cells(C).Text, Font).Height + 4
                    If H > Tallest Then Tallest = H
                Next
                RowList(R).Height = Tallest
            Next
            ModelChanged()
        End Sub

        Protected Function HasCellButton(ByVal Col As Integer) As Boolean
            Return ColList(Col).ComboList = "..."
        End Function

        '=== Current cell and scrolling =========================================================

        ''' <summary>The current row; setting it raises RowColChange when it changes.</summary>
        Protected Property CursorRow As Integer
            Get
                Return mRow
            End Get
            Set(ByVal Value As Integer)
                If Value < -1 OrElse Value >= RowList.Count Then Throw New ArgumentOutOfRangeException("Row")
                MoveCursor(Value, mCol)
            End Set
        End Property

        Protected Property CursorCol As Integer
            Get
                Return mCol
            End Get
            Set(ByVal Value As Integer)
                If Value < -1 OrElse Value >= ColList.Count Then Throw New ArgumentOutOfRangeException("Col")
                MoveCursor(mRow, Value)
            End Set
        End Property

        Private Sub MoveCursor(ByVal NewRow As Integer, ByVal NewCol As Integer)
            If NewRow = mRow AndAlso NewCol = mCol Then Exit Sub
            EndEdit(True)
            mRow = NewRow
            mCol = NewCol
            CellChanged()
            RaiseEvent RowColChange(Me, EventArgs.Empty)
        End Sub

        Private Sub KeepCursorInGrid()
            Dim NewRow As Integer = Math.Min(mRow, RowList.Count - 1)
            Dim NewCol As Integer = Math.Min(mCol, ColList.Count - 1)
            If NewRow <> mRow OrElse NewCol <> mCol Then MoveCursor(NewRow, NewCol)
            TopRowCore = mTopRow
            LeftColCore = mLeftCol
        End Sub

        ''' <summary>The first scrollable row shown (kept so the last row is not scrolled above the bottom).</summary>
        Protected Property TopRowCore As Integer
            Get
                Return mTopRow
            End Get
            Set(ByVal Value As Integer)
                Dim MaxTop As Integer = LastTopRow()
                If Value > MaxTop Then Value = MaxTop
                If Value < mFixedRows Then Value = mFixedRows
                If Value <> mTopRow Then
                    mTopRow = Value
                    EndEdit(True)
                    UpdateScrollBars()
                    CellChanged()
                End If
            End Set
        End Property

        Protected Property LeftColCore As Integer
            Get
                Return mLeftCol
            End Get
            Set(ByVal Value As Integer)
                Dim MaxLeft As Integer = LastLeftCol()
                If Value > MaxLeft Then Value = MaxLeft
                If Value < mFixedCols Then Value = mFixedCols
                If Value <> mLeftCol Then
                    mLeftCol = Value
                    EndEdit(True)
                    UpdateScrollBars()
                    CellChanged()
                End If
            End Set
        End Property

        ''' <summary>The last row that is at least partly shown.</summary>
        Protected ReadOnly Property BottomRowCore As Integer
            Get
                Dim Y As Integer = FixedHeight()
                Dim R As Integer = mTopRow
                Dim Last As Integer = Math.Max(mTopRow, mFixedRows) - 1
                Do While R < RowList.Count AndAlso Y < BodyHeight()
                    Last = R
                    Y += RowHeightOf(R)
                    R += 1
                Loop
                If Last < 0 Then Last = Math.Min(mFixedRows, RowList.Count) - 1
                Return Last
            End Get
        End Property

        Private Function FixedHeight() As Integer
            Dim H As Integer = 0
            For R As Integer = 0 To Math.Min(mFixedRows, RowList.Count) - 1
                H += RowHeightOf(R)
            Next
            Return H
        End Function

        Private Function FixedWidth() As Integer
            Dim W As Integer = 0
            For C As Integer = 0 To Math.Min(mFixedCols, ColList.Count) - 1
                W += ColWidthOf(C)
            Next
            Return W
        End Function

        Private Function BodyHeight() As Integer
            Return ClientSize.Height - If(HScroll.Visible, HScroll.Height, 0)
        End Function

        Private Function BodyWidth() As Integer
            Return ClientSize.Width - If(VScroll.Visible, VScroll.Width, 0)
        End Function

        ''' <summary>The highest top row that still fills the grid down to the last row.</summary>
        Private Function LastTopRow() As Integer
            Dim Room As Integer = BodyHeight() - FixedHeight()
            Dim R As Integer = RowList.Count - 1
            Do While R > mFixedRows AndAlso Room - RowHeightOf(R) >= RowHeightOf(R - 1)
                Room -= RowHeightOf(R)
                R -= 1
            Loop
            Return Math.Max(R, mFixedRows)
        End Function

        Private Function LastLeftCol() As Integer
            Dim Room As Integer = BodyWidth() - FixedWidth()
            Dim C As Integer = ColList.Count - 1
            Do While C > mFixedCols AndAlso Room - ColWidthOf(C) >= ColWidthOf(C - 1)
                Room -= ColWidthOf(C)
                C -= 1
            Loop
            Return Math.Max(C, mFixedCols)
        End Function

        Private Sub UpdateScrollBars()
            Dim TotalH As Integer = 0
            For R As Integer = 0 To RowList.Count - 1
                TotalH += RowHeightOf(R)
            Next
            Dim TotalW As Integer = 0
            For C As Integer = 0 To ColList.Count - 1
                TotalW += ColWidthOf(C)
            Next
            HScroll.Visible = Not ExtendLastCol AndAlso TotalW > ClientSize.Width
            VScroll.Visible = TotalH > BodyHeight()
            HScroll.Visible = Not ExtendLastCol AndAlso TotalW > BodyWidth()
            Dim ScrollRows As Integer = Math.Max(LastTopRow() - mFixedRows, 0)
            VScroll.Minimum = 0
            VScroll.LargeChange = 1
            VScroll.Maximum = ScrollRows
            VScroll.Value = Math.Min(Math.Max(mTopRow - mFixedRows, 0), ScrollRows)
            Dim ScrollCols As Integer = Math.Max(LastLeftCol() - mFixedCols, 0)
            HScroll.Minimum = 0
            HScroll.LargeChange = 1
            HScroll.Maximum = ScrollCols
            HScroll.Value = Math.Min(Math.Max(mLeftCol - mFixedCols, 0), ScrollCols)
        End Sub

        ''' <summary>After rows, columns or sizes change: clamp scrolling and repaint.</summary>
        Protected Sub ModelChanged()
            If mInitializing OrElse RowList Is Nothing OrElse VScroll Is Nothing Then Exit Sub
            If mTopRow < mFixedRows Then mTopRow = mFixedRows
            If mTopRow > LastTopRow() Then mTopRow = LastTopRow()
            If mLeftCol < mFixedCols Then mLeftCol = mFixedCols
            If mLeftCol > LastLeftCol() Then mLeftCol = LastLeftCol()
            UpdateScrollBars()
            If mRedraw Then Invalidate()
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            ModelChanged()
        End Sub

        Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
            MyBase.OnFontChanged(e)
            ModelChanged()
        End Sub

        '=== Layout: where rows and columns are drawn ===========================================

        ''' <summary>The rows drawn, top to bottom, with their top edge.</summary>
        Private Function VisibleRows() As List(Of KeyValuePair(Of Integer, Integer))
            Dim List As New List(Of KeyValuePair(Of Integer, Integer))
            Dim Y As Integer = 0
            For R As Integer = 0 To Math.Min(mFixedRows, RowList.Count) - 1
                List.Add(New KeyValuePair(Of Integer, Integer)(R, Y))
                Y += RowHeightOf(R)
            Next
            Dim Row As Integer = Math.Max(mTopRow, mFixedRows)
            Do While Row < RowList.Count AndAlso Y < BodyHeight()
                List.Add(New KeyValuePair(Of Integer, Integer)(Row, Y))
                Y += RowHeightOf(Row)
                Row += 1
            Loop
            Return List
        End Function

        ''' <summary>The columns drawn, left to right, with their left edge and width (the last one
        ''' stretched to the edge with ExtendLastCol).</summary>
        Private Function VisibleCols() As List(Of Rectangle)
            Dim List As New List(Of Rectangle)
            Dim X As Integer = 0
            For C As Integer = 0 To Math.Min(mFixedCols, ColList.Count) - 1
                List.Add(New Rectangle(X, C, ColWidthOf(C), 0))
                X += ColWidthOf(C)
            Next
            Dim Col As Integer = Math.Max(mLeftCol, mFixedCols)
            Do While Col < ColList.Count AndAlso X < BodyWidth()
                List.Add(New Rectangle(X, Col, ColWidthOf(Col), 0))
                X += ColWidthOf(Col)
                Col += 1
            Loop
            If ExtendLastCol AndAlso List.Count > 0 AndAlso List(List.Count - 1).Y = ColList.Count - 1 Then
                Dim Last As Rectangle = List(List.Count - 1)
                If Last.X + Last.Width < BodyWidth() Then
                    List(List.Count - 1) = New Rectangle(Last.X, Last.Y, BodyWidth() - Last.X, 0)
                End If
            End If
            Return List
        End Function

        ''' <summary>The rectangle of a cell on screen, or Rectangle.Empty when it is not shown.</summary>
        Protected Function CellRectangle(ByVal Row As Integer, ByVal Col As Integer) As Rectangle
            Dim Top As Integer = -1
            For Each RowPos As KeyValuePair(Of Integer, Integer) In VisibleRows()
                If RowPos.Key = Row Then Top = RowPos.Value
            Next
            If Top < 0 Then Return Rectangle.Empty
            For Each ColPos As Rectangle In VisibleCols()
                If ColPos.Y = Col Then Return New Rectangle(ColPos.X, Top, ColPos.Width, RowHeightOf(Row))
            Next
            Return Rectangle.Empty
        End Function

        ''' <summary>The cell under a point, as (row, col); (-1, -1) off the cells.</summary>
        Protected Function HitTest(ByVal Pt As Point) As Point
            Dim HitRow As Integer = -1
            For Each RowPos As KeyValuePair(Of Integer, Integer) In VisibleRows()
                If Pt.Y >= RowPos.Value AndAlso Pt.Y < RowPos.Value + RowHeightOf(RowPos.Key) Then HitRow = RowPos.Key
            Next
            Dim HitCol As Integer = -1
            For Each ColPos As Rectangle In VisibleCols()
                If Pt.X >= ColPos.X AndAlso Pt.X < ColPos.X + ColPos.Width Then HitCol = ColPos.Y
            Next
            If HitRow < 0 OrElse HitCol < 0 Then Return New Point(-1, -1)
            Return New Point(HitCol, HitRow)
        End Function

        Private Function ButtonRectangle(ByVal CellRect As Rectangle) As Rectangle
            Return New Rectangle(CellRect.Right - ButtonWidth, CellRect.Top + 1, ButtonWidth - 1, CellRect.Height - 2)
        End Function

        Private Function CheckRectangle(ByVal CellRect As Rectangle, ByVal PictureAlignment As Integer) As Rectangle
            Dim Across As Integer = PictureAlignment \ 3
            Dim Down As Integer = PictureAlignment Mod 3
            Dim X As Integer
            Select Case Across
                Case 0 : X = CellRect.Left + 3
                Case 1 : X = CellRect.Left + (CellRect.Width - CheckSize) \ 2
                Case Else : X = CellRect.Right - CheckSize - 3
            End Select
            Dim Y As Integer
            Select Case Down
                Case 0 : Y = CellRect.Top + 2
                Case 1 : Y = CellRect.Top + (CellRect.Height - CheckSize) \ 2
                Case Else : Y = CellRect.Bottom - CheckSize - 2
            End Select
            Return New Rectangle(X, Y, CheckSize, CheckSize)
        End Function

        Private Function ShowsButton(ByVal Row As Integer, ByVal Col As Integer) As Boolean
            If Row < mFixedRows OrElse Col < mFixedCols OrElse Not HasCellButton(Col) Then Return False
            Select Case ShowButtons
                Case ShowButtonsEnum.Always
                    Return True
                Case ShowButtonsEnum.WithFocus
                    Return Row = mRow AndAlso Col = mCol AndAlso Focused
                Case Else
                    Return Row = mRow AndAlso Col = mCol
            End Select
        End Function

        '=== Painting ===========================================================================

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            If mInitializing Then Exit Sub
            Dim G As Graphics = e.Graphics
            G.Clear(BackColor)
            Dim Cols As List(Of Rectangle) = VisibleCols()
            For Each RowPos As KeyValuePair(Of Integer, Integer) In VisibleRows()
                Dim R As Integer = RowPos.Key
                For Each ColPos As Rectangle In Cols
                    Dim C As Integer = ColPos.Y
                    PaintCell(G, R, C, New Rectangle(ColPos.X, RowPos.Value, ColPos.Width, RowHeightOf(R)))
                Next
            Next
            MyBase.OnPaint(e)
        End Sub

        Private Sub PaintCell(ByVal G As Graphics, ByVal R As Integer, ByVal C As Integer, ByVal Rect As Rectangle)
            Dim Cell As CellInfo = RowList(R).Cells(C)
            Dim Fixed As Boolean = IsFixedCell(R, C)
            Dim Current As Boolean = Not Fixed AndAlso R = mRow AndAlso C = mCol AndAlso
                (HighLight = HighLightEnum.Always OrElse (HighLight = HighLightEnum.WithFocus AndAlso Focused))

            Dim Back As Color
            Dim Fore As Color
            If Current Then
                Back = SystemColors.Highlight
                Fore = SystemColors.HighlightText
            Else
                Back = If(Not Cell.BackColor.IsEmpty, Cell.BackColor, If(Fixed, SystemColors.Control, BackColor))
                Fore = If(Not Cell.ForeColor.IsEmpty, Cell.ForeColor, ForeColor)
            End If
            Using Brush As New SolidBrush(Back)
                G.FillRectangle(Brush, Rect)
            End Using

            Dim TextRect As Rectangle = Rectangle.Inflate(Rect, -2, -1)
            Dim Indent As Integer = TextIndent(R, C)
            TextRect = New Rectangle(TextRect.Left + Indent, TextRect.Top, Math.Max(TextRect.Width - Indent, 0), TextRect.Height)
            If Cell.Checked <> 0 Then
                Dim Box As Rectangle = CheckRectangle(Rect, Cell.PictureAlignment)
                ControlPaint.DrawCheckBox(G, Box, If(Cell.Checked = 1, ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
                If Cell.PictureAlignment \ 3 = 0 Then
                    TextRect = New Rectangle(Box.Right + 3, TextRect.Top, Math.Max(TextRect.Right - Box.Right - 3, 0), TextRect.Height)
                End If
            End If
            If ShowsButton(R, C) Then
                Dim Btn As Rectangle = ButtonRectangle(Rect)
                ControlPaint.DrawButton(G, Btn, ButtonState.Normal)
                TextRenderer.DrawText(G, "...", Font, Btn, SystemColors.ControlText,
                                      TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.NoPadding)
                TextRect.Width = Math.Max(TextRect.Width - ButtonWidth, 0)
            End If
            If Cell.Text.Length > 0 Then
                TextRenderer.DrawText(G, Cell.Text, Font, TextRect, Fore, TextFlags(EffectiveAlignment(R, C), Cell.Text))
            End If

            Using GridPen As New Pen(If(Fixed, GridColorFixed, GridColor))
                G.DrawLine(GridPen, Rect.Right - 1, Rect.Top, Rect.Right - 1, Rect.Bottom - 1)
                G.DrawLine(GridPen, Rect.Left, Rect.Bottom - 1, Rect.Right - 1, Rect.Bottom - 1)
            End Using
        End Sub

        ''' <summary>Room kept left of a cell's text for what a derived grid draws there (none here).</summary>
        Protected Overridable Function TextIndent(ByVal Row As Integer, ByVal Col As Integer) As Integer
            Return 0
        End Function

        ''' <summary>Text drawing flags for an alignment; "general" puts numbers right, other text left.</summary>
        Private Shared Function TextFlags(ByVal Align As TextAlignEnum, ByVal Text As String) As TextFormatFlags
            Dim Flags As TextFormatFlags = TextFormatFlags.EndEllipsis Or TextFormatFlags.NoPrefix
            Dim Across As Integer
            Dim Down As Integer
            If Align >= TextAlignEnum.GeneralTop Then
                Across = If(IsNumeric(Text), 2, 0)
                Down = CInt(Align) - CInt(TextAlignEnum.GeneralTop)
            Else
                Across = CInt(Align) \ 3
                Down = CInt(Align) Mod 3
            End If
            Select Case Across
                Case 1 : Flags = Flags Or TextFormatFlags.HorizontalCenter
                Case 2 : Flags = Flags Or TextFormatFlags.Right
            End Select
            Select Case Down
                Case 1 : Flags = Flags Or TextFormatFlags.VerticalCenter
                Case 2 : Flags = Flags Or TextFormatFlags.Bottom
            End Select
            If Text.Contains(vbLf) OrElse Text.Contains(vbCr) Then
                Flags = Flags Or TextFormatFlags.WordBreak
            Else
                Flags = Flags Or TextFormatFlags.SingleLine
            End If
            Return Flags
        End Function

        '=== Mouse and keyboard =================================================================

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            If Not MouseDownAllowed(e) Then Exit Sub
            MyBase.OnMouseDown(e)
            If Not Focused Then Focus()
            If e.Button <> MouseButtons.Left Then Exit Sub
            Dim Hit As Point = HitTest(e.Location)
            Dim R As Integer = Hit.Y
            Dim C As Integer = Hit.X
            If R < mFixedRows OrElse C < mFixedCols Then Exit Sub
            MoveCursor(R, C)
            Dim Rect As Rectangle = CellRectangle(R, C)
            If ShowsButton(R, C) AndAlso ButtonRectangle(Rect).Contains(e.Location) Then
                RaiseEvent CellButtonClick(Me, New RowColEventArgs(R, C))
            ElseIf RowList(R).Cells(C).Checked <> 0 AndAlso CheckRectangle(Rect, RowList(R).Cells(C).PictureAlignment).Contains(e.Location) Then
                ToggleCheck(R, C)
            End If
        End Sub

        Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
            MyBase.OnDoubleClick(e)
            If mRow >= mFixedRows AndAlso mCol >= mFixedCols AndAlso RowList(mRow).Cells(mCol).Checked = 0 Then StartEdit(mRow, mCol, Nothing)
        End Sub

        Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                    Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If e.Handled OrElse mRow < 0 OrElse mCol < 0 Then Exit Sub
            Select Case e.KeyCode
                Case Keys.Up
                    If mRow > mFixedRows Then MoveCursor(mRow - 1, mCol) : ScrollIntoView(mRow, mCol)
                Case Keys.Down
                    If mRow < RowList.Count - 1 Then MoveCursor(mRow + 1, mCol) : ScrollIntoView(mRow, mCol)
                Case Keys.Left
                    If mCol > mFixedCols Then MoveCursor(mRow, mCol - 1) : ScrollIntoView(mRow, mCol)
                Case Keys.Right
                    If mCol < ColList.Count - 1 Then MoveCursor(mRow, mCol + 1) : ScrollIntoView(mRow, mCol)
                Case Keys.Space
                    If RowList(mRow).Cells(mCol).Checked <> 0 Then ToggleCheck(mRow, mCol)
                Case Keys.F2
                    StartEdit(mRow, mCol, Nothing)
                Case Else
                    Exit Sub
            End Select
            e.Handled = True
        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled OrElse Char.IsControl(e.KeyChar) OrElse e.KeyChar = " "c Then Exit Sub
            If mRow >= mFixedRows AndAlso mCol >= mFixedCols Then
                StartEdit(mRow, mCol, e.KeyChar.ToString)
                e.Handled = True
            End If
        End Sub

        ''' <summary>Scrolls so that a cell is shown.</summary>
        Protected Sub ScrollIntoView(ByVal Row As Integer, ByVal Col As Integer)
            If Row >= mFixedRows Then
                If Row < mTopRow Then
                    TopRowCore = Row
                Else
                    Do While Row > BottomRowCore AndAlso mTopRow < LastTopRow()
                        TopRowCore = mTopRow + 1
                    Loop
                End If
            End If
            If Col >= mFixedCols AndAlso Col < mLeftCol Then LeftColCore = Col
        End Sub

        ''' <summary>Asks BeforeEdit; True when the edit of a scrollable cell may go ahead.</summary>
        Private Function EditAllowed(ByVal Row As Integer, ByVal Col As Integer) As Boolean
            If Not AllowEditing OrElse Row < mFixedRows OrElse Col < mFixedCols Then Return False
            Dim Args As New RowColEventArgs(Row, Col)
            RaiseEvent BeforeEdit(Me, Args)
            Return Not Args.Cancel
        End Function

        Private Sub ToggleCheck(ByVal Row As Integer, ByVal Col As Integer)
            If Not EditAllowed(Row, Col) Then Exit Sub
            Dim Cell As CellInfo = RowList(Row).Cells(Col)
            Cell.Checked = If(Cell.Checked = 1, 2, 1)
            CellChanged()
        End Sub

        ''' <summary>Opens the text editor over a cell (cells with a check box or "..." button are not
        ''' typed into); FirstText replaces the text when the edit starts from a key press.</summary>
        Private Sub StartEdit(ByVal Row As Integer, ByVal Col As Integer, ByVal FirstText As String)
            If RowList(Row).Cells(Col).Checked <> 0 OrElse HasCellButton(Col) Then Exit Sub
            If Not EditAllowed(Row, Col) Then Exit Sub
            ScrollIntoView(Row, Col)
            Dim Rect As Rectangle = CellRectangle(Row, Col)
            If Rect.IsEmpty Then Exit Sub
            EditRow = Row
            EditCol = Col
            EditBox.Font = Font
            EditBox.Bounds = Rectangle.Inflate(Rect, -2, -2)
            EditBox.Text = If(FirstText, RowList(Row).Cells(Col).Text)
            EditBox.Visible = True
            EditBox.Focus()
            EditBox.SelectionStart = EditBox.Text.Length
            RaiseSetupEditor(Row, Col)
        End Sub

        ''' <summary>Closes the editor, writing its text to the cell when Commit is True.</summary>
        Protected Sub EndEdit(ByVal Commit As Boolean)
            If EditRow < 0 OrElse mInValidate Then Exit Sub
            Dim R As Integer = EditRow
            Dim C As Integer = EditCol
            If Commit Then
                mInValidate = True
                Commit = EditIsValid(R, C)
                mInValidate = False
            End If
            EditRow = -1
            EditCol = -1
            If Commit AndAlso R < RowList.Count AndAlso C < ColList.Count Then RowList(R).Cells(C).Text = EditBox.Text
            EditBox.Visible = False
            CellChanged()
            If Commit Then RaiseAfterEdit(R, C)
        End Sub

        Private Sub EditBox_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles EditBox.KeyDown
            If RaiseKeyDownEdit(e) Then
                e.Handled = True
                e.SuppressKeyPress = True
                Exit Sub
            End If
            Select Case e.KeyCode
                Case Keys.Enter
                    EndEdit(True)
                    Focus()
                    e.Handled = True
                    e.SuppressKeyPress = True
                Case Keys.Escape
                    EndEdit(False)
                    Focus()
                    e.Handled = True
                    e.SuppressKeyPress = True
            End Select
        End Sub

        Private Sub EditBox_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles EditBox.Leave
            EndEdit(True)
        End Sub

        '=== ISupportInitialize =================================================================

        Public Sub BeginInit() Implements System.ComponentModel.ISupportInitialize.BeginInit
            mInitializing = True
        End Sub

        Public Sub EndInit() Implements System.ComponentModel.ISupportInitialize.EndInit
            mInitializing = False
            KeepCursorInGrid()
            ModelChanged()
        End Sub

        ''' <summary>Raised when the cell editor has opened over a cell (its Editor can be set up).</summary>
        Public Event SetupEditor As RowColEventHandler
        ''' <summary>Raised for each key pressed in the cell editor.</summary>
        Public Event KeyDownEdit As KeyEditEventHandler
        ''' <summary>Raised before the edited text is written to the cell; Cancel keeps the old text.</summary>
        Public Event ValidateEdit As ValidateEditEventHandler
        ''' <summary>Raised after an edit has been written to the cell.</summary>
        Public Event AfterEdit As RowColEventHandler
        ''' <summary>Raised when a mouse button goes down on the grid, before the grid handles it.</summary>
        Public Event BeforeMouseDown As BeforeMouseDownEventHandler

        ' True while ValidateEdit runs (a message it shows must not end the edit a second time).
        Private mInValidate As Boolean

        ''' <summary>The text box that edits a cell (shown only while a cell is edited).</summary>
        Protected ReadOnly Property EditorBox As TextBox
            Get
                Return EditBox
            End Get
        End Property

        ''' <summary>True while a cell is being edited.</summary>
        Protected ReadOnly Property IsEditing As Boolean
            Get
                Return EditRow >= 0
            End Get
        End Property

        Private Sub RaiseSetupEditor(ByVal Row As Integer, ByVal Col As Integer)
            RaiseEvent SetupEditor(Me, New RowColEventArgs(Row, Col))
        End Sub

        ''' <summary>Asks ValidateEdit about the edit of (Row, Col); True when the text may be written.</summary>
        Private Function EditIsValid(ByVal Row As Integer, ByVal Col As Integer) As Boolean
            Dim Args As New ValidateEditEventArgs(Row, Col)
            RaiseEvent ValidateEdit(Me, Args)
            Return Not Args.Cancel
        End Function

        Private Sub RaiseAfterEdit(ByVal Row As Integer, ByVal Col As Integer)
            RaiseEvent AfterEdit(Me, New RowColEventArgs(Row, Col))
        End Sub

        ''' <summary>
        ''' Hands a key of the cell editor to KeyDownEdit. When the handler moved the current cell,
        ''' the edit ends (written) as the grid leaves the cell; True when the key was handled so.
        ''' </summary>
        Private Function RaiseKeyDownEdit(ByVal e As KeyEventArgs) As Boolean
            Dim R As Integer = EditRow
            Dim C As Integer = EditCol
            Dim Args As New KeyEditEventArgs(R, C, e.KeyData)
            RaiseEvent KeyDownEdit(Me, Args)
            If EditRow >= 0 AndAlso (mRow <> R OrElse mCol <> C) Then
                EndEdit(True)
                Focus()
                Return True
            End If
            Return Args.Handled Or EditRow < 0
        End Function

        ''' <summary>Asks BeforeMouseDown; True when the grid is to handle the mouse-down itself.</summary>
        Private Function MouseDownAllowed(ByVal e As MouseEventArgs) As Boolean
            Dim Args As New BeforeMouseDownEventArgs(e.Button, e.X, e.Y)
            RaiseEvent BeforeMouseDown(Me, Args)
            Return Not Args.Cancel
        End Function

        ''' <summary>The text of cell (Row, Col), in the library's method form.</summary>
        Public Function get_TextMatrix(ByVal Row As Integer, ByVal Col As Integer) As String
            Return GetCellText(Row, Col)
        End Function

        ''' <summary>Hides a row (keeping its height to restore) or shows it again.</summary>
        Protected Sub SetRowHidden(ByVal Row As Integer, ByVal Hide As Boolean)
            Dim R As RowInfo = GetRow(Row)
            If R.Hidden = Hide Then Exit Sub
            If Hide Then
                R.SavedHeight = R.Height
                R.Height = 0
            Else
                R.Height = R.SavedHeight
            End If
            R.Hidden = Hide
            ModelChanged()
        End Sub

    End Class

    ''' <summary>What Clear removes: the cells' text, their formatting, or both.</summary>
    <Flags>
    Public Enum ClearFlags
        Content = 1
        Style = 2
        UserData = 4
        All = 7
    End Enum

    ''' <summary>The cell whose edited text is about to be written; Cancel keeps the text out.</summary>
    Public Class ValidateEditEventArgs
        Inherits RowColEventArgs

        Public Sub New(ByVal Row As Integer, ByVal Col As Integer)
            MyBase.New(Row, Col)
        End Sub
    End Class

    ''' <summary>A key pressed in the cell editor of cell (Row, Col).</summary>
    Public Class KeyEditEventArgs
        Inherits KeyEventArgs

        Private ReadOnly mRow As Integer
        Private ReadOnly mCol As Integer

        Public Sub New(ByVal Row As Integer, ByVal Col As Integer, ByVal KeyData As Keys)
            MyBase.New(KeyData)
            mRow = Row
            mCol = Col
        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return mRow
            End Get
        End Property

        Public ReadOnly Property Col As Integer
            Get
                Return mCol
            End Get
        End Property
    End Class

    ''' <summary>A mouse button pressed on the grid, before the grid handles it; Cancel stops the grid's handling.</summary>
    Public Class BeforeMouseDownEventArgs
        Inherits EventArgs

        Public ReadOnly Button As MouseButtons
        Public ReadOnly X As Integer
        Public ReadOnly Y As Integer
        Public Cancel As Boolean

        Public Sub New(ByVal Button As MouseButtons, ByVal X As Integer, ByVal Y As Integer)
            Me.Button = Button
            Me.X = X
            Me.Y = Y
        End Sub
    End Class

    Public Delegate Sub ValidateEditEventHandler(ByVal sender As Object, ByVal e As ValidateEditEventArgs)
    Public Delegate Sub KeyEditEventHandler(ByVal sender As Object, ByVal e As KeyEditEventArgs)
    Public Delegate Sub BeforeMouseDownEventHandler(ByVal sender As Object, ByVal e As BeforeMouseDownEventArgs)

End Namespace
