' The form collects two folder paths, reads a nested list of data set descriptions into
' slash-separated path strings, shows them as a checkable tree and then creates one SQLite
' database file per top-level entry. The work runs as button steps: a successful read enables
' database creation, and database creation enables table creation. Folder paths and window
' geometry are kept in the current user's registry between runs, with geometry stored per client
' and per instance number. Closing the form or pressing exit first waits a bounded time for a
' running background reader to stop before shutting down.
Imports BPBackup2SQL.mdlBPBackup2SQL
Imports BpNT

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmHauptform
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Entries are full paths in depth-first order, e.g. "A" followed by "A/B" for a set B nested
    ''' in A. TVFüllen fills it, the tree builder reads it, and Cmd2_DatenbankAnlegen_Click uses
    ''' only the entries without a slash.
    ''' </summary>
    Dim Alle_Treeview_Knoten As New List(Of String) ' in dieser Collection werden die anzulegenden Verzeichnisse/ SQL-Tabellen zwischengespeichert
    Private Alle_Angehakten_Knoten As New HashSet(Of String) ' in dieser Collection werden die angehakten TV-Items zwischengespeichert.
    Private Alle_Angehakten_Knoten_die_Fortsetzen_Koennen As New HashSet(Of String)
    ''' <summary>
    ''' Length of the longest path passed to TVFüllen, nested paths included. It is never reset, so
    ''' it only grows across repeated reads.
    ''' </summary>
    Private LängsterTabellenname As Integer

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The license key is assigned before InitializeComponent, so it is already set when the
    ''' designer code builds the controls.
    ''' </summary>
    Public Sub New()

        ' Lizenzcode festlegen
        PureComponents.EntrySet.Licensing.RunTimeLicenseKey = "YOUR-ENTRYSET-RUNTIME-LICENSE-KEY"

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' Waits at most ten rounds of one second for the background reader. Each round requests
    ''' cancellation again, sets the shared abort flag and pumps messages so the worker's completion
    ''' can be processed. After ten rounds closing goes on whether or not the worker has stopped.
    ''' </summary>
    Private Sub FrmHauptform_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Dim durchläufe As Integer = 0


        Do While durchläufe < 10

            If BGW6_SQLiteDatenAuslesen.IsBusy = True Then
                BGW6_SQLiteDatenAuslesen.CancelAsync()
                Abbruch_Geklickt = True
                Me.CmdExit.BackColor = Color.Orange
                Me.Refresh()
                System.Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(1000)
                durchläufe = durchläufe + 1
            Else
                Exit Do
            End If
        Loop

        ' Blank fields are not written, so a folder saved earlier is never overwritten with an
        ' empty value.
        If Me.TxtDBSQLite.Text.Trim <> "" Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allerex\BPBackup2SQL\", "SQLITEORDNER", Me.TxtDBSQLite.Text)
        End If

        If Me.TxtTempDokOrdner.Text.Trim <> "" Then
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allerex\BPBackup2SQL\", "TEMPDOKORDNER", Me.TxtTempDokOrdner.Text)
        End If

        ' Größe und Position der aktuellen Instanz speichern
        Dim FormGrößen As String
        Dim Mandant As String

        ' Reiter / Mandant extrahieren
        Mandant = LblMandant.Text

        ' Geometry is saved only when the label contains a colon. The trimmed text after the first
        ' colon names a per-client subkey, e.g. "Mandant: 2 - Name" gives "2 - Name". Instance 1
        ' then gets a value TopLeftHeightWidth_1 holding "top,left,height,width".
        If InStr(Mandant, ":") > 0 Then
            ' Mandant ermitteln
            Mandant = Mid(Mandant, InStr(Mandant, ":") + 1).Trim


            ' in dieses Registry-Item stehen dann die aktuellen Positions- und Größenwerte der jeweiligen Instanznummer
            FormGrößen = Me.Top.ToString + "," + Me.Left.ToString + "," + Me.Height.ToString + "," + Me.Width.ToString
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allerex\BPBackup2SQL\" & Mandant, "TopLeftHeightWidth_" & ProgrammInstanzNummer.ToString, FormGrößen)
        End If

        ' Runs after the registry writes, so settings are stored before the program is ended.
        BPAPP_ComObject_loeschen()
        Programm_beenden()


    End Sub
    Private Sub FrmHauptform_Load(sender As Object, e As EventArgs) Handles Me.Load

        '------------------------------------------------------------------------------------------
        '   Registry-Key für das eigene Programm erzeugen
        Dim KeyExists As Boolean = False

        ' Only tests whether the key exists. The Finally block closes the CurrentUser root handle
        ' even if opening the subkey throws.
        Try
            Dim RegistryKey As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Allerex\BPBackup2SQL")
            If Not RegistryKey Is Nothing Then
                'Key exists
                KeyExists = True
                RegistryKey.Close()
            End If
        Finally
            'Close the registry
            My.Computer.Registry.CurrentUser.Close()
        End Try

        If KeyExists = False Then
            My.Computer.Registry.CurrentUser.CreateSubKey("Software\Allerex\BPBackup2SQL")
        End If

        ' The key is ensured above, so a missing value falls back to the empty default. The login
        ' sets LblMandant before Show, so the client's own folders are already in place here and
        ' the last used ones only fill what the client has not saved.
        If Me.TxtDBSQLite.Text = "" Then Me.TxtDBSQLite.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Allerex\BPBackup2SQL\", "SQLITEORDNER", "")

        If Me.TxtTempDokOrdner.Text = "" Then Me.TxtTempDokOrdner.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Allerex\BPBackup2SQL\", "TEMPDOKORDNER", "")

        ' Version lesen und in der Registry speichern.
        BPVersion_Registry()
        ' The documents button starts hidden whenever the form loads.
        Me.CmdDokumente.Visible = False

        'Diese Programminstanz sucht sich die Instanznummer
        If ProgrammInstanzNummer = 0 Then
            ' The number is fetched once per process, from how many copies of the program are
            ' already running, and is reused for the title and for the geometry value name.
            ProgrammInstanzNummer = WieOftLäuftEigenesProgrammBereits("BPBackup2SQL")
        End If

        ' Programmtitel auf Instanznummer ändern
        Select Case ProgrammInstanzNummer

            Case 1
                Me.Text = "BPBackup2SQL - alle Daten in eine SQL Tabelle - Instanz 1"

            Case 2
                Me.Text = "BPBackup2SQL - alle Daten in eine SQL Tabelle - Instanz 2"

            Case 3
                Me.Text = "BPBackup2SQL - alle Daten in eine SQL Tabelle - Instanz 3"

            Case 4
                Me.Text = "BPBackup2SQL - alle Daten in eine SQL Tabelle - Instanz 4"

            Case Else
                Me.Text = "BPBackup2SQL - alle Daten in eine SQL Tabelle - Instanz " & ProgrammInstanzNummer.ToString

        End Select

        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Step one. It clears any earlier tree and path list, checks both folders, logs a banner,
    ''' walks every top-level data set with progress output, builds and sorts the tree, clears all
    ''' checks and enables step two.
    ''' </summary>
    Private Sub Cmd1_Auslesen_Click(sender As Object, e As EventArgs) Handles Cmd1_Auslesen.Click

        Dim StrMandant As String

        Knotengefunden = False

        Cursor.Current = Cursors.WaitCursor

        Me.CmdAbbruch.Enabled = False

        Me.TVBPTabellen.Nodes.Clear()
        TreeView_keys.Clear()
        Alle_Treeview_Knoten.Clear()

        ' A missing folder aborts before anything is read. The cursor is reset here because the
        ' reset at the end is not reached.
        If Me.TxtDBSQLite.Text.Trim = "" Then
            MessageBox.Show("Erst den Ordner eintragen, in dem die SQL Datenbankdatei erzeugt werden soll oder schon liegt.")
            Cursor.Current = Cursors.Default
            Exit Sub
        End If

        If Me.TxtTempDokOrdner.Text.Trim = "" Then
            MessageBox.Show("Erst den temporären Ordner eintragen, in dem Bilder und Dokument zwischengespeichert werden können.")
            Cursor.Current = Cursors.Default
            Exit Sub
        End If

        ' Reiter / Mandant extrahieren und prüfen
        StrMandant = LblMandant.Text

        ' Mandantenauswahl: "Im Programm 0 - 3 gewählt Mandant: 0 - Name"
        If InStr(StrMandant, ":") > 0 Then

            ' Mandant ermitteln
            StrMandant = Mid(StrMandant, InStr(StrMandant, ":") + 1).Trim

            ' Den ausgewählten Pfad in der Registry speichern
            Werte_in_Registry_Speichern()

            Meldung = "----------------------------------------------------------------------" & vbCrLf
            Meldung += "-------------------                                -------------------" & vbCrLf
            Meldung += "-------------------   Tabellen werden ausgelesen   -------------------" & vbCrLf
            Meldung += "-------------------                                -------------------" & vbCrLf
            Meldung += "----------------------------------------------------------------------" & vbCrLf

            Protokoll.WriteEntry(Meldung, 999)

            ' The whole read runs only when LblMandant contains a colon. Without one, nothing is
            ' read and only the cursor is reset.
            Dim Anzahl_Tabellen As Integer = BPAPP.DataSetInfos.Count
            Dim Tabellencounter As Integer = 0

            TxtAuslesenAnzahlDatensatzcounter.Text = "0"
            TxtAuslesenAnzahlDatensätze.Text = Anzahl_Tabellen.ToString

            ' ProgressBarMaximum auslesen und auf Anzahl_Datensätze setzen
            If Anzahl_Tabellen < 1 Then
                ' With no tables the maximum stays at 1, so the later assignment of Maximum still
                ' leaves the bar at its end.
                PBarFortschritt.Maximum = 1
            Else
                PBarFortschritt.Maximum = Anzahl_Tabellen
            End If

            ' ProgressBarValue = Minimum setzen
            PBarFortschritt.Value = 0

            Me.LblPBarFortschritt.Text = "0 / " + Anzahl_Tabellen.ToString

            For Each Tabelle As AutoDataSetInfo In BPAPP.DataSetInfos

                ' Tabellenzähler erhöhen und ausgeben
                Tabellencounter = Tabellencounter + 1
                TxtAuslesenAnzahlDatensatzcounter.Text = Tabellencounter.ToString
                Me.LblPBarFortschritt.Text = Tabellencounter.ToString + " / " + Anzahl_Tabellen.ToString

                'ProgressBarValue jeweils erhöhen
                Try
                    ' The value is clamped to the maximum, and any range error from the bar is
                    ' swallowed so the loop keeps going.
                    If Tabellencounter >= PBarFortschritt.Maximum Then
                        PBarFortschritt.Value = PBarFortschritt.Maximum
                    Else
                        PBarFortschritt.Value = Tabellencounter
                    End If
                Catch ex As Exception
                End Try

                TxtAuslesenTabelle.Text = Tabelle.Name

                ' Adds the table and, recursively, all its nested sets to Alle_Treeview_Knoten.
                TVFüllen(Tabelle.Name, Tabelle)

            Next

            PBarFortschritt.Value = PBarFortschritt.Maximum

            Me.LblPBarFortschritt.Text = Anzahl_Tabellen.ToString + " / " + Anzahl_Tabellen.ToString
            TxtAuslesenAnzahlDatensatzcounter.Text = ""
            TxtAuslesenAnzahlDatensätze.Text = ""
            TxtAuslesenTabelle.Text = ""

            ' angehakte Knoten zu Beginn komplett löschen
            Alle_Angehakten_Knoten.Clear()
            ' Treeview füllen
            PopulateTreeViewWithPath(Me.TVBPTabellen, Alle_Treeview_Knoten, "/"c)
            ' Treeview sortieren
            SortNodes(Me.TVBPTabellen.Nodes, True, True)

            ' Checkboxen Auswählen leeren
            Me.CmdTVHakenKeine.PerformClick()

            ' Marks step one as done and disables it. Step two becomes available.
            Me.Cmd1_Auslesen.BackColor = Color.LightGreen
            Me.Cmd1_Auslesen.Enabled = False
            Protokoll.WriteEntry("Alle Tabellen wurden eingelesen.", 999)

            Me.Cmd2_DatenbankAnlegen.Enabled = True

        End If

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Depth-first pre-order walk: the parent path is added before its children. Example: table "A"
    ''' containing "B", which contains "C", adds "A", "A/B" and "A/B/C" in that order. The Integer 1
    ''' is converted to True, so the result is always True.
    ''' </summary>
    Public Function TVFüllen(Aufruftabelle As String, Welches_Dataset As BPnt.AutoDataSetInfo) As Boolean
        'Aufruftabelle  =   Im letzten Durchgang die aktuelle Tabelle
        'Welches_Dataset = Aktuelles Element des Knotens

        ' Der Längste Tabellenname wird ermittelt - das wird für die Anzeige im TreeView benötigt, um die Tabellennamen rechtsbündig zu machen
        If Len(Aufruftabelle) > LängsterTabellenname Then
            LängsterTabellenname = Len(Aufruftabelle)
        End If

        Alle_Treeview_Knoten.Add(Aufruftabelle)

        For Each NestedDataSetInfos As AutoDataSetInfo In Welches_Dataset.NestedDataSets
            TVFüllen(Aufruftabelle + "/" + NestedDataSetInfos.Name, NestedDataSetInfos)
        Next
        Return 1
    End Function

    ''' <summary>
    ''' Uses the same bounded wait as FormClosing, then closes and disposes the SQLite connection
    ''' and ignores any error. Me.Close raises FormClosing, which saves the settings and calls
    ''' Programm_beenden. The call at the end here therefore runs after that one.
    ''' </summary>
    Private Sub CmdExit_Click(sender As Object, e As EventArgs) Handles CmdExit.Click
        Dim durchläufe As Integer = 0


        Do While durchläufe < 10

            If BGW6_SQLiteDatenAuslesen.IsBusy = True Then
                BGW6_SQLiteDatenAuslesen.CancelAsync()
                Abbruch_Geklickt = True
                Me.CmdExit.BackColor = Color.Orange
                Me.Refresh()
                System.Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(1000)
                durchläufe = durchläufe + 1
            Else
                Exit Do
            End If
        Loop

        Try
            If Not IsNothing(SQLite_Tabellen) Then
                SQLite_Tabellen.Close()
            End If

            If Not IsNothing(SQLite_Tabellen) Then
                SQLite_Tabellen.Dispose()
            End If
        Catch ex As Exception
        End Try


        Me.Close()
        FrmSplashScreen.Close()
        Programm_beenden()

    End Sub

    ''' <summary>
    ''' Step two. It normalizes the database folder, checks that it exists, logs a banner, saves the
    ''' settings and creates one file per top-level table, then enables step three.
    ''' </summary>
    Private Sub Cmd2_DatenbankAnlegen_Click(sender As Object, e As EventArgs) Handles Cmd2_DatenbankAnlegen.Click

        Me.CmdAbbruch.Enabled = False

        Me.TxtDBSQLite.Text = Me.TxtDBSQLite.Text.Trim

        ' Removes only a single trailing backslash, e.g. "D:\Ziel\" becomes "D:\Ziel", so the "\"
        ' appended below does not double it.
        If Me.TxtDBSQLite.Text.EndsWith("\") Then
            Me.TxtDBSQLite.Text = Strings.Left(Me.TxtDBSQLite.Text, Me.TxtDBSQLite.Text.Length - 1)
        End If

        If System.IO.Directory.Exists(Me.TxtDBSQLite.Text) Then

        Else
            ' A missing folder is reported and not created, and no file is written.
            MessageBox.Show("Den Datenbankordner: " + Me.TxtDBSQLite.Text + " gibt es nicht.")
            Cursor.Current = Cursors.Default
            Exit Sub
        End If

        Meldung = "--------------------------------------------------------------------" & vbCrLf
        Meldung += "-------------------                              -------------------" & vbCrLf
        Meldung += "-------------------   SQLite Datenbank anlegen   -------------------" & vbCrLf
        Meldung += "-------------------                              -------------------" & vbCrLf
        Meldung += "--------------------------------------------------------------------" & vbCrLf
        Protokoll.WriteEntry(Meldung, 999)

        Cursor.Current = Cursors.WaitCursor

        ' den ausgewählten Pfad in der Registry speichern
        Werte_in_Registry_Speichern()

        For Each Tabellenname As String In Alle_Treeview_Knoten
            ' Entries with a slash are nested sets and get no file of their own. Each top-level
            ' name becomes an upper-case file, e.g. "Artikel" gives "<folder>\ARTIKEL.SQLITE".
            If Tabellenname.Contains("/") Then
            Else
                ' Datenbank anlegen
                SQLiteCreateDatabase(Me.TxtDBSQLite.Text + "\" + Tabellenname.ToUpper + ".SQLITE")
            End If
        Next

        Me.Cmd2_DatenbankAnlegen.BackColor = Color.LightGreen
        Me.TxtAuslesenTabelle.Text = "Datenbank angelegt"
        ' Table creation is enabled only after every database file has been handled.
        Me.Cmd3_TabellenAnlegen.Enabled = True
        Cursor.Current = Cursors.Default

    End Sub

End Class
