' Stand-in for the C1.Win.C1FlexGrid.Classic grid library (the classic-style grid), which can't be
' had here: the selected block (Row..RowSel, Col..ColSel) with Select, Clip and CellBackColor,
' hidden rows, the outline (subtotal rows with +/- boxes that collapse the rows below them),
' column numbers (ColData), LeftCol, column auto-sizing and the column-dragging setting.

Namespace C1.Win.C1FlexGrid.Classic

    Partial Public Class C1FlexGridClassic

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
