' Reads the checked tables from BPapp datasets into one SQLite file per table, and keeps the table
' tree's check marks, labels and set of checked paths in step. Checking a node in TVBPTabellen
' spreads the state to its children, and for field nodes to the linked top-level table. It also
' records each path without its count suffix in Alle_Angehakten_Knoten and rewrites the main
' node's label with BP and SQLite record counts and a resume marker. The read button then takes
' only the top-level paths from that set and walks BPapp.DataSetInfos. For each table it sets the
' next CSIDFORCHILD start, hands the dataset to BGW6_SQLiteDatenAuslesen and waits for the worker
' to finish before the next table. Both paths share the BPDataset field, the SQLite connection
' opened by SQLiteConnectToDatabase and closed through SQLite_Tabellen, and the path format
' produced by TVKnotenpfadOhneDatensatzanzahl.
Imports System.IO
Imports BpNT
Imports System.Drawing
Imports System.ComponentModel


Partial Public Class FrmHauptform
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads every checked table one at a time, then ends in one of two blocks: the normal finish
    ''' block with a green button, or the Abbruch label with an orange button after a missing temp
    ''' folder or a user cancel. Only top-level table paths count here, and field entries in the
    ''' check set are ignored.
    ''' </summary>
    Private Sub Cmd5_DatenAuslesen_Click(sender As Object, e As EventArgs) Handles Cmd5_DatenAuslesen.Click
        'Alle angehakten Dateien auslesen
        Dim AngehaktCounter As Integer = 0
        Dim AnzAngehakt As Integer
        Dim CSParentid As Long
        Dim GlobaleIDForChild As Long
        ' Names of tables finished in this run. A table is added only after its worker ends
        ' without a cancel, so a name that appears twice in DataSetInfos is read once.
        Dim BereitsBearbeitet As New HashSet(Of String)
        Dim StartZeit As DateTime
        Dim Zeitdifferenz As Long
        Dim Alle_Angehakten_Nur_Tabellen As New HashSet(Of String)
        Dim Aufrufparameter As BGW6Aufrufparameter

        Cmd5_DatenAuslesen.Enabled = True

        'Lizenz Prüfung
        If CSProgrammLizenz.LizenzIstGueltig = False Then
            MessageBox.Show("Es konnte keine Programmlizenz gefunden werden." & vbNewLine &
                            "Das eigentliche Auslesen der Daten funktioniert daher nicht." & vbNewLine &
                            "Kontaktieren Sie Allerex für eine Lizenz oder kostenlose Demolizenz.")
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor

        Meldung = "----------------------------------------------------------------------" & vbNewLine
        Meldung &= "-------------------                                -------------------" & vbNewLine
        Meldung &= "-------------------   Datenbankfelder auslesen     -------------------" & vbNewLine
        Meldung &= "-------------------                                -------------------" & vbNewLine
        Meldung &= "----------------------------------------------------------------------" & vbNewLine
        Protokoll.WriteEntry(Meldung, 999)


        CmdAbbruch.Enabled = True
        Cmd5_DatenAuslesen.Enabled = False
        Werte_in_Registry_Speichern()

        'Nur angehakte Tabellen filtern (und nicht die Felder)
        For Each TVAngehakt In Alle_Angehakten_Knoten
            If TVAngehakt.Contains("\") = True Then
                Continue For
            End If
            Alle_Angehakten_Nur_Tabellen.Add(TVAngehakt)
        Next

        AnzAngehakt = Alle_Angehakten_Nur_Tabellen.Count

        TempOrdner = TxtTempDokOrdner.Text
        ' A missing temp folder jumps to Abbruch, so the run is reported as a cancel with the
        ' orange button and nothing is read.
        If Directory.Exists(TempOrdner) = False Then
            MessageBox.Show("Den Ordner wo die temporären Daten liegen soll gibt es nicht.")
            GoTo Abbruch
        End If

        TxtAuslesenAnzahlDatensatzcounter.Text = "0"
        TxtAuslesenAnzahlDatensätze.Text = AnzAngehakt.ToString

        ' With nothing checked the maximum becomes 1 instead of 0, so the later Value = Maximum
        ' still fills the bar.
        If AnzAngehakt < 1 Then
            PBarFortschritt.Maximum = 1
        Else
            PBarFortschritt.Maximum = AnzAngehakt
        End If

        PBarFortschritt.Value = 0
        LblPBarFortschritt.Text = "0 / " & AnzAngehakt.ToString

        StartZeit = Now
        TxtZeitStart.Text = StartZeit.ToString

        ' Reset before the loop. The cancel button can set it while the loop waits in DoEvents,
        ' and it is tested once per table after the worker ends.
        Abbruch_Geklickt = False

        ' The options are copied into fields once per run, so changing the checkboxes during the
        ' run does not change the values held there.
        OptionOhneLtzAend = ChkOptionOhneLtzAend.Checked
        OptionMirror = ChkOptionMirror.Checked

        BereitsBearbeitet.Clear()

        ' Tables are read in the order of BPapp.DataSetInfos, not in the order they were checked;
        ' the check set only filters.
        For Each TabellenNode As AutoDataSetInfo In BPapp.DataSetInfos

            'Nur angehakte Tabellen (aus Alle_Angehakten_Knoten_Namen) auslesen (und nicht die Felder)
            If Alle_Angehakten_Nur_Tabellen.Contains(TabellenNode.Name) = False Then
                Continue For
            End If

            If BereitsBearbeitet.Contains(TabellenNode.Name) = True Then
                Continue For
            End If

            ' Set per table from the set filled in the AfterCheck handler, so the checkbox shows
            ' whether the current table has ID plus LTZAEND or AENDDAT.
            If Alle_Angehakten_Knoten_die_Fortsetzen_Koennen.Contains(TabellenNode.Name) = True Then
                ChkKannFortsetzen.Checked = True
            Else
                ChkKannFortsetzen.Checked = False
            End If

            AngehaktCounter += 1

            ' 0 marks a top-level table with no parent record.
            CSParentid = 0


            ' ---------------------------------------------------------
            ' --- den High water mark aus Sqlite herausfinden und GlobaleIDForChild setzen
            ' ---------------------------------------------------------
            SQLiteConnectToDatabase(TxtDBSQLite.Text & "\" & TabellenNode.Name.ToUpper & ".SQLITE", False)

            ' The table name is quoted as an SQL identifier with inner double quotes doubled. The
            ' value -999 is the fallback passed in and is treated as "no maximum found", in which
            ' case the running counter just steps by one. Otherwise numbering continues after the
            ' stored maximum: MAX = 4711 sets the counter and GlobaleIDForChild to 4712, so
            ' reading a table again does not reuse ids already in the file.
            Dim HighWaterMarkCSIDFORCHILD As Long = SQLiteGetOneIntegerValue("SELECT MAX(CSIDFORCHILD) FROM """ & TabellenNode.Name.Replace("""", """""") & """;", -999, Nothing)
            If HighWaterMarkCSIDFORCHILD = -999 Then
                GlobaleIDCounter += 1
            Else
                GlobaleIDCounter = HighWaterMarkCSIDFORCHILD + 1
            End If
            GlobaleIDForChild = GlobaleIDCounter

            TxtAuslesenAnzahlDatensatzcounter.Text = AngehaktCounter.ToString
            LblPBarFortschritt.Text = AngehaktCounter.ToString & " / " & AnzAngehakt.ToString
            ' ProgressBar.Value throws when outside Minimum..Maximum, so the value is capped at
            ' the maximum and any remaining exception is swallowed to keep the loop going.
            Try
                If AngehaktCounter >= PBarFortschritt.Maximum Then
                    PBarFortschritt.Value = PBarFortschritt.Maximum
                Else
                    PBarFortschritt.Value = AngehaktCounter
                End If

            Catch ex As Exception

            End Try

            TxtAuslesenTabelle.Text = TabellenNode.Name

            ' BPDataset is a form-level field that the AfterCheck handler also assigns, so the
            ' dataset created here must stay in place until the worker and the label update below
            ' are done.
            BPDataset = BPapp.DataSetInfos(TabellenNode.Name).CreateDataSet

            Meldung = "Tabelle: '" & TxtAuslesenTabelle.Text &
                        "' Anzahl Felder: " & BPDataset.Fields.Count.ToString &
                        " Anzahl Datensätze: " & BPDataset.RecordCount.ToString &
                        " wird ausgelesen"
            Protokoll.WriteEntry(Meldung, 999)


            ' Demo limit: a table is skipped once its SQLite file holds more than a tenth of the
            ' BP records or at least 100 rows. For example, 500 BP records allow up to 50 rows,
            ' and 2000 allow up to 99 because the 100-row cap comes first. CInt rounds half to
            ' even, so 25 records give a limit of 2. A skipped table is not added to
            ' BereitsBearbeitet and does not end the run.
            If CSProgrammLizenz.IST_DEMOVERSION = True Then
                Dim SQLiteAnzDatensätze As Integer = SQLiteGetRecordcount(TabellenNode.Name.ToUpper, "")
                Dim BPAnzDatensätze As Integer = BPDataset.RecordCount
                If SQLiteAnzDatensätze > CInt(BPAnzDatensätze / 10) Or SQLiteAnzDatensätze >= 100 Then
                    MessageBox.Show("Sie verwenden eine DEMO Version - " &
                                    "in der Tabelle '" & TxtAuslesenTabelle.Text &
                                    "' sind bereits etliche Datensätze ausgelesen - mehr geht hier nicht.")
                    Continue For
                End If
            End If


            ' Repaints the labels and progress bar before the worker starts and the loop enters
            ' its wait.
            Me.Refresh()
            ' ----------------------------------------------
            ' ---- Jetzt Daten auslesen -------------------
            ' ----------------------------------------------
            With Aufrufparameter
                .Datasetname = TabellenNode.Name
                .ParentDataset = BPDataset
                .AusleseDataset = BPDataset
                .CSParentid = CSParentid
                .CSIDForChild = GlobaleIDForChild
            End With

            With BGW6_SQLiteDatenAuslesen

                ' RunWorkerAsync throws if the worker is still busy, so each table waits here
                ' before the next one starts. DoEvents keeps the form responsive so the cancel
                ' button can set Abbruch_Geklickt; after a cancel the worker stops after the
                ' current record, and the wait ends then.
                .RunWorkerAsync(Aufrufparameter)
                While BGW6_SQLiteDatenAuslesen.IsBusy = True
                    System.Windows.Forms.Application.DoEvents()
                End While

            End With

            ' Counted after the worker finished, so the label shows every row now in the file,
            ' including rows from earlier runs.
            Dim SQLiteAnzahlRows As Integer = SQLiteGetRecordcount(TabellenNode.Name.ToUpper, "")

            ' Any range left on the shared dataset is cleared, so RecordCount below and later uses
            ' of BPDataset see the whole table.
            If BPDataset.IsRanged = True Then
                BPDataset.CancelRange()
            End If

            ' Node text starts with the table name followed by the count suffix, so StartsWith
            ' still finds the node after earlier label rewrites; only the first match is updated.
            ' Bold marks a table whose SQLite row count differs from its BP record count, and
            ' regular marks a complete one.
            For Each TvTabellen As TreeNode In TVBPTabellen.Nodes
                If TvTabellen.Text.StartsWith(TabellenNode.Name) = True Then
                    TvTabellen.Text = TabellenNode.Name & " (" &
                        BPDataset.RecordCount.ToString &
                        " BP Datensätze | davon eingelesen: " &
                        SQLiteAnzahlRows.ToString & ")"

                    If BPDataset.RecordCount = SQLiteAnzahlRows Then
                        Dim nFont As New Drawing.Font("Microsoft Sans Serif", 8, FontStyle.Regular)
                        TvTabellen.NodeFont = nFont
                    Else
                        Dim nFont As New Drawing.Font("Microsoft Sans Serif", 8, FontStyle.Bold)
                        TvTabellen.NodeFont = nFont
                    End If

                    Exit For
                End If
            Next

            ' The connection is closed before the cancel check, so both the jump to Abbruch and
            ' the next table start without an open SQLite file.
            SQLite_Tabellen.Close()

            ' A cancelled table is not added to BereitsBearbeitet, and the run stops here without
            ' reading the remaining tables.
            If Abbruch_Geklickt = True Then
                GoTo Abbruch
            End If

            BereitsBearbeitet.Add(TabellenNode.Name)

            ' The end-time estimate scales elapsed time by checked tables over finished tables:
            ' with 10 tables and 2 done after 60 seconds, it gives 10 * 60 / 2 = 300 seconds after
            ' the start. A zero difference is raised to 1 so the estimate moves past the start
            ' time. AngehaktCounter is at least 1 here, so the division is defined.
            Zeitdifferenz = ZeitdifferenzZweiUhrzeiten(StartZeit, Now)
            If Zeitdifferenz = 0 Then
                Zeitdifferenz = 1
            End If

            TxtZeitStop.Text =
                DateAdd(DateInterval.Second, CInt(AnzAngehakt * Zeitdifferenz / AngehaktCounter), StartZeit).ToString
            TxtZeitJetzt.Text = Now.ToString

            Meldung = "Tabelle: '" & TxtAuslesenTabelle.Text & "' fertig ausgelesen."
            Protokoll.WriteEntry(Meldung, 999)

        Next

        ' Normal end: the bar is filled, the counters are cleared, and the button turns green and
        ' is enabled again for another run.
        PBarFortschritt.Value = PBarFortschritt.Maximum
        LblPBarFortschritt.Text = AnzAngehakt.ToString & " / " & AnzAngehakt.ToString

        TxtAuslesenAnzahlDatensatzcounter.Text = ""
        TxtAuslesenAnzahlDatensätze.Text = ""
        TxtAuslesenTabelle.Text = ""
        TxtAuslesenAnzahlFelder.Text = ""
        If CSProgrammLizenz.IST_DEMOVERSION = True Then
            LblPBarFortschritt.Text = "DEMO:fertig"
        Else
            LblPBarFortschritt.Text = "fertig"
        End If
        PBarTabellenfortschritt.Value = 0

        Cmd5_DatenAuslesen.BackColor = Color.LightGreen
        Cursor.Current = Cursors.Default
        Protokoll.WriteEntry("Alle Datensätze aus allen angehakten Tabellen wurden ausgelesen.", 999)
        Cmd5_DatenAuslesen.Enabled = True

        Exit Sub

' Cancel end, reached from the temp-folder check or a user cancel after a table: the button turns
' orange and is enabled again.
Abbruch:
        PBarFortschritt.Value = PBarFortschritt.Maximum
        LblPBarFortschritt.Text = "ABBRUCH"

        TxtAuslesenAnzahlDatensatzcounter.Text = ""
        TxtAuslesenAnzahlDatensätze.Text = ""
        TxtAuslesenTabelle.Text = ""
        PBarTabellenfortschritt.Value = 0

        Cmd5_DatenAuslesen.BackColor = Color.Orange
        Cursor.Current = Cursors.Default
        Protokoll.WriteEntry("Abbruch gewünscht.", 999)
        Cmd5_DatenAuslesen.Enabled = True

    End Sub

    ''' <summary>
    ''' Opens the log folder under CommonAppDataFolder with Process.Start. Any failure, such as a
    ''' missing folder, is caught and shown in a message box.
    ''' </summary>
    Private Sub CmdProtokollordner_Öffnen_Click(sender As Object, e As EventArgs) Handles CmdProtokollordner_Öffnen.Click
        Dim Protokollordner As String = CommonAppDataFolder & "\Protokoll"
        Dim psi As New ProcessStartInfo()
        Try
            psi.FileName = Protokollordner
            psi.WindowStyle = ProcessWindowStyle.Normal

            Process.Start(psi)
        Catch ex As Exception
            Meldung = "Fehler beim Versuch den Protokollordner: " & Protokollordner & " zu öffnen: " & ex.Message
            MessageBox.Show(Meldung)

        End Try
    End Sub

    ''' <summary>
    ''' When this changes a top-level node, AfterCheck runs for it, rewrites its label and passes
    ''' the state to its direct children. The Add/Remove calls and CheckAllChildNodes here then also
    ''' cover the whole subtree. Paths are stored without the count suffix, so the key stays the
    ''' same whatever the label shows.
    ''' </summary>
    Private Sub TVCheckboxSetzen(CheckedValue As Boolean)
        Cursor.Current = Cursors.WaitCursor
        For Each TvNode As TreeNode In TVBPTabellen.Nodes
            TvNode.Checked = CheckedValue
            If CheckedValue = True Then
                Alle_Angehakten_Knoten.Add(TVKnotenpfadOhneDatensatzanzahl(TvNode.FullPath))
            Else
                Alle_Angehakten_Knoten.Remove(TVKnotenpfadOhneDatensatzanzahl(TvNode.FullPath))
            End If
            CheckAllChildNodes(TvNode, CheckedValue)
        Next
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Walks the subtree depth-first, sets each node to the same state, and adds or removes its
    ''' path without the count suffix. Each node whose state changes also raises AfterCheck, except
    ''' while that handler is detached.
    ''' </summary>
    Private Sub CheckAllChildNodes(treeNode As TreeNode, nodeChecked As Boolean)
        For Each node As TreeNode In treeNode.Nodes
            node.Checked = nodeChecked
            If nodeChecked = True Then
                Alle_Angehakten_Knoten.Add(TVKnotenpfadOhneDatensatzanzahl(node.FullPath))
            Else
                Alle_Angehakten_Knoten.Remove(TVKnotenpfadOhneDatensatzanzahl(node.FullPath))
            End If
            If node.Nodes.Count > 0 Then
                CheckAllChildNodes(node, nodeChecked)
            End If
        Next
    End Sub


    Private Sub CmdTVHakenAlle_Click(sender As Object, e As EventArgs) Handles CmdTVHakenAlle.Click
        TVCheckboxSetzen(True)
    End Sub

    Private Sub CmdTVHakenKeine_Click(sender As Object, e As EventArgs) Handles CmdTVHakenKeine.Click
        TVCheckboxSetzen(False)
    End Sub


    ''' <summary>
    ''' Runs for every check change, including changes made from code, so checking a table reaches
    ''' its children through repeated calls. Child nodes end in the backslash branch; only a
    ''' top-level table node gets the dataset probe, the SQLite count and the label rewrite.
    ''' </summary>
    Private Sub TVBPTabellen_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles TVBPTabellen.AfterCheck

        Const cLtzAend As String = "LTZAEND"
        Const cAendDat As String = "AENDDAT"
        Dim ID As Long
        Dim Tabellenname As String
        Dim LtzAend As Date
        Dim AenDat As Date
        Dim BereitsFortsetzbar As Boolean = False
        Dim SQLiteAnzDatensätze As Integer
        Dim TmpWortWeitereBP_Datensätze As String
        Dim Meldung As String
        Dim ListeProblematischeTabellen As New List(Of String)
        Dim nFont As Font

        ' Tables in this list are drawn red unless their dataset has an index named ltzaend. The
        ' list is rebuilt on each call.
        ListeProblematischeTabellen.Add("AbwArtikelDaten")
        ListeProblematischeTabellen.Add("Adressen")
        ListeProblematischeTabellen.Add("AdressenWgrRabatt")
        ListeProblematischeTabellen.Add("Anschriften")
        ListeProblematischeTabellen.Add("Ansprechpartner")
        ListeProblematischeTabellen.Add("Artikel")
        ListeProblematischeTabellen.Add("ArtikelKategorien")
        ListeProblematischeTabellen.Add("ArtikelKategorienZO")
        ListeProblematischeTabellen.Add("ArtikelLieferanten")
        ListeProblematischeTabellen.Add("ArtikelStueckliste")
        ListeProblematischeTabellen.Add("ArtikelZusaetze")
        ListeProblematischeTabellen.Add("Dokumente")
        ListeProblematischeTabellen.Add("FreieTabelle001")
        ListeProblematischeTabellen.Add("FreieTabelle002")
        ListeProblematischeTabellen.Add("FreieTabelle003")
        ListeProblematischeTabellen.Add("FreieTabelle004")
        ListeProblematischeTabellen.Add("FreieTabelle005")
        ListeProblematischeTabellen.Add("FreieTabelle006")
        ListeProblematischeTabellen.Add("FreieTabelle007")
        ListeProblematischeTabellen.Add("FreieTabelle008")
        ListeProblematischeTabellen.Add("FreieTabelle009")
        ListeProblematischeTabellen.Add("FreieTabelle010")
        ListeProblematischeTabellen.Add("FreieTabelle011")
        ListeProblematischeTabellen.Add("FreieTabelle012")
        ListeProblematischeTabellen.Add("FreieTabelle013")
        ListeProblematischeTabellen.Add("FreieTabelle014")
        ListeProblematischeTabellen.Add("FreieTabelle015")
        ListeProblematischeTabellen.Add("FreieTabelle016")
        ListeProblematischeTabellen.Add("FreieTabelle017")
        ListeProblematischeTabellen.Add("FreieTabelle018")
        ListeProblematischeTabellen.Add("FreieTabelle019")
        ListeProblematischeTabellen.Add("FreieTabelle020")
        ListeProblematischeTabellen.Add("History")
        ListeProblematischeTabellen.Add("Kontakte")
        ListeProblematischeTabellen.Add("KontakteArchiv")
        ListeProblematischeTabellen.Add("Lager")
        ListeProblematischeTabellen.Add("LagerBestand")
        ListeProblematischeTabellen.Add("LagerplatzBestand")
        ListeProblematischeTabellen.Add("LagerplatzBewegung")
        ListeProblematischeTabellen.Add("LagerplatzBewegungArchiv")
        ListeProblematischeTabellen.Add("LogistikVorgaenge")
        ListeProblematischeTabellen.Add("Projekte")
        ListeProblematischeTabellen.Add("ProjekteHistory")
        ListeProblematischeTabellen.Add("RAJournal")
        ListeProblematischeTabellen.Add("RAJournalArchiv")
        ListeProblematischeTabellen.Add("SEPAMandate")
        ListeProblematischeTabellen.Add("SEPAMandateHis")
        ListeProblematischeTabellen.Add("ServiceVertraege")
        ListeProblematischeTabellen.Add("ServiceVertraegeHis")
        ListeProblematischeTabellen.Add("Vorgang")
        ListeProblematischeTabellen.Add("VorgangArchiv")
        ListeProblematischeTabellen.Add("Warengruppen")
        ListeProblematischeTabellen.Add("ZwischenBelege")
        ListeProblematischeTabellen.Add("ZwischenBelegeHis")


        ' Each child whose state changes here raises AfterCheck again with that child as e.Node,
        ' so field nodes pass through the backslash branch below.
        For Each nodUnter As TreeNode In e.Node.Nodes
            nodUnter.Checked = e.Node.Checked
            If e.Node.Checked = True Then
                Alle_Angehakten_Knoten.Add(TVKnotenpfadOhneDatensatzanzahl(nodUnter.FullPath))
            Else
                Alle_Angehakten_Knoten.Remove(TVKnotenpfadOhneDatensatzanzahl(nodUnter.FullPath))
            End If

        Next

        ' ----------------------------------------------------------------------
        ' Alle Zweige, wo auch andere Felder BP Tabellen oder Felder sind
        ' suchen und den angehakten Status mitziehen( Beispiele Mousetrapping Positionen etc,
        ' zwischen Tabellen: Lager|LagerZO, ArtikelKategorien|ArtikelKategorienZO
        ' ----------------------------------------------------------------------
        If e.Node.FullPath.Contains("\") = True Then
            Dim HauptTabellenname As String = Microsoft.VisualBasic.Left(e.Node.FullPath, InStr(e.Node.FullPath, "\") - 1)
            For Each TreeNodeTabelle As TreeNode In TVBPTabellen.Nodes
                If TreeNodeTabelle.Name.ToLower.Contains(TVKnotenpfadOhneDatensatzanzahl(HauptTabellenname).ToLower & "/") = True Then
                    ' The handler is detached while that node and its subtree are set, so those
                    ' changes do not re-enter this method and spread again. It is attached again
                    ' before the loop ends.
                    RemoveHandler TVBPTabellen.AfterCheck, AddressOf Me.TVBPTabellen_AfterCheck
                    If e.Node.Checked = True Then
                        Alle_Angehakten_Knoten.Add(TVKnotenpfadOhneDatensatzanzahl(TreeNodeTabelle.FullPath))
                    Else
                        Alle_Angehakten_Knoten.Remove(TVKnotenpfadOhneDatensatzanzahl(TreeNodeTabelle.FullPath))
                    End If
                    TreeNodeTabelle.Checked = e.Node.Checked
                    CheckAllChildNodes(TreeNodeTabelle, e.Node.Checked)
                    AddHandler TVBPTabellen.AfterCheck, AddressOf Me.TVBPTabellen_AfterCheck
                    Exit For
                End If
            Next
            ' Field nodes skip the rest and only update the check set and the buttons at
            ' Vorzeitige_Ende.
            GoTo Vorzeitige_Ende
        End If

        ' ----------------------------------------------------------------------
        ' *** Nur wenn es die Haupt-Tabelle ist, weitermachen:
        ' Herausfinden ob die Tabelle die Fortsetzungsfelder ID und LTZAEND oder AENDDAT aufweist
        ' ----------------------------------------------------------------------
        BPDataset = BPapp.DataSetInfos(Replacestr(e.Node.Name, "/", "")).CreateDataSet
        If e.Node.Text.Contains("(") = True Then
            Tabellenname = Microsoft.VisualBasic.Left(e.Node.Text, InStr(e.Node.Text, "(") - 1).Trim()
        Else
            Tabellenname = e.Node.Text.Trim()
        End If

        Dim Fortsetzungsfähig_ID As Boolean = False
        Dim Fortsetzungsfähig_LTZAEND As Boolean = False
        Dim Fortsetzungsfähig_AENDDAT As Boolean = False

        ' Field presence is probed by reading the current value; an exception means the field is
        ' missing, so the flag stays False. LTZAEND and AENDDAT are probed only when ID exists.
        Try
            ID = LongNotDBNull(BPDataset.Fields("ID").Value, 0L)
            Fortsetzungsfähig_ID = True
        Catch ex As Exception

        End Try

        If Fortsetzungsfähig_ID = True Then
            Try
                LtzAend = DateNOTDBNull(BPDataset.Fields(cLtzAend).Value, #1/1/1900#)
                Fortsetzungsfähig_LTZAEND = True
                ' An index named ltzaend (any case) marks the table as already resumable, which
                ' later keeps it from being drawn red.
                For Each ndsIndex As AutoIndex In BPDataset.Indices
                    If ndsIndex.Name.ToLower = "ltzaend" Then
                        BereitsFortsetzbar = True
                    End If
                Next
            Catch ex As Exception

            End Try
            Try
                AenDat = DateNOTDBNull(BPDataset.Fields(cAendDat).Value, #1/1/1900#)
                Fortsetzungsfähig_AENDDAT = True
            Catch ex As Exception

            End Try
        End If
        Dim TabellennameBP As String = BPDataset.Name
        ' Resumable means ID plus at least one of LTZAEND or AENDDAT. Such tables get the marker
        ' in their label and join the set that the read loop uses for ChkKannFortsetzen.
        If Fortsetzungsfähig_ID = True And (Fortsetzungsfähig_LTZAEND = True Or Fortsetzungsfähig_AENDDAT = True) Then
            TmpWortWeitereBP_Datensätze = " [Fortsetzen möglich] "
            Alle_Angehakten_Knoten_die_Fortsetzen_Koennen.Add(BPDataset.Name)
        Else
            TmpWortWeitereBP_Datensätze = ""
        End If

        If BPDataset.IsRanged = True Then
            BPDataset.CancelRange()
        End If

        ' ----------------------------------------------------------------------
        ' *** Es geht weiter, nur wenn die Sqlite Datenbank schon da ist
        ' ----------------------------------------------------------------------
        If File.Exists(TxtDBSQLite.Text & "\" & Tabellenname.ToUpper & ".SQLITE") = False Then
            e.Node.Text = Tabellenname & " (" &
                                BPDataset.RecordCount.ToString & " BP Datensätze " &
                                TmpWortWeitereBP_Datensätze &
                                " | davon eingelesen: ---)"
            Protokoll.WriteEntry(e.Node.Text, 999)
            GoTo Vorzeitige_Ende
        End If


        ' ----------------------------------------------------------------------
        ' als erstes den Status herausfinden
        ' ----------------------------------------------------------------------
        SQLiteConnectToDatabase(TxtDBSQLite.Text & "\" & Tabellenname.ToUpper & ".SQLITE", False)

        ' A file without the table counts as 0 read rows, and the connection is closed right after
        ' counting.
        If SQLiteExistsTable(Tabellenname.ToUpper) = True Then
            SQLiteAnzDatensätze = SQLiteGetRecordcount(Tabellenname.ToUpper, "")
        Else
            SQLiteAnzDatensätze = 0
        End If

        SQLite_Tabellen.Close()


        ' ----------------------------------------------------------------------
        ' Prüfen ob die Tabelle Probleme machen kann
        ' ----------------------------------------------------------------------
        If ListeProblematischeTabellen.Contains(Tabellenname) = True And BereitsFortsetzbar = False Then
            e.Node.ForeColor = Color.Red
            LblRotHinweis.Visible = True
        Else
            e.Node.ForeColor = Color.Black
        End If

        ' ----------------------------------------------------------------------
        ' TVNode aktualisieren
        ' ----------------------------------------------------------------------
        e.Node.Text = Tabellenname & " (" &
                            BPDataset.RecordCount.ToString & " BP Datensätze " &
                            TmpWortWeitereBP_Datensätze &
                            " | davon eingelesen: " & SQLiteAnzDatensätze.ToString & ")"

        ' Same font rule as after reading: bold while the SQLite and BP counts differ, regular
        ' when they are equal.
        If BPDataset.RecordCount = SQLiteAnzDatensätze Then
            nFont = New Drawing.Font("Microsoft Sans Serif", 8, FontStyle.Regular)
            e.Node.NodeFont = nFont
        Else
            nFont = New Drawing.Font("Microsoft Sans Serif", 8, FontStyle.Bold)
            e.Node.NodeFont = nFont
        End If

        Meldung = e.Node.Text
        Protokoll.WriteEntry(Meldung, 999)

' Every path through the handler ends here, so the check set follows the node's current state,
' keyed by its path without the count suffix.
Vorzeitige_Ende:
        If e.Node.Checked = True Then
            Alle_Angehakten_Knoten.Add(TVKnotenpfadOhneDatensatzanzahl(e.Node.FullPath))
        Else
            Alle_Angehakten_Knoten.Remove(TVKnotenpfadOhneDatensatzanzahl(e.Node.FullPath))
        End If

        'Es wurde noch nichts aktualisiert (TVAngehakt, anlegen, auslesen) -> Buttons aktualisieren (und grau malen)
        Cmd4_FelderAnlegen.Enabled = False
        Cmd4_FelderAnlegen.BackColor = SystemColors.Control
        Cmd5_DatenAuslesen.Enabled = False
        Cmd5_DatenAuslesen.BackColor = SystemColors.Control

    End Sub

    ''' <summary>
    ''' Removes the first "(...)" section from a node path and then calls Replacestr with a space
    ''' and an empty string. A label like "Artikel (120 BP Datensätze | davon eingelesen: 80)"
    ''' becomes "Artikel", and "Artikel (120 ...)\Preis" becomes "Artikel\Preis". Paths without "("
    ''' come back unchanged.
    ''' </summary>
    Public Function TVKnotenpfadOhneDatensatzanzahl(Knotenpfad As String) As String
        Dim PosKlammer1 As Integer
        Dim PosKlammer2 As Integer

        If Knotenpfad.Contains("(") = False Then
            Return Knotenpfad
        End If

        PosKlammer1 = InStr(Knotenpfad, "(")
        PosKlammer2 = InStr(Knotenpfad, ")")
        ' InStr is 1-based and String.Remove is 0-based, hence PosKlammer1 - 1; the count includes
        ' both brackets. For example, "Ab (1)" gives positions 4 and 6, and Remove(3, 3) leaves
        ' "Ab ".
        Knotenpfad = Knotenpfad.Remove(PosKlammer1 - 1, PosKlammer2 - PosKlammer1 + 1)
        Knotenpfad = Replacestr(Knotenpfad, " ", "")
        Return Knotenpfad

    End Function

    ''' <summary>
    ''' Error and cancel are checked before e.Result because BackgroundWorker throws when Result is
    ''' read after an error or a cancel. A result of 100 means finished. Anything else, including a
    ''' missing result that CInt turns into 0, is logged and shown as an error. Every branch sets
    ''' the status to AUS.
    ''' </summary>
    Private Sub BGW6_FelderAuslesen_RunWorkerCompleted(ByVal sender As Object,
                                  ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)

        If e.Error IsNot Nothing Then
            Meldung = "Ein Fehler ist bei BGW6_FelderAuslesen aufgetreten (Siehe Protokoll)" & vbNewLine
            Meldung &= e.Error.Message
            Protokoll.WriteErrorEntry("BGW6_FelderAuslesen_RunWorkerCompleted: " & Meldung)
            BGW6_FelderAuslesen_Status = BGW_Status.AUS
            MessageBox.Show(Meldung, "FEHLER",
                    MessageBoxButtons.OK, MessageBoxIcon.Error,
                    MessageBoxDefaultButton.Button1, 0, False)
            Exit Sub
        End If

        If e.Cancelled Then
            BGW6_FelderAuslesen_Status = BGW_Status.AUS
            Protokoll.WriteEntry("BGW6_FelderAuslesen_RunWorkerCompleted: ABBRUCH", 999)
            Exit Sub
        End If

        If CInt(e.Result) = 100 Then
            BGW6_FelderAuslesen_Status = BGW_Status.AUS
            Protokoll.WriteEntry("BGW6_FelderAuslesen_RunWorkerCompleted: FERTIG", 999)
        Else
            Meldung = "Ein Fehler ist bei BGW6_FelderAuslesen aufgetreten (Siehe Protokoll)" & vbNewLine
            Meldung &= "Ergebnis: " & Convert.ToString(e.Result)
            Protokoll.WriteErrorEntry("BGW6_FelderAuslesen_RunWorkerCompleted: " & Meldung)
            BGW6_FelderAuslesen_Status = BGW_Status.AUS
            MessageBox.Show(Meldung, "FEHLER",
                    MessageBoxButtons.OK, MessageBoxIcon.Error,
                    MessageBoxDefaultButton.Button1, 0, False)
            Exit Sub
        End If
    End Sub

End Class
