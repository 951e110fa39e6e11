' Stand-in for the ERP host program's setup, which is not to be had here. It registers the
' stand-in like that setup registers the program: registry value "Programmpfad" under
' HKEY_LOCAL_MACHINE\SOFTWARE\microtech\Buero Plus\NexT, pointing at BpNT.dll (by default the
' copy next to this program, or the path given as first argument). Under Mono the registry is
' file-backed.
Module Setup

    Const Schluessel As String = "HKEY_LOCAL_MACHINE\SOFTWARE\microtech\Buero Plus\NexT"

    Function Main(args As String()) As Integer
        Dim pfad = If(args.Length > 0, Path.GetFullPath(args(0)), GetType(BpNT.ApplicationClass).Assembly.Location)
        If Not File.Exists(pfad) Then
            Console.Error.WriteLine("Datei nicht gefunden: " & pfad)
            Return 1
        End If
        Microsoft.Win32.Registry.SetValue(Schluessel, "Programmpfad", pfad)
        Console.WriteLine(Schluessel & " Programmpfad = " & pfad & " (Dateiversion " & FileVersionInfo.GetVersionInfo(pfad).FileVersion & ")")
        Return 0
    End Function

End Module
