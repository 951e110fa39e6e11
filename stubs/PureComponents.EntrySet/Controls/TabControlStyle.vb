' Stand-in for a Windows Forms control library that is not to be had here.
' Style classes of the tab control, with the properties the program's designer code sets.
Namespace PureComponents.EntrySet.Controls

    ''' <summary>The look of a tab control or tab page.</summary>
    Public Class TabControlStyle
        Public Property TabButtonStyle As TabButtonStyle
    End Class

    ''' <summary>The look of the tab buttons (the designer assigns an empty one).</summary>
    Public Class TabButtonStyle
    End Class

End Namespace
