Imports System.Data.SQLite

''' <summary>
''' Steps 1–4 of the main window (FrmHauptform, .2, .3, .4, mdlSQLiteDatenbank) against the büro+
''' stand-in's example data: the tables tree, ticks, saved selections, the SQLite files, their
''' tables and fields, read back from the files.
''' </summary>
Public Class HauptfensterTests

    ''' <summary>The first column of every row the query gives in the file.</summary>
    Private Shared Function Lesen(Datei As String, Sql As String) As List(Of String)
        ' Collects the first column of each row as text. Statements that return no rows are run as
        ' well, so the tests also use this helper to create tables and insert rows in a file.
        Dim Werte As New List(Of String)
        ' Pooling=False lets the file go when the connection is disposed, so the program and the
        ' later helper calls can open and change the same file straight after.
        Using Verbindung As New SQLiteConnection("Data Source=" & Datei & ";Pooling=False")
            Verbindung.Open()
            Using Befehl As New SQLiteCommand(Sql, Verbindung), Leser = Befehl.ExecuteReader
                While Leser.Read
                    Werte.Add(Leser(0).ToString)
                End While
            End Using
        End Using
        Return Werte
    End Function

    ''' <summary>"NAME TYPE" of every column of the table, e.g. "ARTNR TEXT(30)".</summary>
    Private Shared Function Spalten(Datei As String, Tabelle As String) As List(Of String)
        Return Lesen(Datei, "select name || ' ' || upper(type) from pragma_table_info('" & Tabelle & "')")
    End Function

    Private Shared Function Tabellen(Datei As String) As List(Of String)
        ' sqlite_sequence is left out because SQLite adds it by itself once a table uses
        ' AUTOINCREMENT. Names are sorted in binary order, so ARTIKELVK10 comes before ARTIKELVK2.
        Return Lesen(Datei, "select name from sqlite_master where type='table' and name<>'sqlite_sequence' order by name")
    End Function

    Private Shared Function Knoten(Haupt As FrmHauptform, Name As String) As TreeNode
        ' Top-level nodes are keyed by their name plus "/". Only the top level is searched, so a
        ' nested key such as "Vorgang/Position/" has to be reached through its parent's Nodes.
        Return Haupt.TVBPTabellen.Nodes(Name & "/")
    End Function

    Private Shared Function Angehakt(Haupt As FrmHauptform) As String
        ' Walks two levels, each top node followed by its own children, and joins the keys of the
        ' ticked ones. Ticking Vorgang with its child therefore gives
        ' "Vorgang/,Vorgang/Position/", and the parent always comes before the child.
        Return String.Join(",", Haupt.TVBPTabellen.Nodes.Cast(Of TreeNode).SelectMany(Function(k) {k}.Concat(k.Nodes.Cast(Of TreeNode))).Where(Function(k) k.Checked).Select(Function(k) k.Name))
    End Function

    ''' <summary>The main window of DEMO after step 1 (and 2), the given tables ticked.</summary>
    Private Shared Function Bereit(DatenbankAnlegen As Boolean, ParamArray Haken() As String) As FrmHauptform
        ' Step 1 has to run before anything else: it fills the tree that Knoten and the ticks
        ' below rely on.
        Dim Haupt = Hauptfenster("DEMO")
        Haupt.Cmd1_Auslesen.PerformClick()
        If DatenbankAnlegen Then Haupt.Cmd2_DatenbankAnlegen.PerformClick()
        For Each Tabelle In Haken
            Knoten(Haupt, Tabelle).Checked = True
        Next
        ' Messages from the set-up steps are dropped, so the checks only see what the test's own
        ' clicks produce.
        Meldungen.Clear()
        Return Haupt
    End Function

    <Fact>
    Public Sub Tabellen_auslesen_zeigt_alle_Tabellen_sortiert_und_ungehakt()
        Ausführen(Sub()
                      Dim Haupt = Hauptfenster("DEMO")
                      ' The database folder comes preloaded from the client's DBSQLITE registry
                      ' value.
                      Assert.Equal(Microsoft.Win32.Registry.GetValue(Einstellungen & "DEMO", "DBSQLITE", ""), Haupt.TxtDBSQLite.Text)
                      Dim Ordner = Haupt.TxtDBSQLite.Text
                      Dim Temp = Haupt.TxtTempDokOrdner.Text
                      Meldungen.Clear()
                      ' An empty folder must be refused first. The temp folder is then set to a
                      ' single space to show that blank text counts as empty too.
                      Haupt.TxtDBSQLite.Text = ""
                      Haupt.Cmd1_Auslesen.PerformClick()
                      Haupt.TxtDBSQLite.Text = Ordner
                      Haupt.TxtTempDokOrdner.Text = " "
                      Haupt.Cmd1_Auslesen.PerformClick()
                      ' Neither refused attempt fills the tree or enables step 2, and each one
                      ' adds its own message in order.
                      Assert.Equal(0, Haupt.TVBPTabellen.Nodes.Count)
                      Assert.False(Haupt.Cmd2_DatenbankAnlegen.Enabled)
                      Assert.StartsWith("Erst den Ordner eintragen", Meldungen(0))
                      Assert.StartsWith("Erst den temporären Ordner eintragen", Meldungen(1))

                      Haupt.TxtTempDokOrdner.Text = Temp
                      Haupt.Cmd1_Auslesen.PerformClick()
                      ' Top-level tables appear in alphabetical order. Until a node is ticked, its
                      ' text is the bare name with no record count.
                      Assert.Equal({"Adressen", "Artikel", "Bilder", "Dokumente", "Vorgang"}, Haupt.TVBPTabellen.Nodes.Cast(Of TreeNode).Select(Function(k) k.Text))
                      ' Vorgang has exactly one nested table, keyed with the full path of its
                      ' parent.
                      Assert.Equal("Vorgang/Position/", Knoten(Haupt, "Vorgang").Nodes.Cast(Of TreeNode).Single.Name)
                      Assert.Equal("", Angehakt(Haupt))
                      Assert.True(Haupt.Cmd2_DatenbankAnlegen.Enabled)
                      ' After a successful read, step 1 is locked and step 2 is opened.
                      Assert.False(Haupt.Cmd1_Auslesen.Enabled)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Haken_zeigen_Datensatzzahlen_und_ziehen_Haupt_und_Untertabellen_mit()
        Ausführen(Sub()
                      Dim Haupt = Bereit(False, "Artikel")
                      ' Ticking adds the source count to the node text. "---" shows that no SQLite
                      ' file exists yet, because step 2 has not run.
                      Assert.Equal("Artikel (3 BP Datensätze  [Fortsetzen möglich]  | davon eingelesen: ---)", Knoten(Haupt, "Artikel").Text)

                      Haupt.Cmd2_DatenbankAnlegen.PerformClick()
                      Dim Vorgang = Knoten(Haupt, "Vorgang")
                      Vorgang.Checked = True
                      ' Once step 2 has made the files, the count of rows read becomes 0.
                      Assert.Equal("Vorgang (2 BP Datensätze  [Fortsetzen möglich]  | davon eingelesen: 0)", Vorgang.Text)
                      ' 0 of 2 rows read means the counts differ, so the node is drawn red and
                      ' bold and the red hint label is shown.
                      Assert.Equal(Drawing.Color.Red, Vorgang.ForeColor)
                      Assert.True(Vorgang.NodeFont.Bold)
                      Assert.True(Haupt.LblRotHinweis.Visible)
                      ' Ticking a parent ticks its nested table with it.
                      Assert.Equal("Artikel/,Vorgang/,Vorgang/Position/", Angehakt(Haupt))
                      Vorgang.Checked = False
                      ' Unticking the parent also unticks the child.
                      Assert.Equal("Artikel/", Angehakt(Haupt))
                      Vorgang.Nodes(0).Checked = True
                      ' Ticking the child on its own pulls its parent back in.
                      Assert.Equal("Artikel/,Vorgang/,Vorgang/Position/", Angehakt(Haupt))

                      ' Two rows already copied: the counts agree, so the node is no longer bold.
                      Dim Datei = Path.Combine(Haupt.TxtDBSQLite.Text, "ADRESSEN.SQLITE")
                      ' The table is created in the file by hand, so the program finds 2 rows
                      ' there, the same as the source's 2.
                      Lesen(Datei, "create table ADRESSEN (ID); insert into ADRESSEN values (1), (2)")
                      Dim Adressen = Knoten(Haupt, "Adressen")
                      Adressen.Checked = True
                      Assert.Equal("Adressen (2 BP Datensätze  [Fortsetzen möglich]  | davon eingelesen: 2)", Adressen.Text)
                      Assert.False(Adressen.NodeFont.Bold)
                      Assert.Equal(Drawing.Color.Black, Adressen.ForeColor)
                      Knoten(Haupt, "Bilder").Checked = True
                      ' Not every table gets the "[Fortsetzen möglich]" marker; Bilder shows only
                      ' the two counts.
                      Assert.Equal("Bilder (2 BP Datensätze  | davon eingelesen: 0)", Knoten(Haupt, "Bilder").Text)

                      Haupt.CmdTVHakenKeine.PerformClick()
                      Assert.Equal("", Angehakt(Haupt))
                      Haupt.CmdTVHakenAlle.PerformClick()
                      ' "All" ticks nested tables too, while "none" clears every level.
                      Assert.Equal("Adressen/,Artikel/,Bilder/,Dokumente/,Vorgang/,Vorgang/Position/", Angehakt(Haupt))
                  End Sub)
    End Sub

    <Fact>
    Public Sub Auswahl_wird_je_Mandant_gespeichert_und_genau_so_geladen()
        Ausführen(Sub()
                      Dim Haupt = Bereit(False, "Artikel", "Vorgang")
                      ' Saving as selection 2 stores only the ticked top-level names, upper-cased
                      ' and comma-joined, in the AUSWAHL2 value under the client's key. The nested
                      ' table is not stored. The combo text is then reset.
                      Haupt.ComboTabellenauswahl.SelectedItem = "als 2 speichern"
                      Assert.Equal("ARTIKEL,VORGANG", Microsoft.Win32.Registry.GetValue(Einstellungen & "DEMO", "AUSWAHL2", ""))
                      Assert.Equal("", Haupt.ComboTabellenauswahl.Text)

                      Haupt.CmdTVHakenKeine.PerformClick()
                      Knoten(Haupt, "Bilder").Checked = True
                      Haupt.ComboTabellenauswahl.SelectedItem = "2 laden"
                      ' Loading replaces the current ticks, so Bilder is gone, and nested tables
                      ' follow their restored parents.
                      Assert.Equal("Artikel/,Vorgang/,Vorgang/Position/", Angehakt(Haupt))
                  End Sub)
    End Sub

    <Fact>
    Public Sub Datenbank_anlegen_legt_je_Haupttabelle_eine_Datei_an_und_lässt_vorhandene_stehen()
        Ausführen(Sub()
                      Dim Haupt = Bereit(False)
                      Dim Ordner = Haupt.TxtDBSQLite.Text
                      ' A folder that does not exist is refused with one message, and step 3 stays
                      ' locked.
                      Haupt.TxtDBSQLite.Text = Path.Combine(Ordner, "fehlt")
                      Haupt.Cmd2_DatenbankAnlegen.PerformClick()
                      Assert.Equal("Den Datenbankordner: " & Path.Combine(Ordner, "fehlt") & " gibt es nicht.", AlleMeldungen)
                      Assert.False(Haupt.Cmd3_TabellenAnlegen.Enabled)

                      ' Opening the connection creates ARTIKEL.SQLITE with an unrelated table, so
                      ' the test can show that step 2 leaves an existing file alone.
                      Lesen(Path.Combine(Ordner, "ARTIKEL.SQLITE"), "create table ALT (X)")
                      Haupt.TxtDBSQLite.Text = Ordner
                      Haupt.Cmd2_DatenbankAnlegen.PerformClick()
                      ' One file per top-level table, named after the upper-cased table, whether
                      ' ticked or not. The nested Position table gets no file of its own.
                      Assert.Equal({"ADRESSEN.SQLITE", "ARTIKEL.SQLITE", "BILDER.SQLITE", "DOKUMENTE.SQLITE", "VORGANG.SQLITE"}, Directory.GetFiles(Ordner).Select(Function(d) Path.GetFileName(d)).OrderBy(Function(d) d))
                      ' The existing file keeps only its own table; step 2 adds no tables.
                      Assert.Equal({"ALT"}, Tabellen(Path.Combine(Ordner, "ARTIKEL.SQLITE")))
                      Assert.True(Haupt.Cmd3_TabellenAnlegen.Enabled)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Tabellen_anlegen_legt_Tabellen_SEL_VK_Beschreibungen_und_Indizes_an()
        Ausführen(Sub()
                      Dim Haupt = Bereit(True)
                      Haupt.Cmd3_TabellenAnlegen.PerformClick()
                      ' With nothing ticked, step 3 only reports and keeps step 4 locked.
                      Assert.Equal("Keine Datenbanktabelle ausgewählt.", AlleMeldungen)
                      Assert.False(Haupt.Cmd4_FelderAnlegen.Enabled)

                      Knoten(Haupt, "Artikel").Checked = True
                      Knoten(Haupt, "Vorgang").Checked = True
                      ' Ticked again, the nested table comes before its table in the checked set.
                      Knoten(Haupt, "Vorgang").Nodes(0).Checked = False
                      Knoten(Haupt, "Vorgang").Nodes(0).Checked = True
                      Haupt.Cmd3_TabellenAnlegen.PerformClick()
                      Dim Artikel = Path.Combine(Haupt.TxtDBSQLite.Text, "ARTIKEL.SQLITE")
                      Dim Vorgang = Path.Combine(Haupt.TxtDBSQLite.Text, "VORGANG.SQLITE")
                      ' The main table comes with a SEL table and 51 VK tables, ARTIKELVK0 to
                      ' ARTIKELVK50, plus the description table. Ordinal sorting matches SQLite's
                      ' binary order, for example ARTIKELVK1, ARTIKELVK10, ARTIKELVK11.
                      Assert.Equal({"ARTIKEL", "ARTIKELSEL"}.Concat(Enumerable.Range(0, 51).Select(Function(i) "ARTIKELVK" & i).OrderBy(Function(t) t, StringComparer.Ordinal)).Concat({"CS_FELDBEZEICHNUNGEN"}), Tabellen(Artikel))
                      ' Every table starts with CSID, created_at and updated_at. Only the main
                      ' table also gets CSPARENTID and CSIDFORCHILD.
                      Assert.Equal({"CSID INTEGER", "created_at TEXT", "updated_at TEXT", "CSPARENTID INTEGER", "CSIDFORCHILD INTEGER"}, Spalten(Artikel, "ARTIKEL"))
                      Assert.Equal({"CSID INTEGER", "created_at TEXT", "updated_at TEXT"}, Spalten(Artikel, "ARTIKELVK7"))
                      ' Description rows are written only for the two extra key columns, each with
                      ' length 0.
                      Assert.Equal({"ARTIKEL CSPARENTID INTEGER 0 CS ID der uebergeordneten Tabelle", "ARTIKEL CSIDFORCHILD INTEGER 0 CS ID fuer untergrordnete nested Tabelle"},
                                   Lesen(Artikel, "select TABELLE || ' ' || FELD || ' ' || FELDTYP || ' ' || FELDLAENGE || ' ' || KOMMENTAR from CS_FELDBEZEICHNUNGEN"))
                      ' AND binds before OR here: all indexes except the VK ones, plus the single
                      ' VK0 index. Together they show one CSID index per table and a CSIDFORCHILD
                      ' index only on the main table.
                      Assert.Equal({"IDX1_CSIDFORCHILD ARTIKEL", "IDXARTIKELSEL_CSID ARTIKELSEL", "IDXARTIKELVK0_CSID ARTIKELVK0", "IDXARTIKEL_CSID ARTIKEL"},
                                   Lesen(Artikel, "select name || ' ' || tbl_name from sqlite_master where type='index' and name not like 'IDXARTIKELVK%' or name='IDXARTIKELVK0_CSID' order by name"))
                      ' Every table has its own updated_at trigger, which finds the row by CSID.
                      Assert.Equal(Tabellen(Artikel), Lesen(Artikel, "select tbl_name from sqlite_master where type='trigger' order by tbl_name"))
                      ' The row is inserted with an old updated_at, then updated without a real
                      ' change. The trigger still rewrites updated_at, so the value no longer
                      ' equals the one inserted.
                      Assert.NotEqual("2000-01-01", Lesen(Artikel, "insert into ARTIKELSEL (CSID, updated_at) values (7, '2000-01-01'); update ARTIKELSEL set created_at = created_at; select updated_at from ARTIKELSEL").Single)

                      ' The nested table shares its parent's file as PARENT_CHILD, with its own
                      ' SEL table. Vorgang gets no VK tables.
                      Assert.Equal({"CS_FELDBEZEICHNUNGEN", "VORGANG", "VORGANGSEL", "VORGANG_POSITION", "VORGANG_POSITIONSEL"}, Tabellen(Vorgang))
                      ' Each of the two tables gets the two key-column descriptions.
                      Assert.Equal({"VORGANG", "VORGANG", "VORGANG_POSITION", "VORGANG_POSITION"}, Lesen(Vorgang, "select TABELLE from CS_FELDBEZEICHNUNGEN order by TABELLE"))
                      ' Every table of the file gets its own CSIDFORCHILD index, numbered on from the highest.
                      Assert.Equal({"IDX1_CSIDFORCHILD", "IDX2_CSIDFORCHILD"}, Lesen(Vorgang, "select name from sqlite_master where name like '%_CSIDFORCHILD' order by name"))
                      ' VORGANG takes IDX1 and VORGANG_POSITION takes IDX2 in the same file.
                      Assert.Equal({"VORGANG", "VORGANG_POSITION"}, Lesen(Vorgang, "select tbl_name from sqlite_master where name like '%_CSIDFORCHILD' order by tbl_name"))
                      ' An unticked table's file stays without tables.
                      Assert.Empty(Tabellen(Path.Combine(Haupt.TxtDBSQLite.Text, "ADRESSEN.SQLITE")))
                      Assert.True(Haupt.Cmd4_FelderAnlegen.Enabled)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Felder_anlegen_legt_Spalten_Beschreibungen_Indizes_und_Akquiselisten_an()
        Ausführen(Sub()
                      Dim Haupt = Bereit(True, "Artikel", "Dokumente", "Vorgang")
                      Haupt.Cmd3_TabellenAnlegen.PerformClick()
                      Haupt.Cmd4_FelderAnlegen.PerformClick()
                      Dim Artikel = Path.Combine(Haupt.TxtDBSQLite.Text, "ARTIKEL.SQLITE")
                      Dim Vorgang = Path.Combine(Haupt.TxtDBSQLite.Text, "VORGANG.SQLITE")
                      ' Skip(5) passes over the five key columns. Each source field type maps to a
                      ' SQLite type with an optional length, and Langtext becomes four columns:
                      ' plain, RTF, HTMLMS and HTMLOS.
                      Assert.Equal({"ID INTEGER", "ARTNR TEXT(30)", "KUBEZ1 TEXT(80)", "GEWICHT REAL", "BESTAND INTEGER", "GESPERRT INTEGER", "ANLDAT TEXT", "LTZAEND TEXT",
                                    "LANGTEXT TEXT", "LANGTEXTRTF TEXT", "LANGTEXTHTMLMS TEXT", "LANGTEXTHTMLOS TEXT", "BILD BLOB"}, Spalten(Artikel, "ARTIKEL").Skip(5))
                      ' Sel fields move out of the main table into the SEL table, after its three
                      ' base columns.
                      Assert.Equal({"SEL1 TEXT(40)", "SEL2 TEXT(40)"}, Spalten(Artikel, "ARTIKELSEL").Skip(3))
                      ' A field named VKn.X becomes column VKn_X in table ARTIKELVKn.
                      Assert.Equal({"VK0_PREIS REAL", "VK0_BEZ TEXT(20)"}, Spalten(Artikel, "ARTIKELVK0").Skip(3))
                      ' Of the 51 VK tables from step 3, only those that received fields are kept.
                      Assert.Equal({"ARTIKEL", "ARTIKELSEL", "ARTIKELVK0", "ARTIKELVK1", "CS_FELDBEZEICHNUNGEN"}, Tabellen(Artikel))
                      ' The description keeps the source type name and length, not the SQLite
                      ' type.
                      Assert.Equal({"ARTIKEL ARTNR UnicodeString 30 Artikelnummer"}, Lesen(Artikel, "select TABELLE || ' ' || FELD || ' ' || FELDTYP || ' ' || FELDLAENGE || ' ' || KOMMENTAR from CS_FELDBEZEICHNUNGEN where FELD='ARTNR'"))
                      Assert.Equal({"Langtext_ Beschreibung Info"}, Lesen(Artikel, "select KOMMENTAR || ' ' || FELDTYP from CS_FELDBEZEICHNUNGEN where FELD='LANGTEXTHTMLOS'"))
                      ' The ID index is unique and the LTZAEND index is not; both are found by
                      ' joining the index list with each index's columns.
                      Assert.Equal({"ID 1", "LTZAEND 0"}, Lesen(Artikel, "select i.name || ' ' || l.""unique"" from pragma_index_list('ARTIKEL') l, pragma_index_info(l.name) i where l.name like 'IDX%\_ID' escape '\' or l.name like '%LTZAEND' order by i.name"))

                      ' The DOKUMENTE table ends with two BLOB data columns after its twelve other
                      ' columns.
                      Assert.Equal({"CSDATA BLOB", "CSABWDATA BLOB"}, Spalten(Path.Combine(Haupt.TxtDBSQLite.Text, "DOKUMENTE.SQLITE"), "DOKUMENTE").Skip(12))
                      Assert.Equal({"POSNR INTEGER", "ARTNR TEXT(30)", "MENGE REAL", "EPREIS REAL"}, Spalten(Vorgang, "VORGANG_POSITION").Skip(5))
                      ' Description rows of the nested table are stored under the parent's name,
                      ' VORGANG.
                      Assert.Equal({"VORGANG Position SmallInt 0"}, Lesen(Vorgang, "select TABELLE || ' ' || KOMMENTAR || ' ' || FELDTYP || ' ' || FELDLAENGE from CS_FELDBEZEICHNUNGEN where FELD='POSNR'"))
                      Assert.Single(Lesen(Vorgang, "select name from pragma_index_list('VORGANG') where name like '%_AENDDAT'"))
                      ' The nested table gets no ID index, although its parent gets an AENDDAT
                      ' index.
                      Assert.Empty(Lesen(Vorgang, "select name from pragma_index_list('VORGANG_POSITION') where name like '%\_ID' escape '\'"))

                      ' The list keeps the source field names and case, with VK fields in their
                      ' VKn.X form. Langtext appears twice, once as TEXT and once as DATASTRING,
                      ' and Bild as DATASTREAM.
                      Assert.Equal("ID:INT64,ArtNr:TEXT,KuBez1:TEXT,Gewicht:FLOAT,Bestand:INTEGER,Gesperrt:BOOLEAN,AnlDat:DATETIME,LtzAend:DATETIME,Sel1:TEXT,Sel2:TEXT," &
                                   "VK0.Preis:FLOAT,VK0.Bez:TEXT,VK1.Preis:FLOAT,VK1.Bez:TEXT,Langtext:TEXT,Langtext:DATASTRING,Bild:DATASTREAM", SQLTabname_Acquirestring_Hash("ARTIKEL"))
                      ' Counting from 0 in the list above, ID is 0 and the two Langtext entries
                      ' are 14 and 15. The RTF key is placed at 15, the DATASTRING entry.
                      Assert.Equal(15, SQLTabNameBPFeldname_Platzierung_Hash("ARTIKEL:LangtextCSRTF"))
                      ' The nested table keeps its own list under its PARENT_CHILD name.
                      Assert.Equal("PosNr:INTEGER,ArtNr:TEXT,Menge:FLOAT,EPreis:FLOAT", SQLTabname_Acquirestring_Hash("VORGANG_POSITION"))
                      Assert.True(Haupt.Cmd5_DatenAuslesen.Enabled)
                      Assert.Equal("", AlleMeldungen)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Dokumente_schreibt_die_Dokumente_in_den_temp_Ordner()
        Ausführen(Sub()
                      Dim Haupt = Hauptfenster("DEMO")
                      Dim Ordner = Haupt.TxtTempDokOrdner.Text
                      ' Made visible before the click, since PerformClick does nothing on a button
                      ' that cannot be selected.
                      Haupt.CmdDokumente.Visible = True
                      Haupt.CmdDokumente.PerformClick()
                      ' Each document is written as "<number>-.txt" directly in the temp folder.
                      Assert.Equal({"1-.txt", "2-.txt", "3-.txt"}, Directory.GetFiles(Ordner).Select(Function(d) Path.GetFileName(d)).OrderBy(Function(d) d))
                      Assert.StartsWith("Rahmenvertrag mit Schreibwaren Huber KG", File.ReadAllText(Path.Combine(Ordner, "2-.txt")))
                  End Sub)
    End Sub

    <Fact>
    Public Sub Knotenpfad_ohne_Datensatzanzahl()
        Ausführen(Sub()
                      Dim Haupt As New FrmHauptform
                      Assert.Equal("Artikel", Haupt.TVKnotenpfadOhneDatensatzanzahl("Artikel"))
                      ' The record-count suffix in brackets is cut off, and text without a suffix
                      ' is returned unchanged.
                      Assert.Equal("Artikel", Haupt.TVKnotenpfadOhneDatensatzanzahl("Artikel (3 BP Datensätze  [Fortsetzen möglich]  | davon eingelesen: ---)"))
                      ' Each path segment split on the backslash is cleaned on its own: "Vorgang
                      ' (2 …)\Position" gives "Vorgang\Position".
                      Assert.Equal("Vorgang\Position", Haupt.TVKnotenpfadOhneDatensatzanzahl("Vorgang (2 BP Datensätze  | davon eingelesen: 0)\Position"))
                      Haupt.Dispose()
                  End Sub)
    End Sub

    ''' <summary>Every field type of büro+ to its column, SEL fields into the SEL table, VKn fields into ARTIKELVKn.</summary>
    <Fact>
    Public Sub Feldtypen_werden_Spalten_und_SEL_und_VK_Tabellen_zugeordnet()
        Ausführen(Sub()
                      ' The TEST window is opened only to learn its database folder. The default
                      ' instances are then dropped, so the next login builds new forms from the
                      ' changed data.
                      Dim Ordner = Hauptfenster("TEST").TxtDBSQLite.Text
                      My.MyProject.Forms.FrmHauptform = Nothing
                      My.MyProject.Forms.FrmLogin = Nothing
                      ' The data file that the client reads from is named by this environment
                      ' variable.
                      Dim Daten = Environment.GetEnvironmentVariable("BPNT_DATEN")
                      ' Each "name type [size]" entry becomes a Feld element, with size "0" when
                      ' none is given. For example, "ST String 12" gives Groesse="12".
                      Dim Felder = String.Join("", {"B1 Byte", "S1 SmallInt", "F1 Single", "I64 Int64", "G1 Guid", "R1 RefNr", "SL StringList", "ML ModifyLSN", "IL InsertLSN",
                                                    "ST String 12", "ZT Time", "DT DateTime 8", "Notiz Html", "AR Array", "TB Table", "BL Blob", "BT BlobTable", "FB FilterBits",
                                                    "Sel9 Info", "VK10.Preis Double", "VK3.Bez UnicodeString 20"}.Select(Function(f) f.Split(" "c)).Select(
                                                   Function(f) "<Feld Name=""" & f(0) & """ Typ=""" & f(1) & """ Groesse=""" & If(f.Length > 2, f(2), "0") & """ />"))
                      ' The new fields are spliced in between the field line ending in Änderung"
                      ' /> and the Nr index. If that exact text, with its newline and indent, is
                      ' not found, Replace changes nothing.
                      File.WriteAllText(Daten, File.ReadAllText(Daten).Replace("Änderung"" />" & vbLf & "      <Index Name=""Nr"" Felder=""ArtNr"" />", "Änderung"" />" & Felder & "<Index Name=""Nr"" Felder=""ArtNr"" />"))
                      ' Logging in again makes the program read the edited data file.
                      Anmelden("TEST")
                      Dim Haupt = My.MyProject.Forms.FrmHauptform
                      Meldungen.Clear()
                      Haupt.Cmd1_Auslesen.PerformClick()
                      Haupt.Cmd2_DatenbankAnlegen.PerformClick()
                      Knoten(Haupt, "Artikel").Checked = True
                      Haupt.Cmd3_TabellenAnlegen.PerformClick()
                      Haupt.Cmd4_FelderAnlegen.PerformClick()
                      Dim Artikel = Path.Combine(Ordner, "ARTIKEL.SQLITE")
                      ' Byte, SmallInt and Int64 map to INTEGER, Single to REAL, and Guid, RefNr,
                      ' list and LSN types to TEXT. Only the String size reaches the type, as
                      ' TEXT(12). Html expands to four columns, and Array, Table, Blob, BlobTable
                      ' and FilterBits give no column at all.
                      Assert.Equal({"ID INTEGER", "ARTNR TEXT(30)", "KUBEZ1 TEXT(80)", "LTZAEND TEXT", "B1 INTEGER", "S1 INTEGER", "F1 REAL", "I64 INTEGER", "G1 TEXT", "R1 TEXT",
                                    "SL TEXT", "ML TEXT", "IL TEXT", "ST TEXT(12)", "ZT TEXT", "DT TEXT", "NOTIZ TEXT", "NOTIZRTF TEXT", "NOTIZHTMLMS TEXT", "NOTIZHTMLOS TEXT"}, Spalten(Artikel, "ARTIKEL").Skip(5))
                      ' An Info field named Sel9 goes to the SEL table and expands to four columns
                      ' like Html.
                      Assert.Equal({"SEL9 TEXT", "SEL9RTF TEXT", "SEL9HTMLMS TEXT", "SEL9HTMLOS TEXT"}, Spalten(Artikel, "ARTIKELSEL").Skip(3))
                      Assert.Equal({"VK10_PREIS REAL"}, Spalten(Artikel, "ARTIKELVK10").Skip(3))
                      ' ARTIKELVK3 is absent, because the UnicodeString field VK3.Bez gets no
                      ' column, while VK10 is kept.
                      Assert.Equal({"ARTIKEL", "ARTIKELSEL", "ARTIKELVK10", "CS_FELDBEZEICHNUNGEN"}, Tabellen(Artikel))
                      ' The list is not the column list. B1 and SL have columns but no entry,
                      ' VK3.Bez has an entry but no column, and Notiz appears once while Sel9
                      ' appears twice.
                      Assert.Equal("ID:INT64,ArtNr:TEXT,KuBez1:TEXT,LtzAend:DATETIME,S1:INTEGER,F1:FLOAT,I64:INT64,G1:TEXT,R1:TEXT,ML:TEXT,IL:TEXT,ST:TEXT,ZT:DATETIME,DT:DATETIME," &
                                   "Notiz:TEXT,Sel9:TEXT,Sel9:DATASTRING,VK10.Preis:FLOAT,VK3.Bez:TEXT", SQLTabname_Acquirestring_Hash("ARTIKEL"))
                      Assert.Equal("", AlleMeldungen)
                  End Sub)
    End Sub

    <Fact>
    Public Sub Indexnummer_ist_die_höchste_vorhandene()
        Ausführen(Sub()
                      Dim Datei = Path.Combine(NeuerOrdner(), "X.SQLITE")
                      Assert.True(SQLiteCreateDatabase(Datei))
                      Assert.True(SQLiteConnectToDatabase(Datei))
                      ' A file with no index ending in the suffix gives 0.
                      Assert.Equal(0, SQLite_GetGlobaleIndexNummerierung("_CSIDFORCHILD"))
                      ' IDX3 and IDX12 share the suffix, while IDX40_ID does not.
                      SQLiteExecuteSQLNonQuery("create table T (A, B); create index IDX3_CSIDFORCHILD on T (A); create index IDX12_CSIDFORCHILD on T (B); create index IDX40_ID on T (A)")
                      ' 12 wins over 3, so the numbers are compared as numbers and not as text.
                      ' IDX40 is ignored because its suffix differs.
                      Assert.Equal(12, SQLite_GetGlobaleIndexNummerierung("_CSIDFORCHILD"))
                      ' The module keeps a shared connection that stays open across calls, so it
                      ' is closed before the test ends.
                      SQLite_Tabellen.Close()
                  End Sub)
    End Sub

    <Fact>
    Public Sub SQLite_Hilfen_ändern_Zeilen_und_legen_Pflichtfelder_und_Zähler_an()
        Ausführen(Sub()
                      Dim Datei = Path.Combine(NeuerOrdner(), "X.SQLITE")
                      Assert.True(SQLiteCreateDatabase(Datei))
                      Assert.True(SQLiteConnectToDatabase(Datei))
                      SQLiteCreateTable("T", "CSID")
                      SQLiteCreateTableField("T", "MENGE", SQLiteFeldtypen.INTEGER, True)
                      SQLiteSQL_UpdateOrInsert_Hash(SQLiteUorI_ENUM.INSERT, "T", New Hashtable From {{"MENGE", 1}})
                      ' a field that may not be empty, added to a table with rows, gets a default
                      Assert.True(SQLiteCreateTableField("T", "NAME", SQLiteFeldtypen.TEXT, False))
                      Assert.True(SQLiteCreateTableField("T", "ANZAHL", SQLiteFeldtypen.INTEGER, False))
                      Assert.Equal(0L, SQLiteSQL_UpdateOrInsert_Hash(SQLiteUorI_ENUM.UPDATE, "T", New Hashtable From {{"NAME", "b"}}, "where MENGE = 1"))
                      ' The update with a where clause reached the one existing row.
                      Assert.Equal("b", SQLiteGetOneStringValue("select NAME from T"))

                      SQLiteExecuteSQLNonQuery("create table Z (NR INTEGER, A)")
                      ' The trigger fills NR on insert, so rows inserted without NR are numbered 1
                      ' and 2 in insert order.
                      SQLiteCreateAutoincrementIDTrigger("Z", "NR")
                      SQLiteExecuteSQLNonQuery("insert into Z (A) values ('x'); insert into Z (A) values ('y')")
                      Assert.Equal("1,2", SQLiteGetOneStringValue("select group_concat(NR) from (select NR from Z order by rowid)"))

                      ' the file is damaged meanwhile: no table, and no crash
                      SQLite_Tabellen.Close()
                      ' Pooled handles are released so that the file can be overwritten.
                      SQLiteConnection.ClearAllPools()
                      File.WriteAllText(Datei, "kein SQLite")
                      ' The damaged file is read as having no table T.
                      Assert.False(SQLiteExistsTable("T"))
                  End Sub)
    End Sub

    <Fact>
    Public Sub Tabellen_und_Felder_ein_zweites_Mal_anlegen_fügt_nichts_doppelt_hinzu()
        Ausführen(Sub()
                      Dim Haupt = Bereit(True, "Artikel", "Vorgang")
                      ' A snapshot of each file's schema (type, name and SQL) and its description
                      ' rows, used to compare one run with the next.
                      Dim Stand = Function() String.Join(vbLf, {"ARTIKEL", "VORGANG"}.Select(Function(t) Path.Combine(Haupt.TxtDBSQLite.Text, t & ".SQLITE")).SelectMany(
                                      Function(d) Lesen(d, "select type || name || sql from sqlite_master").Concat(Lesen(d, "select TABELLE || FELD || KOMMENTAR || FELDTYP || FELDLAENGE from CS_FELDBEZEICHNUNGEN"))))
                      Haupt.Cmd3_TabellenAnlegen.PerformClick()
                      Haupt.Cmd4_FelderAnlegen.PerformClick()
                      Dim Erster = Stand()
                      Dim Liste = SQLTabname_Acquirestring_Hash("ARTIKEL")

                      ' Any change of the ticks disables the later steps again.
                      Knoten(Haupt, "Bilder").Checked = True
                      ' Ticking and unticking alone is enough to lock steps 4 and 5 again.
                      Knoten(Haupt, "Bilder").Checked = False
                      Assert.False(Haupt.Cmd4_FelderAnlegen.Enabled)
                      Assert.False(Haupt.Cmd5_DatenAuslesen.Enabled)

                      Haupt.Cmd3_TabellenAnlegen.PerformClick()
                      Haupt.Cmd4_FelderAnlegen.PerformClick()
                      ' On the existing tables only the key columns SEL and VK tables are made with come in.
                      Assert.Equal("CSSELID INTEGER", Spalten(Path.Combine(Haupt.TxtDBSQLite.Text, "VORGANG.SQLITE"), "VORGANG_POSITIONSEL").Last)
                      Assert.Equal("CSVKID INTEGER", Spalten(Path.Combine(Haupt.TxtDBSQLite.Text, "ARTIKEL.SQLITE"), "ARTIKELVK0").Last)
                      ' Only the table definitions may differ, because of the added key columns.
                      ' Indexes, triggers and description rows must be identical.
                      Assert.Equal(Erster.Split(CChar(vbLf)).Where(Function(z) Not z.StartsWith("table")), Stand().Split(CChar(vbLf)).Where(Function(z) Not z.StartsWith("table")))
                      Dim Zweiter = Stand()
                      Haupt.Cmd3_TabellenAnlegen.PerformClick()
                      Haupt.Cmd4_FelderAnlegen.PerformClick()
                      ' A third run finds everything in place and changes nothing.
                      Assert.Equal(Zweiter, Stand())
                      ' The list built by step 4 stays the same after rerunning steps 3 and 4.
                      Assert.Equal(Liste, SQLTabname_Acquirestring_Hash("ARTIKEL"))
                      Assert.True(Haupt.Cmd5_DatenAuslesen.Enabled)
                      Assert.Equal("", AlleMeldungen)
                  End Sub)
    End Sub
End Class
