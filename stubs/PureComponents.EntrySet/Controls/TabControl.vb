' Stand-in for a Windows Forms control library that is not to be had here.
' TabControl shows a strip of tab buttons at the top, one per page in Pages, and below it the
' page whose button was clicked last (at first the first page), filling the rest.
Namespace PureComponents.EntrySet.Controls

    ''' <summary>Pages with a strip of tab buttons above them; clicking a button shows its page.</summary>
    Public Class TabControl
        Inherits Control
        Implements ISupportInitialize

        Private Const StripHeight As Integer = 22

        Private ReadOnly _strip As New Panel()
        Private ReadOnly _pages As TabPageCollection
        Private _selected As TabPage
        Private _boldFont As Font

        Public Sub New()
            _pages = New TabPageCollection(Me)
            _strip.BackColor = SystemColors.Control
            _strip.Height = StripHeight
            _strip.Dock = DockStyle.Top
            Controls.Add(_strip)
        End Sub

        ''' <summary>The pages, in the order of their tabs.</summary>
        Public ReadOnly Property Pages As TabPageCollection
            Get
                Return _pages
            End Get
        End Property

        Public Property Style As TabControlStyle

        Friend Sub PageAdded(page As TabPage)
            If Not Controls.Contains(page) Then Controls.Add(page)
            page.Dock = DockStyle.Fill
            ' Docking goes from the last control to the first: the strip is put last so that it
            ' takes the top before the page fills the rest.
            _strip.SendToBack()
            If _selected Is Nothing Then _selected = page
            UpdateTabs()
        End Sub

        Private Sub SelectPage(page As TabPage)
            _selected = page
            ShowSelected()
        End Sub

        ''' <summary>Makes one button per page (again, after pages or captions changed).</summary>
        Friend Sub UpdateTabs()
            Dim oldButtons As New List(Of Control)(_strip.Controls.Cast(Of Control)())
            _strip.Controls.Clear()
            For Each oldButton As Control In oldButtons
                oldButton.Dispose()
            Next
            If _boldFont IsNot Nothing Then _boldFont.Dispose()
            _boldFont = New Font(Font, FontStyle.Bold)
            Dim x As Integer = 0
            For i As Integer = 0 To _pages.Count - 1
                Dim page As TabPage = _pages(i)
                Dim button As New Button()
                button.Text = page.Text
                button.FlatStyle = FlatStyle.Flat
                button.Width = TextRenderer.MeasureText(page.Text, _boldFont).Width + 20
                button.Height = StripHeight
                button.Location = New Point(x, 0)
                AddHandler button.Click, Sub(s, e) SelectPage(page)
                _strip.Controls.Add(button)
                x += button.Width
            Next
            ShowSelected()
        End Sub

        ''' <summary>Marks the shown page's button and shows only that page.</summary>
        Private Sub ShowSelected()
            For i As Integer = 0 To _pages.Count - 1
                Dim isSelected As Boolean = _pages(i) Is _selected
                If i < _strip.Controls.Count Then
                    Dim button As Control = _strip.Controls(i)
                    button.BackColor = If(isSelected, SystemColors.Window, SystemColors.Control)
                    button.Font = If(isSelected, _boldFont, Font)
                End If
                _pages(i).Visible = isSelected
            Next
        End Sub

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            ' The designer resumes layout without performing it; if the size then stays the same,
            ' nothing would dock the strip and the pages, so it is done once here.
            PerformLayout()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            UpdateTabs()
        End Sub

    End Class

    ''' <summary>The pages of a TabControl; adding a page puts it into the control.</summary>
    Public Class TabPageCollection
        Private ReadOnly _owner As TabControl
        Private ReadOnly _list As New List(Of TabPage)()

        Friend Sub New(owner As TabControl)
            _owner = owner
        End Sub

        Public Sub AddRange(pages As TabPage())
            For Each page As TabPage In pages
                _list.Add(page)
                _owner.PageAdded(page)
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(index As Integer) As TabPage
            Get
                Return _list(index)
            End Get
        End Property
    End Class

End Namespace
