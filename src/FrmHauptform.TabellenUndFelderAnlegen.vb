Partial Public Class FrmHauptform
    Inherits System.Windows.Forms.Form

    Private Sub Cmd3_TabellenAnlegen_Click(sender As Object, e As EventArgs) Handles Cmd3_TabellenAnlegen.Click
        Dim Tab As String
        Dim AnzahlTabellen As Integer
        Dim TabCounter As Integer
        Dim SQLiteDatabase As String
        Dim SQLITEDBExists As Boolean
        Dim SQLStatement As String
        Dim Anfangszeit As DateTime
        Dim ZeitUnterschiedVonStartBisJetzt As Long

        TabCounter = 0
        ' Abort stays disabled through both steps, including the early exit below. It is enabled
        ' again only at the end of the field step.
        CmdAbbruch.Enabled = False
        Meldung = "----------------------------------------------------------------------" & vbCrLf
        Meldung = Meldung & "-------------------                                -------------------" & vbCrLf
        Meldung = Meldung & "-------------------   Datenbanktabellen anlegen    -------------------" & vbCrLf
        Meldung = Meldung & "-------------------                                -------------------" & vbCrLf
        Meldung = Meldung & "----------------------------------------------------------------------" & vbCrLf
        Protokoll.WriteEntry(Meldung, EventLogEntryType.Information)

        AnzahlTabellen = Alle_Angehakten_Knoten.Count
        If AnzahlTabellen = 0 Then
            MessageBox.Show("Keine Datenbanktabelle ausgewählt.")
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If

        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        TxtAuslesenAnzahlDatensatzcounter.Text = "0"
        TxtAuslesenAnzahlDatensätze.Text = AnzahlTabellen.ToString

        If AnzahlTabellen < 1 Then
            PBarFortschritt.Maximum = 1
        Else
            PBarFortschritt.Maximum = AnzahlTabellen
        End If
        PBarFortschritt.Value = 0

        LblPBarFortschritt.Text = "0 / " & AnzahlTabellen.ToString

        Anfangszeit = Now
        TxtZeitStart.Text = Anfangszeit.ToString
        TxtAuslesenAnzahlDatensatzcounter.Text = "0"
        TxtAuslesenAnzahlDatensätze.Text = Alle_Angehakten_Knoten.Count.ToString
        For Each Knoten As String In Alle_Angehakten_Knoten
            Dim Knotenname = Knoten.ToUpper

            ' Names without a backslash are base tables and get their own file; a name such as
            ' "ARTIKEL\ANR" goes into the parent's file ARTIKEL.SQLITE as table ARTIKEL_ANR.
            ' SQLITEDBExists is True only for base tables and gates the price tables below.
            If Knotenname.Contains("\") = False Then
                SQLiteDatabase = TxtDBSQLite.Text & "\" & Knotenname & ".SQLITE"
                SQLITEDBExists = True
            Else
                SQLiteDatabase = TxtDBSQLite.Text & "\" & Microsoft.VisualBasic.Left(Knotenname, InStr(Knotenname, "\") - 1) & ".SQLITE"
                SQLITEDBExists = False
            End If

            Call SQLiteConnectToDatabase(SQLiteDatabase, False)

            TabCounter = TabCounter + 1
            Tab = Replacestr(Knotenname, "/", "_")
            Tab = Replacestr(Tab, "\", "_")
            TxtAuslesenAnzahlDatensatzcounter.Text = TabCounter.ToString
            LblPBarFortschritt.Text = TabCounter.ToString & " / " & AnzahlTabellen.ToString
            Try
                'Hier wird die Prozessbar erhöht
                If TabCounter >= PBarFortschritt.Maximum Then
                    PBarFortschritt.Value = PBarFortschritt.Maximum
                Else
                    PBarFortschritt.Value = TabCounter
                End If

            Catch ex As Exception

            End Try
            TxtAuslesenTabelle.Text = Tab
            Me.Refresh()

            Protokoll.WriteEntry(Tab, EventLogEntryType.Information)

            'Bevor wir irgendwas anderes anlegen die Feldbezeichnungstabelle anlegen
            ' The description table must exist before the inserts further down. Child entries write
            ' into the parent's file and may come before the parent (the checked set keeps no
            ' order), so every entry makes sure of it.
            Call SQLiteCreateTable("CS_FELDBEZEICHNUNGEN", "CSID", Nothing)
            Call SQLiteCreateTableField("CS_FELDBEZEICHNUNGEN", "TABELLE", SQLiteFeldtypen.TEXT, True, 0, Nothing)
            Call SQLiteCreateTableField("CS_FELDBEZEICHNUNGEN", "FELD", SQLiteFeldtypen.TEXT, True, 0, Nothing)
            Call SQLiteCreateTableField("CS_FELDBEZEICHNUNGEN", "KOMMENTAR", SQLiteFeldtypen.TEXT, True, 0, Nothing)
            Call SQLiteCreateTableField("CS_FELDBEZEICHNUNGEN", "FELDTYP", SQLiteFeldtypen.TEXT, True, 0, Nothing)
            Call SQLiteCreateTableField("CS_FELDBEZEICHNUNGEN", "FELDLAENGE", SQLiteFeldtypen.INTEGER, True, 0, Nothing)

            ''''''''''''''''''''''''' Basistabelle anlegen  ,
            Protokoll.WriteEntry("Tabelle: " & Tab & " wird angelegt.", EventLogEntryType.Information)
            Call SQLiteCreateTable(Tab, "CSID", Nothing)
            ' The index is created only when missing, so running this step again on an existing
            ' file does not stop on a duplicate index.
            If Not SQLiteExistsIndex(Tab, "IDX" & Tab & "_CSID", False, Nothing) Then
                Call SQLiteCreateTableFieldIndex(Tab, "CSID", "IDX" & Tab & "_CSID", False, Nothing)
            End If

            '--------------------------------------- Die SEL Datei als zweite Tabelle anlegen ------
            Protokoll.WriteEntry("Tabelle: " & Tab & "SEL wird angelegt.", EventLogEntryType.Information)
            Call SQLiteCreateTable(Tab & "SEL", "CSSELID", Nothing)
            Call SQLiteCreateTableField(Tab & "SEL", "CSID", SQLiteFeldtypen.INTEGER, False, 0, Nothing)
            If Not SQLiteExistsIndex(Tab & "SEL", "IDX" & Tab & "SEL_CSID", False, Nothing) Then
                Call SQLiteCreateTableFieldIndex(Tab & "SEL", "CSID", "IDX" & Tab & "SEL_CSID", False, Nothing)
            End If
            '------------------------- Ende der SEL Datei ------

            If SQLITEDBExists = True Then
                If Tab.ToUpper = "ARTIKEL" Then
                    ' The loop creates 51 price tables, ARTIKELVK0 to ARTIKELVK50, and only for
                    ' the ARTIKEL base table.
                    For i = 0 To 50
                        Call SQLiteCreateTable(Tab & "VK" & i.ToString, "CSVKID", Nothing)
                        Call SQLiteCreateTableField(Tab & "VK" & i.ToString, "CSID", SQLiteFeldtypen.INTEGER, False, 0, Nothing)
                        If Not SQLiteExistsIndex(Tab & "VK" & i.ToString, "IDX" & Tab & "VK" & i.ToString & "_CSID", False, Nothing) Then
                            Call SQLiteCreateTableFieldIndex(Tab & "VK" & i.ToString, "CSID", "IDX" & Tab & "VK" & i.ToString & "_CSID", False, Nothing)
                        End If
                    Next
                End If
            End If

            'CSParentID = Possible Table und Parent Table - auch wenn wir hier keine Hauptdatei haben, bleiben wir bei der Bezeichnung der Feature OO-Node-Struktur
            ' The description is written only with the new column, so running this step again adds
            ' no second row.
            If Not SQLiteCheckIfFieldExists(Tab, "CSPARENTID", Nothing) Then
                Call SQLiteCreateTableField(Tab, "CSPARENTID", SQLiteFeldtypen.INTEGER, True, 0, Nothing)

                SQLStatement = "Insert into CS_FELDBEZEICHNUNGEN (TABELLE, FELD, KOMMENTAR,FELDTYP,FELDLAENGE) values ('" & Tab.ToUpper & "','CSPARENTID','CS ID der uebergeordneten Tabelle','INTEGER',0)"
                Call SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
            End If

            'Damit eine Unterabfrage funktioniert ist es notwendig (wie wir bei der ANR im Artikel gesehen haben), den Wert CSIDFORCHILD an die ANR weiterzugeben
            '(später auch OWNRExcalculation in der ERP-Tabelle)
            If Not SQLiteCheckIfFieldExists(Tab, "CSIDFORCHILD", Nothing) Then
                Call SQLiteCreateTableField(Tab, "CSIDFORCHILD", SQLiteFeldtypen.INTEGER, True, 0, Nothing)

                SQLStatement = "Insert into CS_FELDBEZEICHNUNGEN (TABELLE,FELD,KOMMENTAR,FELDTYP,FELDLAENGE) values ('" & Tab.ToUpper & "','CSIDFORCHILD','CS ID fuer untergrordnete nested Tabelle','INTEGER',0)"
                Call SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
            End If

            GlobaleIndexNummerierung = GlobaleIndexNummerierung + 1
            ' The existence check with True looks for the suffix, matching the like
            ' '%_CSIDFORCHILD' query logged on failure.
            If Not SQLiteExistsIndex(Tab, "_CSIDFORCHILD", True, Nothing) Then
                ' The index name uses a running number rather than the table name, because SQLite
                ' index names must be unique per file and several tables share one file. If the
                ' highest existing number is 7, the new index is IDX8_CSIDFORCHILD.
                GlobaleIndexNummerierung = SQLite_GetGlobaleIndexNummerierung("_CSIDFORCHILD") + 1
                SQLStatement = "CREATE INDEX IDX" & GlobaleIndexNummerierung.ToString & "_CSIDFORCHILD ON " & Tab & " ('CSIDFORCHILD' ASC );"
                If Not SQLiteExecuteSQLNonQuery(SQLStatement, Nothing) Then
                    SQLStatement = "Das  Anlegen des Index hat nicht geklappt. Hier nochmals der Befehl, der nach dem Index gesucht hat:" & vbCrLf
                    SQLStatement = SQLStatement & "Select * From sqlite_master Where Type = 'index' and tbl_name = '" & Tab & "' and name like '%_CSIDFORCHILD';"
                    Protokoll.WriteErrorEntry(SQLStatement)
                End If
            End If
            ' The connection is closed per entry because the next name may point to a different
            ' file.
            SQLite_Tabellen.Close()

            'Die Dauer für den ganzen Prozess ermitteln
            ZeitUnterschiedVonStartBisJetzt = ZeitdifferenzZweiUhrzeiten(Anfangszeit, Now)
            ' A zero elapsed time is raised to 1 second so the estimate does not collapse onto the
            ' start time.
            If ZeitUnterschiedVonStartBisJetzt = 0 Then
                ZeitUnterschiedVonStartBisJetzt = 1
            End If
            '(Normalzeit mal Aktuell Anzahl) / momentane Position = neue Zeit
            TxtZeitStop.Text = DateAdd(DateInterval.Second, CInt((AnzahlTabellen * ZeitUnterschiedVonStartBisJetzt) / TabCounter), Anfangszeit).ToString
            TxtZeitJetzt.Text = Now.ToString
        Next

        PBarFortschritt.Value = PBarFortschritt.Maximum
        LblPBarFortschritt.Text = AnzahlTabellen.ToString + " / " + AnzahlTabellen.ToString
        TxtAuslesenAnzahlDatensatzcounter.Text = ""
        TxtAuslesenAnzahlDatensätze.Text = ""
        TxtAuslesenTabelle.Text = ""

        Cmd3_TabellenAnlegen.BackColor = Color.LightGreen
        ' The field step is unlocked only after all tables exist, because fields are added to
        ' those tables.
        Cmd4_FelderAnlegen.Enabled = True

        Protokoll.WriteEntry("Alle Tabellen angelegt.", EventLogEntryType.Information)
        Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub Cmd4_FelderAnlegen_Click(sender As Object, e As EventArgs) Handles Cmd4_FelderAnlegen.Click
        Dim TabCounter As Integer = 0
        Dim AnzahlTabellen As Integer
        Dim Anfangszeit As DateTime
        Dim ZeitUnterschiedVonStartBisJetzt As Long
        Dim DSITables As New HashSet(Of String)

        CmdAbbruch.Enabled = False
        LblPBarFortschritt.Text = "0 / " & bpnextklein.BPapp.DataSetInfos.Count
        If bpnextklein.BPapp.DataSetInfos.Count < 1 Then
            PBarFortschritt.Maximum = 1
        Else
            PBarFortschritt.Maximum = bpnextklein.BPapp.DataSetInfos.Count
        End If

        'Wichtig: Man braucht diese beiden Listen, weil wenn BP aus Versehen z.B. grosse und kleine 2 gleiche Tabellen hat, erzeugt beim Anlegen der Tabelle SQLite bereits die 
        ' Zweite etwa TICK_Herr und TICK_HERR (dann hat BP aber auch Fehler). Aber dann müsste ein Script an die Tabelle TICK_HERR noch ein _ anhängen
        AlleTabellen_mitAllenFeldernFBNamenHash.Clear()
        AlleTabellen_mitAllenFeldernBPNamenHash.Clear()

        Meldung = "----------------------------------------------------------------------" & vbCrLf
        Meldung = Meldung & "-------------------                                -------------------" & vbCrLf
        Meldung = Meldung & "-------------------   Datenbankfelder anlegen      -------------------" & vbCrLf
        Meldung = Meldung & "-------------------                                -------------------" & vbCrLf
        Meldung = Meldung & "----------------------------------------------------------------------" & vbCrLf
        Protokoll.WriteEntry(Meldung, EventLogEntryType.Information)

        If Alle_Angehakten_Knoten.Count = 0 Then
            MessageBox.Show("Keine Datenbanktabelle ausgewählt.")
            Protokoll.WriteErrorEntry("Es gab einen Fehler in der Routine: cmd5_FelderAnlegen")
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            Exit Sub
        End If
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        'jetzt gehen wir ein neues problem an. Es gibt eine neue Funktion, ich glaube ReadDirect heißt so, die das auslesen von 300.000 Artikeln in BP360 auf 25 sekunden
        'verkürzt. Die Dataset Infos haben jedoch per Bool den Hakengesetzt. Wenn man die Prozedur (die gerade im Loop läuft, also in Nummer 1) , die MakeDirect  setzt,
        ' kann jedoch beim Anlegen der Tabellen keine weitere Tabelle auf ReadDirect aktiviert werden, weil acit vitam = 1 vom Loop jeden Knoten angesetzt wird und damit
        'die Änderung von MakeDirect sofort wieder rückgängig gemacht wird.

        'Deshalb jetzt ein anderer weg: Wir lesen alle Knoten die angehakt sind in eiene neue Liste ein und durchlaufen diese Liste.

        Dim BPTabellenNameSollAngelegt_was_gibtAus_Hash As New HashSet(Of String)
        Dim Knoten As String
        'Aber nur die Dataset Infos in eine andere Liste eintragen, die keine _ Knoten haben
        For Each Knoten In Alle_Angehakten_Knoten
            If Knoten.Contains("\") = False Then
                BPTabellenNameSollAngelegt_was_gibtAus_Hash.Add(Knoten)
            End If
        Next
        AnzahlTabellen = BPTabellenNameSollAngelegt_was_gibtAus_Hash.Count
        TxtAuslesenAnzahlDatensatzcounter.Text = "0"
        TxtAuslesenAnzahlDatensätze.Text = AnzahlTabellen.ToString

        ' This replaces the maximum set from DataSetInfos above, so the bar counts only checked
        ' base tables.
        If AnzahlTabellen < 1 Then
            PBarFortschritt.Maximum = 1
        Else
            PBarFortschritt.Maximum = AnzahlTabellen
        End If
        PBarFortschritt.Value = 0

        LblPBarFortschritt.Text = "0 / " & AnzahlTabellen.ToString

        Anfangszeit = Now
        TxtZeitStart.Text = Anfangszeit.ToString
        DSITables.Clear()
        ' Both lookups are emptied before the loop so entries from an earlier run do not remain.
        SQLTabname_Acquirestring_Hash.Clear()
        SQLTabNameBPFeldname_Platzierung_Hash.Clear()
        For Each DSI As BpNT.AutoDataSetInfo In bpnextklein.BPapp.DataSetInfos
            ' HashSet.Contains compares case-sensitively here, so DSI.Name must match the checked
            ' name exactly. The file path below still uses the uppercase name, as the table step
            ' does.
            If BPTabellenNameSollAngelegt_was_gibtAus_Hash.Contains(DSI.Name) Then

                ' DataSetInfos can list a name more than once; DSITables makes each file get its
                ' fields only once.
                If DSITables.Contains(DSI.Name) = False Then
                    'Für jeden Datensatz dessen Namen nicht schon ausgelesen wurde
                    TabCounter = TabCounter + 1
                    TxtAuslesenAnzahlDatensatzcounter.Text = TabCounter.ToString
                    LblPBarFortschritt.Text = TabCounter.ToString & " / " & AnzahlTabellen.ToString
                    Try
                        'Hier wird die Prozessbar erhöht
                        If TabCounter >= PBarFortschritt.Maximum Then
                            PBarFortschritt.Value = PBarFortschritt.Maximum
                        Else
                            PBarFortschritt.Value = TabCounter
                        End If
                    Catch ex As Exception
                    End Try

                    TxtAuslesenTabelle.Text = DSI.Name

                    Meldung = "Datenfelder anlegen aus Tabelle:" & DSI.Name
                    Protokoll.WriteEntry(Meldung, EventLogEntryType.Information)

                    ' This is the same path the table step used for the base table's file.
                    SQLiteConnectToDatabase(TxtDBSQLite.Text & "\" & DSI.Name.ToUpper & ".SQLITE", False)

                    Call BPSQLITEFelderAnlegen(DSI.Name, DSI)

                    SQLite_Tabellen.Close()

                    DSITables.Add(DSI.Name)

                    'Die Dauer für den ganzen Prozess ermitteln
                    ZeitUnterschiedVonStartBisJetzt = ZeitdifferenzZweiUhrzeiten(Anfangszeit, Now)
                    If ZeitUnterschiedVonStartBisJetzt = 0 Then
                        ZeitUnterschiedVonStartBisJetzt = 1
                    End If
                    '(Normalzeit mal Aktuell Anzahl) / momentane Position = neue Zeit
                    TxtZeitStop.Text = DateAdd(DateInterval.Second, CInt((AnzahlTabellen * ZeitUnterschiedVonStartBisJetzt) / TabCounter), Anfangszeit).ToString
                    TxtZeitJetzt.Text = Now.ToString
                End If
            End If
        Next

        ' If a checked name has no DataSetInfo, TabCounter ends below the total, so the bar and
        ' label are forced to full here.
        PBarFortschritt.Value = PBarFortschritt.Maximum
        LblPBarFortschritt.Text = AnzahlTabellen.ToString + " / " + AnzahlTabellen.ToString
        TxtAuslesenAnzahlDatensatzcounter.Text = ""
        TxtAuslesenAnzahlDatensätze.Text = ""
        TxtAuslesenTabelle.Text = ""

        Cmd4_FelderAnlegen.BackColor = Color.LightGreen
        Cmd5_DatenAuslesen.Enabled = True
        ' This is the only place where Abort is enabled again after either step.
        CmdAbbruch.Enabled = True
        Protokoll.WriteEntry("Alle Datenbankfelder aus allen angehakten Tabellen angelegt.", EventLogEntryType.Information)

        Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub
End Class
