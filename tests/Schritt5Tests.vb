Imports System.Data.SQLite
Imports System.Xml.Linq

''' <summary>
''' Step 5 "Daten auslesen": the worker copies the checked tables from the büro+ stand-in into
''' SQLite. Steps 1–4 run on the real window first; the licence is set by the test.
''' </summary>
Public Class Schritt5Tests

    ''' <summary>Login, then steps 1–4 for the tables; Änderung edits the büro+ data first.</summary>
    Private Shared Function Vorbereiten(Tabellen As String(), Optional Änderung As Action(Of XElement) = Nothing) As FrmHauptform
        Dim Haupt = Hauptfenster("DEMO")
        If Änderung IsNot Nothing Then BüroPlusÄndern(Änderung)
        CSProgrammLizenz.LizenzIstGueltig = True
        CSProgrammLizenz.IST_DEMOVERSION = False
        ' the folders as a user enters them (Load fills them from the key shared by all clients)
        Haupt.TxtDBSQLite.Text = CStr(Microsoft.Win32.Registry.GetValue(Einstellungen & "DEMO", "DBSQLITE", ""))
        Haupt.TxtTempDokOrdner.Text = CStr(Microsoft.Win32.Registry.GetValue(Einstellungen & "DEMO", "TEMPDOKORDNER", ""))
        Haupt.ChkOptionMirror.Checked = False
        Haupt.ChkOptionOhneLtzAend.Checked = False
        Haupt.Cmd1_Auslesen.PerformClick()
        For Each Knoten As TreeNode In Haupt.TVBPTabellen.Nodes
            If Tabellen.Contains(Knoten.Text.Split(" "c)(0)) Then Knoten.Checked = True
        Next
        Haupt.Cmd2_DatenbankAnlegen.PerformClick()
        Haupt.Cmd3_TabellenAnlegen.PerformClick()
        Haupt.Cmd4_FelderAnlegen.PerformClick()
        Meldungen.Clear()
        Return Haupt
    End Function

    ''' <summary>Changes the stand-in's data file of client DEMO and loads it again, as büro+ data changes meanwhile.</summary>
    Private Shared Sub BüroPlusÄndern(Änderung As Action(Of XElement))
        Dim Datei = Environment.GetEnvironmentVariable("BPNT_DATEN")
        Dim Daten = XDocument.Load(Datei)
        Änderung(Daten.Root.Elements("Mandant").First(Function(m) m.@MandNr = "DEMO"))
        Daten.Save(Datei)
        BPapp.Init(Firmenname, "", "Admin", "geheim")
        BPapp.SelectMand("DEMO")
        BPBilder = BPapp.DataSetInfos("Bilder").CreateDataSet
    End Sub

    Private Shared Function Tabelle(Mandant As XElement, Name As String) As XElement
        Return Mandant.Elements("Tabelle").First(Function(t) t.@Name = Name)
    End Function

    Private Shared Function Satz(Mandant As XElement, Name As String, ID As Integer) As XElement
        Return Tabelle(Mandant, Name).Elements("Datensatz").First(Function(d) d.<ID>.Value = ID.ToString)
    End Function

    ''' <summary>First value of a query on the SQLite file of a table.</summary>
    Private Shared Function Wert(Haupt As FrmHauptform, Datei As String, Abfrage As String) As Object
        Using Verbindung As New SQLiteConnection("Data Source=" & Path.Combine(Haupt.TxtDBSQLite.Text, Datei & ".SQLITE"))
            Verbindung.Open()
            Using Befehl As New SQLiteCommand(Abfrage, Verbindung)
                Return Befehl.ExecuteScalar
            End Using
        End Using
    End Function

    Private Shared Function Knoten(Haupt As FrmHauptform, Name As String) As TreeNode
        Return Haupt.TVBPTabellen.Nodes.Cast(Of TreeNode).First(Function(k) k.Text.StartsWith(Name & " "))
    End Function

    Private Shared Function Protokolltext() As String
        Return File.ReadAllText(CStr(GetType(Protokolldatei).GetField("Dateiname", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Protokoll)))
    End Function

    <Fact>
    Public Sub Daten_auslesen_kopiert_Tabellen_mit_Unter_SEL_VK_Info_und_Bild()
        Ausführen(Sub()
                      Dim Haupt = Vorbereiten({"Artikel", "Vorgang"})
                      Haupt.Cmd5_DatenAuslesen.PerformClick()

                      Assert.Equal("1,2,3", Wert(Haupt, "ARTIKEL", "SELECT group_concat(ID) FROM (SELECT ID FROM ARTIKEL ORDER BY ID)"))
                      Assert.Equal("Kugelschreiber blau|0|blau|1.2|0.99", Wert(Haupt, "ARTIKEL", "SELECT A.KUBEZ1 || '|' || A.CSPARENTID || '|' || S.SEL1 || '|' || V0.VK0_PREIS || '|' || V1.VK1_PREIS FROM ARTIKEL A JOIN ARTIKELSEL S ON S.CSID = A.CSID JOIN ARTIKELVK0 V0 ON V0.CSID = A.CSID JOIN ARTIKELVK1 V1 ON V1.CSID = A.CSID WHERE A.ID = 1"))
                      Assert.Equal("Kugelschreiber mit blauer Mine." & Environment.NewLine & "Packung zu 10 Stück", Wert(Haupt, "ARTIKEL", "SELECT LANGTEXT FROM ARTIKEL WHERE ID = 1"))
                      Assert.StartsWith("{\rtf1", CStr(Wert(Haupt, "ARTIKEL", "SELECT LANGTEXTRTF FROM ARTIKEL WHERE ID = 1")))
                      Assert.Matches("Times.*<strong>blauer</strong>", CStr(Wert(Haupt, "ARTIKEL", "SELECT LANGTEXTHTMLOS FROM ARTIKEL WHERE ID = 1")))
                      Assert.Matches("Arial.*<strong>blauer</strong>", CStr(Wert(Haupt, "ARTIKEL", "SELECT LANGTEXTHTMLMS FROM ARTIKEL WHERE ID = 1")))
                      ' embedded JPEG, PNG from table Bilder through bpref://, none
                      Assert.Equal("FFD8|8950|", Wert(Haupt, "ARTIKEL", "SELECT group_concat(hex(substr(BILD, 1, 2)), '|') FROM (SELECT BILD FROM ARTIKEL ORDER BY ID)"))
                      Assert.Empty(Directory.GetFiles(Haupt.TxtTempDokOrdner.Text))

                      Assert.Equal(2L, Wert(Haupt, "VORGANG", "SELECT count(*) FROM VORGANG WHERE CSPARENTID = 0"))
                      Assert.Equal("1:1001,2:1002|1:1002", Wert(Haupt, "VORGANG", "SELECT group_concat(P, '|') FROM (SELECT (SELECT group_concat(POSNR || ':' || ARTNR) FROM VORGANG_POSITION WHERE CSPARENTID = V.CSIDFORCHILD) AS P FROM VORGANG V ORDER BY ID)"))
                      Assert.Equal(5L, Wert(Haupt, "VORGANG", "SELECT count(DISTINCT CSIDFORCHILD) FROM (SELECT CSIDFORCHILD FROM VORGANG UNION ALL SELECT CSIDFORCHILD FROM VORGANG_POSITION)"))

                      Assert.Equal("Artikel (3 BP Datensätze | davon eingelesen: 3)", Knoten(Haupt, "Artikel").Text)
                      Assert.False(Knoten(Haupt, "Vorgang").NodeFont.Bold)
                      Assert.Equal("fertig", Haupt.LblPBarFortschritt.Text)
                      Assert.Equal(Drawing.Color.LightGreen, Haupt.Cmd5_DatenAuslesen.BackColor)
                      Assert.Contains("Tabelle: 'Vorgang' fertig ausgelesen.", Protokolltext)
                  End Sub)
        Assert.Equal("", AlleMeldungen)
    End Sub
End Class
