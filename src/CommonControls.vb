''' <summary>
''' Helpers for filling controls: list boxes, combo boxes, grid cell colours and form looks.
''' </summary>
Friend Module CommonControls

    ''' <summary>
    ''' Adds text to the end of a list box. With SplitLines each line of StringArray (lines joined
    ''' with vbCrLf, vbCr or vbLf) becomes its own row, blank lines included; otherwise the text
    ''' is one row, its line breaks shown as spaces.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Friend Sub AddStringArrayToListBox(ByVal ListBox As ListBox, ByVal StringArray As String, Optional ByVal SplitLines As Boolean = True)

        If ListBox Is Nothing Then Exit Sub
        If StringArray Is Nothing Then StringArray = ""

        If SplitLines Then
            For Each Line As String In StringArray.Split(New String() {vbCrLf, vbCr, vbLf}, StringSplitOptions.None)
                ListBox.Items.Add(Line)
            Next
        Else
            ListBox.Items.Add(StringArray.Replace(vbCrLf, " ").Replace(vbCr, " ").Replace(vbLf, " "))
        End If

    End Sub

    ''' <summary>
    ''' As AddStringArrayToListBox, for a plain ListBox. ClearFirst True empties the list before
    ''' the text is added.
    ''' </summary>
    Friend Sub AddStringArrayToListBox_NotAFT(ByVal ListBox As ListBox, ByVal StringArray As String, Optional ByVal SplitLines As Boolean = True, Optional ByVal ClearFirst As Boolean = False)
        If ListBox Is Nothing Then Exit Sub
        If ClearFirst Then ListBox.Items.Clear()
        AddStringArrayToListBox(ListBox, StringArray, SplitLines)
    End Sub

    ''' <summary>Adds an empty row to the list box unless it is empty or its last row is blank already.</summary>
    Friend Sub AddBlankLineIfNeeded(ByVal ListBox As ListBox)
        If ListBox Is Nothing OrElse ListBox.Items.Count = 0 Then Exit Sub
        If ListBox.GetItemText(ListBox.Items(ListBox.Items.Count - 1)).Trim().Length > 0 Then ListBox.Items.Add("")
    End Sub

    ''' <summary>
    ''' Selects the entry of Combo whose text is Text and returns True; returns False, leaving the
    ''' selection as it is, when there is none. The texts are compared without the blanks around
    ''' them, exactly first and then, with IgnoreCase, whatever the case. MatchStart True also
    ''' accepts an entry that starts with Text. AddIfMissing True adds a missing Text as a new
    ''' entry and selects it (the result is then True).
    ''' </summary>
    Friend Function Change_ComboBox_ListIndex(ByVal Combo As ComboBox, ByVal Text As String, Optional ByVal IgnoreCase As Boolean = False,
                                              Optional ByVal MatchStart As Boolean = False, Optional ByVal AddIfMissing As Boolean = False) As Boolean
        Dim Found As Integer = -1
        If Combo Is Nothing Then Return False
        Text = If(Text, "").Trim()

        For Pass As Integer = 1 To 2
            Dim Comparison As StringComparison = If(Pass = 1, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            If Pass = 2 And Not IgnoreCase Then Exit For
            For I As Integer = 0 To Combo.Items.Count - 1
                Dim ItemText As String = Combo.GetItemText(Combo.Items(I)).Trim()
                If String.Equals(ItemText, Text, Comparison) OrElse (MatchStart AndAlso Text.Length > 0 AndAlso ItemText.StartsWith(Text, Comparison)) Then
                    Found = I
                    Exit For
                End If
            Next
            If Found >= 0 Then Exit For
        Next

        If Found < 0 And AddIfMissing And Text.Length > 0 Then Found = Combo.Items.Add(Text)
        If Found < 0 Then Return False
        Combo.SelectedIndex = Found
        Return True
    End Function

    ''' <summary>
    ''' Back colour Color for the cells Row1, Col1 to Row2, Col2 of Grid (Row2 and Col2 -1: the
    ''' one cell Row1, Col1). Cells outside the grid are passed over.
    ''' </summary>
    Friend Sub SetGridCellColor(ByVal Grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal Color As Color, ByVal Row1 As Integer, ByVal Col1 As Integer,
                                Optional ByVal Row2 As Integer = -1, Optional ByVal Col2 As Integer = -1)
        If Not ClipToGrid(Grid, Row1, Col1, Row2, Col2) Then Exit Sub
        Grid.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpBackColor, Row1, Col1, Row2, Col2) = Color
    End Sub

    ''' <summary>
    ''' Reverse colours for the cells Row1, Col1 to Row2, Col2 of Grid (Row2 and Col2 -1: the one
    ''' cell): with Invert True each cell's back colour becomes its text colour and the grid's
    ''' text colour its back colour, so an alert colour set by SetGridCellColor shows as coloured
    ''' text. Invert False gives the cells the grid's own colours again.
    ''' </summary>
    Friend Sub SetGridCellColorInvert(ByVal Grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal Invert As Boolean, ByVal Row1 As Integer, ByVal Col1 As Integer,
                                      Optional ByVal Row2 As Integer = -1, Optional ByVal Col2 As Integer = -1)
        If Not ClipToGrid(Grid, Row1, Col1, Row2, Col2) Then Exit Sub
        For R As Integer = Row1 To Row2
            For C As Integer = Col1 To Col2
                If Invert Then
                    Dim Back As Color = CType(Grid.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpBackColor, R, C), Color)
                    Dim Fore As Color = CType(Grid.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpForeColor, R, C), Color)
                    If Back.IsEmpty Then Back = Grid.BackColor
                    If Fore.IsEmpty Then Fore = Grid.ForeColor
                    Grid.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpForeColor, R, C) = Back
                    Grid.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpBackColor, R, C) = Fore
                Else
                    Grid.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpForeColor, R, C) = Color.Empty
                    Grid.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpBackColor, R, C) = Color.Empty
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Puts the block Row1, Col1 to Row2, Col2 (-1: as Row1 / Col1) in order and inside Grid.
    ''' False when no cell of it is in the grid.
    ''' </summary>
    Private Function ClipToGrid(ByVal Grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByRef Row1 As Integer, ByRef Col1 As Integer, ByRef Row2 As Integer, ByRef Col2 As Integer) As Boolean
        If Grid Is Nothing Then Return False
        If Row2 < 0 Then Row2 = Row1
        If Col2 < 0 Then Col2 = Col1
        If Row2 < Row1 Then SwapIntegers(Row1, Row2)
        If Col2 < Col1 Then SwapIntegers(Col1, Col2)
        Row1 = Math.Max(Row1, 0)
        Col1 = Math.Max(Col1, 0)
        Row2 = Math.Min(Row2, Grid.Rows - 1)
        Col2 = Math.Min(Col2, Grid.Cols - 1)
        Return Row1 <= Row2 And Col1 <= Col2
    End Function

    ''' <summary>
    ''' Gives Form the look of the program's windows: the main window's icon and font. Style names
    ''' the kind of window (0 a plain window, others the spec windows that edit data); all kinds
    ''' get the same look.
    ''' </summary>
    Friend Sub SetFormStyles(ByVal Form As Form, Optional ByVal Style As Integer = 0)
        If Form Is Nothing Then Exit Sub
        Dim MainForm As Form = Nothing
        If Application.OpenForms.Count > 0 Then MainForm = Application.OpenForms(0)
        If MainForm IsNot Nothing AndAlso MainForm IsNot Form Then
            If MainForm.Icon IsNot Nothing Then Form.Icon = MainForm.Icon
            Form.Font = MainForm.Font
        End If
    End Sub

    ' Columns of a check-box grid (AddCheckBoxGridRow / AddCheckBoxGridHeaderSection): the check
    ' box, the section title, the property name and the property's value text.
    Private Const CheckBoxGridCheckCol As Integer = 1
    Private Const CheckBoxGridSectionCol As Integer = 2
    Private Const CheckBoxGridLabelCol As Integer = 3
    Private Const CheckBoxGridValueCol As Integer = 4
    Private Const CheckBoxGridNoteCol As Integer = 5

    ''' <summary>
    ''' Aligns the scrollable cells of column Col with Alignment and the cells of its first
    ''' FixedRows (header) rows with FixedAlignment; with FixedRows 0 the header is left as it is.
    ''' </summary>
    Friend Sub SetGridColAlignment(ByVal Grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal Alignment As C1.Win.C1FlexGrid.TextAlignEnum, ByVal Col As Integer,
                                   Optional ByVal FixedRows As Integer = 0,
                                   Optional ByVal FixedAlignment As C1.Win.C1FlexGrid.TextAlignEnum = C1.Win.C1FlexGrid.TextAlignEnum.CenterCenter)

        If Grid Is Nothing Then Exit Sub
        If Col < 0 Or Col >= Grid.Cols Then Exit Sub

        Grid.ColAlignment(Col) = GridAlignment(Alignment)
        If FixedRows > Grid.Rows Then FixedRows = Grid.Rows
        If FixedRows > 0 Then
            Grid.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpAlignment, 0, Col, FixedRows - 1, Col) = GridAlignment(FixedAlignment)
        End If

    End Sub

    ''' <summary>
    ''' The classic grid alignment for a grid text alignment: the same nine positions, and any
    ''' "general" alignment as general.
    ''' </summary>
    Private Function GridAlignment(ByVal Alignment As C1.Win.C1FlexGrid.TextAlignEnum) As C1.Win.C1FlexGrid.Classic.AlignmentSettings
        If Alignment >= C1.Win.C1FlexGrid.TextAlignEnum.GeneralTop Then Return C1.Win.C1FlexGrid.Classic.AlignmentSettings.flexAlignGeneral
        Return CType(CInt(Alignment), C1.Win.C1FlexGrid.Classic.AlignmentSettings)
    End Function

    ''' <summary>
    ''' Sets the grid's height to show its rows (fixed rows included), at most MaxRows and at least
    ''' MinRows of them (missing rows counted at the first row's height); the rest scroll. With
    ''' FitColumns each column is first widened to its text, and with FitWidth the grid's width is
    ''' set to the total width of its columns.
    ''' </summary>
    Friend Sub SizeGridGeneric(ByVal Grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal MaxRows As Integer, ByVal MinRows As Integer,
                               ByVal FitWidth As Boolean, ByVal FitColumns As Boolean)

        If Grid Is Nothing Then Exit Sub

        Dim I As Integer
        Dim NumShown As Integer
        Dim Total As Integer

        If FitColumns And Grid.Cols > 0 Then Grid.AutoSize(0, Grid.Cols - 1)

        NumShown = Grid.Rows
        If MaxRows > 0 And NumShown > MaxRows Then NumShown = MaxRows
        If NumShown < MinRows Then NumShown = MinRows

        Total = 0
        For I = 0 To NumShown - 1
            If I < Grid.Rows Then
                Total += Grid.RowHeight(I)
            ElseIf Grid.Rows > 0 Then
                Total += Grid.RowHeight(0)
            Else
                Total += Grid.Font.Height + 4
            End If
        Next I
        Grid.Height = Total + (Grid.Height - Grid.ClientSize.Height)

        If FitWidth Then
            Total = 0
            For I = 0 To Grid.Cols - 1
                Total += Grid.ColWidth(I)
            Next I
            Grid.Width = Total + (Grid.Width - Grid.ClientSize.Width)
        End If

    End Sub

    ''' <summary>
    ''' Adds a section title row to a check-box grid (one row per property that can be picked;
    ''' columns: 1 check box, 2 section title, 3 property name, 4 value). The row has a check box
    ''' (ticked when Checked) and RowData ItemCode; Level indents the title. Returns True when the
    ''' row was added.
    ''' </summary>
    Friend Function AddCheckBoxGridHeaderSection(ByVal Grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal Title As String, ByVal Level As Integer,
                                                 ByVal ItemCode As Integer, ByVal Checked As Boolean) As Boolean

        If Grid Is Nothing Then Return False

        Dim NewRow As Integer = AddCheckBoxGridLine(Grid, ItemCode, Checked)
        Grid.TextMatrix(NewRow, CheckBoxGridSectionCol) = Space(4 * Math.Max(Level, 0)) & Title
        Return True

    End Function

    ''' <summary>
    ''' Adds a property row to a check-box grid (see AddCheckBoxGridHeaderSection): a check box
    ''' (ticked when Checked), the property name Label indented by Level, the value text with
    ''' Units after it when given, and Note in column 5 when given. RowData holds ItemCode, the
    ''' number the caller later reads to know which property a ticked row stands for. Returns
    ''' True when the row was added.
    ''' </summary>
    Friend Function AddCheckBoxGridRow(ByVal Grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal Label As String, ByVal ValueText As String,
                                       ByVal Level As Integer, ByVal ItemCode As Integer, ByVal Units As String,
                                       ByVal Checked As Boolean, ByVal Note As String) As Boolean

        If Grid Is Nothing Then Return False

        Dim NewRow As Integer = AddCheckBoxGridLine(Grid, ItemCode, Checked)
        Grid.TextMatrix(NewRow, CheckBoxGridLabelCol) = Space(4 * Math.Max(Level, 0)) & Label
        If Units Is Nothing OrElse Units.Length = 0 Then
            Grid.TextMatrix(NewRow, CheckBoxGridValueCol) = ValueText
        Else
            Grid.TextMatrix(NewRow, CheckBoxGridValueCol) = ValueText & " " & Units
        End If
        If Note IsNot Nothing AndAlso Note.Length > 0 Then
            If Grid.Cols <= CheckBoxGridNoteCol Then Grid.Cols = CheckBoxGridNoteCol + 1
            Grid.TextMatrix(NewRow, CheckBoxGridNoteCol) = Note
        End If
        Return True

    End Function

    ''' <summary>
    ''' Adds a row at the end of a check-box grid (giving the grid its columns if it lacks them)
    ''' with a check box and RowData ItemCode; returns the new row's number.
    ''' </summary>
    Private Function AddCheckBoxGridLine(ByVal Grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal ItemCode As Integer, ByVal Checked As Boolean) As Integer

        Dim NewRow As Integer

        If Grid.Cols <= CheckBoxGridValueCol Then Grid.Cols = CheckBoxGridValueCol + 1
        Grid.AddItem("")
        NewRow = Grid.Rows - 1
        Grid.RowData(NewRow) = ItemCode
        If Checked Then
            Grid.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpChecked, NewRow, CheckBoxGridCheckCol) = C1.Win.C1FlexGrid.Classic.CellCheckedSettings.flexChecked
        Else
            Grid.Cell(C1.Win.C1FlexGrid.Classic.CellPropertySettings.flexcpChecked, NewRow, CheckBoxGridCheckCol) = C1.Win.C1FlexGrid.Classic.CellCheckedSettings.flexUnchecked
        End If
        Return NewRow

    End Function

    ''' <summary>
    ''' Gives a form or user control the system's dialog font family, keeping its size and style;
    ''' child controls without a font of their own follow it.
    ''' </summary>
    Friend Sub SetFonts(ByVal Container As Control)

        If Container Is Nothing Then Exit Sub

        Dim Current As Font = Container.Font
        Dim Family As FontFamily = SystemFonts.MessageBoxFont.FontFamily
        If Current.FontFamily.Name <> Family.Name Then
            Container.Font = New Font(Family, Current.Size, Current.Style, Current.Unit)
        End If

    End Sub

    ''' <summary>
    ''' Shows (ShowControlBox True) or removes the control box (system menu and close button) in
    ''' the form's title bar.
    ''' </summary>
    Friend Sub AddOrRemoveControlBox(ByVal Frm As Form, ByVal ShowControlBox As Boolean)

        If Frm Is Nothing Then Exit Sub
        Frm.ControlBox = ShowControlBox

    End Sub

    ''' <summary>
    ''' Marks every entry of List: Mode -1 all, 0 none, 1 the opposite of each. A checked list box
    ''' gets its ticks changed, another list box its selection. ToEnd True leaves the last entry
    ''' as the current one (scrolled into view).
    ''' </summary>
    Friend Sub ListSelect(ByVal Mode As Integer, ByVal List As ListBox, ByVal ToEnd As Boolean)
        If List Is Nothing Then Exit Sub
        Dim Checked As CheckedListBox = TryCast(List, CheckedListBox)
        List.BeginUpdate()
        For I As Integer = 0 To List.Items.Count - 1
            If Checked IsNot Nothing Then
                Dim Tick As Boolean = If(Mode = 1, Not Checked.GetItemChecked(I), Mode = -1)
                Checked.SetItemChecked(I, Tick)
            ElseIf List.SelectionMode = SelectionMode.MultiSimple Or List.SelectionMode = SelectionMode.MultiExtended Then
                List.SetSelected(I, If(Mode = 1, Not List.GetSelected(I), Mode = -1))
            End If
        Next
        If Checked Is Nothing And List.SelectionMode = SelectionMode.One And Mode = 0 Then List.SelectedIndex = -1
        If ToEnd And List.Items.Count > 0 Then List.TopIndex = List.Items.Count - 1
        List.EndUpdate()
    End Sub

    ''' <summary>Index of the first entry (AFTListItem) of List standing for Value; -1 when there is none.</summary>
    Friend Function Find_ListBox_ItemData_ListIndex(ByVal List As ListBox, ByVal Value As Integer) As Integer
        If List Is Nothing Then Return -1
        For I As Integer = 0 To List.Items.Count - 1
            Dim Entry As AFTListItem = TryCast(List.Items(I), AFTListItem)
            If Entry IsNot Nothing AndAlso Entry.Value = Value Then Return I
        Next
        Return -1
    End Function

    ''' <summary>Index of the first entry of List whose text is Text (case ignored); -1 when there is none.</summary>
    Friend Function Find_ListBox_ListIndex(ByVal List As ListBox, ByVal Text As String) As Integer
        If List Is Nothing Then Return -1
        For I As Integer = 0 To List.Items.Count - 1
            If String.Equals(List.GetItemText(List.Items(I)).Trim, If(Text, "").Trim, StringComparison.OrdinalIgnoreCase) Then Return I
        Next
        Return -1
    End Function

    ''' <summary>Index of the first entry of Combo whose text is Text (case ignored); -1 when there is none.</summary>
    Friend Function Find_ComboBox_ListIndex(ByVal Combo As ComboBox, ByVal Text As String) As Integer
        If Combo Is Nothing Then Return -1
        For I As Integer = 0 To Combo.Items.Count - 1
            If String.Equals(Combo.GetItemText(Combo.Items(I)).Trim, If(Text, "").Trim, StringComparison.OrdinalIgnoreCase) Then Return I
        Next
        Return -1
    End Function

    ''' <summary>Unchecks every option button inside Container (at any depth).</summary>
    Friend Sub ClearOptions(ByVal Container As Control)
        If Container Is Nothing Then Exit Sub
        For Each Child As Control In Container.Controls
            Dim Opt As RadioButton = TryCast(Child, RadioButton)
            If Opt IsNot Nothing Then Opt.Checked = False
            If Child.HasChildren Then ClearOptions(Child)
        Next
    End Sub

    ''' <summary>Ticks Box when Value is True, clears it otherwise.</summary>
    Friend Sub SetCheckBox(ByVal Box As CheckBox, ByVal Value As Boolean)
        If Box IsNot Nothing Then Box.CheckState = If(Value, CheckState.Checked, CheckState.Unchecked)
    End Sub

    ''' <summary>
    ''' Sets the tab stops (in dialog units) at which List lines up tab-separated text; returns
    ''' how many stops were set.
    ''' </summary>
    Friend Function SetTabStopsInAFTListBox(ByVal List As ListBox, ByVal TabStops As Integer()) As Integer
        If List Is Nothing Or TabStops Is Nothing Then Return 0
        List.UseTabStops = True
        List.UseCustomTabOffsets = True
        List.CustomTabOffsets.Clear()
        For Each TabStop As Integer In TabStops
            List.CustomTabOffsets.Add(TabStop)
        Next
        Return TabStops.Length
    End Function

    ''' <summary>Back colour of the inputs a spec window shows as required while highlighting is on.</summary>
    Friend Function GetHighlightColor() As Color
        Return Color.FromArgb(255, 255, 128)
    End Function

    ''' <summary>-1 when required inputs are to be highlighted (ParameterData.Highlight), else 0.</summary>
    Friend Function CheckHighlight() As Integer
        Return If(CBool(ParameterData.Highlight), -1, 0)
    End Function

    ''' <summary>
    ''' Lets the user type in Txt (Enable True) or makes it a read-only display with the
    ''' window's colour; ClearText empties it; KeepBackColor leaves its colour alone.
    ''' </summary>
    Friend Sub EnableTextBox(ByVal Txt As TextBox, ByVal Enable As Boolean, ByVal ClearText As Boolean, ByVal KeepBackColor As Boolean)
        If Txt Is Nothing Then Exit Sub
        Txt.ReadOnly = Not Enable
        Txt.TabStop = Enable
        If ClearText Then Txt.Text = ""
        If Not KeepBackColor Then Txt.BackColor = If(Enable, SystemColors.Window, SystemColors.Control)
    End Sub

    ''' <summary>Frees the images the controls of Frm (at any depth) show.</summary>
    Friend Sub DisposeControls(ByVal Frm As Control)
        If Frm Is Nothing Then Exit Sub
        For Each Child As Control In Frm.Controls
            Dim Picture As PictureBox = TryCast(Child, PictureBox)
            If Picture IsNot Nothing AndAlso Picture.Image IsNot Nothing Then
                Picture.Image.Dispose()
                Picture.Image = Nothing
            End If
            If Child.HasChildren Then DisposeControls(Child)
        Next
    End Sub

    ''' <summary>Hides every control inside Container.</summary>
    Friend Sub HideAllControlsinFrame(ByVal Frm As Form, ByVal Container As Control)
        If Container Is Nothing Then Exit Sub
        For Each Child As Control In Container.Controls
            Child.Visible = False
        Next
    End Sub

    ''' <summary>Shows the notes mark (TabIcons 0) on Page while NotesText holds more than blanks.</summary>
    Friend Sub CheckNotesOnTab(ByVal Page As TabPage, ByVal NotesText As String)
        If Page Is Nothing Then Exit Sub
        Page.ImageIndex = If(If(NotesText, "").Trim.Length > 0, 0, -1)
    End Sub

    ''' <summary>When the page Tabs shows is disabled, shows its first enabled page instead.</summary>
    Friend Sub DisableTabs(ByVal Tabs As TabControl)
        If Tabs Is Nothing OrElse Tabs.SelectedTab Is Nothing OrElse Tabs.SelectedTab.Enabled Then Exit Sub
        For Each Page As TabPage In Tabs.TabPages
            If Page.Enabled Then
                Tabs.SelectedTab = Page
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lists the numbers FromValue, FromValue + StepValue … ToValue in Combo (text: number and
    ''' Suffix; value: the number), after emptying it when ClearFirst; nothing is selected.
    ''' </summary>
    Friend Sub FillComboNumbers(ByVal Combo As AFTComboBox, ByVal FromValue As Integer, ByVal ToValue As Integer, ByVal StepValue As Integer, ByVal Suffix As String, ByVal ClearFirst As Boolean)
        If Combo Is Nothing Or StepValue = 0 Then Exit Sub
        If ClearFirst Then Combo.BindStart()
        Dim Value As Integer = FromValue
        While (StepValue > 0 And Value <= ToValue) Or (StepValue < 0 And Value >= ToValue)
            Combo.AFTListAdd(ToSTR(Value) & Suffix, Value)
            Value += StepValue
        End While
        Combo.BindEnd()
    End Sub

    ''' <summary>Removes the page named PageName from Tab (no change when there is none).</summary>
    Friend Sub RemoveTabFromTabStrip(ByVal Tab As AFTTab, ByVal PageName As String)
        For Index As Integer = Tab.TabPages.Count - 1 To 0 Step -1
            If Tab.TabPages(Index).Name = PageName Then Tab.TabPages.RemoveAt(Index)
        Next
    End Sub

    ''' <summary>
    ''' Drops the columns of Grid from FirstCol on whose ColData is 0, moving the columns to their
    ''' right (text and ColData) left over them.
    ''' </summary>
    Friend Sub RemoveUnusedColumns(ByVal Grid As C1.Win.C1FlexGrid.Classic.C1FlexGridClassic, ByVal FirstCol As Integer)
        If FirstCol < 0 Then FirstCol = 0
        Dim Col As Integer = FirstCol
        Do While Col < Grid.Cols
            If Grid.ColData(Col) = 0 Then
                For C As Integer = Col To Grid.Cols - 2
                    For R As Integer = 0 To Grid.Rows - 1
                        Grid.TextMatrix(R, C) = Grid.TextMatrix(R, C + 1)
                    Next
                    Grid.ColData(C) = Grid.ColData(C + 1)
                    Grid.ColWidth(C) = Grid.ColWidth(C + 1)
                Next
                Grid.Cols = Grid.Cols - 1
            Else
                Col += 1
            End If
        Loop
    End Sub

    ''' <summary>True when the check box is checked (an indeterminate box counts as checked).</summary>
    Friend Function IsCheckBoxChecked(ByVal Box As CheckBox) As Boolean
        Return Box IsNot Nothing AndAlso Box.CheckState <> CheckState.Unchecked
    End Function

    ''' <summary>-1 (True) when an open form has the name FormName (case ignored), else 0.</summary>
    Friend Function IsFormLoaded(ByVal FormName As String) As Integer
        For Each f As Form In System.Windows.Forms.Application.OpenForms
            If String.Equals(f.Name, FormName, StringComparison.OrdinalIgnoreCase) Then Return -1
        Next
        Return 0
    End Function

    ''' <summary>Collapses every subtotal row of a grid, so only the subtotal rows show, and marks the grid collapsed.</summary>
    Friend Sub CollapseEntireGrid(ByVal Grid As AFTGrid)
        For Row As Integer = Grid.Rows - 1 To 0 Step -1
            If Grid.IsSubtotal(Row) Then Grid.IsCollapsed(Row) = C1.Win.C1FlexGrid.Classic.CollapsedSettings.flexOutlineCollapsed
        Next
        Grid.GridCollapsed = True
    End Sub

    ''' <summary>True when the dialog Frm was closed with Cancel.</summary>
    Friend Function FormWasCancelled(ByVal Frm As System.Windows.Forms.Form) As Boolean
        Return Frm.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Function

    ''' <summary>
    ''' Adds a node with the key Key, the text Text and the image ImageIndex and returns it: under
    ''' ParentNode when given, else under the node with the key ParentKey, else (ParentKey "" or not
    ''' found) at the top of Tree.
    ''' </summary>
    Friend Function AddNodeToTreeView(ByVal Tree As TreeView, ByVal ParentKey As String, ByVal Key As String, ByVal Text As String,
                                      ByVal ImageIndex As Integer, ByVal ParentNode As TreeNode) As TreeNode
        Dim NewNode As New TreeNode(Text) With {.Name = Key, .ImageIndex = ImageIndex, .SelectedImageIndex = ImageIndex}
        If ParentNode Is Nothing AndAlso Not String.IsNullOrEmpty(ParentKey) Then ParentNode = FindTreeNodeByNameKey(Tree, ParentKey)
        If ParentNode Is Nothing Then
            Tree.Nodes.Add(NewNode)
        Else
            ParentNode.Nodes.Add(NewNode)
        End If
        Return NewNode
    End Function

    ''' <summary>The first node of Tree, at any depth, whose key is Key; Nothing when there is none.</summary>
    Friend Function FindTreeNodeByNameKey(ByVal Tree As TreeView, ByVal Key As String) As TreeNode
        Dim Found() As TreeNode = Tree.Nodes.Find(Key, True)
        If Found.Length = 0 Then Return Nothing
        Return Found(0)
    End Function

    ''' <summary>Fits the form's client height to end Margin pixels below Ctrl.</summary>
    Friend Sub SetFormHeight(ByVal Frm As Form, ByVal Ctrl As Control, ByVal Margin As Integer)
        If Frm Is Nothing OrElse Ctrl Is Nothing Then Exit Sub
        Frm.ClientSize = New Size(Frm.ClientSize.Width, Ctrl.Bottom + Margin)
    End Sub

    ''' <summary>Sets the list boxes of a form (and of its containers) to draw their items as the program's lists do.</summary>
    Friend Sub InitListControls(ByVal Container As Control)
        If Container Is Nothing Then Exit Sub
        For Each Ctrl As Control In Container.Controls
            If TypeOf Ctrl Is ListBox Then
                With DirectCast(Ctrl, ListBox)
                    .IntegralHeight = False
                    .HorizontalScrollbar = True
                End With
            End If
            If Ctrl.HasChildren Then InitListControls(Ctrl)
        Next
    End Sub

    ''' <summary>Centres the form on its owner, or else on the main window, or else on the screen.</summary>
    Friend Sub CenterForm(ByVal Frm As Form)
        If Frm Is Nothing Then Exit Sub
        Dim Area As Rectangle
        If Frm.Owner IsNot Nothing Then
            Area = Frm.Owner.Bounds
        ElseIf FORMMDI IsNot Nothing AndAlso FORMMDI.Visible AndAlso Frm IsNot FORMMDI Then
            Area = FORMMDI.Bounds
        Else
            Area = Screen.FromControl(Frm).WorkingArea
        End If
        Frm.StartPosition = FormStartPosition.Manual
        Frm.Location = New Point(Area.Left + (Area.Width - Frm.Width) \ 2, Area.Top + (Area.Height - Frm.Height) \ 2)
    End Sub

    ''' <summary>
    ''' Enables or disables the controls inside Container (and Container itself when IncludeContainer).
    ''' With Recursive the controls of nested containers follow too. Frm is the form that holds
    ''' them (Nothing is allowed).
    ''' </summary>
    Friend Sub EnableControlsInContainer(ByVal Frm As Form, ByVal Container As Control, ByVal Enable As Boolean,
                                         ByVal IncludeContainer As Boolean, ByVal Recursive As Boolean)
        If Container Is Nothing Then Exit Sub
        If IncludeContainer Then Container.Enabled = Enable
        For Each Ctrl As Control In Container.Controls
            Ctrl.Enabled = Enable
            If Recursive AndAlso Ctrl.HasChildren Then EnableControlsInContainer(Frm, Ctrl, Enable, False, True)
        Next
    End Sub

    ''' <summary>The red "undefined" markers shown beside input controls, by control.</summary>
    Private ReadOnly UndefinedIcons As New Dictionary(Of Control, Label)

    ''' <summary>
    ''' Shows a red marker beside Ctrl (Left: before it, else after it) telling the user the value
    ''' is not defined; ToolTipText, when given, is its tip, shown by Tip (Nothing: a new one).
    ''' </summary>
    Friend Sub ShowControlUndefinedIcon(ByVal Ctrl As Control, ByVal Direction As ArrowDirection, Optional ByVal Tip As ToolTip = Nothing, Optional ByVal ToolTipText As String = "")
        If Ctrl Is Nothing OrElse Ctrl.Parent Is Nothing Then Exit Sub
        Dim Marker As Label = Nothing
        If Not UndefinedIcons.TryGetValue(Ctrl, Marker) OrElse Marker.IsDisposed Then
            Marker = New Label With {.Text = "!", .ForeColor = Color.White, .BackColor = Color.Red, .AutoSize = False,
                                     .Size = New Size(10, Ctrl.Height), .TextAlign = ContentAlignment.MiddleCenter}
            UndefinedIcons(Ctrl) = Marker
            Ctrl.Parent.Controls.Add(Marker)
        End If
        If Direction = ArrowDirection.Left Then
            Marker.Location = New Point(Ctrl.Left - Marker.Width - 1, Ctrl.Top)
        Else
            Marker.Location = New Point(Ctrl.Right + 1, Ctrl.Top)
        End If
        If Tip Is Nothing Then Tip = New ToolTip
        If Not String.IsNullOrEmpty(ToolTipText) Then Tip.SetToolTip(Marker, ToolTipText)
        Marker.Visible = True
        Marker.BringToFront()
    End Sub

    ''' <summary>Hides the marker of ShowControlUndefinedIcon beside Ctrl, if any.</summary>
    Friend Sub HideControlUndefinedIcon(ByVal Ctrl As Control)
        Dim Marker As Label = Nothing
        If Ctrl IsNot Nothing AndAlso UndefinedIcons.TryGetValue(Ctrl, Marker) AndAlso Not Marker.IsDisposed Then Marker.Visible = False
    End Sub

    ''' <summary>
    ''' Shows the points of Data in a small graph window over Owner: Y group 1 against X and, when
    ''' SecondYGroup is above 0, Y group SecondYGroup too, as lines with point marks. Curve1Name and
    ''' Curve2Name label the curves (none when both are ""); YFactor scales the Y values. The axis
    ''' limits XMin, XMax, YMin, YMax are taken from the data where negative; XMax only caps the
    ''' data's largest X. Modal True waits until the window is closed.
    ''' </summary>
    Friend Sub DisplayQuickGraphData(ByVal Owner As Form, ByVal Data As RawDataSet, ByVal XTitle As String, ByVal YTitle As String, ByVal Title As String,
                                     ByVal SecondYGroup As Integer, ByVal SubTitle As String, ByVal Curve1Name As String, ByVal Curve2Name As String,
                                     ByVal YFactor As Single, ByVal XMin As Single, ByVal XMax As Single, ByVal YMin As Single, ByVal YMax As Single, ByVal Modal As Boolean)
        If Data Is Nothing OrElse Data.NumDataPoints = 0 Then Exit Sub
        Dim Graph As New QuickGraph_Form
        Graph.SetData(Data, If(EmptyString(XTitle), Data.XUnits, XTitle), If(EmptyString(YTitle), Data.YUnits(1), YTitle), Title, SubTitle,
                      SecondYGroup, Curve1Name, Curve2Name, YFactor, XMin, XMax, YMin, YMax)
        If Modal Then
            Graph.ShowDialog(Owner)
        Else
            Graph.Show(Owner)
        End If
    End Sub

End Module

''' <summary>A plain line graph of one or two Y groups of a raw data set (DisplayQuickGraphData).</summary>
Friend Class QuickGraph_Form
    Inherits Form

    Private ReadOnly Curves As New List(Of PointF())
    Private ReadOnly CurveNames As New List(Of String)
    Private XLabel As String = ""
    Private YLabel As String = ""
    Private SubTitleText As String = ""
    Private X0, X1, Y0, Y1 As Single

    Friend Sub New()
        Text = "Graph"
        ClientSize = New Size(480, 360)
        StartPosition = FormStartPosition.CenterParent
        BackColor = Color.White
        DoubleBuffered = True
        ResizeRedraw = True
    End Sub

    ''' <summary>Takes the curves and axis settings (see DisplayQuickGraphData).</summary>
    Friend Sub SetData(ByVal Data As RawDataSet, ByVal XTitle As String, ByVal YTitle As String, ByVal Title As String, ByVal SubTitle As String,
                       ByVal SecondYGroup As Integer, ByVal Curve1Name As String, ByVal Curve2Name As String,
                       ByVal YFactor As Single, ByVal XMin As Single, ByVal XMax As Single, ByVal YMin As Single, ByVal YMax As Single)
        If Not EmptyString(Title) Then Text = Title
        XLabel = XTitle : YLabel = YTitle : SubTitleText = SubTitle
        Dim Groups As New List(Of Integer) From {1}
        If SecondYGroup > 0 And SecondYGroup <= Data.NumYGroups Then Groups.Add(SecondYGroup)
        If YFactor = 0 Then YFactor = 1
        Dim DataX0 As Single = Single.MaxValue, DataX1 As Single = Single.MinValue
        Dim DataY0 As Single = Single.MaxValue, DataY1 As Single = Single.MinValue
        For Each G As Integer In Groups
            Dim Pts(Data.NumDataPoints - 1) As PointF
            For i As Integer = 1 To Data.NumDataPoints
                Pts(i - 1) = New PointF(Data.XValue(i), Data.YValue(i, G) * YFactor)
                DataX0 = Math.Min(DataX0, Pts(i - 1).X) : DataX1 = Math.Max(DataX1, Pts(i - 1).X)
                DataY0 = Math.Min(DataY0, Pts(i - 1).Y) : DataY1 = Math.Max(DataY1, Pts(i - 1).Y)
            Next
            Curves.Add(Pts)
            CurveNames.Add(If(G = 1, Curve1Name, Curve2Name))
        Next
        X0 = If(XMin < 0, DataX0, XMin)
        X1 = If(XMax < 0, DataX1, Math.Min(XMax, DataX1))
        Y0 = If(YMin < 0, Math.Min(DataY0, 0), YMin)
        Y1 = If(YMax < 0, DataY1, YMax)
        If X1 <= X0 Then X1 = X0 + 1
        If Y1 <= Y0 Then Y1 = Y0 + 1
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim G As Graphics = e.Graphics
        G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Dim Plot As New Rectangle(60, 30, Math.Max(ClientSize.Width - 80, 10), Math.Max(ClientSize.Height - 80, 10))
        G.DrawRectangle(Pens.Black, Plot)
        G.DrawString(SubTitleText, Font, Brushes.Black, 60, 8)
        G.DrawString(XLabel, Font, Brushes.Black, Plot.Left + Plot.Width \ 2 - 20, Plot.Bottom + 22)
        G.DrawString(YLabel, Font, Brushes.Black, 4, 8)
        G.DrawString(FormatStandard(X0), Font, Brushes.Black, Plot.Left, Plot.Bottom + 4)
        G.DrawString(FormatStandard(X1), Font, Brushes.Black, Plot.Right - 40, Plot.Bottom + 4)
        G.DrawString(FormatStandard(Y0), Font, Brushes.Black, 4, Plot.Bottom - 12)
        G.DrawString(FormatStandard(Y1), Font, Brushes.Black, 4, Plot.Top)
        Dim Colors() As Color = {Color.Blue, Color.Red}
        For c As Integer = 0 To Curves.Count - 1
            Dim Pts As New List(Of PointF)
            For Each P As PointF In Curves(c)
                Pts.Add(New PointF(Plot.Left + (P.X - X0) / (X1 - X0) * Plot.Width, Plot.Bottom - (P.Y - Y0) / (Y1 - Y0) * Plot.Height))
            Next
            Using Pen As New Pen(Colors(c Mod 2), 2)
                If Pts.Count > 1 Then G.DrawLines(Pen, Pts.ToArray)
                For Each P As PointF In Pts
                    G.DrawRectangle(Pen, P.X - 2, P.Y - 2, 4, 4)
                Next
            End Using
            If Not EmptyString(CurveNames(c)) Then
                Using B As New SolidBrush(Colors(c Mod 2))
                    G.DrawString(CurveNames(c), Font, B, Plot.Right - 80, Plot.Top + 4 + 14 * c)
                End Using
            End If
        Next
    End Sub

End Class
