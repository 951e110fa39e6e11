' Stand-in for a Windows Forms control library that is not to be had here.
' Licensing holds the run-time licence key the forms set before InitializeComponent.
Namespace PureComponents.EntrySet

    ''' <summary>Holds the run-time licence key; this stand-in only keeps it.</summary>
    Public NotInheritable Class Licensing
        Private Sub New()
        End Sub

        Public Shared Property RunTimeLicenseKey As String
    End Class

End Namespace
