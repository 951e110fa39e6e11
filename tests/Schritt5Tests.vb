Imports System.Data.SQLite
Imports System.Xml.Linq

''' <summary>
''' Step 5 "Daten auslesen": the worker copies the checked tables from the büro+ stand-in into
''' SQLite. Steps 1–4 run on the real window first; the licence is set by the test.
''' </summary>
Public Class Schritt5Tests

    ''' <summary>Login, then steps 1–4 for the tables; Änderung edits the büro+ data first.</summary>
    Private Shared Function Vorbereiten(Tabellen As String(), Optional Änderung As Action(Of XElement) = Nothing) As FrmHauptform
        ' Vorbereiten repeats the user's order of steps: read the table list, check the wanted
        ' nodes, then create the database, the tables and the fields. Step 5 is left to each test.
        Dim Haupt = Hauptfenster("DEMO")
        ' The source data is changed before step 1, so steps 1–4 already see added fields such as
        ' Rabatt and create SQLite columns for them.
        If Änderung IsNot Nothing Then BüroPlusÄndern(Änderung)
        ' The licence state is set directly. Without a valid, non-demo licence, step 5 either
        ' refuses or reads only a demo share, as Ohne_Lizenz_oder_Tempordner_nichts_als_Demo_wenig
        ' shows.
        CSProgrammLizenz.LizenzIstGueltig = True
        CSProgrammLizenz.IST_DEMOVERSION = False
        ' the folders as a user enters them (Load fills them from the key shared by all clients)
        Haupt.TxtDBSQLite.Text = CStr(Microsoft.Win32.Registry.GetValue(Einstellungen & "DEMO", "DBSQLITE", ""))
        Haupt.TxtTempDokOrdner.Text = CStr(Microsoft.Win32.Registry.GetValue(Einstellungen & "DEMO", "TEMPDOKORDNER", ""))
        ' Both options start unchecked, so a test that mirrors or ignores LtzAend has to switch it
        ' on explicitly.
        Haupt.ChkOptionMirror.Checked = False
        Haupt.ChkOptionOhneLtzAend.Checked = False
        Haupt.Cmd1_Auslesen.PerformClick()
        ' Node texts look like "Artikel (3 BP Datensätze | …)". Only the word before the first
        ' space is compared with the wanted table names.
        For Each Knoten As TreeNode In Haupt.TVBPTabellen.Nodes
            If Tabellen.Contains(Knoten.Text.Split(" "c)(0)) Then Knoten.Checked = True
        Next
        Haupt.Cmd2_DatenbankAnlegen.PerformClick()
        Haupt.Cmd3_TabellenAnlegen.PerformClick()
        Haupt.Cmd4_FelderAnlegen.PerformClick()
        ' Messages and the log offset are reset after steps 1–4, so asserts see only what step 5
        ' produced. ProtokollAnfang is the character position that Protokolltext(True) cuts from.
        Meldungen.Clear()
        ProtokollAnfang = Protokolltext.Length
        Return Haupt
    End Function

    ''' <summary>Changes the stand-in's data file of client DEMO and loads it again, as büro+ data changes meanwhile.</summary>
    Private Shared Sub BüroPlusÄndern(Änderung As Action(Of XElement))
        ' The data file is found through the BPNT_DATEN environment variable. The change action
        ' receives only the Mandant element whose MandNr is DEMO.
        Dim Datei = Environment.GetEnvironmentVariable("BPNT_DATEN")
        Dim Daten = XDocument.Load(Datei)
        Änderung(Daten.Root.Elements("Mandant").First(Function(m) m.@MandNr = "DEMO"))
        Daten.Save(Datei)
        BPapp.Init(Firmenname, "", "Admin", "geheim")
        BPapp.SelectMand("DEMO")
        BPBilder = BPapp.DataSetInfos("Bilder").CreateDataSet
    End Sub

    Private Shared Function Tabelle(Mandant As XElement, Name As String) As XElement
        ' First throws when no table has this name, so a wrong name fails the test at once instead
        ' of editing nothing.
        Return Mandant.Elements("Tabelle").First(Function(t) t.@Name = Name)
    End Function

    Private Shared Function Satz(Mandant As XElement, Name As String, ID As Integer) As XElement
        ' Records are matched on the text of their ID element, compared as a string: ID 3 matches
        ' <ID>3</ID> but not <ID>03</ID>.
        Return Tabelle(Mandant, Name).Elements("Datensatz").First(Function(d) d.<ID>.Value = ID.ToString)
    End Function

    ''' <summary>First value of a query on the SQLite file of a table.</summary>
    Private Shared Function Wert(Haupt As FrmHauptform, Datei As String, Abfrage As String) As Object
        ' Each table has its own file in the folder from TxtDBSQLite, for example ARTIKEL.SQLITE.
        ' The connection is opened and disposed for every query, so no connection stays open
        ' between calls.
        Using Verbindung As New SQLiteConnection("Data Source=" & Path.Combine(Haupt.TxtDBSQLite.Text, Datei & ".SQLITE"))
            Verbindung.Open()
            Using Befehl As New SQLiteCommand(Abfrage, Verbindung)
                ' ExecuteScalar returns the first column of the first row. SQLite integers come
                ' back as Long, which is why counts are compared with 2L and similar.
                Return Befehl.ExecuteScalar
            End Using
        End Using
    End Function

    Private Shared Function Knoten(Haupt As FrmHauptform, Name As String) As TreeNode
        ' Matching the name plus a space keeps "Artikel" from matching a node that only starts
        ' with those letters.
        Return Haupt.TVBPTabellen.Nodes.Cast(Of TreeNode).First(Function(k) k.Text.StartsWith(Name & " "))
    End Function

    ''' <summary>
    ''' Shared by all tests in the class and set at the end of Vorbereiten.
    ''' </summary>
    Private Shared ProtokollAnfang As Integer

    ''' <summary>The log; Neu: only what was written since the end of Vorbereiten.</summary>
    Private Shared Function Protokolltext(Optional Neu As Boolean = False) As String
        ' The log file name is read by reflection from the non-public instance field Dateiname of
        ' the Protokoll object. The whole file is read again on each call.
        Dim Text = File.ReadAllText(CStr(GetType(Protokolldatei).GetField("Dateiname", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Protokoll)))
        ' With Neu, everything before ProtokollAnfang is cut off. Substring throws if the log has
        ' become shorter than that offset since Vorbereiten.
        Return If(Neu, Text.Substring(ProtokollAnfang), Text)
    End Function

    <Fact>
    Public Sub Daten_auslesen_kopiert_Tabellen_mit_Unter_SEL_VK_Info_und_Bild()
        Ausführen(Sub()
                      Dim Haupt = Vorbereiten({"Artikel", "Vorgang"},
                                              Sub(Mandant)
                                                  ' A Single field Rabatt is added to the structure,
                                                  ' and record 1 gets the value 2.5, so the test can
                                                  ' check that the fraction survives the copy.
                                                  Tabelle(Mandant, "Artikel").Add(New XElement("Feld", New XAttribute("Name", "Rabatt"), New XAttribute("Typ", "Single")))
                                                  Satz(Mandant, "Artikel", 1).Add(New XElement("Rabatt", "2.5"))
                                              End Sub)
                      Haupt.Cmd5_DatenAuslesen.PerformClick()

                      ' group_concat over an ordered subquery lists the IDs in order, giving
                      ' "1,2,3".
                      Assert.Equal("1,2,3", Wert(Haupt, "ARTIKEL", "SELECT group_concat(ID) FROM (SELECT ID FROM ARTIKEL ORDER BY ID)"))
                      ' Record 1 is spread over the main table and the child tables ARTIKELSEL,
                      ' ARTIKELVK0 and ARTIKELVK1, all joined on CSID. A CSPARENTID of 0 marks a
                      ' top-level row.
                      Assert.Equal("Kugelschreiber blau|0|blau|1.2|0.99", Wert(Haupt, "ARTIKEL", "SELECT A.KUBEZ1 || '|' || A.CSPARENTID || '|' || S.SEL1 || '|' || V0.VK0_PREIS || '|' || V1.VK1_PREIS FROM ARTIKEL A JOIN ARTIKELSEL S ON S.CSID = A.CSID JOIN ARTIKELVK0 V0 ON V0.CSID = A.CSID JOIN ARTIKELVK1 V1 ON V1.CSID = A.CSID WHERE A.ID = 1"))
                      ' The plain text field keeps its line break as Environment.NewLine.
                      Assert.Equal("Kugelschreiber mit blauer Mine." & Environment.NewLine & "Packung zu 10 Stück", Wert(Haupt, "ARTIKEL", "SELECT LANGTEXT FROM ARTIKEL WHERE ID = 1"))
                      ' a Single keeps its fraction
                      Assert.Equal(2.5, Wert(Haupt, "ARTIKEL", "SELECT RABATT FROM ARTIKEL WHERE ID = 1"))
                      ' The RTF field is stored unchanged and is also converted to HTML twice: the
                      ' OS column uses Times and the MS column uses Arial, both keeping the bold
                      ' word.
                      Assert.StartsWith("{\rtf1", CStr(Wert(Haupt, "ARTIKEL", "SELECT LANGTEXTRTF FROM ARTIKEL WHERE ID = 1")))
                      Assert.Matches("Times.*<strong>blauer</strong>", CStr(Wert(Haupt, "ARTIKEL", "SELECT LANGTEXTHTMLOS FROM ARTIKEL WHERE ID = 1")))
                      Assert.Matches("Arial.*<strong>blauer</strong>", CStr(Wert(Haupt, "ARTIKEL", "SELECT LANGTEXTHTMLMS FROM ARTIKEL WHERE ID = 1")))
                      ' embedded JPEG, PNG from table Bilder through bpref://, none
                      Assert.Equal("FFD8|8950|", Wert(Haupt, "ARTIKEL", "SELECT group_concat(hex(substr(BILD, 1, 2)), '|') FROM (SELECT BILD FROM ARTIKEL ORDER BY ID)"))
                      ' Images and documents may pass through the temp folder, but no file may be
                      ' left there after the run.
                      Assert.Empty(Directory.GetFiles(Haupt.TxtTempDokOrdner.Text))

                      ' Two top-level Vorgang rows exist. Their positions are in VORGANG_POSITION,
                      ' linked by CSPARENTID to the parent's CSIDFORCHILD.
                      Assert.Equal(2L, Wert(Haupt, "VORGANG", "SELECT count(*) FROM VORGANG WHERE CSPARENTID = 0"))
                      ' Per Vorgang in ID order the positions are listed as POSNR:ARTNR. The first
                      ' Vorgang has two positions and the second has one.
                      Assert.Equal("1:1001,2:1002|1:1002", Wert(Haupt, "VORGANG", "SELECT group_concat(P, '|') FROM (SELECT (SELECT group_concat(POSNR || ':' || ARTNR) FROM VORGANG_POSITION WHERE CSPARENTID = V.CSIDFORCHILD) AS P FROM VORGANG V ORDER BY ID)"))
                      ' Five distinct CSIDFORCHILD values across 2 Vorgang rows and 3 positions
                      ' show that every row got its own value.
                      Assert.Equal(5L, Wert(Haupt, "VORGANG", "SELECT count(DISTINCT CSIDFORCHILD) FROM (SELECT CSIDFORCHILD FROM VORGANG UNION ALL SELECT CSIDFORCHILD FROM VORGANG_POSITION)"))

                      ' The node text shows the source count and the read count. A node that is
                      ' not bold means the table was read completely; in the abort test it is
                      ' bold.
                      Assert.Equal("Artikel (3 BP Datensätze | davon eingelesen: 3)", Knoten(Haupt, "Artikel").Text)
                      Assert.False(Knoten(Haupt, "Vorgang").NodeFont.Bold)
                      Assert.Equal("fertig", Haupt.LblPBarFortschritt.Text)
                      Assert.Equal(Drawing.Color.LightGreen, Haupt.Cmd5_DatenAuslesen.BackColor)
                      Assert.Contains("Tabelle: 'Vorgang' fertig ausgelesen.", Protokolltext(True))
                  End Sub)
        ' An empty message list proves that no message box opened during the run.
        Assert.Equal("", AlleMeldungen)
    End Sub

    <Fact>
    Public Sub Zweiter_Lauf_überspringt_Unverändertes_ersetzt_Geändertes_und_liest_ab_LtzAend()
        Ausführen(Sub()
                      Dim Haupt = Vorbereiten({"Artikel", "Vorgang"})
                      Haupt.Cmd5_DatenAuslesen.PerformClick()
                      ' A row's CSID shows what happened to it. An unchanged CSID means the record
                      ' was skipped; a new CSID means it was deleted and inserted again.
                      Dim CSID = Function(Datei As String, ID As Integer) Wert(Haupt, Datei, "SELECT CSID FROM " & Datei & " WHERE ID = " & ID)
                      Dim Vorher = {CSID("ARTIKEL", 2), CSID("ARTIKEL", 3), CSID("VORGANG", 1), CSID("VORGANG", 2)}
                      BüroPlusÄndern(Sub(Mandant)
                                         ' newer than the stored LtzAend: read and replaced
                                         Dim Papier = Satz(Mandant, "Artikel", 3)
                                         Papier.<LtzAend>.Value = "2024-07-01T09:00:00"
                                         Papier.<KuBez1>.Value = "Recyclingpapier A4"
                                         Papier.<Sel2>.Value = "Recycling"
                                         Papier.<VK0.Preis>.Value = "3.99"
                                         ' changed, but older than the newest stored LtzAend minus 5 minutes
                                         Dim Kuli = Satz(Mandant, "Artikel", 1)
                                         Kuli.<LtzAend>.Value = "2024-06-01T00:00:00"
                                         Kuli.<KuBez1>.Value = "Kugelschreiber rot"
                                         ' AendDat newer, one position more; Vorgang 1 before it stays
                                         Dim Beleg = Satz(Mandant, "Vorgang", 2)
                                         Beleg.<AendDat>.Value = "2024-07-02T10:00:00"
                                         Beleg.<Position>.Single.Add(New XElement("Datensatz", New XElement("PosNr", 2), New XElement("ArtNr", "1001"), New XElement("Menge", 5), New XElement("EPreis", 0.99)))
                                     End Sub)
                      Haupt.Cmd5_DatenAuslesen.PerformClick()

                      ' The log names the start time of the incremental read. According to the
                      ' comment above, that time lies 5 minutes before the newest LtzAend stored
                      ' by the first run. ToString uses the current culture.
                      Assert.Contains("wird ausgelesen ab Uhrzeit: " & #6/11/2024 8:25:00 AM#.ToString, Protokolltext(True))
                      ' Article 1 still reads "blau", because its new LtzAend of June 1 lies
                      ' before the start time. Article 3, dated July 1, is read again.
                      Assert.Equal("Kugelschreiber blau|Heftgerät Metall|Recyclingpapier A4", Wert(Haupt, "ARTIKEL", "SELECT group_concat(KUBEZ1, '|') FROM (SELECT KUBEZ1 FROM ARTIKEL ORDER BY ID)"))
                      Assert.Equal(Vorher(0), CSID("ARTIKEL", 2))
                      Assert.NotEqual(Vorher(1), CSID("ARTIKEL", 3))
                      ' Each child table still holds exactly 3 rows, so the replaced record's old
                      ' child rows were removed rather than duplicated.
                      Assert.Equal("3|Recycling|3|3.99", Wert(Haupt, "ARTIKEL", "SELECT (SELECT count(*) FROM ARTIKELSEL) || '|' || S.SEL2 || '|' || (SELECT count(*) FROM ARTIKELVK0) || '|' || V.VK0_PREIS FROM ARTIKEL A JOIN ARTIKELSEL S ON S.CSID = A.CSID JOIN ARTIKELVK0 V ON V.CSID = A.CSID WHERE A.ID = 3"))
                      Assert.Equal("Artikel (3 BP Datensätze | davon eingelesen: 3)", Knoten(Haupt, "Artikel").Text)

                      ' Vorgang is compared on AendDat. Only Vorgang 2 has the newer date, so it
                      ' is replaced together with its positions, which now read 1:1002,2:1001.
                      Assert.Equal(Vorher(2), CSID("VORGANG", 1))
                      Assert.NotEqual(Vorher(3), CSID("VORGANG", 2))
                      Assert.Equal("1:1002,2:1001", Wert(Haupt, "VORGANG", "SELECT group_concat(POSNR || ':' || ARTNR) FROM VORGANG_POSITION P JOIN VORGANG V ON P.CSPARENTID = V.CSIDFORCHILD WHERE V.ID = 2"))

                      ' "LtzAend nicht berücksichtigen" reads all and still skips the unchanged
                      Haupt.ChkOptionOhneLtzAend.Checked = True
                      ' With this option every record is read regardless of date. The June change
                      ' to article 1 now arrives, while article 2 keeps its CSID because its data
                      ' is unchanged.
                      Haupt.Cmd5_DatenAuslesen.PerformClick()
                      Assert.Equal("Kugelschreiber rot", Wert(Haupt, "ARTIKEL", "SELECT KUBEZ1 FROM ARTIKEL WHERE ID = 1"))
                      Assert.Equal(Vorher(0), CSID("ARTIKEL", 2))
                  End Sub)
        Assert.Equal("", AlleMeldungen)
    End Sub

    <Fact>
    Public Sub Tabellen_ohne_Datum_werden_neu_gelesen_Sondertabellen_nur_erweitert()
        Ausführen(Sub()
                      Dim Haupt = Vorbereiten({"Vorgang", "Lagerbuch"},
                                              Sub(Mandant)
                                                  ' Removing the AendDat field and all its values
                                                  ' leaves Vorgang without any date. The second run
                                                  ' must therefore empty the table and read everything
                                                  ' again.
                                                  Tabelle(Mandant, "Vorgang").Elements("Feld").Single(Function(f) f.@Name = "AendDat").Remove()
                                                  Tabelle(Mandant, "Vorgang").Descendants("AendDat").Remove()
                                                  ' Lagerbuch is a new table with only ID and Menge.
                                                  ' The worker handles it as an append-only special
                                                  ' table, as its log line below confirms.
                                                  Mandant.Add(XElement.Parse("<Tabelle Name='Lagerbuch'><Feld Name='ID' Typ='AutoInc'/><Feld Name='Menge' Typ='Double'/>" &
                                                                             "<Datensatz><ID>1</ID><Menge>100</Menge></Datensatz><Datensatz><ID>2</ID><Menge>-6</Menge></Datensatz></Tabelle>"))
                                              End Sub)
                      Haupt.Cmd5_DatenAuslesen.PerformClick()
                      Dim Vorgänge = Wert(Haupt, "VORGANG", "SELECT group_concat(CSID) FROM VORGANG")
                      BüroPlusÄndern(Sub(Mandant)
                                         Satz(Mandant, "Vorgang", 1).<Position>.<Datensatz>.First.<Menge>.Value = "40"
                                         Satz(Mandant, "Lagerbuch", 1).<Menge>.Value = "90"
                                         ' Row 1 changes from 100 to 90 in the source but must
                                         ' still read 100 in SQLite, since known IDs are kept. Row
                                         ' 3 is new and must be added.
                                         Tabelle(Mandant, "Lagerbuch").Add(XElement.Parse("<Datensatz><ID>3</ID><Menge>12</Menge></Datensatz>"))
                                     End Sub)
                      Haupt.Cmd5_DatenAuslesen.PerformClick()

                      ' emptied with its nested table and read again
                      Assert.NotEqual(Vorgänge, Wert(Haupt, "VORGANG", "SELECT group_concat(CSID) FROM VORGANG"))
                      ' Two rows, not four, means the table was emptied before it was read again.
                      Assert.Equal(2L, Wert(Haupt, "VORGANG", "SELECT count(*) FROM VORGANG"))
                      ' Quantity 40 for Vorgang 1's first position arrives, so the nested
                      ' positions were emptied and read again as well. The rows are ordered by
                      ' CSID.
                      Assert.Equal("1001:40.0,1002:6.0,1002:1.0", Wert(Haupt, "VORGANG", "SELECT group_concat(ARTNR || ':' || MENGE) FROM (SELECT * FROM VORGANG_POSITION ORDER BY CSID)"))
                      ' append-only: known IDs stay as they are, new ones are added
                      Assert.Equal("1:100.0,2:-6.0,3:12.0", Wert(Haupt, "LAGERBUCH", "SELECT group_concat(ID || ':' || MENGE) FROM (SELECT * FROM LAGERBUCH ORDER BY ID)"))
                      Assert.Contains("Sondertabelle: LAGERBUCH wird nicht zunächst geleert", Protokolltext(True))
                  End Sub)
        Assert.Equal("", AlleMeldungen)
    End Sub

    <Fact>
    Public Sub Untertabelle_ohne_gültige_Felder_wird_übersprungen()
        Ausführen(Sub()
                      Dim Haupt = Vorbereiten({"Vorgang"})
                      ' büro+ renames the nested table's fields after step 4
                      BüroPlusÄndern(Sub(Mandant)
                                         ' Renaming the nested table's fields, its values and its
                                         ' index field after step 4 leaves no column the worker
                                         ' can match for VORGANG_POSITION.
                                         For Each Feld In Tabelle(Mandant, "Vorgang").Element("Tabelle").Elements("Feld")
                                             Feld.@Name &= "Neu"
                                         Next
                                         For Each Inhalt In Tabelle(Mandant, "Vorgang").<Datensatz>.<Position>.<Datensatz>.Elements
                                             Inhalt.Name = Inhalt.Name.LocalName & "Neu"
                                         Next
                                         Tabelle(Mandant, "Vorgang").Element("Tabelle").Element("Index").@Felder = "PosNrNeu"
                                     End Sub)
                      Haupt.Cmd5_DatenAuslesen.PerformClick()

                      Assert.Equal(2L, Wert(Haupt, "VORGANG", "SELECT count(*) FROM VORGANG"))
                      ' The parent rows still arrive; only the nested table is skipped.
                      Assert.Equal(0L, Wert(Haupt, "VORGANG", "SELECT count(*) FROM VORGANG_POSITION"))
                      Assert.Contains("Die Tabelle: VORGANG_POSITION hat keine gültigen Datenfelder zurückgeliefert und wird übersprungen.", Protokolltext(True))
                      ' The skip is logged as a note, not as [FEHLER], and the run still ends with
                      ' "fertig".
                      Assert.DoesNotContain("[FEHLER]", Protokolltext(True))
                      Assert.Equal("fertig", Haupt.LblPBarFortschritt.Text)
                  End Sub)
        Assert.Equal("", AlleMeldungen)
    End Sub

    <Fact>
    Public Sub Spiegeln_löscht_was_es_in_büro_plus_nicht_mehr_gibt()
        Ausführen(Sub()
                      Dim Haupt = Vorbereiten({"Artikel", "Vorgang"})
                      Haupt.Cmd5_DatenAuslesen.PerformClick()
                      ' The CSID of article 1 is kept so its child rows can be checked after the
                      ' mirror run.
                      Dim Kuli = Wert(Haupt, "ARTIKEL", "SELECT CSID FROM ARTIKEL WHERE ID = 1")
                      BüroPlusÄndern(Sub(Mandant)
                                         Satz(Mandant, "Artikel", 1).Remove()
                                         Satz(Mandant, "Vorgang", 1).Remove()
                                     End Sub)
                      ' In mirror mode, SQLite rows whose source records have gone are deleted
                      ' together with their child rows.
                      Haupt.ChkOptionMirror.Checked = True
                      Haupt.Cmd5_DatenAuslesen.PerformClick()

                      Assert.Equal("2,3", Wert(Haupt, "ARTIKEL", "SELECT group_concat(ID) FROM (SELECT ID FROM ARTIKEL ORDER BY ID)"))
                      ' The summed count over the three child tables for the removed CSID must be
                      ' 0. A value of 2 in ARTIKELSEL below means articles 2 and 3 remain.
                      Assert.Equal(0L, Wert(Haupt, "ARTIKEL", "SELECT (SELECT count(*) FROM ARTIKELSEL WHERE CSID = " & Kuli & ") + (SELECT count(*) FROM ARTIKELVK0 WHERE CSID = " & Kuli & ") + (SELECT count(*) FROM ARTIKELVK1 WHERE CSID = " & Kuli & ")"))
                      Assert.Equal(2L, Wert(Haupt, "ARTIKEL", "SELECT count(*) FROM ARTIKELSEL"))
                      Assert.Equal("2", Wert(Haupt, "VORGANG", "SELECT group_concat(ID) FROM VORGANG"))
                      ' Only Vorgang 2's single position 1002 remains, so the positions of the
                      ' deleted Vorgang 1 went too.
                      Assert.Equal("1002", Wert(Haupt, "VORGANG", "SELECT group_concat(ARTNR) FROM VORGANG_POSITION"))
                      Assert.Equal("Artikel (2 BP Datensätze | davon eingelesen: 2)", Knoten(Haupt, "Artikel").Text)
                  End Sub)
        Assert.Equal("", AlleMeldungen)
    End Sub

    <Fact>
    Public Sub Ohne_Lizenz_oder_Tempordner_nichts_als_Demo_wenig()
        Ausführen(Sub()
                      Dim Haupt = Vorbereiten({"Artikel", "Vorgang"})
                      ' Without a valid licence, step 5 stops with a message before reading
                      ' anything.
                      CSProgrammLizenz.LizenzIstGueltig = False
                      Haupt.Cmd5_DatenAuslesen.PerformClick()
                      Assert.StartsWith("Es konnte keine Programmlizenz gefunden werden.", AlleMeldungen)

                      CSProgrammLizenz.LizenzIstGueltig = True
                      Meldungen.Clear()
                      ' A temp folder that does not exist aborts the run: the label shows ABBRUCH,
                      ' the button turns orange and ARTIKEL stays empty.
                      Haupt.TxtTempDokOrdner.Text = Path.Combine(Haupt.TxtTempDokOrdner.Text, "fehlt")
                      Haupt.Cmd5_DatenAuslesen.PerformClick()
                      Assert.Equal("Den Ordner wo die temporären Daten liegen soll gibt es nicht.", AlleMeldungen)
                      Assert.Equal("ABBRUCH", Haupt.LblPBarFortschritt.Text)
                      Assert.Equal(Drawing.Color.Orange, Haupt.Cmd5_DatenAuslesen.BackColor)
                      Assert.Equal(0L, Wert(Haupt, "ARTIKEL", "SELECT count(*) FROM ARTIKEL"))

                      ' demo: a tenth of the records (rounded), at least the first one
                      CSProgrammLizenz.IST_DEMOVERSION = True
                      Meldungen.Clear()
                      ' GetDirectoryName removes the "fehlt" part added above and restores the
                      ' real temp folder.
                      Haupt.TxtTempDokOrdner.Text = Path.GetDirectoryName(Haupt.TxtTempDokOrdner.Text)
                      Haupt.Cmd5_DatenAuslesen.PerformClick()
                      Assert.Equal("DEMO:fertig", Haupt.LblPBarFortschritt.Text)
                      ' With 3 articles, a tenth rounds to 0 and is raised to the minimum of 1.
                      ' The 2 Vorgang rows likewise give 1.
                      Assert.Equal(1L, Wert(Haupt, "ARTIKEL", "SELECT count(*) FROM ARTIKEL"))
                      Assert.Equal(1L, Wert(Haupt, "VORGANG", "SELECT count(*) FROM VORGANG"))
                      ' A bold node marks a table that was not read completely.
                      Assert.True(Knoten(Haupt, "Artikel").NodeFont.Bold)
                      Assert.Contains("In der Demo Version werden nur wenige Datensätze", Protokolltext(True))
                      ' A second demo run refuses because the table already holds rows, so the
                      ' count stays at 1.
                      Haupt.Cmd5_DatenAuslesen.PerformClick()
                      Assert.Contains("Sie verwenden eine DEMO Version - in der Tabelle 'Artikel' sind bereits etliche Datensätze ausgelesen", AlleMeldungen)
                      Assert.Equal(1L, Wert(Haupt, "ARTIKEL", "SELECT count(*) FROM ARTIKEL"))
                  End Sub)
    End Sub

    <Fact>
    Public Sub Dokumente_und_verlinkte_Bilder_kommen_mit_Inhalt()
        Dim Logo As Byte() = Nothing
        Ausführen(Sub()
                      Dim Haupt = Vorbereiten({"Artikel", "Dokumente"},
                                              Sub(Mandant)
                                                  ' The logo is the last Bilder record, decoded from
                                                  ' Base64 and written to a file. Article 3 links to
                                                  ' that file, so its bytes must be read from disk and
                                                  ' stored in BILD.
                                                  Logo = Convert.FromBase64String(Tabelle(Mandant, "Bilder").<Datensatz>.Last.<Bild>.Value)
                                                  Dim Datei = Path.Combine(NeuerOrdner(), "logo.png")
                                                  File.WriteAllBytes(Datei, Logo)
                                                  Satz(Mandant, "Artikel", 3).Add(New XElement("Bild", New XAttribute("Link", Datei)))
                                                  ' A Mandant table plus document 4 with DBBkzBez MAND
                                                  ' attach a document to the client record. Document 5
                                                  ' points by Nr to article 9999, which does not
                                                  ' exist.
                                                  Mandant.Add(XElement.Parse("<Tabelle Name='Mandant' Bereich='MAND'><Feld Name='MandNr' Typ='UnicodeString'/><Datensatz><MandNr>DEMO</MandNr></Datensatz></Tabelle>"))
                                                  Tabelle(Mandant, "Dokumente").Add(
                                                      XElement.Parse("<Datensatz><ID>4</ID><DBBkzBez>MAND</DBBkzBez><DSInfo>Briefbogen</DSInfo><Ext>.txt</Ext><LtzAend>2024-07-01T08:00:00</LtzAend><Dokument>" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("Briefbogen")) & "</Dokument></Datensatz>"),
                                                      XElement.Parse("<Datensatz><ID>5</ID><DBBkzBez>ART</DBBkzBez><Nr>9999</Nr><IxName>Nr</IxName><DSInfo>Altes Datenblatt</DSInfo><Ext>.txt</Ext><LtzAend>2024-07-01T08:00:00</LtzAend><Dokument>QQ==</Dokument></Datensatz>"))
                                              End Sub)
                      Haupt.Cmd5_DatenAuslesen.PerformClick()

                      ' For each document the query takes the CSDATA text up to the first line
                      ' feed. Document 4 gives "Briefbogen", and document 5 gives an empty entry
                      ' because its article was not found, as logged below.
                      Assert.Equal("1:Datenblatt Kugelschreiber 1001|2:Rahmenvertrag mit Schreibwaren Huber KG|3:Auftragsbestaetigung AU-2024-0001|4:Briefbogen|5:",
                                   Wert(Haupt, "DOKUMENTE", "SELECT group_concat(ID || ':' || ifnull(substr(CAST(CSDATA AS TEXT), 1, instr(CAST(CSDATA AS TEXT) || char(10), char(10)) - 1), ''), '|') FROM (SELECT * FROM DOKUMENTE ORDER BY ID)"))
                      Assert.Contains("Zum Dokument: Altes Datenblatt wurde der Artikel: 9999 nicht gefunden", Protokolltext(True))
                      ' The bytes from the linked file arrive in BILD unchanged.
                      Assert.Equal(Logo, Wert(Haupt, "ARTIKEL", "SELECT BILD FROM ARTIKEL WHERE ID = 3"))
                      Assert.Empty(Directory.GetFiles(Haupt.TxtTempDokOrdner.Text))
                  End Sub)
        Assert.Equal("", AlleMeldungen)
    End Sub

    <Fact>
    Public Sub Abbruch_hält_zwischen_zwei_Datensätzen_an()
        Ausführen(Sub()
                      Dim Haupt = Vorbereiten({"Artikel", "Adressen"},
                                              Sub(Mandant)
                                                  ' IDs 4 to 300 add 297 articles, making 300 records.
                                                  ' That gives enough progress reports to abort in the
                                                  ' middle of the run.
                                                  For ID = 4 To 300
                                                      Tabelle(Mandant, "Artikel").Add(XElement.Parse("<Datensatz><ID>" & ID & "</ID><LtzAend>2024-01-01T00:00:00</LtzAend><Sel1>rot</Sel1></Datensatz>"))
                                                  Next
                                              End Sub)
                      Dim Fortschritte = 0
                      ' ProgressChanged is raised on the UI thread. On the tenth report the abort
                      ' button is clicked while records are still being read.
                      AddHandler Haupt.BGW6_SQLiteDatenAuslesen.ProgressChanged, Sub()
                                                                                     Fortschritte += 1
                                                                                     If Fortschritte = 10 Then Haupt.CmdAbbruch.PerformClick()
                                                                                 End Sub
                      ' The IsBusy check below requires the worker to have stopped by the time
                      ' PerformClick returns.
                      Haupt.Cmd5_DatenAuslesen.PerformClick()

                      Assert.False(Haupt.BGW6_SQLiteDatenAuslesen.IsBusy)
                      Dim Gelesen = CLng(Wert(Haupt, "ARTIKEL", "SELECT count(*) FROM ARTIKEL"))
                      ' The range 5 to 250 allows for records already being processed when the
                      ' abort arrives, while proving the run stopped before all 300.
                      Assert.InRange(Gelesen, 5L, 250L)
                      ' The main table and ARTIKELSEL hold the same count, so no record was left
                      ' with only part of its rows written.
                      Assert.Equal(Gelesen, Wert(Haupt, "ARTIKEL", "SELECT count(*) FROM ARTIKELSEL"))
                      Assert.Equal("Artikel (300 BP Datensätze | davon eingelesen: " & Gelesen & ")", Knoten(Haupt, "Artikel").Text)
                      Assert.True(Knoten(Haupt, "Artikel").NodeFont.Bold)
                      Assert.Equal("ABBRUCH", Haupt.LblPBarFortschritt.Text)
                      Assert.Equal(Drawing.Color.Orange, Haupt.Cmd5_DatenAuslesen.BackColor)
                      Assert.DoesNotContain("fertig ausgelesen", Protokolltext(True))
                      ' Adressen, which comes after Artikel, was never started.
                      Assert.Equal(0L, Wert(Haupt, "ADRESSEN", "SELECT count(*) FROM ADRESSEN"))
                  End Sub)
        Assert.Equal("", AlleMeldungen)
    End Sub
End Class
