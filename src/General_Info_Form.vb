''' <summary>
''' A general information dialog: a caption, a header line, a list of text rows and OK (or, for a
''' question, OK and Cancel). Fill it, call ShowData, ShowDataWithArray or ShowOKCancel, then
''' ShowDialog.
''' </summary>
Partial Friend Class General_Info_Form

    ''' <summary>The help topic of BTN_Help; HelpEnum.None (-1) for none.</summary>
    Friend HelpTopic As HelpSource.HelpEnum = HelpSource.HelpEnum.Home

    ''' <summary>After ShowOKCancel and ShowDialog: True unless the user chose OK.</summary>
    Friend Cancelled As Boolean

    ' True after ShowOKCancel: the question and the Cancel button are shown.
    Private AskMode As Boolean

    ''' <summary>
    ''' Sets the dialog up to show its list with an OK button. DialogWidth and DialogHeight are
    ''' the dialog's size in pixels (0 keeps the present size); FitToText enlarges the dialog,
    ''' within the screen, so that the rows of LST_Info are seen whole.
    ''' </summary>
    Friend Sub ShowData(ByVal DialogWidth As Integer, ByVal DialogHeight As Integer, Optional ByVal FitToText As Boolean = False)

        AskMode = False
        Cancelled = False
        If DialogWidth > 0 Then Me.Width = DialogWidth
        If DialogHeight > 0 Then Me.Height = DialogHeight
        If FitToText Then FitDialogToText()

    End Sub

    ''' <summary>
    ''' Adds NumLines rows from Lines to LST_Info, then works as ShowData. OneBased takes
    ''' Lines(1) to Lines(NumLines), element 0 unused; otherwise Lines(0) to Lines(NumLines - 1).
    ''' </summary>
    Friend Sub ShowDataWithArray(ByVal DialogWidth As Integer, ByVal DialogHeight As Integer, ByVal Lines() As String, ByVal NumLines As Integer, ByVal FitToText As Boolean, ByVal OneBased As Boolean)
        Dim First As Integer
        Dim Last As Integer
        Dim i As Integer

        If Lines IsNot Nothing Then
            If OneBased Then
                First = 1
                Last = NumLines
            Else
                First = 0
                Last = NumLines - 1
            End If
            If Last > UBound(Lines) Then Last = UBound(Lines)
            For i = First To Last
                LST_Info.Items.Add(If(Lines(i), ""))
            Next i
        End If

        ShowData(DialogWidth, DialogHeight, FitToText)

    End Sub

    ''' <summary>
    ''' Sets the dialog up as a question: LBL_Question under the list, OK and Cancel. After
    ''' ShowDialog, Cancelled tells whether the user declined.
    ''' </summary>
    Friend Sub ShowOKCancel()

        AskMode = True
        Cancelled = True

    End Sub

    ' Enlarges the dialog so that the widest row and all rows fit, at most to 90% of the screen's
    ' width and 70% of its height.
    Private Sub FitDialogToText()
        Dim Widest As Integer = 0
        Dim i As Integer
        Dim RowWidth As Integer
        Dim Area As System.Drawing.Rectangle = Screen.PrimaryScreen.WorkingArea

        For i = 0 To LST_Info.Items.Count - 1
            RowWidth = TextRenderer.MeasureText(LST_Info.GetItemText(LST_Info.Items(i)), LST_Info.Font,
                                                New System.Drawing.Size(Integer.MaxValue, Integer.MaxValue),
                                                TextFormatFlags.ExpandTabs Or TextFormatFlags.NoPrefix).Width
            If RowWidth > Widest Then Widest = RowWidth
        Next i
        LST_Info.HorizontalExtent = Widest + 8

        Dim ExtraWidth As Integer = Widest + SystemInformation.VerticalScrollBarWidth + 8 - LST_Info.ClientSize.Width
        If ExtraWidth > 0 Then Me.Width = Math.Min(Me.Width + ExtraWidth, CInt(Area.Width * 0.9))

        Dim ExtraHeight As Integer = LST_Info.Items.Count * LST_Info.ItemHeight + 4 - LST_Info.ClientSize.Height
        If ExtraHeight > 0 Then Me.Height = Math.Min(Me.Height + ExtraHeight, CInt(Area.Height * 0.7))

    End Sub

    Private Sub General_Info_Form_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim ListBottom As Integer

        If String.IsNullOrEmpty(Me.Text) Then Me.Text = AppNameVer

        ' Without a header the list takes its place.
        If String.IsNullOrEmpty(LBL_Header.Text) Then
            LBL_Header.Visible = False
            ListBottom = LST_Info.Bottom
            LST_Info.Top = LBL_Header.Top
            LST_Info.Height = ListBottom - LST_Info.Top
        End If

        If AskMode Then
            LBL_Question.Visible = True
            LST_Info.Height = LBL_Question.Top - 6 - LST_Info.Top
            BTN_Cancel.Visible = True
            BTN_OK.Left = BTN_Cancel.Left - BTN_OK.Width - 6
            Me.CancelButton = BTN_Cancel
        End If

    End Sub

    Private Sub General_Info_Form_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As FormClosedEventArgs) Handles MyBase.FormClosed

        If AskMode Then Cancelled = (Me.DialogResult <> DialogResult.OK)

    End Sub

    ' BTN_Help raises the form's HelpRequested event, answered below with the page of HelpTopic.
    ' Callers with their own help (HelpTopic None) add a Click handler to BTN_Help instead.
    Private Sub BTN_Help_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles BTN_Help.Click

        If HelpTopic <> HelpSource.HelpEnum.None Then OnHelpRequested(New HelpEventArgs(Control.MousePosition))

    End Sub

    Private Sub General_Info_Form_HelpRequested(ByVal eventSender As System.Object, ByVal hlpevent As HelpEventArgs) Handles MyBase.HelpRequested

        If HelpTopic <> HelpSource.HelpEnum.None Then AFTHelp(HelpTopic).OpenHelpFile()
        hlpevent.Handled = True

    End Sub

    ''' <summary>
    ''' Puts the dialog's text into the batch run's summary (AddStringToBatchErrorArray) instead
    ''' of showing it, as no one can answer a dialog in a batch run: the header, then each row of
    ''' LST_Info (indented when Indent).
    ''' </summary>
    Friend Sub PrintFormToBatchLog(Optional ByVal Indent As Boolean = False)
        Dim Pad As String = If(Indent, "    ", "")
        If Not String.IsNullOrEmpty(LBL_Header.Text) Then AddStringToBatchErrorArray(Pad & LBL_Header.Text)
        For Each Row As Object In LST_Info.Items
            AddStringToBatchErrorArray(Pad & Convert.ToString(Row))
        Next
    End Sub

End Class
