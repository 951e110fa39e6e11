' Stand-in for a Windows Forms control library that is not to be had here.
' TabPage is one page of the TabControl: a panel whose Text is shown on its tab button.
Namespace PureComponents.EntrySet.Controls

    ''' <summary>One page of a TabControl; Text is the caption of its tab.</summary>
    Public Class TabPage
        Inherits Panel

        Public Property Style As TabControlStyle

        ' Panel hides Text from the designer; the page shows it on its tab, so it is offered again.
        <Browsable(True), EditorBrowsable(EditorBrowsableState.Always)>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(e As EventArgs)
            MyBase.OnTextChanged(e)
            Dim owner As TabControl = TryCast(Parent, TabControl)
            If owner IsNot Nothing Then owner.UpdateTabs()
        End Sub
    End Class

End Namespace
