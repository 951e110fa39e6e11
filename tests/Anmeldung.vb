''' <summary>
''' Brings up the program as a user starts it against the büro+ stand-in: its data file, the
''' registration the login's version check reads, the log, and the login through the real FrmLogin.
''' Call these on the UI thread (Oberfläche.Ausführen).
''' </summary>
Public Module Anmeldung
    Public Const Firmenname As String = "Muster Bürobedarf GmbH"
    Public Const Registrierung As String = "HKEY_LOCAL_MACHINE\SOFTWARE\microtech\Buero Plus\NexT"
    Public Const Einstellungen As String = "HKEY_CURRENT_USER\Software\Allerex\BPBackup2SQL\"

    ''' <summary>A fresh copy of the stand-in's example data, named by BPNT_DATEN.</summary>
    Public Function StandInEinrichten() As String
        Dim Ordner = Path.GetDirectoryName(GetType(Anmeldung).Assembly.Location)
        Do Until Directory.Exists(Path.Combine(Ordner, "stubs"))
            Ordner = Path.GetDirectoryName(Ordner.TrimEnd("/"c, "\"c))
        Loop
        Dim Daten = Path.Combine(NeuerOrdner(), "Beispieldaten.xml")
        File.Copy(Path.Combine(Ordner, "stubs", "BpNT", "Beispieldaten.xml"), Daten)
        Environment.SetEnvironmentVariable("BPNT_DATEN", Daten)
        Microsoft.Win32.Registry.SetValue(Registrierung, "Programmpfad", GetType(BpNT.ApplicationClass).Assembly.Location)
        If Protokoll Is Nothing Then Protokolldatei_erstellen()
        Return Daten
    End Function

    Public Function NeuerOrdner() As String
        Dim Ordner = Path.Combine(Path.GetTempPath, "bp2sql-test-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Ordner)
        Return Ordner
    End Function

    ''' <summary>Fills the login window and clicks OK; licence and other boxes get their first button.</summary>
    Public Function Anmelden(Mandant As String, Optional Kennwort As String = "geheim") As FrmLogin
        Dim Login = My.MyProject.Forms.FrmLogin
        Login.Show()
        Login.TxtBPFirmenname.Text = Firmenname
        Login.TxtBPAnmeldename.Text = "Admin"
        Login.TxtBPKennwort.Text = Kennwort
        Login.ComboBPMandant.Text = Mandant
        Login.CmdOK.PerformClick()
        Return Login
    End Function

    ''' <summary>
    ''' The main window after a login to the client, with new SQLite and temp folders saved for it.
    ''' Earlier windows are thrown away without closing them (closing ends the program).
    ''' </summary>
    Public Function Hauptfenster(Mandant As String) As FrmHauptform
        My.MyProject.Forms.FrmHauptform = Nothing
        My.MyProject.Forms.FrmLogin = Nothing
        StandInEinrichten()
        Microsoft.Win32.Registry.SetValue(Einstellungen & Mandant, "DBSQLITE", NeuerOrdner())
        Microsoft.Win32.Registry.SetValue(Einstellungen & Mandant, "TEMPDOKORDNER", NeuerOrdner())
        Anmelden(Mandant)
        Return My.MyProject.Forms.FrmHauptform
    End Function
End Module
