' A maintenance form for SQLite databases. Choosing a folder lists its .sqlite files, choosing a
' file connects to it and lists its tables, and choosing a table writes a select query into the
' query box and triggers a preview. The preview fills the shared SQLiteDataset and binds it to the
' grid. The CSV export reloads the chosen table into that same dataset before writing it. Free SQL
' statements, one per line, run only after the unlock panel has turned light green through the
' password dialog, and closing the form saves its fields and takes down the shared SQLite_Tabellen
' object step by step.
Imports System.IO

Public Class FrmEinstReorgSQLite
    ''' <summary>
    ''' Hands the folder path to the shell through Process.Start, so the folder opens in the
    ''' system's file browser; the existence check keeps a missing path from reaching the shell.
    ''' </summary>
    Private Sub CmdcsvOrdnerÖffnen_Click(sender As Object, e As EventArgs) Handles CmdcsvOrdnerÖffnen.Click
        Dim OrdnerStartInfo As New System.Diagnostics.ProcessStartInfo
        If Not Directory.Exists(TxtSQLite_CSVExportOrdner.Text) Then
            MessageBox.Show("Das Verzeichnis existiert nicht.")
            Exit Sub
        End If
        OrdnerStartInfo.FileName = TxtSQLite_CSVExportOrdner.Text
        OrdnerStartInfo.WindowStyle = ProcessWindowStyle.Normal
        Process.Start(OrdnerStartInfo)
    End Sub

    ''' <summary>
    ''' Saves the form's fields under "APPPARAMETER" first, then closes, shuts down and disposes
    ''' SQLite_Tabellen, each step in its own Try so an exception in one does not skip the later
    ''' ones, and finally sets the reference to Nothing.
    ''' </summary>
    Private Sub FrmEinstReorgSQLite_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Pure_Formularfelder_Schreiben(Me, "APPPARAMETER", Nothing, Nothing)
        Try
            If Not IsNothing(SQLite_Tabellen) Then
                SQLite_Tabellen.Close()
            End If
        Catch ex As Exception

        End Try
        Try
            If Not IsNothing(SQLite_Tabellen) Then
                SQLite_Tabellen.Shutdown()
            End If
        Catch ex As Exception

        End Try
        Try
            If Not IsNothing(SQLite_Tabellen) Then
                SQLite_Tabellen.Dispose()
            End If
        Catch ex As Exception

        End Try
        Try
            SQLite_Tabellen = Nothing
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Logs the call, puts the warning text into the hint label and makes the grid read-only with
    ''' no insert row, so the preview cannot change data through the grid.
    ''' </summary>
    Private Sub FrmEinstReorgSQLite_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Protokoll.WriteEntry("Modul: Einstellungen->Wartung SQLite wurde aufgerufen", 999)
        Meldung = "Hier haben Sie die Möglichkeit direkte SQL Abfragen an die Datenbank zu schicken." & vbCrLf
        Meldung += "Das ist nur im äussersten Notfall - und nur nach Anfrage bei Allerex sinnvoll - denn hier kann mit einem falschen Befehl die Datenbank komplett gelöscht werden!" & vbCrLf
        Meldung += "Mehrere SQL Befehle durch 'Zeilenumbruch' voneinander trennen!" & vbCrLf
        Meldung += "NUR NACH AUFFORDERUNG ANWENDEN!"
        LblSQLiteStatementHinweis.Text = Meldung
        DGVSQLite.AllowDeleting = False
        DGVSQLite.AllowEditing = False
        DGVSQLite.ShowInsertRow = False
    End Sub

    Private Sub CmdExportieren_Click(sender As Object, e As EventArgs) Handles CmdExportieren.Click
        Dim Tabellenname, ZielExportDatei As String
        Tabellenname = ""
        ZielExportDatei = ""
        If TxtSQLite_CSVExportOrdner.Text.Length = 0 Then
            MessageBox.Show("Kein Zielordner angegeben.")
            Exit Sub
        End If

        If Not Directory.Exists(TxtSQLite_CSVExportOrdner.Text) Then
            MessageBox.Show("Den Zielordner: " & TxtSQLite_CSVExportOrdner.Text & " gibt es nicht.")
            Exit Sub
        End If

        If IsNothing(LBox_SQLitetabellen.SelectedItem) Then
            MessageBox.Show("Bitte erst eine Tabelle aus der Liste auswählen!")
            Exit Sub
        End If
        Tabellenname = LBox_SQLitetabellen.SelectedItem.ToString
        ' Loads the selected table into the shared SQLiteDataset under its own name with no query
        ' text; ExportDataSet2CSV below reads this table, and the row count in the success message
        ' comes from it too.
        SQLiteFillDataset(Tabellenname, 999, "", "", "", Nothing, Nothing)
        ZielExportDatei = TxtSQLite_CSVExportOrdner.Text.Trim
        ' Adds a backslash unless the path already ends in "/" or "\"; the "/" test uses the
        ' trimmed copy and the "\" test uses the raw box text. Example: folder "C:\Export" and
        ' table Kunden give "C:\Export\" and then "C:\Export\Kunden.csv".
        If Microsoft.VisualBasic.Strings.Right(ZielExportDatei, 1) <> "/" And Microsoft.VisualBasic.Strings.Right(TxtSQLite_CSVExportOrdner.Text, 1) <> "\" Then
            TxtSQLite_CSVExportOrdner.Text += "\"
            ZielExportDatei = TxtSQLite_CSVExportOrdner.Text
        End If
        ' Stores the folder, including any backslash just added to the box, in the form's saved
        ' parameters before the export runs.
        Pure_Formularfelder_Schreiben(Me, "APPPARAMETER", Nothing, Nothing)
        ZielExportDatei += Tabellenname & ".csv"
        ' An existing file is deleted only after the user confirms; the default button is No, and
        ' a failed delete stops the export and shows the exception text.
        If File.Exists(ZielExportDatei) Then
            If MessageBox.Show("Die CSV Datei gibt es bereits - überschreiben?", "überschreiben?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                Exit Sub
            End If
            Try
                File.Delete(ZielExportDatei)
            Catch ex As Exception
                Meldung = "Die Datei konnte nicht gelöscht werden: " & ex.Message
                MessageBox.Show(Meldung)
                Exit Sub
            End Try
        End If
        ' Writes with ";" as the separator; a False result shows a generic error, while success
        ' reports the table name and its row count.
        If Not ExportDataSet2CSV(SQLiteDataset, Tabellenname, ";", ZielExportDatei, True) Then
            Meldung = "Fehler beim Export der Tabelle."
        Else
            Meldung = "Tabelle: " & Tabellenname & " wurde korrekt exportiert." & vbCrLf
            Meldung += SQLiteDataset.Tables(Tabellenname).Rows.Count.ToString & " Datensätze"
        End If
        MessageBox.Show(Meldung)
        ' Disposes the exported DataTable once the message has been closed.
        SQLiteDataset.Tables(Tabellenname).Dispose()
    End Sub

    ''' <summary>
    ''' The wait cursor covers only the dialog setup and is reset before ShowDialog; cancelling
    ''' leaves the box text unchanged, and the dialog is disposed in both cases.
    ''' </summary>
    Private Sub CmdSQLite_CSVExportOrdner_Click(sender As Object, e As EventArgs) Handles cmdSQLite_CSVExportOrdner.Click
        Dim myCommonDialog As New FolderBrowserDialog
        Cursor.Current = Cursors.WaitCursor
        myCommonDialog.ShowNewFolderButton = True
        If Len(TxtSQLite_CSVExportOrdner.Text) > 0 Then
            Try ' es konnte sein, dass der Pfad nicht mehr stimmt
                myCommonDialog.SelectedPath = TxtSQLite_CSVExportOrdner.Text
            Catch ex As Exception

            End Try
        End If
        Cursor.Current = Cursors.Default
        If myCommonDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            TxtSQLite_CSVExportOrdner.Text = myCommonDialog.SelectedPath
        End If
        myCommonDialog.Dispose()
    End Sub

    ''' <summary>
    ''' Runs the text of the query box and shows the result in the grid, filed under the selected
    ''' table's name; an empty or blank query box does nothing at all.
    ''' </summary>
    Private Sub CmdVorschau_Click(sender As Object, e As EventArgs) Handles CmdVorschau.Click
        Dim sqlStatement As String
        Dim rowCount As Integer
        Dim tablename As String
        Dim columnName As String
        Dim columnType As String
        Dim maxlength As Integer
        Dim columnCount As Integer
        If txtSQLQuery.Text.Trim <> "" Then
            If IsNothing(LBox_SQLitetabellen.SelectedItem) Then
                MessageBox.Show("Bitte erst eine Tabelle aus der Liste auswählen!")
                Exit Sub
            End If
            Try
                tablename = LBox_SQLitetabellen.SelectedItem.ToString
            Catch ex As Exception
                MessageBox.Show("Der Tabname kann nicht aufgelöst werden - es sollte eigentlich der Name aus der Liste sein: " & ex.Message)
                Exit Sub
            End Try

            Try ' Tabelle entleeren falls Daten vorhanden waren
                ' Disposes any earlier result stored under this name before refilling; the empty
                ' Catch also absorbs the case where nothing is stored yet.
                If tablename <> "" AndAlso Not IsNothing(SQLiteDataset.Tables(tablename)) Then
                    SQLiteDataset.Tables(tablename).Dispose()
                End If
            Catch ex As Exception
            End Try
            Try
                ' The total count feeds only the grid header; if it fails the header shows 0 as
                ' the total, e.g. "Kunden: 10 / 0 Datensätze in 3 Spalten".
                rowCount = SQLiteGetRecordcount(tablename, "")
            Catch ex As Exception
                rowCount = 0
            End Try

            Try


                sqlStatement = txtSQLQuery.Text
                ' Folds a multi-line query into one line: CR is removed and LF becomes a space, so
                ' "select *" CRLF "from t" turns into "select * from t".
                sqlStatement = Replace(sqlStatement, vbCr, "")
                sqlStatement = Replace(sqlStatement, vbLf, " ")
                ' The result is stored under the selected table's name whatever the query reads,
                ' so a query on another table still appears under the selected name.
                SQLiteFillDataset(tablename, 999, "", sqlStatement, "", Nothing, Nothing)

                ' Nothing here means the fill produced no table under that name; the message shows
                ' the statement that was sent.
                If IsNothing(SQLiteDataset.Tables(tablename)) Then
                    MessageBox.Show("Da stimmt was nicht mit dem SQL Ausdruck: " & Chr(13) & Chr(10) & sqlStatement & Chr(13) & Chr(10) & "Der Ausdruck hat ein 'nothing' zurückgegeben.")
                    Exit Sub
                End If
                ' Each column is renamed for display as Name(Type), with the MaxLength added for
                ' strings. For example, Id as Int64 becomes "Id(Int64)" and Name as a string of 50
                ' becomes "Name(String 50)". Fill leaves MaxLength at -1, so the lengths come from
                ' the query's schema.
                Dim schema As DataTable = SQLiteDataAdapter(999).FillSchema(New DataTable, SchemaType.Source)
                For Each columnItem As DataColumn In SQLiteDataset.Tables(tablename).Columns
                    columnType = columnItem.DataType.ToString
                    columnType = Replace(columnType, "System.", "")
                    ' When the schema has no column of that name, If() falls back to the filled
                    ' column itself, so a string column then shows its own MaxLength, e.g.
                    ' "Name(String -1)".
                    maxlength = If(schema.Columns(columnItem.ColumnName), columnItem).MaxLength

                    columnName = columnItem.ColumnName & "("
                    columnName += columnType
                    If columnType.ToLower = "string" Then
                        columnName += " " & maxlength.ToString
                    End If
                    columnName += ")"
                    ' The rename changes the DataTable held in the shared dataset, so these
                    ' display names remain until that table is filled again.
                    columnItem.ColumnName = columnName
                Next
                DGVSQLite.DataSource = SQLiteDataset.Tables(tablename)
                DGVSQLite.AutoBinding = True
                DGVSQLite.ShowTotalRow = False
                DGVSQLite.ShowStatusRow = False
                DGVSQLite.HeaderText = tablename
                columnCount = SQLiteDataset.Tables(tablename).Columns.Count
                ' Example: table Kunden, 10 rows returned out of 250, 3 columns gives "Kunden: 10
                ' / 250 Datensätze in 3 Spalten".
                DGVSQLite.HeaderText = tablename.Trim & ": " & SQLiteDataset.Tables(tablename).Rows.Count.ToString & " / " & rowCount.ToString & " Datensätze in " & columnCount.ToString & " Spalten"
            Catch ex As Exception
                MessageBox.Show("Da stimmt was nicht mit dem SQL Ausdruck: " & Chr(13) & Chr(10) & sqlStatement & Chr(13) & Chr(10) & ex.Message)
            End Try
        End If
    End Sub

    Private Sub CmdSQLiteStatement_Click(sender As Object, e As EventArgs) Handles CmdSQLiteStatement.Click
        Dim sqlQuery As String
        Dim sqlStatements() As String
        ' The light green colour is set by PanelSQLFreischaltung_DoubleClick after the password
        ' dialog returns OK.
        If PanelSQLFreischaltung.BackColor <> Color.LightGreen Then
            MessageBox.Show("Für diese Aktion ist ein Freischaltcode von Allerex notwendig!")
            Exit Sub
        End If
        ' Kopieren in einen String
        sqlQuery = TxtSQLliteStatement.Text.Trim
        If sqlQuery = "" Then
            MessageBox.Show("Kein SQLStatement hinterlegt.")
            Exit Sub
        End If
        ' The appended CRLF makes the split below end with an empty piece, which the confirmation
        ' count includes but the loop skips. Example: "A" CRLF "B" becomes "A\r", "B\r", "", so
        ' three are counted and two run.
        If Not sqlQuery.EndsWith(Chr(13) & Chr(10)) Then
            sqlQuery += Chr(13) & Chr(10)
        End If
        ' Vereinzeln in den Array
        sqlStatements = sqlQuery.Split(Chr(10))
        If sqlStatements.Length = 0 Then
            MessageBox.Show("Kein SQLStatement hinterlegt.")
            Exit Sub
        End If
        For sZeile As Integer = 0 To sqlStatements.Length - 1
            ' Strips leftover CR and LF from each piece and turns double quotes into single ones,
            ' so name = "x" is sent as name = 'x'.
            sqlStatements(sZeile) = Replace(sqlStatements(sZeile), Chr(13), "")
            sqlStatements(sZeile) = Replace(sqlStatements(sZeile), Chr(10), "")
            sqlStatements(sZeile) = Replace(sqlStatements(sZeile), """", "'")
        Next
        ' Sicherheitsabfrage
        Meldung = "Es wurden insgesamt: " & sqlStatements.Length & " SQL Abfragen gefunden." & vbCrLf
        Meldung += "Sollen diese wirklich ausgeführt werden?"
        Protokoll.WriteEntry(Meldung, 999)
        ' Any answer other than No runs the statements; No is the default button, so pressing
        ' Enter cancels.
        If MessageBox.Show(Meldung, "SQL Statements ausführen?", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) <> DialogResult.No Then
            ' Abarbeitung der Statements
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntryProcedure("SQLStatements: Ja wurde angeklickt.", 999)
            End If
            ' Statements run one by one in list order; the single Try around the loop ends it at
            ' the first exception, and the summary message below is shown either way.
            Try
                For Each sQuery As String In sqlStatements
                    sqlQuery = sQuery
                    If sqlQuery.Trim.Length = 0 Then
                        Continue For
                    End If
                    Meldung = "Folgendes SQL Statement wird nun ausgeführt:" & vbCrLf
                    Meldung += sqlQuery
                    ' Each statement is logged before it runs, so the log's last entry shows which
                    ' statement was being attempted.
                    Protokoll.WriteEntry(sqlQuery, 999)
                    SQLiteExecuteSQLNonQuery(sqlQuery, Nothing)
                Next
            Catch ex As Exception
            End Try
            ' Only this first line goes to the log; the hint about checking the log is added
            ' afterwards for the message box alone.
            Meldung = "Alle SQL Statements wurden ausgeführt" & vbCrLf
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry(Meldung, 999)
            End If
            Meldung += "Prüfen Sie das Protokoll auf eventuelle Fehler."
            MessageBox.Show(Meldung)
        End If


    End Sub

    Private Sub LBox_SQLitetabellen_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LBox_SQLitetabellen.SelectedIndexChanged
        ' The placeholder entry is ignored. A real table resets the limit to 10, writes e.g.
        ' Select * from 'Kunden' limit 10; and clicks the preview button.
        If IsNothing(LBox_SQLitetabellen.SelectedItem) Then
            Exit Sub
        End If
        If LBox_SQLitetabellen.SelectedItem.ToString.Trim = "<KEINE TABELLEN GEFUNDEN>" Then
            Exit Sub
        End If
        TxtSQLiteExportLimiter.Text = "10"
        Try
            txtSQLQuery.Text = "Select * from '" & LBox_SQLitetabellen.SelectedItem.ToString.Trim & "' limit " & TxtSQLiteExportLimiter.Text & ";"
        Catch ex As Exception

        End Try

        ' Beispieltabellen anzeigen
        CmdVorschau.PerformClick()
    End Sub

    Private Sub TxtSQLiteDBOrdner_TextChanged(sender As Object, e As EventArgs) Handles TxtSQLiteDBOrdner.TextChanged
        Dim myDBDir As DirectoryInfo
        ' Runs on every change to the path text; a path that does not exist clears the file list,
        ' and only the folder's top level is read, not its subfolders.
        If Not Directory.Exists(TxtSQLiteDBOrdner.Text) Then
            LBoxSQLiteDateien.Items.Clear()
            Exit Sub
        End If
        myDBDir = New DirectoryInfo(TxtSQLiteDBOrdner.Text)
        LBoxSQLiteDateien.Items.Clear()
        For Each FileItem As FileInfo In myDBDir.GetFiles
            If FileItem.Extension.ToLower = ".sqlite" Then
                ' The seven characters removed are ".sqlite". The extension match ignores case, so
                ' "Daten.SQLite" is listed as "Daten".
                LBoxSQLiteDateien.Items.Add(Microsoft.VisualBasic.Strings.Left(FileItem.Name, FileItem.Name.Length - 7))
            End If
        Next

    End Sub

    Private Sub LBoxSQLiteDateien_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LBoxSQLiteDateien.SelectedIndexChanged
        Dim tbNames As HashSet(Of String)
        LBox_SQLitetabellen.Items.Clear()
        Try
            ' The ToString call serves only as a test: with nothing selected it throws, and the
            ' handler logs and returns with the table list already cleared.
            LBoxSQLiteDateien.SelectedItem.ToString()
        Catch ex As Exception
            If Not IsNothing(Protokoll) Then
                Protokoll.WriteEntry("Fehler beim Erkennen der Zialdatenbankdatei: " & ex.Message, 999)
            End If
            Exit Sub
        End Try
        ' The listed file itself is opened, whatever the case of its extension.
        SQLiteConnectToDatabase(Directory.GetFiles(TxtSQLiteDBOrdner.Text, LBoxSQLiteDateien.SelectedItem.ToString & ".*").First(Function(Datei) Path.GetExtension(Datei).ToLower = ".sqlite"), False)
        ' Table names arrive as a HashSet, so each name is listed once, in the set's enumeration
        ' order.
        tbNames = SQLite_GetAllTableNames()
        For Each tName As String In tbNames
            LBox_SQLitetabellen.Items.Add(tName)
        Next
        If LBox_SQLitetabellen.Items.Count = 0 Then ' Wenn keine Tabellen gefunden wurden
            ' This text must match the check in LBox_SQLitetabellen_SelectedIndexChanged, which
            ' ignores the entry.
            LBox_SQLitetabellen.Items.Add("<KEINE TABELLEN GEFUNDEN>")
        End If

    End Sub

    Private Sub CmdLimiter_Click(sender As Object, e As EventArgs) Handles CmdLimiter.Click

    End Sub

    ''' <summary>
    ''' The work is done in MouseDown rather than Click so that e.Clicks can tell a single press,
    ''' which only writes the query, from a double press, which also runs the preview. Val turns the
    ''' limit into a number: "25" adds "limit 25", while "0", an empty box or "abc" give 0 and no
    ''' limit clause.
    ''' </summary>
    Private Sub CmdLimiter_MouseDown(sender As Object, e As MouseEventArgs) Handles CmdLimiter.MouseDown
        If IsNothing(LBox_SQLitetabellen.SelectedItem) Then
            Exit Sub
        End If
        If Val(TxtSQLiteExportLimiter.Text) = 0 Then
            txtSQLQuery.Text = "Select * from '" & LBox_SQLitetabellen.SelectedItem.ToString.Trim & "';"
        Else
            txtSQLQuery.Text = "Select * from '" & LBox_SQLitetabellen.SelectedItem.ToString.Trim & "' limit " & TxtSQLiteExportLimiter.Text & ";"
        End If
        If e.Clicks = 2 Then
            CmdVorschau.PerformClick()
        End If

    End Sub

    Private Sub CmdNoLimit_Click(sender As Object, e As EventArgs) Handles CmdNoLimit.Click

    End Sub

    Private Sub CmdNoLimit_MouseDown(sender As Object, e As MouseEventArgs) Handles CmdNoLimit.MouseDown
        If IsNothing(LBox_SQLitetabellen.SelectedItem) Then
            Exit Sub
        End If
        ' Setting the limit to 0 keeps the box in step with a query that has no limit; as with
        ' CmdLimiter, a double press also runs the preview.
        TxtSQLiteExportLimiter.Text = "0"
        txtSQLQuery.Text = "Select * from '" & LBox_SQLitetabellen.SelectedItem.ToString.Trim & "';"
        ' Beispieltabellen anzeigen
        If e.Clicks = 2 Then
            CmdVorschau.PerformClick()
        End If
    End Sub

    Private Sub PanelSQLFreischaltung_DoubleClick(sender As Object, e As EventArgs) Handles PanelSQLFreischaltung.DoubleClick
        ' Sets the dialog's hint label before showing it. An OK result turns the panel light
        ' green, and the colour stays for as long as this form instance is open, so later
        ' statement runs need no new password. The dialog is disposed whatever the result.
        FrmPasswordInputBox.lblKennwortVorgabe.Text = "****"
        If FrmPasswordInputBox.ShowDialog = DialogResult.OK Then
            PanelSQLFreischaltung.BackColor = Color.LightGreen
        End If
        Try
            FrmPasswordInputBox.Dispose()
        Catch ex As Exception

        End Try
    End Sub
End Class
