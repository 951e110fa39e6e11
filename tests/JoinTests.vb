Imports System.Data.SQLite

''' <summary>The join job: "Join Tabellen" merges the per-table files made by steps 2–4 into one file per client.</summary>
Public Class JoinTests

    ''' <summary>
    ''' Like the reader in the other tests: Pooling=False releases the file on dispose, and
    ''' statements without rows are run too.
    ''' </summary>
    Private Shared Function Werte(Datei As String, SQL As String) As List(Of String)
        Dim Liste As New List(Of String)
        Using Verbindung As New SQLiteConnection("Data Source=" & Datei & ";Pooling=False")
            Verbindung.Open()
            Using Befehl As New SQLiteCommand(SQL, Verbindung), Leser = Befehl.ExecuteReader
                While Leser.Read
                    Liste.Add(Convert.ToString(Leser(0)))
                End While
            End Using
        End Using
        Return Liste
    End Function

    <Fact>
    Public Sub Join_führt_die_Tabellendateien_des_Mandanten_zusammen()
        Dim Ordner = NeuerOrdner()
        ' The joined file is named after the client and lies in the same folder as the per-table
        ' files.
        Dim Ziel = Path.Combine(Ordner, "DEMO.SQLITE")
        Ausführen(Sub()
                      Meldungen.Clear()
                      Dim Haupt = Hauptfenster("DEMO")
                      Haupt.TxtDBSQLite.Text = Ordner
                      Haupt.TxtTempDokOrdner.Text = NeuerOrdner()
                      Haupt.Cmd1_Auslesen.PerformClick()
                      Haupt.CmdTVHakenAlle.PerformClick()
                      Haupt.Cmd2_DatenbankAnlegen.PerformClick()
                      Haupt.Cmd3_TabellenAnlegen.PerformClick()
                      Haupt.Cmd4_FelderAnlegen.PerformClick()
                      ' Text that is not SQLite is placed at the target, so the join has to
                      ' replace it.
                      File.WriteAllText(Ziel, "alt")
                      ' an index made by hand without an underscore, and two files describing the same field
                      Werte(Path.Combine(Ordner, "ARTIKEL.SQLITE"), "create index ARTNRINDEX on ARTIKEL (ARTNR)")
                      For Each Extra In {"EXTRA1", "EXTRA2"}
                          ' Both extra files describe EXTRA.WERT, so the same field comes from two
                          ' sources.
                          Werte(Path.Combine(Ordner, Extra & ".SQLITE"), "create table CS_FELDBEZEICHNUNGEN (CSID INTEGER PRIMARY KEY AUTOINCREMENT, created_at TEXT, updated_at TEXT, TABELLE TEXT, FELD TEXT, KOMMENTAR TEXT, FELDTYP TEXT, FELDLAENGE INTEGER); insert into CS_FELDBEZEICHNUNGEN (TABELLE, FELD) values ('EXTRA', 'WERT')")
                      Next
                      Haupt.Cmd_JoinTabellen.PerformClick()
                      Assert.Equal("Join fertig", Haupt.LblPBarFortschritt.Text)
                  End Sub)
        ' No message may name one of the files.
        Assert.DoesNotContain(".SQLITE", AlleMeldungen)

        Dim Quellen = {"ARTIKEL", "ADRESSEN", "VORGANG", "BILDER", "DOKUMENTE", "EXTRA1", "EXTRA2"}
        Dim Tabellen = Werte(Ziel, "select name from sqlite_master where type='table'")
        ' TABELLEFELDCSID exists only in the target, so it is left out of the count.
        Dim Indizes = Werte(Ziel, "select name from sqlite_master where type='index' and name<>'TABELLEFELDCSID'")
        Dim Anzahl = 0, AnzahlIndizes = 0
        For Each Quelle In Quellen
            Dim Datei = Path.Combine(Ordner, Quelle & ".SQLITE")
            For Each Tabelle In Werte(Datei, "select name from sqlite_master where type='table' and name<>'sqlite_sequence'")
                ' Every source table reappears under its own name. Each file's
                ' CS_FELDBEZEICHNUNGEN becomes <FILE>_FELDBEZEICHNUNGEN, for example
                ' ARTIKEL_FELDBEZEICHNUNGEN.
                Assert.Contains(If(Tabelle = "CS_FELDBEZEICHNUNGEN", Quelle & "_FELDBEZEICHNUNGEN", Tabelle), Tabellen)
            Next
            Anzahl += Werte(Datei, "select count(*) from CS_FELDBEZEICHNUNGEN").Single
            AnzahlIndizes += Werte(Datei, "select count(*) from sqlite_master where type='index'").Single
        Next
        Assert.DoesNotContain("CS_FELDBEZEICHNUNGEN", Tabellen)
        Assert.Contains("VORGANG_POSITION", Tabellen)
        Assert.Contains("ARTNR", Werte(Ziel, "select name from pragma_table_info('ARTIKEL')"))
        ' Indexes are made anew as IDX<n>_<rest of the old name>, n running over all files.
        Assert.Contains("IDX1_CSID", Indizes)
        Assert.Single(Indizes, Function(i) i.EndsWith("_ARTNRINDEX"))
        Assert.All(Indizes, Sub(i) Assert.StartsWith("IDX", i))
        ' The number between IDX and the first underscore ("IDX12_CSID" gives 12) must run from 1
        ' to the total index count of all sources, with no gap or repeat.
        Assert.Equal(Enumerable.Range(1, AnzahlIndizes), Indizes.Select(Function(i) CInt(i.Substring(3, i.IndexOf("_") - 3))).OrderBy(Function(n) n))
        ' The collected table gets every description row of every file, renumbered 1 to Anzahl.
        ' Its name starts with a digit, so it is quoted.
        Assert.Equal(Enumerable.Range(1, Anzahl).Select(Function(i) i.ToString), Werte(Ziel, "select CSID from '1_ALLE_FELDBEZEICHNUNGEN' order by CSID"))

        ' A second join in the same session replaces the file with a full new one.
        Ausführen(Sub()
                      ' The form from the first run is reused.
                      Dim Haupt = My.MyProject.Forms.FrmHauptform
                      Haupt.Cmd_JoinTabellen.PerformClick()
                      Assert.Equal("Join fertig", Haupt.LblPBarFortschritt.Text)
                  End Sub)
        Assert.Equal(Tabellen, Werte(Ziel, "select name from sqlite_master where type='table'"))
        ' The replaced file holds the same tables and the same row count, not twice as many.
        Assert.Equal(Anzahl.ToString, Werte(Ziel, "select count(*) from '1_ALLE_FELDBEZEICHNUNGEN'").Single)

        ' Without a client in the label nothing is merged.
        File.Delete(Ziel)
        Ausführen(Sub()
                      Dim Haupt = My.MyProject.Forms.FrmHauptform
                      ' The label text is set directly before the click.
                      Haupt.LblMandant.Text = "DEMO"
                      Haupt.Cmd_JoinTabellen.PerformClick()
                  End Sub)
        ' No target file is made.
        Assert.False(File.Exists(Ziel))
        ' Exactly one log file under Protokoll may mention this test's folder, and it records
        ' VORGANG as a processed file.
        Dim Protokolltext = Directory.GetFiles(Path.Combine(CommonAppDataFolder, "Protokoll"), "*.txt").Select(Function(f) File.ReadAllText(f)).Single(Function(t) t.Contains(Ordner))
        Assert.Contains("Bearbeitet wird Dateiname: VORGANG", Protokolltext)
    End Sub
End Class
