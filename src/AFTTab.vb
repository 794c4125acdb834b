''' <summary>
''' The program's tab control: a WinForms tab control whose pages are AFTTabPage, found by key
''' (TabPageFromKey). The output window's general, pipe and junction areas are each one.
''' </summary>
Partial Friend Class AFTTab
    Inherits DevExpress.XtraTab.XtraTabControl

    ''' <summary>
    ''' The page whose Name is Key, else the first whose caption (without "&amp;") is Key, else the
    ''' first whose Name reads Key with underscores as spaces; Nothing when none is.
    ''' </summary>
    Friend Function TabPageFromKey(ByVal Key As String) As AFTTabPage
        If Key Is Nothing Then Return Nothing
        For Each Page As TabPage In TabPages
            If Page.Name = Key Then Return TryCast(Page, AFTTabPage)
        Next
        For Each Page As TabPage In TabPages
            If Page.Text.Replace("&", "") = Key.Replace("&", "") Then Return TryCast(Page, AFTTabPage)
        Next
        For Each Page As TabPage In TabPages
            If Page.Name.Replace("_", " ") = Key.Replace("_", " ") Then Return TryCast(Page, AFTTabPage)
        Next
        Return Nothing
    End Function

    ''' <summary>The images of the pages (AFTTabPage.Image), made when a page first gets one.</summary>
    Friend Function PageImages() As ImageList
        If ImageList Is Nothing Then
            ImageList = New ImageList
            ImageList.ImageSize = New Size(16, 16)
            ImageList.ColorDepth = ColorDepth.Depth32Bit
        End If
        Return ImageList
    End Function

    Private mShowTabs As Boolean = True
    Private mTabsSpacing As Integer

    ''' <summary>Whether the tab headers show (False: only the selected page's content shows).</summary>
    Friend Property ShowTabs As Boolean
        Get
            Return mShowTabs
        End Get
        Set(ByVal Value As Boolean)
            mShowTabs = Value
            If Value Then
                Appearance = TabAppearance.Normal
                SizeMode = TabSizeMode.Normal
                ItemSize = New Size(0, 18)
            Else
                Appearance = TabAppearance.FlatButtons
                SizeMode = TabSizeMode.Fixed
                ItemSize = New Size(0, 1)
            End If
        End Set
    End Property

    ''' <summary>Extra room, in pixels, on each side of a tab's caption.</summary>
    Friend Property TabsSpacing As Integer
        Get
            Return mTabsSpacing
        End Get
        Set(ByVal Value As Integer)
            mTabsSpacing = Math.Max(0, Value)
            Padding = New Point(6 + mTabsSpacing, Padding.Y)
        End Set
    End Property

End Class

''' <summary>A page of an AFTTab, with an optional image shown beside its caption.</summary>
Partial Friend Class AFTTabPage
    Inherits DevExpress.XtraTab.XtraTabPage

    Private mImage As Image

    ''' <summary>The image beside the caption (Nothing for none).</summary>
    Friend Shadows Property Image As Image
        Get
            Return mImage
        End Get
        Set(ByVal Value As Image)
            mImage = Value
            ShowImage()
        End Set
    End Property

    Protected Overrides Sub OnParentChanged(ByVal e As EventArgs)
        MyBase.OnParentChanged(e)
        ShowImage()
    End Sub

    ''' <summary>Puts the image into the owning tab control's image list under this page's own key.</summary>
    Private Sub ShowImage()
        Dim Owner As AFTTab = TryCast(Parent, AFTTab)
        If Owner Is Nothing Then Exit Sub
        Dim Key As String = "page" & CStr(GetHashCode())
        Dim Images As ImageList = Owner.PageImages()
        If Images.Images.ContainsKey(Key) Then Images.Images.RemoveByKey(Key)
        If mImage Is Nothing Then
            ImageKey = ""
        Else
            Images.Images.Add(Key, mImage)
            ImageKey = Key
        End If
    End Sub

    Private mTabVisible As Boolean = True
    Private HiddenFrom As TabControl
    Private HiddenIndex As Integer

    ''' <summary>True while this page is the one its tab control shows.</summary>
    Friend ReadOnly Property IsSelected As Boolean
        Get
            Dim Owner As TabControl = TryCast(Parent, TabControl)
            Return Owner IsNot Nothing AndAlso Owner.SelectedTab Is Me
        End Get
    End Property

    ''' <summary>
    ''' Whether the page's tab shows. A hidden page leaves its tab control and comes back at the
    ''' place it had.
    ''' </summary>
    Friend Property TabVisible As Boolean
        Get
            Return mTabVisible
        End Get
        Set(ByVal Value As Boolean)
            If Value = mTabVisible Then Exit Property
            If Not Value Then
                HiddenFrom = TryCast(Parent, TabControl)
                If HiddenFrom IsNot Nothing Then
                    HiddenIndex = HiddenFrom.TabPages.IndexOf(Me)
                    HiddenFrom.TabPages.Remove(Me)
                End If
            ElseIf HiddenFrom IsNot Nothing Then
                HiddenFrom.TabPages.Insert(Math.Min(HiddenIndex, HiddenFrom.TabPages.Count), Me)
                HiddenFrom = Nothing
            End If
            mTabVisible = Value
        End Set
    End Property

End Class
