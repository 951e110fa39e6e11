Imports System.Reflection

''' <summary>
''' The SQLite browser (FrmEinstReorgSQLite) as the main window's SQLite button opens it, on the
''' files the program made for Artikel in steps 1–4.
''' </summary>
Public Class BrowserTests

    <Fact>
    Public Sub Dateiliste_öffnet_die_TABELLE_SQLITE_Datei_und_Schließen_trennt_die_Verbindung()
        ' The body runs through Ausführen because Anmeldung's login and the form calls have to
        ' happen on the UI thread.
        Ausführen(Sub()
                      Dim B = Browser()
                      Dim Ordner = B.TxtSQLiteDBOrdner.Text
                      ' Appending a character names a folder that does not exist, so the file list
                      ' must come out empty; setting the text back must fill it again before a
                      ' file is picked.
                      B.TxtSQLiteDBOrdner.Text = Ordner & "x"
                      Assert.Empty(B.LBoxSQLiteDateien.Items)
                      B.TxtSQLiteDBOrdner.Text = Ordner
                      B.LBoxSQLiteDateien.SelectedItem = "ARTIKEL"
                      ' The five expected tables are the ones steps 1–4 made for Artikel, and
                      ' after this pick SQLite_Tabellen must point at ARTIKEL.SQLITE in that
                      ' folder.
                      Assert.Equal({"ARTIKEL", "ARTIKELSEL", "ARTIKELVK0", "ARTIKELVK1", "CS_FELDBEZEICHNUNGEN"}, B.LBox_SQLitetabellen.Items.Cast(Of String))
                      Assert.Equal(Path.Combine(Ordner, "ARTIKEL.SQLITE"), SQLite_Tabellen.FileName)
                      B.LBoxSQLiteDateien.SelectedItem = "BILDER"
                      ' For BILDER the table list must hold only the placeholder entry, not be
                      ' empty.
                      Assert.Equal({"<KEINE TABELLEN GEFUNDEN>"}, B.LBox_SQLitetabellen.Items.Cast(Of String))
                      ' Closing the browser must set SQLite_Tabellen back to Nothing and leave the
                      ' main window visible.
                      B.Close()
                      Assert.Null(SQLite_Tabellen)
                      Assert.True(My.MyProject.Forms.FrmHauptform.Visible)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Tabelle_wählen_zeigt_10_Zeilen_mit_Typen_schreibgeschützt_und_alle_zeigt_alle()
        Ausführen(Sub()
                      Dim B = Browser()
                      ' Twelve rows are written straight into the file so that the default limit
                      ' of 10 cuts the result; the header then reads 10 / 12.
                      ArtikelEinfügen(B.TxtSQLiteDBOrdner.Text, 12)
                      B.LBoxSQLiteDateien.SelectedItem = "ARTIKEL"
                      B.LBox_SQLitetabellen.SelectedItem = "ARTIKEL"
                      Assert.Equal("Select * from 'ARTIKEL' limit 10;", B.txtSQLQuery.Text)
                      ' The header reads table name, then shown rows / all rows, then the column
                      ' count.
                      Assert.Equal("ARTIKEL: 10 / 12 Datensätze in 18 Spalten", B.DGVSQLite.HeaderText)
                      Dim Raster = B.DGVSQLite.Controls.OfType(Of DataGridView).Single
                      Assert.Equal(10, Raster.Rows.Count)
                      Assert.True(Raster.ReadOnly)
                      Dim Köpfe = Raster.Columns.Cast(Of DataGridViewColumn).Select(Function(Spalte) Spalte.HeaderText)
                      ' Column headers carry the .NET type and, for strings, the length. Take(1)
                      ' yields CSID, and Skip(5).Take(4) yields ID, ARTNR, KUBEZ1 and GEWICHT,
                      ' which passes over created_at, updated_at, CSPARENTID and CSIDFORCHILD.
                      Assert.Equal({"CSID(Int64)", "ID(Int64)", "ARTNR(String 30)", "KUBEZ1(String 80)", "GEWICHT(Double)"}, Köpfe.Take(1).Concat(Köpfe.Skip(5).Take(4)))
                      ' Cells are looked up by the full header, type suffix included.
                      Assert.Equal("Artikel 1; Stück", Raster.Rows(0).Cells("KUBEZ1(String 80)").Value)

                      ' A double click on "alle" sets the limit 0 and shows every row.
                      Drücken(B.CmdNoLimit, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
                      ' After the double click the limit box must read 0, and the query reruns
                      ' over all 12 rows.
                      Assert.Equal("0", B.TxtSQLiteExportLimiter.Text)
                      Assert.Equal("ARTIKEL: 12 / 12 Datensätze in 18 Spalten", B.DGVSQLite.HeaderText)
                      B.Close()
                  End Sub)
    End Sub

    <Fact>
    Public Sub Export_schreibt_CSV_mit_Kopfzeile_und_fragt_vor_dem_Überschreiben()
        ' Fehlt names a folder inside a fresh temp folder that is never created, so export and
        ' open must both report it missing.
        Dim Fehlt = Path.Combine(NeuerOrdner(), "fehlt")
        Ausführen(Sub()
                      Dim B = Browser()
                      ArtikelEinfügen(B.TxtSQLiteDBOrdner.Text, 2)
                      B.LBoxSQLiteDateien.SelectedItem = "ARTIKEL"
                      ' Earlier messages are cleared so the final comparison sees only these
                      ' clicks. The four clicks that fail come in this order: empty folder,
                      ' missing folder, missing folder to open, and no table chosen yet.
                      Meldungen.Clear()
                      B.TxtSQLite_CSVExportOrdner.Text = ""
                      B.CmdExportieren.PerformClick()
                      B.TxtSQLite_CSVExportOrdner.Text = Fehlt
                      B.CmdExportieren.PerformClick()
                      B.CmdcsvOrdnerÖffnen.PerformClick()
                      Dim Ordner = NeuerOrdner()
                      B.TxtSQLite_CSVExportOrdner.Text = Ordner
                      B.CmdExportieren.PerformClick()
                      B.LBox_SQLitetabellen.SelectedItem = "ARTIKEL"
                      B.CmdExportieren.PerformClick()

                      Dim Datei = Path.Combine(Ordner, "ARTIKEL.csv")
                      Dim Zeilen = File.ReadAllLines(Datei)
                      ' Three lines: the header and the two inserted rows.
                      Assert.Equal(3, Zeilen.Length)
                      Assert.StartsWith("CSID;created_at;updated_at;CSPARENTID;CSIDFORCHILD;ID;ARTNR;KUBEZ1;GEWICHT;", Zeilen(0))
                      ' The description contains the separator, so it must be quoted; ID 1 and
                      ' ArtNr 1001 come from ArtikelEinfügen.
                      Assert.Contains(";1;1001;""Artikel 1; Stück"";;", Zeilen(1))

                      ' A marker replaces the file, and No is queued as the answer to the
                      ' overwrite question, so the marker must survive the third export.
                      File.WriteAllText(Datei, "alt")
                      Antworten.Enqueue(DialogResult.No)
                      B.CmdExportieren.PerformClick()
                      Assert.Equal("alt", File.ReadAllText(Datei))
                      B.Close()
                  End Sub)
        ' Messages are compared in the exact order the clicks raised them.
        Assert.Equal({"Kein Zielordner angegeben.", "Den Zielordner: " & Fehlt & " gibt es nicht.", "Das Verzeichnis existiert nicht.",
                      "Bitte erst eine Tabelle aus der Liste auswählen!", "Tabelle: ARTIKEL wurde korrekt exportiert." & vbCrLf & "2 Datensätze",
                      "Die CSV Datei gibt es bereits - überschreiben?"}, Meldungen)
    End Sub

    <Fact>
    Public Sub SQL_Anweisungen_laufen_erst_nach_der_Freischaltung_Zeile_für_Zeile()
        Dim Ordner = ""
        Ausführen(Sub()
                      Dim B = Browser()
                      Ordner = B.TxtSQLiteDBOrdner.Text
                      B.LBoxSQLiteDateien.SelectedItem = "ARTIKEL"
                      Meldungen.Clear()
                      ' The tab is opened by clicking the button captioned SQLite Statement inside
                      ' one of the tab control's panels.
                      B.TC_SQLLite.Controls.OfType(Of Panel).SelectMany(Function(Leiste) Leiste.Controls.OfType(Of Button)).First(Function(Reiter) Reiter.Text = "SQLite Statement").PerformClick()
                      B.TxtSQLliteStatement.Text = "INSERT INTO ARTIKEL (ID, ARTNR) VALUES (7, '1007')" & vbCrLf & "UPDATE ARTIKEL SET KUBEZ1 = ""Stift"" WHERE ID = 7"
                      ' Locked, the run only asks for the code. A wrong code is refused and the
                      ' next run asks again; only PWPROTECTIONKEY lets the statements run.
                      B.CmdSQLiteStatement.PerformClick()
                      Freischalten(B, "falsch")
                      B.CmdSQLiteStatement.PerformClick()
                      Freischalten(B, PWPROTECTIONKEY)
                      B.CmdSQLiteStatement.PerformClick()
                      B.Close()
                  End Sub)
        Assert.Equal({"Für diese Aktion ist ein Freischaltcode von Allerex notwendig!", "Der Freischaltcode ist falsch.",
                      "Für diese Aktion ist ein Freischaltcode von Allerex notwendig!",
                      "Es wurden insgesamt: 3 SQL Abfragen gefunden." & vbCrLf & "Sollen diese wirklich ausgeführt werden?",
                      "Alle SQL Statements wurden ausgeführt" & vbCrLf & "Prüfen Sie das Protokoll auf eventuelle Fehler."}, Meldungen)
        ' After the test body, the file is opened anew to show that both the INSERT and the UPDATE
        ' took effect.
        Using Verbindung As New SQLite.SQLiteConnection("Data Source=" & Path.Combine(Ordner, "ARTIKEL.SQLITE"))
            Verbindung.Open()
            Assert.Equal("1007 Stift", New SQLite.SQLiteCommand("SELECT ARTNR || ' ' || KUBEZ1 FROM ARTIKEL", Verbindung).ExecuteScalar)
        End Using
    End Sub

    ''' <summary>Steps 1–4 for Artikel on the real main window, then its SQLite button.</summary>
    Private Function Browser() As FrmEinstReorgSQLite
        ' Hauptfenster logs in to DEMO. The text boxes then get new folders so that each test
        ' starts with empty SQLite and temp folders.
        Dim Haupt = Hauptfenster("DEMO")
        Haupt.TxtDBSQLite.Text = NeuerOrdner()
        Haupt.TxtTempDokOrdner.Text = NeuerOrdner()
        ' The order matters: read the tables, tick Artikel, then create the database, the tables
        ' and the fields; the browser opens on what these steps made.
        Haupt.Cmd1_Auslesen.PerformClick()
        Haupt.TVBPTabellen.Nodes.Cast(Of TreeNode).First(Function(k) k.Text = "Artikel").Checked = True
        Haupt.Cmd2_DatenbankAnlegen.PerformClick()
        Haupt.Cmd3_TabellenAnlegen.PerformClick()
        Haupt.Cmd4_FelderAnlegen.PerformClick()
        Haupt.CmdSQLiteBrowser.PerformClick()
        Return My.MyProject.Forms.FrmEinstReorgSQLite
    End Function

    ''' <summary>Rows "Artikel n; Stück" with ID n and ArtNr 100n in the program's ARTIKEL.SQLITE.</summary>
    Private Sub ArtikelEinfügen(Ordner As String, Anzahl As Integer)
        Using Verbindung As New SQLite.SQLiteConnection("Data Source=" & Path.Combine(Ordner, "ARTIKEL.SQLITE"))
            Verbindung.Open()
            For Nummer = 1 To Anzahl
                ' Parameters keep the semicolon in the description as plain data; ArtNr is stored
                ' as the text of 1000 + n, so n = 3 gives 1003.
                Dim Befehl As New SQLite.SQLiteCommand("INSERT INTO ARTIKEL (ID, ARTNR, KUBEZ1) VALUES (@ID, @NR, @BEZ)", Verbindung)
                Befehl.Parameters.AddWithValue("@ID", Nummer)
                Befehl.Parameters.AddWithValue("@NR", (1000 + Nummer).ToString)
                Befehl.Parameters.AddWithValue("@BEZ", "Artikel " & Nummer & "; Stück")
                Befehl.ExecuteNonQuery()
            Next
        End Using
    End Sub

    ''' <summary>Double-clicks the unlock panel; the password box gets the code and OK (Abbruch if it stays open).</summary>
    Private Sub Freischalten(B As FrmEinstReorgSQLite, Code As String)
        Dim Dialog = My.MyProject.Forms.FrmPasswordInputBox
        ' The answer is set up in the Shown handler before the double click that opens the dialog.
        ' If OK does not leave DialogResult at OK, Abbruch is clicked so the dialog does not stay
        ' open.
        AddHandler Dialog.Shown, Sub()
                                     Dialog.TxtKennwort.Text = Code
                                     Dialog.CmdOK.PerformClick()
                                     If Dialog.DialogResult <> DialogResult.OK Then Dialog.CmdAbbruch.PerformClick()
                                 End Sub
        Drücken(B.PanelSQLFreischaltung, "OnDoubleClick", EventArgs.Empty)
    End Sub

    ''' <summary>Raises a mouse event the way a user's mouse does (PerformClick has no double click).</summary>
    Private Sub Drücken(Steuerelement As Control, Ereignis As String, Argumente As EventArgs)
        ' OnMouseDown and OnDoubleClick are protected on Control, so they are found by reflection
        ' and invoked on the given control with the given arguments.
        GetType(Control).GetMethod(Ereignis, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Steuerelement, {Argumente})
    End Sub
End Class
