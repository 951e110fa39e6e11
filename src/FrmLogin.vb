' Runs the login dialog for the accounting back end reached through the BpNT COM object. On load
' it checks the installed version read from the registry, hands old protocol files to a cleanup
' routine, and fills the company name, login name, client and client list from per-user registry
' values. CmdOK_Click validates these entries and creates a COM object to read customer data. It
' then discards that object and creates a new one to log in with Init and SelectMand. On success
' it writes the entries back to the same key (password encrypted), checks the licence, shows
' FrmHauptform and hides itself. A start parameter "m" turns the load into an autologon that calls
' CmdOK_Click directly.
Imports System.Windows.Forms
Public Class FrmLogin
    Dim BPBisherigerMandant As String = ""
    Dim AlleControls As ArrayList

    ''' <summary>
    ''' Copies the company name from BPKundendaten only when BPgetKundendaten reports success. The
    ''' box is enabled just for the assignment and left disabled, so the name is not typed in
    ''' directly. On failure the box keeps its previous text.
    ''' </summary>
    Private Sub CmdBPFirmenname_Click(sender As Object, e As EventArgs) Handles CmdBPFirmenname.Click
        Cursor = Cursors.WaitCursor
        If BPgetKundendaten() = True Then
            TxtBPFirmenname.Enabled = True
            TxtBPFirmenname.Text = StringNOTDBNull(BPKundendaten.Firmenname, "")
            TxtBPFirmenname.Enabled = False
        End If
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Hides the splash screen whenever the login form closes. Any exception from that call is
    ''' caught and ignored, so closing does not stop on it.
    ''' </summary>
    Private Sub FrmLogin_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            FrmSplashScreen.Hide()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub FrmLogin_Load(sender As Object, e As EventArgs) Handles Me.Load
        CmdDiag.Visible = IsIde()
        Dim csBPbisherigerMandant As String
        Dim strMandantenliste As String
        Dim Mandanten() As String
        Dim i As Integer
        Dim csBPVersion As String
        Dim csBüroplusVersion As String
        Dim FehlerProtokollTage As Integer

        csBPVersion = BPVersion_Registry()
        ' BPVersion_Registry returns two parts joined by "|". The part before the first bar is
        ' kept as csBüroplusVersion and the rest becomes the version compared below. For example,
        ' "X|5.2" gives "X" and "5.2". The value must contain a bar, because without one InStr
        ' gives 0 and Left receives a length of -1.
        csBüroplusVersion = Microsoft.VisualBasic.Left(csBPVersion, InStr(csBPVersion, "|") - 1)
        csBPVersion = Mid(csBPVersion, InStr(csBPVersion, "|") + 1)

        LblVersion.Text = GetProgrammversion(False)
        Text = CSProgrammName & " - Login"

        ' Val reads only the leading number of the version text, so "5.2 SP1" compares as 5.2 and
        ' a text without a leading number compares as 0. Any value below BPMindestversion shows
        ' the error and calls Programm_beenden.
        If Val(csBPVersion) < BPMindestversion Then
            Meldung = "ACHTUNG - Ihre Version vom büro+ ist zu alt." & vbNewLine
            Meldung = Meldung & "Ihr Versionsstand: " & csBPVersion & vbNewLine
            Meldung = Meldung & "Mindestversionsstand: " & BPMindestversion & vbNewLine
            Meldung += "Das Programm kann nicht fortgesetzt werden."
            MessageBox.Show(Meldung, "Programmversion zu alt!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            Programm_beenden()
        End If

        ' At every start, the TXT files in the Protokoll folder under CommonAppDataFolder are
        ' passed to DeleteFilesAfterXDays with a limit of 60 days.
        FehlerProtokollTage = 60
        DeleteFilesAfterXDays(CommonAppDataFolder & "\" & "Protokoll", FehlerProtokollTage, "TXT")

        Me.ShowInTaskbar = True
        LblVersion.Text = GetProgrammversion(False)

        FrmSplashScreen.Left = 2
        FrmSplashScreen.Refresh()

        FrmSplashScreen.BringToFront()

        ' Checks whether the per-user program key exists and creates it on first start, before the
        ' stored login values are read from it.
        Dim BPAnmeldedaten As Boolean = False
        Try
            Dim Programmschlüssel As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Allerex\BPBackup2SQL")
            If Programmschlüssel IsNot Nothing Then
                BPAnmeldedaten = True
                Programmschlüssel.Close()
            End If
        Finally
            My.Computer.Registry.CurrentUser.Close()
        End Try
        If BPAnmeldedaten = False Then  'Backup Zeiten erstellen
            My.Computer.Registry.CurrentUser.CreateSubKey("Software\Allerex\BPBackup2SQL")
        End If
        ' Each GetValue falls back to a placeholder such as "<FIRMENNAME>" when the value is
        ' missing. CmdOK_Click rejects these placeholders, so on a first start the user must enter
        ' real values before a login can succeed.
        TxtBPFirmenname.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\" &
                                                                      "Allerex\BPBackup2SQL\",
                                                                        "BPFIRMENNAME", "<FIRMENNAME>")
        TxtBPAnmeldename.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\" &
                                                                    "Allerex\BPBackup2SQL\",
                                                                        "BPANMELDENAME", "<BPANMELDENAME>")
        csBPbisherigerMandant = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\" &
                                                                      "Allerex\BPBackup2SQL\",
                                                                        "BPMANDANT", "<MANDANT>")
        strMandantenliste = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\" &
                                                                    "Allerex\BPBackup2SQL\",
                                                                        "BPMANDANTENLISTE", "")
        ' The list is the comma-separated text saved after the last successful login. It is only
        ' split when it contains a comma, so a stored list with a single client adds nothing to
        ' the combo box. Entries equal to the current combo text, ignoring case, are skipped.
        If InStr(strMandantenliste, ",") > 0 Then
            Mandanten = strMandantenliste.Split(",")
            For i = 0 To Mandanten.Length - 1
                If ComboBPMandant.Text.ToUpper <> Mandanten(i).ToUpper Then
                    ComboBPMandant.Items.Add(Mandanten(i))
                End If
            Next
        End If

        ' With the start parameter "m", the stored password is decrypted into the password box.
        ' The parameter value, upper-cased, replaces the stored client, which prepares the
        ' autologon below.
        If ProgrammStartParameterHashTable.ContainsKey("m") Then
            TxtBPKennwort.Text = Text_Entschluesseln("<PASSWORD-ENCRYPTION-KEY>",
                                                              My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\" &
                                                              "Allerex\BPBackup2SQL\",
                                                              "BPKENNWORT", ""), True)
            csBPbisherigerMandant = ProgrammStartParameterHashTable.Item("m").ToString.ToUpper
        End If

        ' The client from the start parameter or the registry, or the "<MANDANT>" placeholder,
        ' becomes the combo text that CmdOK_Click later validates.
        ComboBPMandant.Text = csBPbisherigerMandant

        Me.Refresh()
        FrmSplashScreen.Left = 2
        FrmSplashScreen.TopMost = True
        Me.BringToFront()

        If ProgrammStartParameterHashTable.ContainsKey("m") Then   'Wenn der Parameter für Mandant als Startparameter vorhanden ist, dann versuchen ein AUTOLOGON
            Text = Text & " - AUTOLOGON läuft..."
            Me.Refresh()
            CmdAbbruch.Enabled = False
            CmdOK.Enabled = False
            ' The handler ignores sender and e, so passing Nothing is enough. Both buttons are
            ' disabled first, and the Fehler path enables them again if the login fails or an
            ' entry is rejected.
            CmdOK_Click(Nothing, Nothing)
        Else
            ' Only an interactive start checks for updates, passing a URL built from
            ' CSProgrammName and the short internal version number. A positive result only shows a
            ' notice, and the login dialog continues normally.
            If CheckForUpdate("https://www.allerex.example/Dateien/V5/" & CSProgrammName &
                              "/" & CSProgrammName & ".php", InterneProgrammVersionNummerKurz) Then
                Meldung = "Eine neue Programmversion ist verfügbar." + vbNewLine + "https://www.allerex.example"
                MessageBox.Show(Meldung, "Neue Version verfügbar", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            End If
            ' Without autologon the password is never prefilled, so the user must type it each
            ' time.
            TxtBPKennwort.Text = ""
            TxtBPKennwort.Focus()
        End If
    End Sub
    ''' <param name="sender">Control-Objekt</param>
    ''' <param name="e">EventArgs</param>
    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles CmdOK.Click
        ' Input errors jump to Eingabefehler, while errors after the first COM object is created
        ' jump to Fehler. Only the success path reaches the end of the method, which shows
        ' FrmHauptform and hides this form.
        Dim startInfo = New ProcessStartInfo()
        Dim csMandant As String = ""

        ' These checks reject the placeholders set at load, comparing in lower case, as well as an
        ' empty company name and a blank login name. The client is only checked against its
        ' placeholder, so an empty client still reaches SelectMand.
        If TxtBPFirmenname.Text = "" Then
            MessageBox.Show("Der Firmenname darf nicht leer sein. Klicken Sie auf den Button mit den 3 Punkten.")
            GoTo Eingabefehler
        End If
        If TxtBPFirmenname.Text.ToLower = "<firmenname>" Then
            MessageBox.Show("Der Firmenname ist noch nicht korrekt. Klicken Sie auf den Button mit den 3 Punkten.")
            GoTo Eingabefehler
        End If
        If ComboBPMandant.Text.ToLower = "<mandant>" Then
            MessageBox.Show("Der Mandant ist noch nicht korrekt.")
            GoTo Eingabefehler
        End If
        If TxtBPAnmeldename.Text.ToLower = "<bpanmeldename>" Or TxtBPAnmeldename.Text.Trim = "" Then
            MessageBox.Show("Der Anmeldename ist noch nicht korrekt.")
            GoTo Eingabefehler
        End If

        Cursor = Cursors.WaitCursor
        Meldung = "----------------------------------------------------------------------" & vbNewLine
        Meldung = Meldung & "-------------------                                -------------------" & vbNewLine
        Meldung = Meldung & "-------------------   Anmeldung an büro+ Datenbank -------------------" & vbNewLine
        Meldung = Meldung & "-------------------                                -------------------" & vbNewLine
        Meldung = Meldung & "----------------------------------------------------------------------" & vbNewLine
        ' Writes a banner with code 999 so that each login attempt starts visibly in the protocol.
        Protokoll.WriteEntry(Meldung, 999)

        Try
            ' The first COM object only serves BPgetKundendaten. Both a false result and an
            ' exception from that call abort the attempt through Fehler.
            BPapp = New BpNT.ApplicationClass
        Catch ex As Exception
            Meldung = "Die COM Verbindung zu büro+ konnte nicht geöffnet werden."
            Protokoll.WriteErrorEntry(Meldung & vbNewLine & ex.Message)
            MessageBox.Show(Meldung)
            GoTo Fehler
        End Try

        Try
            If Not BPgetKundendaten() Then
                Meldung = "Es gab einen Fehler beim Versuch die Kundendaten aus büro+ auszulesen."
                Protokoll.WriteErrorEntry(Meldung)
                MessageBox.Show(Meldung)
                GoTo Fehler
            End If
        Catch ex As Exception
            Meldung = "Es gab einen Fehler beim Versuch die Kundendaten aus büro+ auszulesen. " & vbNewLine & ex.Message
            Protokoll.WriteErrorEntry(Meldung)
            MessageBox.Show(Meldung)
            GoTo Fehler
        End Try
        Try
            ' A failure while discarding the first object is logged and shown, but the login
            ' continues with a newly created object.
            BPAPP_ComObject_loeschen()
        Catch ex As Exception
            Meldung = "Es gab einen Fehler beim Versuch die Verbindung zu büro+ wieder zu trennen. " & vbNewLine & ex.Message
            Protokoll.WriteErrorEntry(Meldung)
            MessageBox.Show(Meldung)
        End Try
        BPapp = New BpNT.ApplicationClass
        Try
            ' Init receives the company name, an empty second argument, the login name and the
            ' password. Any exception it throws is reported as invalid credentials.
            BPapp.Init(TxtBPFirmenname.Text,
                       "",
                       TxtBPAnmeldename.Text,
                       TxtBPKennwort.Text)
        Catch ex As Exception
            Meldung = "Zugangsdaten ungültig: " & ex.Message
            Protokoll.WriteErrorEntry(Meldung)
            MessageBox.Show(Meldung)
            GoTo Fehler
        End Try
        Try
            ' The combo text selects the client at this point, before it is upper-cased for
            ' storage. A rejected client goes to Fehler.
            BPapp.SelectMand(ComboBPMandant.Text)
        Catch ex As Exception
            Meldung = "Die Anmeldung an den Mandanten ist ungültig." & ex.Message
            Protokoll.WriteErrorEntry(Meldung)
            MessageBox.Show(Meldung)
            GoTo Fehler
        End Try

        Try
            ' A failure to create the Bilder data set is logged with code 999, shown as a critical
            ' message, and aborts the login.
            BPBilder = BPapp.DataSetInfos("Bilder").CreateDataSet
        Catch ex As Exception
            Meldung = "Fehler beim Versuch die Tabelle Bilder zu initialisieren." & vbNewLine
            Meldung += ex.Message
            Protokoll.WriteEntry("BPBilder_initialisieren: " & Meldung, 999)
            MsgBox(Meldung, vbCritical, "Fehler beim Zugriff auf " & BPProgrammversion)
            GoTo Fehler
        End Try

        ' CSProgrammLizenzcheck runs before CSProgrammLizenz.LizenzIstGueltig is read below.
        CSProgrammLizenzcheck()

        ' The client is stored upper-cased, matching the upper-casing applied to the "m" start
        ' parameter at load.
        ComboBPMandant.Text = ComboBPMandant.Text.ToUpper

        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\" &
                                                                  "Allerex\BPBackup2SQL\",
                                                                 "BPFIRMENNAME", TxtBPFirmenname.Text)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\" &
                                                                  "Allerex\BPBackup2SQL\",
                                                                 "BPANMELDENAME", TxtBPAnmeldename.Text)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\" &
                                                                  "Allerex\BPBackup2SQL\",
                                                                 "BPMANDANT", ComboBPMandant.Text)
        ' Only the encrypted password is written, using the same key passed to Text_Entschluesseln
        ' at load.
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\" &
                                                                  "Allerex\BPBackup2SQL\",
                                                                 "BPKENNWORT", Text_Verschluesseln("<PASSWORD-ENCRYPTION-KEY>", TxtBPKennwort.Text))

        Dim strMandanten As String
        ' The list built by BPMandanten_Auflisten for the current client is saved, and the next
        ' load splits it at commas to fill the combo box.
        strMandanten = BPMandanten_Auflisten(ComboBPMandant.Text)
        My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\" &
                                                                  "Allerex\BPBackup2SQL\",
                                                                 "BPMANDANTENLISTE", strMandanten)

        ' With an invalid licence, the licence folder is opened through the shell, ignoring any
        ' error, and the user must choose. Cancel logs the choice, closes the protocol and this
        ' form, and calls Programm_beenden. OK continues in demo mode.
        If CSProgrammLizenz.LizenzIstGueltig = False Then
            Meldung = "Entweder ist das Lizenzdatum überschritten oder es wurde keine gültige Lizenzdatei gefunden." + vbNewLine
            Meldung += vbNewLine
            Meldung += vbNewLine & "Bitte setzen Sie sich mit der Firma Allerex Hard- & Software GmbH in Verbindung." & vbNewLine
            Meldung += vbNewLine & "Die Lizenzdatei muss in folgenden Ordner kopiert werden: "
            Meldung = Meldung & vbNewLine & CommonAppDataFolder & "\" & "Lizenz"
            Meldung += vbNewLine + vbNewLine
            Meldung += "Das Programm startet als DEMO VERSION." + vbNewLine
            Meldung += "Bitte bestätigen oder abbrechen."
            startInfo.FileName = CommonAppDataFolder & "\" & "Lizenz"
            startInfo.WindowStyle = ProcessWindowStyle.Normal
            Try
                Process.Start(startInfo)
            Catch ex As Exception
            End Try

            Protokoll.WriteEntryProcedure(Meldung, 999)
            If MessageBox.Show(Meldung, "Ungültige Lizenz", MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1) = DialogResult.Cancel Then
                Protokoll.WriteEntry("Das Programm wurde beendet.", 999)
                Protokoll.Close()
                Me.Close()
                Programm_beenden()
            Else
                Protokoll.WriteEntry("Das Programm startet im DEMO Modus - das wurde bestätigt.", 999)
            End If
        End If

        Meldung = BPProgrammversion & " wurde erfolgreich initialisiert."
        Protokoll.WriteEntryProcedure(Meldung, 999)

        ' The login form is only hidden, not closed, so its FormClosing handler does not run on
        ' success.
        FrmSplashScreen.Hide()

        FrmHauptform.LblMandant.Text = "Mandant:" & ComboBPMandant.Text
        FrmHauptform.Show()

        Protokoll.WriteEntry("büro+ Mandant: " & ComboBPMandant.Text, 999)
        Cursor = Cursors.Default
        Me.Hide()
        Exit Sub

' This is the shared failure path. It releases the COM object, clears the password and enables
' both buttons again so the user can retry. A rejected entry only enables the buttons again (the
' autologon disabled them).
Fehler:
        Meldung = "Fehler beim Versuch eine Verbindung zu " & BPProgrammversion & " herzustellen."
        ' Protokoll is checked before use because this path can run before any protocol entry was
        ' written.
        If IsNothing(Protokoll) = False Then
            Protokoll.WriteEntry("Login: OK: " & Meldung, 999)
        End If
        BPAPP_ComObject_loeschen()
        Cursor = Cursors.Default
        TxtBPKennwort.Text = ""
Eingabefehler:
        CmdOK.Enabled = True
        CmdAbbruch.Enabled = True
        Exit Sub
    End Sub
    ''' <summary>
    ''' Cancel ends the program through Programm_beenden without writing anything to the registry.
    ''' </summary>
    Private Sub CmdAbbruch_Click(sender As Object, e As EventArgs) Handles CmdAbbruch.Click
        Programm_beenden()
    End Sub

    ''' <summary>
    ''' Opens the licence folder and creates it first when it is missing. If opening still fails, an
    ''' explanation is shown and CommonAppDataFolder itself is opened instead, so the folder can be
    ''' created by hand. A second failure is only reported.
    ''' </summary>
    Private Sub LblLizenzordnerOeffnen_Click(sender As Object, e As EventArgs) Handles LblLizenzordnerOeffnen.Click
        Dim startInfo = New ProcessStartInfo() With {
            .FileName = CommonAppDataFolder & "\" & "Lizenz",
            .WindowStyle = ProcessWindowStyle.Normal
        }
        If System.IO.Directory.Exists(CommonAppDataFolder & "\" & "Lizenz") = False Then
            Try
                System.IO.Directory.CreateDirectory(CommonAppDataFolder & "\" & "Lizenz")
            Catch ex As Exception
                MessageBox.Show("Es gab Probleme den Lizenzordner anzulegen: " & ex.Message)
            End Try
        End If
        Try
            Process.Start(startInfo)
        Catch ex As Exception
            Meldung = "Der Ordner 'LIZENZ' existiert nicht." & vbNewLine
            Meldung += "Bitte erstellen Sie einen neuen Ordner 'Lizenz' und kopieren da die Lizenzdatei von Allerex rein." & vbNewLine
            Meldung += "Der Ordner, in dem der Unterordner erstellt werden muss öffnet sich bei OK."
            MessageBox.Show(Meldung, "Ordner fehlt", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            startInfo.FileName = CommonAppDataFolder
            startInfo.WindowStyle = ProcessWindowStyle.Normal
            Try
                Process.Start(startInfo)
            Catch exx As Exception
                Meldung = "Der Ordner " & CommonAppDataFolder & " kann nicht geöffnet werden: " & exx.Message
                MessageBox.Show(Meldung)
            End Try
        End Try
    End Sub

    Private Sub CmdHilfe_Click(sender As Object, e As EventArgs) Handles CmdHilfe.Click
        Dim csHilfeDatei As String

        ' The help PDF is expected next to the executable, named after CSProgrammName followed by
        ' " Anleitung.pdf". A missing file is logged and reported, and an existing one is opened
        ' with the file association of the system.
        csHilfeDatei = Application.StartupPath & "\" & CSProgrammName & " Anleitung.pdf"
        If System.IO.File.Exists(csHilfeDatei) = False Then
            Meldung = "Kann Hilfedatei: " & csHilfeDatei & " nicht finden."
            Protokoll.WriteEntryProcedure(Meldung, 999)
            MsgBox(Meldung, vbOKOnly)
            Exit Sub
        End If
        Try
            Process.Start(csHilfeDatei)
        Catch ex As Exception
            MsgBox("Die Hilfedatei: " & csHilfeDatei & " kann nicht geöffnet werden: " & ex.Message, vbOKOnly)
        End Try
    End Sub

    ''' <summary>
    ''' The EntrySet runtime licence key is set before InitializeComponent, so it is already in
    ''' place when the designer code creates the controls.
    ''' </summary>
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        PureComponents.EntrySet.Licensing.RunTimeLicenseKey = "<ENTRYSET-LICENSE-KEY>"
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' CmdDiag is visible only when IsIde returned true at load. Clicking it hides the splash
    ''' screen and then hides the button itself.
    ''' </summary>
    Private Sub CmdDiag_Click(sender As Object, e As EventArgs) Handles CmdDiag.Click
        FrmSplashScreen.Hide()
        CmdDiag.Visible = False
    End Sub
    ''' <summary>
    ''' Focus is set again once the form is shown, because a Focus call made during Load may not
    ''' take effect before the window is visible.
    ''' </summary>
    Private Sub FrmLogin_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        TxtBPKennwort.Focus()
    End Sub
End Class
