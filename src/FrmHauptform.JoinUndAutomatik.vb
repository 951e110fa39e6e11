' Merges every SQLite database file in the folder named in TxtDBSQLite into one new file named
' after the client taken from LblMandant. Each source is attached in turn, and its tables and
' indexes are copied. All per-file field-label tables are then combined into one table whose CSID
' column is renumbered. The join works through the shared connection SQLite_Tabellen, the shared
' SQLiteDataset and the SQLite helper methods, so the target must be created and connected before
' any attach runs. The Shown handler sets the licence label and, depending on start parameters,
' clicks the join or the numbered step buttons in a fixed order. The registry method saves the
' folder paths and two option flags for each client.
Imports System.IO
Imports System.Management
Imports System.Data.SQLite

Partial Public Class FrmHauptform
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components is released only when disposing is true, and the base Dispose sits in Finally
        ' so it runs even if that call throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.

    Private Sub Cmd_JoinTabellen_Click(sender As Object, e As EventArgs) Handles Cmd_JoinTabellen.Click

        Dim AktuellePfadDatenbank As String = TxtDBSQLite.Text
        Dim Mandant As String
        ' This first instance has no connection and is only disposed; a new command bound to
        ' SQLite_Tabellen replaces it for each source file.
        Dim cmdMaster As New System.Data.SQLite.SQLiteCommand
        Dim TabellenSQL As String
        ' Running counter for new index names, starting at 1 and never reset between files.
        Dim Index As Integer = 1
        Dim SQLCommand As String
        Dim rowTab As DataRow, rowTab2 As DataRow
        Dim indexname As String
        Dim Tabelle As String
        Dim dateiname As String
        Dim NameDB As String
        Dim Anzahl As Integer = 0

        ' Ensures file names can be appended directly, e.g. "C:\Daten" becomes "C:\Daten\".
        If AktuellePfadDatenbank.EndsWith("\") = False Then AktuellePfadDatenbank += "\"

        ' The client is the upper-cased text after the first colon, e.g. "Mandant: abc" gives
        ' "ABC" and the target file "ABC.SQLITE"; without a colon the method jumps straight to
        ' cleanup.
        Mandant = LblMandant.Text.ToUpper

        If InStr(Mandant, ":") > 0 Then
            Mandant = Mid(Mandant, InStr(Mandant, ":") + 1).Trim
        Else
            GoTo Aufraeumen

        End If

        Try
            ' An existing target is removed so the merge always starts empty. A missing file is
            ' not an error for File.Delete. Closed pooled connections still hold their files,
            ' so the pools are cleared first; else a new connection gets the old file back.
            SQLiteConnection.ClearAllPools()
            File.Delete(AktuellePfadDatenbank & Mandant & ".SQLITE")
        Catch ex As Exception
            Meldung = "Die Ziel-Datenbankdatei: " & Mandant & ".SQLITE konnte nicht gelöscht werden: " & ex.Message
            Protokoll.WriteErrorEntry(Meldung)
            MessageBox.Show(Meldung)
            GoTo Aufraeumen
        End Try

        ' The empty target file is created before connecting, and the join stops if either step
        ' fails.
        If SQLiteCreateDatabase(AktuellePfadDatenbank & Mandant & ".SQLITE") = False Then
            Meldung = "Es gab ein Problem die Datenbank: " & AktuellePfadDatenbank & Mandant & ".SQLITE anzulegen. Hier wird abgebrochen."
            Protokoll.WriteErrorEntry(Meldung)
            MessageBox.Show(Meldung)
            GoTo Aufraeumen
        End If

        If SQLiteConnectToDatabase(AktuellePfadDatenbank & Mandant & ".SQLITE", False) = False Then
            Meldung = "Es kann keine Verbindung zur Datenbankdatei: " & AktuellePfadDatenbank & Mandant & ".SQLITE hergestellt werden."
            Protokoll.WriteErrorEntry(Meldung)
            MessageBox.Show(Meldung)
            GoTo Aufraeumen
        End If

        Cursor.Current = Cursors.WaitCursor

        Dim dirinfo As New DirectoryInfo(AktuellePfadDatenbank)
        ' The bar counts every file in the folder, including the target and non-SQLite files,
        ' because each loop pass advances it by one.
        PBarFortschritt.Maximum = dirinfo.GetFiles().Length + 1
        PBarFortschritt.Value = 0
        PBarFortschritt.Visible = True
        LblPBarFortschritt.Text = "Zusammenführen..."
        LblPBarFortschritt.Refresh()

        Protokoll.WriteEntry("Es gibt insgesamt: " & dirinfo.GetFiles.Count.ToString & " Dateien im Ordner, die geprüft werden..", 999)
        Anzahl = 0
        For Each datei As System.IO.FileInfo In dirinfo.GetFiles

            ' The target itself is skipped by comparing upper-cased names, so it is never attached
            ' to itself; only files with a .SQLITE extension in any case are merged.
            If datei.Name.ToUpper <> Mandant & ".SQLITE" Then
                If datei.Extension.ToUpper = ".SQLITE" Then

                    ' dateiname is the upper-cased name without extension and becomes the schema
                    ' alias plus "DB", e.g. "Firma.sqlite" is attached as FIRMADB.
                    dateiname = datei.Name.ToUpper
                    dateiname = dateiname.Replace(".SQLITE", "")
                    Anzahl += 1
                    Protokoll.WriteEntry(Anzahl.ToString & ": Bearbeitet wird Dateiname: " & dateiname & " ----------------------------------------", 999)

                    cmdMaster.Dispose()
                    cmdMaster = New System.Data.SQLite.SQLiteCommand(SQLite_Tabellen)

                    ' Single quotes are doubled for the SQL string literal; on Windows the
                    ' separator replacement leaves backslashes unchanged.
                    cmdMaster.CommandText = "Attach '" & (AktuellePfadDatenbank & dateiname).Replace("'", "''").Replace("\", IO.Path.DirectorySeparatorChar) & ".SQLITE' AS " & dateiname & "DB;"
                    cmdMaster.ExecuteNonQuery()

                    ' sqlite_sequence is SQLite's internal table and is left out so it is not
                    ' copied by name.
                    TabellenSQL = "SELECT * FROM " & dateiname & "DB.sqlite_master where type='table' and name<>'sqlite_sequence'"

                    SQLiteFillDataset("ALLETABELLEN", 28, "", TabellenSQL, "", Nothing, Nothing)
                    For Each rowTab In SQLiteDataset.Tables("ALLETABELLEN").Rows
                        NameDB = rowTab("Name").ToString

                        ' Every source carries CS_FELDBEZEICHNUNGEN, so it is renamed per file,
                        ' e.g. FIRMA_FELDBEZEICHNUNGEN; other tables keep their names and so must
                        ' be unique across source files.
                        If NameDB = "CS_FELDBEZEICHNUNGEN" Then
                            NameDB = dateiname & "_FELDBEZEICHNUNGEN"
                        End If
                        ' CREATE TABLE AS SELECT copies columns and rows but no indexes, which is
                        ' why indexes are recreated from their stored SQL below.
                        cmdMaster.CommandText = "CREATE TABLE " & NameDB & " AS SELECT * FROM " & dateiname & "DB." & rowTab("Name").ToString & ";"
                        cmdMaster.ExecuteNonQuery()
                    Next

                    Protokoll.WriteEntry("Alle Tabellenreihen wurden übertragen - nun wird der Index angelegt.", 999)
                    TabellenSQL = "SELECT * FROM " & dateiname & "DB.sqlite_master WHERE Type = 'index'"

                    SQLiteFillDataset("INDIZES", 27, "", TabellenSQL, "", Nothing, Nothing)

                    For Each rowTab2 In SQLiteDataset.Tables("INDIZES").Rows

                        indexname = rowTab2("name").ToString
                        ' The new index name is IDX, a running number and the old name from its
                        ' first underscore on. For example, "T_ABC" with counter 3 becomes
                        ' "IDX3_ABC"; a name without one, such as "ABC", gets it put in front. The
                        ' counter is not reset per file, so names stay unique across all files.
                        If InStr(indexname, "_") = 0 Then indexname = "_" & indexname
                        indexname = Mid(indexname, InStr(indexname, "_"))
                        indexname = "IDX" & Index.ToString & indexname
                        Index += 1
                        ' Every occurrence of the old index name in the stored CREATE INDEX text
                        ' is replaced; the statement has no schema prefix, so it runs against the
                        ' tables in the target.
                        SQLCommand = rowTab2("sql").ToString
                        SQLCommand = SQLCommand.Replace(rowTab2("name").ToString, indexname)
                        SQLiteExecuteSQLNonQuery(SQLCommand, Nothing)

                    Next

                    Protokoll.WriteEntry("Alle Indizes wurden angelegt.", 999)

                    ' Detaching before the next attach keeps only one source attached at a time
                    ' and frees the alias for reuse.
                    cmdMaster.CommandText = "DETACH " & dateiname & "DB;"
                    cmdMaster.ExecuteNonQuery()

                    Protokoll.WriteEntry("Tabelle: " & dateiname & " wurde ausgeklinkt.", 999)
                End If

            End If
            ' Progress advances for every file, merged or skipped, and display errors are ignored.
            Try
                If PBarFortschritt.Value < PBarFortschritt.Maximum Then

                    PBarFortschritt.Value += 1
                    Refresh()
                End If
            Catch ex As Exception

            End Try
        Next
        PBarFortschritt.Refresh()
        Protokoll.WriteEntry("--------------------------------------------------------------------------", 999)
        Protokoll.WriteEntry("Alle Tabellen in eine Mastertabelle übertragen, alle Indizes angelegt.", 999)
        LblPBarFortschritt.Text = "aufräumen..."
        LblPBarFortschritt.Refresh()

        ' jetzt wird die CSID sauber durchnummeriert

        TabellenSQL = "select * from sqlite_master where type='table';"
        ' The target's own table list is read again to find every per-file label table created
        ' above.
        SQLiteFillDataset("TABELLEN", 27, "", TabellenSQL, "", Nothing, Nothing)
        Anzahl = 0
        PBarFortschritt.Value = 0
        ' Keeps Maximum at least 1 when the target has no tables.
        If SQLiteDataset.Tables("TABELLEN").Rows.Count < 1 Then
            PBarFortschritt.Maximum = 1
        Else
            PBarFortschritt.Maximum = SQLiteDataset.Tables("TABELLEN").Rows.Count
        End If
        Protokoll.WriteEntry("Datenbanktabelle: '1_ALLE_FELDBEZEICHNUNGEN' wird angelegt.", 999)

        For Each rowTab2 In SQLiteDataset.Tables("TABELLEN").Rows

            Tabelle = rowTab2("name").ToString.ToUpper
            If Tabelle.EndsWith("_FELDBEZEICHNUNGEN") = True Then
                ' The first label table creates 1_ALLE_FELDBEZEICHNUNGEN with its column layout,
                ' and later ones are appended; INSERT … SELECT * matches columns by position, so
                ' all label tables need the same column count and order.
                If Anzahl = 0 Then
                    ' The table name begins with a digit, so it is quoted wherever it is used.
                    cmdMaster.CommandText = "CREATE TABLE '1_ALLE_FELDBEZEICHNUNGEN' AS SELECT * FROM " & rowTab2("Name").ToString & ";"
                    cmdMaster.ExecuteNonQuery()

                Else
                    cmdMaster.CommandText = "INSERT INTO '1_ALLE_FELDBEZEICHNUNGEN' SELECT * FROM " & rowTab2("Name").ToString & ";"
                    cmdMaster.ExecuteNonQuery()
                End If
                Anzahl += 1
            End If
            Try
                If PBarFortschritt.Value < PBarFortschritt.Maximum Then PBarFortschritt.Value += 1
            Catch ex As Exception

            End Try
        Next

        Protokoll.WriteEntry("Tabelle '1_ALLE_FELDBEZEICHNUNGEN' wurde angelegt mit allen Werten.", 999)

        ' The rowid is read as CSZEILE so each row can be addressed during renumbering.
        TabellenSQL = "Select rowid as CSZEILE, * from '1_ALLE_FELDBEZEICHNUNGEN';"

        SQLiteFillDataset("TABELLEN", 27, "", TabellenSQL, "", Nothing, Nothing)
        PBarFortschritt.Value = 0
        PBarFortschritt.Maximum = SQLiteDataset.Tables("TABELLEN").Rows.Count + 1

        Protokoll.WriteEntry("Die Tabelle '1_ALLE_FELDBEZEICHNUNGEN' wird neu durchnummeriert bei insgesamt: " & SQLiteDataset.Tables("TABELLEN").Rows.Count.ToString & " Datenreihen...", 999)
        ' The index on TABELLE, FELD and CSID stays in the joined file for lookups there.
        SQLCommand = "CREATE INDEX TABELLEFELDCSID ON " & Chr(34) & "1_ALLE_FELDBEZEICHNUNGEN" & Chr(34) & "  (TABELLE,FELD,CSID ASC );"
        cmdMaster.CommandText = SQLCommand
        cmdMaster.ExecuteNonQuery()

        ' Anzahl is both the next CSID and the batch counter; updates are joined into one string
        ' and run every 1000, so the first batch holds rows 1 to 999 (Anzahl reaches 1000) and
        ' each later batch holds 1000.
        Anzahl = 1
        SQLCommand = ""
        For Each rowTab2 In SQLiteDataset.Tables("TABELLEN").Rows
            ' CSIDs are renumbered 1, 2, 3… in the order the rows were read. Each row is found by
            ' its rowid, since TABELLE, FELD and an old CSID can match a row renumbered before.
            SQLCommand += "Update '1_ALLE_FELDBEZEICHNUNGEN' set CSID=" & Anzahl.ToString & " where rowid=" & rowTab2("CSZEILE").ToString & ";"
            Anzahl += 1
            ' The bar is redrawn only every tenth row.
            If Anzahl Mod 10 = 0 Then
                If PBarFortschritt.Maximum >= Anzahl Then
                    PBarFortschritt.Value = Anzahl
                    Refresh()
                End If
            End If
            If Anzahl Mod 1000 = 0 Then
                cmdMaster.CommandText = SQLCommand
                cmdMaster.ExecuteNonQuery()
                Protokoll.WriteEntry(Anzahl.ToString, 999)
                SQLCommand = ""
            End If
        Next

        ' Runs the statements left over after the last full batch, e.g. 2500 rows leave rows 2000
        ' to 2500 here.
        If Not SQLCommand = "" Then
            cmdMaster.CommandText = SQLCommand
            cmdMaster.ExecuteNonQuery()
            SQLCommand = ""
        End If

        Protokoll.WriteEntry("Alle CSID Daten sind neu durchnummeriert.", 999)

' Reached by every early exit and by the normal end; each dispose and close has its own Try, so
' one failure does not skip the rest.
Aufraeumen:
        Cursor.Current = Cursors.Default
        Protokoll.WriteEntry("Datenbank wird geschlossen.", 999)

        Try
            If IsNothing(cmdMaster) = False Then cmdMaster.Dispose()
        Catch ex As Exception

        End Try
        Try
            SQLite_Tabellen.Close()
        Catch ex As Exception

        End Try
        Try
            SQLite_Tabellen.Dispose()
        Catch ex As Exception

        End Try
        PBarFortschritt.Visible = False
        LblPBarFortschritt.Text = "Join fertig"

    End Sub

    Private Sub FrmHauptform_Shown(sender As Object, e As EventArgs) Handles Me.Shown


        ' Sets the licence label first, either to no licence, to a demo with its end date, or to a
        ' full licence with its end date.
        If CSProgrammLizenz.LizenzIstGueltig = False Then
            LblLizenz.Text = "KEINE LIZENZ"
        Else

            If CSProgrammLizenz.IST_DEMOVERSION = True Then
                LblLizenz.Text = "DEMO (" & CSProgrammLizenz.LizenzEndeDatum.ToShortDateString & ")"
            Else
                LblLizenz.Text = "Lizenz (" & CSProgrammLizenz.LizenzEndeDatum.ToShortDateString & ")"
            End If
        End If

        ' Start parameter "j" runs the join unattended; PerformClick runs the click handler
        ' synchronously, and Programm_beenden is called only after the handler returns.
        If ProgrammStartParameterHashTable.ContainsKey("j") = True Then
            Protokoll.WriteEntry("Automatikmodus: Join wird geklickt.", 999)

            FrmLogin.Hide()
            FrmSplashScreen.Hide()


            Call Cmd_JoinTabellen.PerformClick()
            Programm_beenden()

        End If

        ' Start parameter "m" runs steps 1 to 5 in order, each step's handler finishing before the
        ' next click; the selection from "a" is set after step 1 and before step 2.
        If ProgrammStartParameterHashTable.ContainsKey("m") = True Then
            Protokoll.WriteEntry("Automatikmodus: 1 wird geklickt.", 999)

            FrmLogin.Hide()
            FrmSplashScreen.Hide()
            Call Cmd1_Auslesen.PerformClick()
            If ProgrammStartParameterHashTable.ContainsKey("a") = True Then
                Protokoll.WriteEntry("Automatikmodus: Auswahl: " & ProgrammStartParameterHashTable("a").ToString & " wird geladen", 999)

                ' CInt throws on a non-numeric "a" value, and numbers other than 1 to 4 leave the
                ' combo box unchanged.
                Select Case CInt(ProgrammStartParameterHashTable("a"))

                    Case 1
                        ComboTabellenauswahl.Text = "1 laden"
                    Case 2
                        ComboTabellenauswahl.Text = "2 laden"

                    Case 3
                        ComboTabellenauswahl.Text = "3 laden"

                    Case 4
                        ComboTabellenauswahl.Text = "4 laden"

                End Select

            End If

            Protokoll.WriteEntry("Automatikmodus: 2 wird geklickt.", 999)
            Call Cmd2_DatenbankAnlegen.PerformClick()

            Protokoll.WriteEntry("Automatikmodus: 3 wird geklickt.", 999)
            Call Cmd3_TabellenAnlegen.PerformClick()

            Protokoll.WriteEntry("Automatikmodus: 4 wird geklickt.", 999)
            Call Cmd4_FelderAnlegen.PerformClick()

            Protokoll.WriteEntry("Automatikmodus: 5 wird geklickt.", 999)
            Call Cmd5_DatenAuslesen.PerformClick()

            Protokoll.WriteEntry("Automatikmodus: Programm wird beendet", 999)

            Programm_beenden()
        End If

    End Sub

    ''' <summary>
    ''' Saves settings only when LblMandant contains a colon, under a current-user subkey named
    ''' after the client text that follows it.
    ''' </summary>
    Sub Werte_in_Registry_Speichern()

        Dim StrMandant As String

        StrMandant = LblMandant.Text
        If InStr(StrMandant, ":") > 0 Then
            StrMandant = Mid(StrMandant, InStr(StrMandant, ":") + 1).Trim

            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allerex\BPBackup2SQL\" & StrMandant, "DBSQLITE", TxtDBSQLite.Text)
            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allerex\BPBackup2SQL\" & StrMandant, "TEMPDOKORDNER", TxtTempDokOrdner.Text)
            ' Checkbox states are stored as the strings "1" or "0", not as numbers.
            If ChkOptionOhneLtzAend.Checked = True Then
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allerex\BPBackup2SQL\" & StrMandant, "OPTIONOHNELTZAEND", "1")
            Else
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allerex\BPBackup2SQL\" & StrMandant, "OPTIONOHNELTZAEND", "0")
            End If

            If ChkOptionMirror.Checked = True Then
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allerex\BPBackup2SQL\" & StrMandant, "OPTIONMIRROR", "1")
            Else
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allerex\BPBackup2SQL\" & StrMandant, "OPTIONMIRROR", "0")
            End If
        End If
    End Sub

End Class
