' Stand-in for a Windows Forms control library that is not to be had here.
' The program imports this namespace under an alias but uses nothing from it; a namespace
' only exists with a type in it, so this one empty type is all there is.
Namespace PureComponents.EntrySet.QuickConnect

    ''' <summary>Empty: only there so that the namespace exists.</summary>
    Public NotInheritable Class QuickConnectNamespace
        Private Sub New()
        End Sub
    End Class

End Namespace
