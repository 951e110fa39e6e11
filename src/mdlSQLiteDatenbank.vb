' Keeps one shared System.Data.SQLite connection, SQLite_Tabellen, and wraps it with helpers that
' open it, fill tables of a shared DataSet, run statements and scalar queries, build schema
' objects (tables, columns, indexes, triggers) and read and write a name/value parameter table.
' Many helpers take an optional connection and fall back to SQLite_Tabellen, so
' SQLiteConnectToDatabase must succeed before they are used. The module flag SQLite_EXECUTE
' loosely serializes commands: many helpers poll it, set it while their command runs and clear it
' afterwards. Database errors are caught, written to Protokoll when it exists and turned into
' False, 0 or a fallback value; some paths also show message boxes. SQLite_Check_Appdata_Table
' uses the table and field helpers to prepare the table that SQLiteGetProgrammParameter and
' SQLiteSetProgrammParameter work on.
Imports System.Data.SQLite
Imports System.Threading

Module mdlSQLiteDatenbank
    Public Const SQLiteDataAdapter_AlleFelderExist = 901
    ''' <summary>
    ''' Key that SQLiteGetProgrammParameter passes to Text_Entschluesseln when it reads a PASSWORD
    ''' value.
    ''' </summary>
    Public Const SQLitePROTECTIONKEY As String = "<PROTECTION-KEY>"
    ''' <summary>
    ''' Shared connection opened by SQLiteConnectToDatabase. Every helper whose SQLiteCON argument
    ''' is Nothing falls back to it, and several helpers use it directly even when another
    ''' connection is passed.
    ''' </summary>
    Public SQLite_Tabellen As SQLiteConnection
    Public SQLiteCmd As SQLiteCommand
    ''' <summary>
    ''' The upper bound is 1000, so valid slot numbers run from 0 to 1000. SQLiteFillDataset
    ''' disposes and replaces the adapter in a slot on each call, so reusing a slot drops the
    ''' previous adapter.
    ''' </summary>
    Public SQLiteDataAdapter(1000) As SQLiteDataAdapter
    ''' <summary>
    ''' Default target of SQLiteFillDataset. Its tables are keyed by name, so two callers that use
    ''' the same table name overwrite each other's rows.
    ''' </summary>
    Public SQLiteDataset As New DataSet
    Public SQLiteCSB As SQLiteConnectionStringBuilder
    Public SQLiteZeilenReader As SQLiteDataReader
    ''' <summary>
    ''' Refreshed after each successful SQLiteExecuteSQLNonQuery from last_insert_rowid on the
    ''' shared connection. SQLite keeps that value across statements that insert nothing, so after
    ''' an UPDATE or DELETE it still holds the id of the last earlier insert.
    ''' </summary>
    Public SQLite_LastInsertedId As Long = 0
    ''' <summary>
    ''' Busy flag shared by the command helpers. Each one waits while it is True, sets it before
    ''' running its command and clears it afterwards. The wait gives up after 500 polls of 10 ms,
    ''' about 5 seconds, and the caller then proceeds anyway.
    ''' </summary>
    Public SQLite_EXECUTE As Boolean = False
    ''' <summary>
    ''' Poll counter that SQLiteGetIDVALUE and SQLiteExecuteQueryWithParameter use instead of a
    ''' local variable; both reset it to 0 before and after waiting.
    ''' </summary>
    Public SQLite_EXECUTE_COUNTER As Long = 0
    Public SQLite_FILL As Boolean = False
    ''' <summary>
    ''' Selects whether SQLiteSQL_UpdateOrInsert_Hash builds an UPDATE or an INSERT statement.
    ''' </summary>
    Public Enum SQLiteUorI_ENUM
        UPDATE = 0
        INSERT = 1
    End Enum
    ''' <summary>
    ''' Value kinds for columns and parameters. INTEGER, REAL and TEXT map to SQLite column types.
    ''' In the parameter table, BLOB and PASSWORD are kept in the STRINGVALUE text column, and
    ''' PASSWORD values are decrypted on read.
    ''' </summary>
    Public Enum SQLiteFeldtypen
        [INTEGER] = 0
        BLOB = 1
        TEXT = 2
        REAL = 3
        PASSWORD = 4
    End Enum
    ''' <summary>
    ''' Both retry settings are clamped to the range 1..10 each time SQLiteConnectToDatabase runs,
    ''' so any out-of-range value stored here is corrected there.
    ''' </summary>
    Public SQLiteRetryConnectAttempt As Integer = 10
    Public SQLiteRetryConnectWaitTimeInSeconds As Integer = 5
    ''' <summary>
    ''' Receives the result of SQLiteExecuteQueryWithParameter when SQLiteSQL_UpdateOrInsert_Hash
    ''' calls it, so its callers can read Result and Message afterwards.
    ''' </summary>
    Public SQLiteEQWP As SQLiteExecuteQueryWithParameterResult
    Structure SQLiteExecuteQueryWithParameterResult
        Dim Result As Boolean
        Dim Message As String
        Dim ID As Long
    End Structure
    ''' <summary>
    ''' Fills DatasetBezeichnung (SQLiteDataset when none is given) with a table named
    ''' DatasetTablename, or Tabellenname when that is empty, using the adapter in slot
    ''' DataAdapterNummer. Logs and returns False on failure; a failed Remove also shows a message
    ''' box.
    ''' </summary>
    Public Function SQLiteFillDataset(Tabellenname As String, DataAdapterNummer As Integer, Optional WhereKlausel As String = "", Optional SQL_Ausdruck As String = "", Optional DatasetTablename As String = "", Optional SQLiteCON As SQLiteConnection = Nothing, Optional DatasetBezeichnung As DataSet = Nothing) As Boolean
        Dim SQL As String
        Dim Kommando As SQLiteCommand
        Dim Zeile As Integer = 0
        Dim EX_COUNT As Integer = 0

        ' With both defaults in place, the fill reads through SQLite_Tabellen into SQLiteDataset.
        If IsNothing(SQLiteCON) Then SQLiteCON = SQLite_Tabellen
        If IsNothing(DatasetBezeichnung) Then DatasetBezeichnung = SQLiteDataset

        ' A full SQL_Ausdruck wins, and WhereKlausel is then ignored. Otherwise WhereKlausel is
        ' appended verbatim and must carry its own WHERE keyword; "WHERE CSID=5" on table KUNDEN
        ' gives "Select * From KUNDEN WHERE CSID=5;".
        If SQL_Ausdruck = "" Then
            SQL = "Select * From " & Tabellenname
            If WhereKlausel <> "" Then
                SQL = SQL & " " & WhereKlausel
            End If
        Else
            SQL = SQL_Ausdruck
        End If
        ' Ensures exactly one trailing semicolon; a statement that already ends with ";" is left
        ' unchanged.
        If Right(SQL, 1) <> ";" Then
            SQL = SQL & ";"
        End If
        Kommando = New SQLiteCommand(SQL, SQLiteCON)

        ' The old adapter in this slot is disposed first. Errors from Dispose are ignored because
        ' the slot is overwritten either way.
        If Not IsNothing(SQLiteDataAdapter(DataAdapterNummer)) Then
            Try
                SQLiteDataAdapter(DataAdapterNummer).Dispose()
            Catch ex As Exception

            End Try
        End If
        SQLiteDataAdapter(DataAdapterNummer) = New SQLiteDataAdapter(Kommando)

        ' Removing the existing DataTable makes Fill build a fresh table. Otherwise Fill would
        ' merge the new rows into the old table.
        Try
            If DatasetTablename <> "" Then
                If DatasetBezeichnung.Tables.Contains(DatasetTablename) Then
                    DatasetBezeichnung.Tables.Remove(DatasetTablename)
                End If
            Else
                If DatasetBezeichnung.Tables.Contains(Tabellenname) Then
                    DatasetBezeichnung.Tables.Remove(Tabellenname)
                End If
            End If
        Catch ex As Exception
            Meldung = "Fehler bei SQLiteFillDataset: Remove: " & vbCrLf & ex.Message & vbCrLf & GetCallingProcedure()
            Try
                If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry("SQLiteFillDataset: " & Meldung)
            Catch
            End Try
            MsgBox(Meldung)
            Return False
        End Try

        ' Retry loop. Only a successful Fill leaves it through Exit While; every failure either
        ' continues the loop or returns False.
        While (True)
            Zeile = 0
            ' Waits for the busy flag, at most 500 × 10 ms, and then takes the flag even if
            ' another caller still holds it.
            While SQLite_EXECUTE = True And Zeile < 500
                System.Threading.Thread.Sleep(10)
                Zeile = Zeile + 1
            End While
            SQLite_EXECUTE = True
            Try
                If DatasetTablename <> "" Then
                    SQLiteDataAdapter(DataAdapterNummer).Fill(DatasetBezeichnung, DatasetTablename)
                Else
                    SQLiteDataAdapter(DataAdapterNummer).Fill(DatasetBezeichnung, Tabellenname)
                End If
                SQLite_EXECUTE = False
                Exit While
            Catch ex As Exception
                ' The flag is released before the retry decision, so the next pass does not wait
                ' on its own flag.
                SQLite_EXECUTE = False

                ' Wenn der Datareader noch blocked ist (nächstes Programmexit, erneuter Start) wird er geschlossen und es wird nochmals versucht
                If ex.Message.ToLower.Contains("datareader") Then
                    Meldung = "Datareader blockiert - Neuversuch Nummer: " & EX_COUNT.ToString
                    If Not IsNothing(Protokoll) Then Protokoll.WriteEntry(Meldung, ErrorLevel.AllgemeineMeldung)
                    ' EX_COUNT counts every retryable failure. The 100th failure no longer passes
                    ' the "< 100" test and falls through to the error report, so Fill is tried at
                    ' most 100 times.
                    EX_COUNT = EX_COUNT + 1
                    If EX_COUNT < 100 Then Continue While
                End If
                ' A null-reference message, matched by its German wording, also retries under the
                ' same counter. A message that matches both tests increments the counter twice.
                If ex.Message.ToLower.Contains("objektverweis") Then
                    EX_COUNT = EX_COUNT + 1
                    If EX_COUNT < 100 Then Continue While
                End If

                ' Errors that cannot be retried, and retries that ran out, end here. The message
                ' and the SQL text are logged and False is returned; unlike a failed Remove, no
                ' message box is shown.
                Meldung = "Fehler bei SQLiteFillDataset: Fill: " & vbCrLf & ex.Message & vbCrLf & GetCallingProcedure()
                Meldung = Meldung & vbCrLf
                Meldung = Meldung & "Wahrscheinlich treten nun im Verlauf des Programmes erneute Fehler auf. Bitte Programm beenden und nochmals starten." & vbCrLf
                Meldung = Meldung & "Wenn das nicht funktioniert kontaktieren Sie bitte Allerex GmbH."
                Try
                    If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry("SQLiteFILLDATASET: " & Meldung)
                Catch
                End Try
                Try
                    If Not IsNothing(Protokoll) Then Protokoll.WriteEntry(SQL, ErrorLevel.SQLFehltabelle)
                Catch

                End Try

                Return False
            End Try
        End While
        ' Int16 columns that have no default get False as DefaultValue, so rows added to the
        ' DataTable later start with False instead of DBNull. The loop looks the table up by
        ' Tabellenname even when the fill used DatasetTablename; any exception here is swallowed
        ' and True is still returned.
        Try
            For I As Integer = 0 To DatasetBezeichnung.Tables(Tabellenname).Columns.Count - 1
                If DatasetBezeichnung.Tables(Tabellenname).Columns(I).DataType.ToString = "System.Int16" Then
                    If DatasetBezeichnung.Tables(Tabellenname).Columns(I).DefaultValue Is DBNull.Value Then
                        DatasetBezeichnung.Tables(Tabellenname).Columns(I).DefaultValue = False
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        Kommando = Nothing
        Return True
    End Function
    ''' <summary>
    ''' Runs a statement without parameters under the busy flag and returns True on success. On
    ''' success it also refreshes SQLite_LastInsertedId.
    ''' </summary>
    Public Function SQLiteExecuteSQLNonQuery(SQLiteAbfrage As String, Optional SQLiteCON As SQLiteConnection = Nothing) As Boolean
        Dim Zeile As Integer = 0
        Dim Ergebnis As Boolean

        If IsNothing(SQLiteCON) Then SQLiteCON = SQLite_Tabellen

        Dim Kommando As New SQLiteCommand(SQLiteAbfrage, SQLiteCON)
        While SQLite_EXECUTE = True And Zeile < 500
            System.Threading.Thread.Sleep(10)
            Zeile = Zeile + 1
        End While
        SQLite_EXECUTE = True
        Try
            ' In ADO.NET a CommandTimeout of 0 means no time limit, so a long statement waits
            ' instead of timing out.
            Kommando.CommandTimeout = 0
            Kommando.ExecuteNonQuery()
            ' The rowid query runs on SQLite_Tabellen, not on SQLiteCON, so the id describes the
            ' shared connection. A failure here only sets the id to 0; the statement still counts
            ' as successful.
            Try
                SQLiteAbfrage = "SELECT last_insert_rowid();"
                Kommando.Dispose()
                Kommando = New SQLiteCommand(SQLiteAbfrage, SQLite_Tabellen)
                SQLite_LastInsertedId = CLng(Kommando.ExecuteScalar)
            Catch ex As Exception
                SQLite_LastInsertedId = 0
            End Try
            SQLite_EXECUTE = False
            Ergebnis = True
        Catch ex As Exception
            SQLite_EXECUTE = False
            If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry("SQLiteExecuteSQLNonQuery: " & SQLiteAbfrage & " - " & GetCallingProcedure() & " - " & ex.Message)
            ' Only errors whose text contains "command denied to user" raise a message box; all
            ' other errors are only logged.
            If InStr(ex.Message.ToLower, "command denied to user") > 0 Then
                Meldung = "ACHTUNG - das Programm funktioniert nicht korrekt!" & vbCrLf
                Meldung = Meldung & "Es gab einen schwerwiegenden Fehler beim Ausführen eines NonQuery Befehls in der SQLite Datenbank." & vbCrLf
                Meldung = Meldung & ex.Message
                MessageBox.Show(Meldung, "FEHLER BEIM NonQuery Befehl", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Ergebnis = False
        End Try
        Kommando.Dispose()
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Runs a scalar query and returns its value as a Long. NULL, no row and any error all give 0.
    ''' SQLiteSetProgrammParameter reads 0 as "not found", which holds for AUTOINCREMENT ids because
    ''' SQLite starts them at 1.
    ''' </summary>
    Public Function SQLiteGetIDVALUE(Abfrage As String) As Long
        Dim Kommando As New SQLiteCommand(Abfrage, SQLite_Tabellen)

        SQLite_EXECUTE_COUNTER = 0
        While SQLite_EXECUTE = True And SQLite_EXECUTE_COUNTER < 500
            System.Threading.Thread.Sleep(10)
            SQLite_EXECUTE_COUNTER = SQLite_EXECUTE_COUNTER + 1
        End While
        SQLite_EXECUTE = True
        SQLite_EXECUTE_COUNTER = 0

        Try
            ' The result is assigned through the function name. The busy flag is released in both
            ' branches before the command is disposed.
            SQLiteGetIDVALUE = LongNotDBNull(Kommando.ExecuteScalar, 0)
            SQLite_EXECUTE = False
        Catch ex As Exception
            SQLiteGetIDVALUE = 0
            SQLite_EXECUTE = False
            Meldung = ex.Message & vbCrLf & GetCallingProcedure()
            If Not IsNothing(Protokoll) Then Protokoll.WriteEntry("SQLiteGetIDVALUE: " & Meldung, ErrorLevel.SQLFehltabelle)
        End Try
        Kommando.Dispose()
    End Function
    ''' <summary>
    ''' Opens a new connection into SQLite_Tabellen, retrying as configured, and returns True as
    ''' soon as Open succeeds.
    ''' </summary>
    Public Function SQLiteConnectToDatabase(Datenbankname As String, Optional ForceClose As Boolean = False) As Boolean
        ' ForceClose = True bedeutet der Datenbankverbindung >>SQLite_Tabellen<< wird vor dem neuen aufbauen geschlossen
        ' ansonsten wird angenommen, dass die Datenbank bereits geöffnet ist und nur erneut der gleichen, oder einer anderen Datenbank verbunden wird.
        If SQLiteRetryConnectAttempt < 1 Then SQLiteRetryConnectAttempt = 1
        If SQLiteRetryConnectAttempt > 10 Then SQLiteRetryConnectAttempt = 10
        If SQLiteRetryConnectWaitTimeInSeconds < 1 Then SQLiteRetryConnectWaitTimeInSeconds = 1
        If SQLiteRetryConnectWaitTimeInSeconds > 10 Then SQLiteRetryConnectWaitTimeInSeconds = 10

        ' A missing file stops the method here, because Open would otherwise create an empty
        ' database. SQLiteCreateDatabase relies on that Open behaviour to make new files.
        If Not System.IO.File.Exists(Datenbankname) Then
            MessageBox.Show("SQL Datenbankverbindung aufbauen: Die SQLite Datenbankdatei: " & Datenbankname & " existiert nicht - hier wird abgebrochen.")
            Return False
        End If
        ' Backslashes become the platform separator, so Windows-style paths also resolve on other
        ' systems. DefaultTimeout sets how long commands on this connection wait before timing
        ' out.
        Dim CSB As New SQLiteConnectionStringBuilder() With {
            .DataSource = Datenbankname.Replace("\", IO.Path.DirectorySeparatorChar),
            .Version = 3,
            .PageSize = 4096,
            .JournalMode = SQLiteJournalModeEnum.Off,
            .Pooling = True, 'ist Default
            .DefaultTimeout = 500
        }
        ' Without ForceClose, the previous connection object is not closed; the next assignment
        ' simply replaces it.
        If ForceClose Then
            If Not IsNothing(SQLite_Tabellen) Then
                SQLite_Tabellen.Close()
            End If
        End If
        ' With the defaults of 10 attempts and 5 seconds, a database that never opens costs nine
        ' waits, 45 seconds, before the final message box, because no wait follows the last
        ' attempt.
        For I As Integer = 1 To SQLiteRetryConnectAttempt
            Try
                SQLite_Tabellen = New SQLiteConnection(CSB.ToString)
                SQLite_Tabellen.Open()
                ' DoEvents lets the UI handle pending messages once the connection is open.
                Application.DoEvents()
                Exit For
            Catch ex As SystemException
                If I = 1 Then
                    Meldung = "Beim Versuch, eine Verbindung zur SQLite Datenbank herzustellen, ist ein Fehler aufgetreten: " & vbCrLf & ex.Message() & vbCrLf & "Prüfen Sie die SQLite Einstellungen und ob die Internetverbindung funktioniert - beispielsweise durch Aufruf von www.google.de mit Ihrem Internet-Browser."
                Else
                    Meldung = "Beim " & I.ToString & ". Versuch, eine Verbindung zur SQLite Datenbank herzustellen, ist ein Fehler aufgetreten: " & vbCrLf & ex.Message() & vbCrLf & "Prüfen Sie die SQLite Einstellungen und ob die Internetverbindung funktioniert - beispielsweise durch Aufruf von www.google.de mit Ihrem Internet-Browser."
                End If
                Try
                    If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry(GetCallingProcedure() & " - " & Meldung)
                Catch
                End Try
                ' Only the last failed attempt shows the error and returns False. Earlier failures
                ' are logged and then followed by the configured wait.
                If I = SQLiteRetryConnectAttempt Then
                    MessageBox.Show(Meldung, "Keine Verbindung zur SQLite DB möglich", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If
                Try
                    Thread.Sleep(SQLiteRetryConnectWaitTimeInSeconds * 1000)
                Catch

                End Try

            End Try
        Next
        Return True
    End Function
    Public Function SQLiteExistsField(Tabellenname As String, Feldname As String) As Boolean
        Dim RESULTFELD As Boolean = False
        If Not SQLiteFillDataset("ALLEFELDEREXIST", SQLiteDataAdapter_AlleFelderExist, , "PRAGMA table_info(" & Tabellenname & ");") Then
            Meldung = "Konnte keine Feldliste für Tabelle: " & Tabellenname & " einlesen. Bitte prüfen Sie das Protokoll."
            If Not IsNothing(Protokoll) Then Protokoll.WriteEntry(Meldung, ErrorLevel.SQLFehltabelle)
            Return False
        End If
        For Each ROW As DataRow In SQLiteDataset.Tables("ALLEFELDEREXIST").Rows
            If StringNOTDBNull(ROW.Item("name"), "").ToUpper = Feldname.ToUpper Then
                RESULTFELD = True
                Exit For
            End If
        Next
        Return RESULTFELD
    End Function
    ''' <summary>
    ''' Reads every table name from sqlite_master into the DataSet table SHOWTABLES and compares
    ''' case-insensitively. The list includes SQLite's internal sqlite_sequence, which exists once
    ''' any AUTOINCREMENT table has been created. A failed fill returns False.
    ''' </summary>
    Public Function SQLiteExistsTable(Tabellenname As String) As Boolean
        Dim RESULTTABLE As Boolean = False
        Dim SQLMASTERAKTIVE As String = "SELECT name FROM sqlite_master WHERE type='table';"
        If Not SQLiteFillDataset("SHOWTABLES", SQLiteDataAdapter_ShowTables, , SQLMASTERAKTIVE) Then Return False

        For Each ROW As DataRow In SQLiteDataset.Tables("SHOWTABLES").Rows
            If ROW.Item("name").ToString.ToUpper = Tabellenname.ToUpper Then
                RESULTTABLE = True
                Exit For
            End If
        Next
        If RESULTTABLE Then
            Return True
        End If
        Return False
    End Function
    ''' <summary>
    ''' Runs a prepared command with parameters under the busy flag and reports Result and Message.
    ''' A command without a connection is bound to SQLite_Tabellen. The command is disposed here on
    ''' every path, so callers must not run it again.
    ''' </summary>
    Public Function SQLiteExecuteQueryWithParameter(SQLiteKommando As SQLiteCommand) As SQLiteExecuteQueryWithParameterResult
        ' Bestimmung  der Rückgabewerte mit "SQLiteEQWP.result" und "=SQLiteEQWP.message"
        Dim Suchstring As String
        Dim Bestaetigung As DialogResult
        Dim Ergebnis As SQLiteExecuteQueryWithParameterResult
        If IsNothing(SQLiteKommando.Connection) Then SQLiteKommando.Connection = SQLite_Tabellen
        Ergebnis.Result = True
        Ergebnis.Message = ""

        SQLite_EXECUTE_COUNTER = 0
        While SQLite_EXECUTE = True And SQLite_EXECUTE_COUNTER < 500
            System.Threading.Thread.Sleep(10)
            SQLite_EXECUTE_COUNTER = SQLite_EXECUTE_COUNTER + 1
        End While
        SQLite_EXECUTE = True
        SQLite_EXECUTE_COUNTER = 0

        Try
            SQLiteKommando.ExecuteNonQuery()
            SQLite_EXECUTE = False
            Ergebnis.Result = True

        Catch ex As Exception
            SQLite_EXECUTE = False
            Ergebnis.Result = False
            Ergebnis.Message = ex.Message
            Meldung = "sqliteExecuteQueryWithParameter: " & vbCrLf & SQLiteKommando.CommandText & vbCrLf & GetCallingProcedure() & vbCrLf & ex.Message & vbCrLf & " PARAMETER: " & vbCrLf
            ' On failure, every parameter name and value is appended to the log entry, for example
            ' "@Name: Meier;".
            For I As Integer = 0 To SQLiteKommando.Parameters.Count - 1
                Meldung = Meldung & SQLiteKommando.Parameters(I).ParameterName & ": " & StringNOTDBNull(SQLiteKommando.Parameters(I).Value, "") & ";" & vbCrLf
            Next
            SQLiteKommando.Dispose()
            If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry(Meldung)

            Meldung = ex.Message & vbCrLf & GetCallingProcedure()
            ' Compares against the German text of the .NET null-reference message, so this branch
            ' matches only when exception messages are German. When it matches, an error box is
            ' shown and Programm_Abbruch is called.
            Suchstring = "Der Objektverweis wurde nicht auf eine Objektinstanz festgelegt"
            If InStr(Meldung, Suchstring) > 0 Then
                If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry("sqliteExecuteQueryWithParameter: " & Meldung)
                Meldung = "Es ist ein Fehler beim Zugriff die eigene Datenbankdatei aufgetreten."
                Meldung = Meldung & "Das Programm muss beendet werden."
                Meldung = Meldung & "Bitte wiederholen Sie den Vorgang mit PROTOKOLL und mailen das Protokoll zur Überprüfung an Allerex." & vbCrLf
                Bestaetigung = MessageBox.Show(Meldung, "Schwerwiegender Fehler!", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                Programm_Abbruch()
            End If
        End Try
        Try
            SQLiteKommando.Dispose()
        Catch
        End Try
        Return Ergebnis
    End Function
    ''' <summary>
    ''' Counts rows by wrapping the table, or the given query, in a subquery. Any error gives 0.
    ''' This helper neither waits for the busy flag nor sets it.
    ''' </summary>
    Public Function SQLiteGetRecordcount(Tabellenname As String, Optional SQL_Ausdruck As String = "") As Integer
        Dim SQL As String
        If SQL_Ausdruck <> "" Then
            SQL = Trim(SQL_Ausdruck)
            ' A trailing semicolon is stripped because it is not allowed inside the parentheses.
            ' For example, "SELECT * FROM A WHERE X=1;" becomes "SELECT COUNT(*) AS ANZ FROM (
            ' SELECT * FROM A WHERE X=1 );".
            If Right(SQL, 1) = ";" Then SQL = Left(SQL, Len(SQL) - 1)
            SQL = "SELECT COUNT(*) AS ANZ FROM ( " & SQL & " );"
        Else
            SQL = "SELECT COUNT(*) AS ANZ FROM ( SELECT * FROM " & Tabellenname & " );"
        End If

        Dim CMD As New SQLiteCommand(SQL, SQLite_Tabellen)
        Try
            SQLiteGetRecordcount = IntegerNotDBNull(CMD.ExecuteScalar, 0)
        Catch ex As Exception
            SQLiteGetRecordcount = 0
            Meldung = ex.Message & vbCrLf & GetCallingProcedure()
            If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry("SQLiteGetRecordcount: " & Meldung)
        End Try
        CMD.Dispose()
    End Function
    ''' <summary>
    ''' Creates the database file by opening a connection to a path that does not exist yet;
    ''' System.Data.SQLite creates the file on Open by default. If the file already exists, it
    ''' returns True without opening it.
    ''' </summary>
    Public Function SQLiteCreateDatabase(Datenbankname_mit_PFad As String) As Boolean
        Dim verbindung As New SQLiteConnection
        Dim DBConString = "Data Source=" & Datenbankname_mit_PFad.Replace("\", IO.Path.DirectorySeparatorChar) & ";Version=3;"
        If Not My.Computer.FileSystem.FileExists(Datenbankname_mit_PFad) Then
            ' Create File
            Try
                verbindung = New SQLiteConnection(DBConString)
                verbindung.Open()
                SQLiteCreateDatabase = True
                Meldung = "Die Datenbankdatei: " & Datenbankname_mit_PFad & " wurde erfolgreich angelegt."
                If Not IsNothing(Protokoll) Then Protokoll.WriteEntry("SQLiteCreateDatabase: " & Meldung, ErrorLevel.SQLFehltabelle)
            Catch ex As Exception
                Meldung = "Es gab einen Fehler beim Versuch die Datenbankdatei anzulegen: " & Datenbankname_mit_PFad & " Fehler: " & ex.Message
                If Not IsNothing(Protokoll) Then Protokoll.WriteEntry("SQLiteCreateDatabase: " & Meldung, ErrorLevel.SQLFehltabelle)
                SQLiteCreateDatabase = False
            End Try
            ' The connection is closed in both outcomes, since it was only needed to make the
            ' file.
            verbindung.Close()
        Else
            SQLiteCreateDatabase = True
            Meldung = "Die Datenbankdatei: " & Datenbankname_mit_PFad & " existiert schon."
            If Not IsNothing(Protokoll) Then Protokoll.WriteEntry("SQLiteCreateDatabase: " & Meldung, ErrorLevel.SQLFehltabelle)
        End If
    End Function
    ''' <summary>
    ''' Runs DROP TABLE through SQLiteExecuteSQLNonQuery. The name is upper-cased, which still
    ''' matches because SQLite compares table names case-insensitively. Dropping a table that does
    ''' not exist fails, so the method returns False.
    ''' </summary>
    Public Function SQLiteDeleteTable(Tabellenname As String, Optional SQLiteCON As SQLiteConnection = Nothing) As Boolean
        If IsNothing(SQLiteCON) Then SQLiteCON = SQLite_Tabellen
        If SQLiteExecuteSQLNonQuery("DROP TABLE """ & UCase(Tabellenname) & """;", SQLiteCON) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' A new table gets CSID as INTEGER PRIMARY KEY AUTOINCREMENT, an alias of the rowid whose
    ''' values are never reused. It also gets created_at and updated_at, both defaulting to local
    ''' time. The table name is upper-cased. autoincfieldname is used only when the table already
    ''' exists, as a plain column added then.
    ''' </summary>
    Public Function SQLiteCreateTable(Tabellenname As String, Optional autoincfieldname As String = "ID", Optional SQLiteCON As SQLiteConnection = Nothing) As Boolean
        'Wichtig ist, ein neues Inkrementfeld kann nicht unique sein denn die neue Spalte wird immer
        'NULL sein. Dabei prüft SQLITE nur ob eine vorhandene Spalte, die UNIQUE oder NOT NULL definiert ist, einen Wert hat.
        'wir erweitern die PRIMARY Spalte "CSID" nun doch und setzen zusätzlich createdate und updatedate beim Anlegen
        If IsNothing(SQLiteCON) Then SQLiteCON = SQLite_Tabellen
        ' An empty or blank column name falls back to "ID".
        If autoincfieldname.Trim = "" Then autoincfieldname = "ID"

        Dim CS1 As String

        ' The existence check uses the default connection even when SQLiteCON is given.
        If Not SQLiteExistsTable(UCase(Tabellenname)) Then
            ' The outcome of CREATE is not checked; every path of this function returns True.
            SQLiteExecuteSQLNonQuery("CREATE TABLE IF Not EXISTS " & Tabellenname.ToUpper & " (" &
                                "CSID Integer PRIMARY KEY AUTOINCREMENT," &
                                "created_at TEXT DEFAULT (datetime('now', 'localtime'))," &
                                "updated_at TEXT DEFAULT (datetime('now', 'localtime'))" &
                                ");", SQLiteCON)
        Else
            ' For an existing table the column is added with a plain ALTER TABLE ... ADD on the
            ' default connection, so it gets no key or uniqueness constraint.
            If SQLiteExistsField(Tabellenname, autoincfieldname) = False Then
                CS1 = "ALTER TABLE '" & UCase(Tabellenname) & "' ADD '" & UCase(autoincfieldname) & "' Integer"
                SQLiteExecuteSQLNonQuery(CS1)
            End If
        End If
        ' Trigger names are unique per file, so each table gets its own. The updated row is found by
        ' CSID, the key every table made here has.
        SQLiteCreateUpdated_AtTrigger(Tabellenname, "upd_updated_at_" & Tabellenname.ToUpper, "updated_at", "CSID")
        Return True
    End Function
    ''' <summary>
    ''' Builds an AFTER UPDATE trigger that stamps Zielfeld with local time on the row found by
    ''' IDFeldname. IF NOT EXISTS makes repeated calls harmless: a trigger of that name that already
    ''' exists is kept unchanged, even if it belongs to another table.
    ''' </summary>
    Public Function SQLiteCreateUpdated_AtTrigger(Tabellenname As String, Optional Triggername As String = "upd_updated_at", Optional Zielfeld As String = "updated_at", Optional IDFeldname As String = "CSID") As Boolean
        Dim CS1 As String
        CS1 = "CREATE TRIGGER IF NOT EXISTS " & Triggername
        CS1 = CS1 & " AFTER UPDATE ON " & Tabellenname.ToUpper
        CS1 = CS1 & " FOR EACH ROW"
        ' The trigger fires only when the update left updated_at unchanged, so an update that
        ' writes updated_at itself keeps its own value. This test always names updated_at,
        ' whatever Zielfeld is.
        CS1 = CS1 & " WHEN NEW.updated_at = OLD.updated_at "
        CS1 = CS1 & " BEGIN"
        ' For example, "kunden" with the default names gives "UPDATE KUNDEN SET updated_at =
        ' (datetime('now', 'localtime')) WHERE CSID = OLD.CSID;". With SQLite's default of
        ' recursive triggers off, this inner UPDATE does not fire the trigger again.
        CS1 = CS1 & "   UPDATE " & Tabellenname.ToUpper &
                    " SET " & Zielfeld & " = (datetime('now', 'localtime')) WHERE " & IDFeldname & " = OLD." & IDFeldname & ";"
        CS1 = CS1 & " END;"
        SQLiteExecuteSQLNonQuery(CS1)
        Return True
    End Function
    Public Function SQLiteCreateAutoincrementIDTrigger(Tabellenname As String, Optional IDFeldname As String = "CSID") As Boolean
        Dim CS1 As String

        ' SQLite cannot assign NEW, so the inserted row gets its number by an update right after.
        CS1 = "CREATE TRIGGER IF Not EXISTS ensure_increment_" & Tabellenname & vbCrLf
        CS1 = CS1 & " AFTER INSERT On " & Tabellenname & vbCrLf
        CS1 = CS1 & " For EACH ROW" & vbCrLf
        ' Rows inserted with an explicit id fail this test and are left alone. The table name is
        ' used exactly as passed; unlike the other builders, this one does not upper-case it.
        CS1 = CS1 & " WHEN NEW." & IDFeldname & " IS NULL" & vbCrLf
        CS1 = CS1 & " BEGIN" & vbCrLf
        CS1 = CS1 & " UPDATE " & Tabellenname & " SET " & IDFeldname & " =" & vbCrLf
        ' MAX ignores the new row's NULL. With ids 1, 2 and 5 present, the row gets 6; in an empty
        ' table COALESCE turns NULL into 0 and the first row gets 1.
        CS1 = CS1 & " (SELECT COALESCE(MAX(" & IDFeldname & "), 0) + 1 FROM " & Tabellenname & ")" & vbCrLf
        ' The row is found by rowid because its id column is still NULL.
        CS1 = CS1 & " WHERE rowid = NEW.rowid;" & vbCrLf
        CS1 = CS1 & " End;" & vbCrLf
        SQLiteExecuteSQLNonQuery(CS1)
        Return True
    End Function

    ''' <summary>
    ''' Adds a column unless SQLiteExistsField already finds it, in which case it returns True.
    ''' Table and column names are upper-cased and double-quoted.
    ''' </summary>
    Public Function SQLiteCreateTableField(Tabellenname As String, Feldname As String, Feldtyp As SQLiteFeldtypen, Null_erlaubt As Boolean, Optional Feldgroesse As Integer = 0, Optional SQLiteCON As SQLiteConnection = Nothing) As Boolean
        If IsNothing(SQLiteCON) Then SQLiteCON = SQLite_Tabellen

        If SQLiteExistsField(Tabellenname, Feldname) Then

            Return True
        End If
        Dim CS1 As String
        CS1 = "ALTER TABLE """ & UCase(Tabellenname) & """ ADD """ & UCase(Feldname) & """ "

        ' PASSWORD has no case here, so such a column is added without a declared type, which
        ' SQLite accepts.
        Select Case Feldtyp
            Case SQLiteFeldtypen.BLOB
                CS1 = CS1 & " BLOB "
            Case SQLiteFeldtypen.INTEGER
                CS1 = CS1 & " Integer "
            Case SQLiteFeldtypen.REAL
                CS1 = CS1 & " REAL "
            Case SQLiteFeldtypen.TEXT
                ' SQLite accepts a length in TEXT(n) but does not enforce it.
                If Feldgroesse > 0 Then
                    CS1 = CS1 & " TEXT(" & Feldgroesse.ToString & ") "
                Else
                    CS1 = CS1 & " TEXT "
                End If
        End Select

        ' SQLite accepts NOT NULL in ADD COLUMN only together with a non-NULL default, so the
        ' column gets 0 or an empty text.
        If Null_erlaubt = False Then
            CS1 = CS1 & " Not NULL DEFAULT " & If(Feldtyp = SQLiteFeldtypen.INTEGER Or Feldtyp = SQLiteFeldtypen.REAL, "0", "''")
        End If

        ' The result stays False unless the ALTER statement succeeds.
        SQLiteCreateTableField = False
        If SQLiteExecuteSQLNonQuery(CS1, SQLiteCON) Then
            Return True
        End If
    End Function
    Public Function SQLiteGetFieldnames(Zieltabelle As String, Optional SQLiteCON As SQLiteConnection = Nothing) As List(Of String)
        Dim FelderListe As New List(Of String)

        If IsNothing(SQLiteCON) Then SQLiteCON = SQLite_Tabellen
        FelderListe.Clear()
        Dim DBABFR2 As String = "PRAGMA table_info('" & Zieltabelle & "');"
        Try
            If Not SQLiteFillDataset("ALLEFELDER", 998, , DBABFR2, , SQLiteCON) Then
                Meldung = "Konnte keine Feldliste für Tabelle: " & Zieltabelle & " einlesen. Bitte prüfen Sie das Protokoll."
                Try
                    If Not IsNothing(Protokoll) Then Protokoll.WriteEntry(Meldung, ErrorLevel.SQLFehltabelle)
                Catch
                End Try
                MessageBox.Show(Meldung)
                Return FelderListe
            End If
            For Each R As DataRow In SQLiteDataset.Tables("ALLEFELDER").Rows
                FelderListe.Add(R.Item("name").ToString.Trim)
            Next
        Catch ex As Exception
            Try
                If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry("Ein Fehler ist aufgetreten im Modul: SQLiteGetFieldnames: " & ex.Message)
            Catch
            End Try
        End Try
        Return FelderListe
    End Function
    Public Function SQLiteCheckIfFieldExists(Tabellenname As String, Tabellenfeld As String, Optional SQLiteCON As SQLiteConnection = Nothing) As Boolean
        If IsNothing(SQLiteCON) Then SQLiteCON = SQLite_Tabellen

        If SQLiteGetOneIntegerValue("SELECT COUNT(*) AS CNTREC FROM pragma_table_info('" & Tabellenname & "') WHERE name='" & Tabellenfeld.ToUpper & "'",, SQLiteCON) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Returns the first column of the first row as an Integer. NULL, a failed query or a closed
    ''' SQLite_Tabellen give Fehlerwert. The open check looks at SQLite_Tabellen even when another
    ''' connection is passed.
    ''' </summary>
    Public Function SQLiteGetOneIntegerValue(Abfrage As String, Optional Fehlerwert As Integer = 0, Optional SQLiteCON As SQLiteConnection = Nothing) As Integer
        Dim Commander As New SQLiteCommand
        If IsNothing(SQLiteCON) Then SQLiteCON = SQLite_Tabellen
        If SQLite_Tabellen.State <> ConnectionState.Open Then
            SQLiteGetOneIntegerValue = Fehlerwert
            Meldung = "Die Verbindung zur SQLite Datenbanktabelle ist nicht geöffnet!"
            Try
                If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry(Meldung)
            Catch
            End Try
        Else
            Commander = New SQLiteCommand(Abfrage, SQLiteCON)
            Dim Zeile As Integer = 0
            While SQLite_EXECUTE = True And Zeile < 500
                System.Threading.Thread.Sleep(10)
                Zeile = Zeile + 1
            End While
            SQLite_EXECUTE = True
            ' Blockierung des Threads bis die Abfrage fertig ist
            Try
                SQLiteGetOneIntegerValue = IntegerNotDBNull(Commander.ExecuteScalar, Fehlerwert)
            Catch ex As Exception
                Meldung = ex.Message & vbCrLf & GetCallingProcedure()
                Try
                    If Not IsNothing(Protokoll) Then Protokoll.WriteEntry("SQLiteGetOneIntegerValue: " & Meldung, ErrorLevel.SQLFehltabelle)
                Catch
                End Try
                SQLiteGetOneIntegerValue = Fehlerwert
            End Try
        End If
        Try
            Commander.Dispose()
        Catch
        End Try
        ' The flag is cleared on every exit, including the closed-connection path, which never set
        ' it.
        SQLite_EXECUTE = False
    End Function
    ''' <summary>
    ''' Creates the index only when sqlite_master has no index of the upper-cased name on
    ''' Tabellenname; tbl_name is compared as passed, case-sensitively. Returns True whenever
    ''' creation was attempted, whether or not the CREATE succeeded.
    ''' </summary>
    Public Function SQLiteCreateTableFieldIndex(Tabellenname As String, Tabellenfeld As String, Indexbezeichnung As String, unique As Boolean, Optional SQLiteCON As SQLiteConnection = Nothing) As Boolean
        Dim sqliteBefehl As String
        Dim CREATED As Boolean
        Dim SQLite_CREATE_INDEX_ACTIVE As String
        If IsNothing(SQLiteCON) Then SQLiteCON = SQLite_Tabellen
        Indexbezeichnung = UCase(Indexbezeichnung)
        sqliteBefehl = "SELECT * FROM sqlite_master WHERE Type = 'index' and tbl_name = '" & Tabellenname & "' and name = '" & Indexbezeichnung & "';"
        CREATED = False
        ' SELECT * returns the type column first, which is 'index' for a hit, so "" means either
        ' no row or a failed query.
        If SQLiteGetOneStringValue(sqliteBefehl, "", SQLiteCON) = "" Then
            ' Index existiert noch nicht , wir erzeugen ihn:
            If unique Then
                SQLite_CREATE_INDEX_ACTIVE = "CREATE UNIQUE INDEX " & Indexbezeichnung & " ON " & Tabellenname & " ('" & Tabellenfeld & "' ASC );"
            Else '-------------- nicht unuqe - z.B. bei Foreignfeldern
                SQLite_CREATE_INDEX_ACTIVE = "CREATE INDEX " & Indexbezeichnung & " ON " & Tabellenname & " ('" & Tabellenfeld & "' ASC );"
            End If
            SQLiteExecuteSQLNonQuery(SQLite_CREATE_INDEX_ACTIVE, SQLiteCON)
            CREATED = True
        End If
        Return CREATED
    End Function
    Public Function SQLite_GetGlobaleIndexNummerierung(IndexEndung As String) As Integer
        ' Finds the highest number in the index names that end in IndexEndung: substr from
        ' position 4 drops the first three characters, and the suffix is removed before the cast.
        ' With "_IDX" and an index "IX_12_IDX", "12_IDX" becomes "12" and then 12. With no match,
        ' MAX is NULL and the helper falls back to 0. LIKE ignores ASCII case and treats "_" as
        ' any one character.
        Dim SQL As String = "Select max(cast(Replace(substr(sqlite_master.name, 4), '" & IndexEndung & "', '') As Integer)) from sqlite_master where sqlite_master.name Like '%" & IndexEndung & "' order by name"
        Return SQLiteGetOneIntegerValue(SQL)
    End Function
    Public Function SQLiteExistsIndex(Tabellenname As String, Indexbezeichnung As String, Optional Ist_Nur_IndexNameEndung As Boolean = False, Optional SQLiteCON As SQLiteConnection = Nothing) As Boolean
        Dim sqliteBefehl As String
        Dim INDEXEXIST As Boolean
        If IsNothing(SQLiteCON) Then SQLiteCON = SQLite_Tabellen
        Indexbezeichnung = UCase(Indexbezeichnung)
        ' In suffix mode the name is matched with LIKE '%...', so "_" and "%" in the suffix act as
        ' wildcards; otherwise the name must be equal. As in SQLiteCreateTableFieldIndex,
        ' existence is read from the first column of the first row.
        If Ist_Nur_IndexNameEndung Then
            sqliteBefehl = "Select * From sqlite_master Where Type = 'index' and tbl_name = '" & Tabellenname & "' and name like '%" & Indexbezeichnung & "';"
        Else
            sqliteBefehl = "SELECT * FROM sqlite_master WHERE Type = 'index' and tbl_name = '" & Tabellenname & "' and name = '" & Indexbezeichnung & "';"
        End If

        INDEXEXIST = False
        If SQLiteGetOneStringValue(sqliteBefehl, "", SQLiteCON) <> "" Then
            INDEXEXIST = True
        End If
        Return INDEXEXIST
    End Function
    ''' <summary>
    ''' Works like SQLiteGetOneIntegerValue, but its default Fehlerwert is a marker text, so callers
    ''' that test for "" pass "" themselves, as the index helpers do. The command is created before
    ''' the open check and disposed on every path.
    ''' </summary>
    Public Function SQLiteGetOneStringValue(Abfrage As String, Optional Fehlerwert As String = "FEHLERFEHLERFEHLER", Optional SQLiteCON As SQLiteConnection = Nothing) As String
        If IsNothing(SQLiteCON) Then SQLiteCON = SQLite_Tabellen

        Dim Commander As New SQLiteCommand(Abfrage, SQLiteCON)
        If SQLite_Tabellen.State <> ConnectionState.Open Then
            SQLiteGetOneStringValue = Fehlerwert
            Meldung = "Die Verbindung zur SQLite Datenbanktabelle ist nicht geöffnet!"
            Try
                If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry(Meldung)
            Catch
            End Try
        Else
            Dim Zeile As Integer = 0
            While SQLite_EXECUTE = True And Zeile < 500
                System.Threading.Thread.Sleep(10)
                Zeile = Zeile + 1
            End While
            SQLite_EXECUTE = True
            ' Blockierung des Threads bis die Abfrage fertig ist
            Try
                SQLiteGetOneStringValue = StringNOTDBNull(Commander.ExecuteScalar, Fehlerwert)
            Catch ex As Exception
                Meldung = ex.Message & vbCrLf & GetCallingProcedure()
                Try
                    If Not IsNothing(Protokoll) Then Protokoll.WriteEntry("SQLiteGetOneStringValue: " & Meldung, ErrorLevel.SQLFehltabelle)
                Catch
                End Try
                SQLiteGetOneStringValue = Fehlerwert
            End Try
        End If
        Try
            Commander.Dispose()
        Catch
        End Try
        SQLite_EXECUTE = False
    End Function
    Public Function SQLiteDeleteTableContent(Tabellenname As String, Optional SQLiteCON As SQLiteConnection = Nothing) As Boolean
        If IsNothing(SQLiteCON) Then SQLiteCON = SQLite_Tabellen

        ' The existence check uses the default connection. A missing table returns False without
        ' running any statement.
        If Not SQLiteExistsTable(Tabellenname) Then
            Return False
        End If
        ' DELETE without WHERE keeps the table structure and does not reset the AUTOINCREMENT
        ' counter in sqlite_sequence, so new rows continue the old numbering.
        If SQLiteExecuteSQLNonQuery("DELETE FROM '" & UCase(Tabellenname) & "';", SQLiteCON) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function SQLiteSQL_UpdateOrInsert_Hash(UorI As SQLiteUorI_ENUM, Tabellenname As String, Hashliste As Hashtable, Optional WhereAusdruck As String = "") As Long
        '' Befehle zum bilden des SQL_Strings mit Hilfe einer Hashtabelle
        '' %TABLE_NAME
        '' %FIELD_NAMES
        '' %VALUES
        '' %NAME = %VALUES 
        ' Die Prozedur setzt einen Datensatz ab - je nachdem was mit UorI als Parameter definiert wurde.
        ' Properties EQWP.Result und .Message werden gesetzt und geben Ergebniswerte an den Aufrufer zurück
        ' Name = <Tabellenname>
        ' Value ist ein Objekt
        ' In der Funktion wird ein Update mit Schlüsselwort @ für jedes Feld abgesetzt, bzw. ein Insert mit @ Namen der Werte 
        ' bei Update werden zusätzlich die in WhereAusdruck übergebenen Felder gesetzt
        ' es wird erwartet, dass alle Felder exisitieren
        '*********************
        Dim SQLString As String
        Dim LastID As Long = 0
        Dim Kommando As SQLiteCommand
        ' An empty Hashtable returns 0 before any SQL is built, which also guarantees that the
        ' comma-trimming below always has a comma to remove.
        If Hashliste.Count = 0 Then
            If Not IsNothing(Protokoll) Then Protokoll.WriteEntry("SQLiteSQL_UpdateOrInsert_Hash: Keine Felder zum Einfügen / Aktualisieren vorhanden.", ErrorLevel.SQLFehltabelle)
            Return 0
        End If
        If UorI = SQLiteUorI_ENUM.INSERT Then
            ' Column names are upper-cased and single-quoted, while parameter names keep the key's
            ' own spelling. Keys Name and Ort give "insert into 'KUNDEN' ('NAME','ORT') values
            ' (@Name,@Ort);". Hashtable order is unspecified, but parameters bind by name, so the
            ' order does not matter.
            SQLString = "insert into '" & Tabellenname & "' ("
            For Each eintrag As DictionaryEntry In Hashliste
                SQLString = SQLString & "'" & eintrag.Key.ToString.ToUpper & "',"
            Next
            ' Left with Length - 1 removes the trailing comma left by the last pass of the loop.
            SQLString = Left(SQLString, SQLString.Length - 1)
            SQLString = SQLString & ") values ("
            For Each eintrag As DictionaryEntry In Hashliste
                SQLString = SQLString & "@" & eintrag.Key.ToString & ","
            Next
            SQLString = Left(SQLString, SQLString.Length - 1)
            SQLString = SQLString & ");"

            Kommando = New SQLiteCommand(SQLString, SQLite_Tabellen)
            For Each eintrag As DictionaryEntry In Hashliste
                Kommando.Parameters.AddWithValue("@" & eintrag.Key.ToString, eintrag.Value)
            Next

            SQLiteEQWP = SQLiteExecuteQueryWithParameter(Kommando)
            If Not SQLiteEQWP.Result Then
                Meldung = "SQLiteSQL_UpdateOrInsert_Hash: (neu) Es gab einen Fehler einen neuen Datensatz in die Tabelle: " & Tabellenname & " hinzuzufügen." & vbCrLf
                Meldung = Meldung & SQLiteEQWP.Message
                If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry(Meldung & vbCrLf & SQLString)
            End If
        Else
            ' An update requires a WhereAusdruck that starts with "where" in any case after
            ' trimming, so it never runs unfiltered. Without one, 0 is returned and nothing runs.
            If Not WhereAusdruck.Trim.ToLower.StartsWith("where") Or WhereAusdruck.Trim = "" Then
                If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry("Kein Where-Ausdruck in der Updateabfrage angegeben. Hier kann nichts aktualisiert werden.")
                Return 0
            End If

            SQLString = "update '" & Tabellenname & "' set "
            For Each eintrag As DictionaryEntry In Hashliste
                ' Builds text such as "update 'KUNDEN' set Name=@Name,Ort=@Ort WHERE CSID=5;"; a
                ' semicolon is added only when WhereAusdruck lacks one.
                SQLString = SQLString & eintrag.Key.ToString & "=@" & eintrag.Key.ToString & ","
            Next
            SQLString = Left(SQLString, SQLString.Length - 1)
            SQLString = SQLString & " " & WhereAusdruck
            If Not WhereAusdruck.Trim.EndsWith(";") Then SQLString = SQLString & ";"
            Kommando = New SQLiteCommand(SQLString, SQLite_Tabellen)
            For Each eintrag As DictionaryEntry In Hashliste
                Kommando.Parameters.AddWithValue("@" & eintrag.Key.ToString, eintrag.Value)
            Next

            SQLiteEQWP = SQLiteExecuteQueryWithParameter(Kommando)
            If Not SQLiteEQWP.Result Then
                If Not IsNothing(Protokoll) Then Protokoll.WriteEntry("SQLiteSQL_UpdateOrInsert_Hash: (update) " & SQLiteEQWP.Message & vbCrLf & SQLString, ErrorLevel.SQLFehltabelle)
                LastID = -1
            Else
                LastID = 0
            End If
        End If
        ' SQLiteExecuteQueryWithParameter has already disposed the command, so this second Dispose
        ' is wrapped in Try.
        Try
            Kommando.Dispose()
        Catch
        End Try
        ' The insert path never changes LastID, so it returns 0 on success and on failure alike;
        ' only an update reports failure, as -1. SQLiteEQWP.Result tells the insert outcome.
        Return LastID
    End Function
    Public Function SQLite_GetAllTableNames() As HashSet(Of String)
        Dim tabellenNamen As New HashSet(Of String)
        tabellenNamen.Clear()
        ' Excludes sqlite_sequence. The ORDER BY is not kept, because HashSet gives no ordering
        ' guarantee. A failed fill returns an empty set.
        Dim sql = "SELECT name FROM sqlite_master WHERE type='table' and name<>'sqlite_sequence' order by name"
        If Not SQLiteFillDataset("SHOWTABLES", SQLiteDataAdapter_ShowTables, , sql, "SHOWTABLES") Then Return tabellenNamen

        For Each tabName As DataRow In SQLiteDataset.Tables("SHOWTABLES").Rows
            tabellenNamen.Add(tabName("name").ToString)
        Next

        Return tabellenNamen
    End Function
    ''' <summary>
    ''' Makes sure AppData exists with the nullable columns ParaName, StringValue, IntValue and
    ''' RealValue. Each check-then-create pair does nothing when the column is already there, so
    ''' this can run at every start. SQLiteCreateTableField stores the names upper-case, which is
    ''' the form SQLiteCheckIfFieldExists looks for. Results of the column creation are not checked.
    ''' </summary>
    Public Function SQLite_Check_Appdata_Table() As Boolean
        If Not SQLiteExistsTable("AppData") Then
            If Not SQLiteCreateTable("AppData", "CSID") Then
                Meldung = "Fehler beim Erstellen der leeren Tabelle AppData!"
                MessageBox.Show(Meldung)
                Return False
            End If
        End If
        If Not SQLiteCheckIfFieldExists("AppData", "ParaName") Then SQLiteCreateTableField("AppData", "ParaName", SQLiteFeldtypen.TEXT, True, 255)
        If Not SQLiteCheckIfFieldExists("AppData", "StringValue") Then SQLiteCreateTableField("AppData", "StringValue", SQLiteFeldtypen.TEXT, True, 0)
        If Not SQLiteCheckIfFieldExists("AppData", "IntValue") Then SQLiteCreateTableField("AppData", "IntValue", SQLiteFeldtypen.INTEGER, True, 0)
        If Not SQLiteCheckIfFieldExists("AppData", "RealValue") Then SQLiteCreateTableField("AppData", "RealValue", SQLiteFeldtypen.REAL, True, 0)
        Return True
    End Function
    ''' <summary>
    ''' Reads one value from the parameter table by upper-cased name, choosing STRINGVALUE, INTVALUE
    ''' or REALVALUE by Datentyp. When no row is found, it inserts one holding an empty or zero
    ''' value and returns that default. A missing or closed connection returns Nothing.
    ''' </summary>
    Public Function SQLiteGetProgrammParameter(Parametername As String, Datentyp As SQLiteFeldtypen, Optional Tablename As String = "APPDATA", Optional SQLiteCON As SQLiteConnection = Nothing) As Object
        Dim CMD As SQLiteCommand
        Dim SQL As String
        Dim RESULT As Object = Nothing

        If IsNothing(SQLiteCON) Then SQLiteCON = SQLite_Tabellen

        If IsNothing(SQLiteCON) Then
            Meldung = "SQLiteGetProgrammParameter (1): Ein Kritischer Fehler ist aufgetreten - die Verbindung zur SQLite Datenbanktabelle wurde getrennt."
            Try
                If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry(Meldung)
            Catch
            End Try
            Return Nothing
        End If
        If SQLiteCON.State <> ConnectionState.Open Then
            Meldung = "SQLiteGetProgrammParameter (2): Ein Kritischer Fehler ist aufgetreten - die Verbindung zur SQLite Datenbanktabelle ist nicht geöffnet."
            Try
                If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry(Meldung)
            Catch
            End Try
            Return Nothing
        End If

        ' A Nothing name returns the type's default without querying: "" for text kinds, 0 for
        ' numbers.
        If IsNothing(Parametername) Then
            Meldung = "SQLiteGetProgrammParameter wurde ohne einen gültigen Parameter aufgerufen!"
            Try
                If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry(Meldung)
            Catch
            End Try
            Select Case Datentyp
                Case SQLiteFeldtypen.TEXT
                    RESULT = ""
                Case SQLiteFeldtypen.INTEGER
                    RESULT = 0
                Case SQLiteFeldtypen.REAL
                    RESULT = 0
                Case SQLiteFeldtypen.BLOB
                    RESULT = ""
                Case SQLiteFeldtypen.PASSWORD
                    RESULT = ""
            End Select
            Return RESULT
        End If

        If IsNothing(Datentyp) Then
            Meldung = "SQLiteGetProgrammParameter wurde ohne einen gültigen Datentyp aufgerufen!"
            Try
                If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry(Meldung)
            Catch
            End Try
            RESULT = ""
            Return RESULT
        End If
        ' Names are upper-cased so that reads match rows written by SQLiteSetProgrammParameter,
        ' which upper-cases too; "=" is case-sensitive. Quotes are doubled, so O'Neil becomes
        ' 'O''NEIL'.
        Parametername = UCase(Parametername)
        Tablename = UCase(Tablename)

        SQL = "Select "
        Select Case Datentyp
            Case SQLiteFeldtypen.TEXT
                SQL = SQL & "STRINGVALUE "
            Case SQLiteFeldtypen.PASSWORD
                SQL = SQL & "STRINGVALUE "
            Case SQLiteFeldtypen.BLOB
                SQL = SQL & "STRINGVALUE "
            Case SQLiteFeldtypen.INTEGER
                SQL = SQL & "INTVALUE "
            Case SQLiteFeldtypen.REAL
                SQL = SQL & "REALVALUE "
        End Select
        SQL = SQL & "FROM " & Tablename & " where PARANAME = '" & Replace(Parametername, "'", "''") & "';"


        ' This first wait and flag cover only the creation of the command object. The flag is
        ' released right away and taken again below for the query itself.
        Dim Zeile As Integer = 0
        While SQLite_EXECUTE = True And Zeile < 500
            System.Threading.Thread.Sleep(10)
            Zeile = Zeile + 1
        End While
        SQLite_EXECUTE = True
        ' Blockierung des Threads bis die Abfrage frei wird

        Try
            CMD = New SQLiteCommand(SQL, SQLiteCON)
            SQLite_EXECUTE = False
        Catch ex As Exception
            SQLite_EXECUTE = False
            Meldung = "Es gab einen Fehler beim Versuch den SQL Befehl: " & vbCrLf
            Meldung = Meldung & SQL & vbCrLf
            Meldung = Meldung & "zu setzen - der Fehler lautet: " & ex.Message

            Try
                If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry(Meldung)
            Catch
            End Try
            RESULT = ""
            Return RESULT
        End Try
        Zeile = 0
        While SQLite_EXECUTE = True And Zeile < 500
            System.Threading.Thread.Sleep(10)
            Zeile = Zeile + 1
        End While
        SQLite_EXECUTE = True
        Try
            ' ExecuteScalar returns Nothing when no row matched and DBNull when the row exists
            ' with a NULL value. Only Nothing leads to the insert below; DBNull goes to the
            ' conversion at the end.
            RESULT = CMD.ExecuteScalar
        Catch ex As Exception
            Meldung = "ExecuteScalar: " & vbCrLf & SQL & vbCrLf & ex.Message & vbCrLf & GetCallingProcedure()
            Try
                If Not IsNothing(Protokoll) Then Protokoll.WriteErrorEntry(Meldung)
                ' A failed query also leaves RESULT as Nothing, so it too leads to the insert
                ' below.
                RESULT = Nothing
            Catch
            End Try
        End Try
        Try
            CMD.Dispose()
        Catch ex As Exception

        End Try
        SQLite_EXECUTE = False
        If IsNothing(RESULT) Then
            Meldung = "Den gewünschten Parameter gibt es nicht - er wird angelegt." & vbCrLf
            Meldung = Meldung & SQL
            Try
                If Not IsNothing(Protokoll) Then Protokoll.WriteEntryProcedure(Meldung, ErrorLevel.SQLFehltabelle)
            Catch ex As Exception

            End Try
            If IsIde() Then MessageBox.Show(Parametername & " gibt es nicht !")
            ' For example, an INTEGER parameter "timeout" gives "Insert into APPDATA
            ' (Paraname,INTVALUE ) values ('TIMEOUT',0);".
            SQL = "Insert into " & Tablename & " (Paraname,"
            Select Case Datentyp
                Case SQLiteFeldtypen.TEXT
                    SQL = SQL & "STRINGVALUE "
                Case SQLiteFeldtypen.PASSWORD
                    SQL = SQL & "STRINGVALUE "
                Case SQLiteFeldtypen.BLOB
                    SQL = SQL & "STRINGVALUE "
                Case SQLiteFeldtypen.INTEGER
                    SQL = SQL & "INTVALUE "
                Case SQLiteFeldtypen.REAL
                    SQL = SQL & "REALVALUE "
            End Select
            SQL = SQL & ") values ('" & Replace(Parametername, "'", "''") & "',"
            Select Case Datentyp
                Case SQLiteFeldtypen.TEXT
                    SQL = SQL & "''"
                    RESULT = ""
                Case SQLiteFeldtypen.PASSWORD
                    SQL = SQL & "''"
                    RESULT = ""
                Case SQLiteFeldtypen.BLOB
                    SQL = SQL & "''"
                    RESULT = ""
                Case SQLiteFeldtypen.INTEGER
                    SQL = SQL & "0"
                    RESULT = 0
                Case SQLiteFeldtypen.REAL
                    SQL = SQL & "0"
                    RESULT = 0
            End Select
            SQL = SQL & ");"
            SQLiteExecuteSQLNonQuery(SQL, SQLiteCON)
        End If
        ' Converts DBNull and raw values to the requested kind with the given fallbacks. PASSWORD
        ' text is passed through Text_Entschluesseln with the module key before it is returned.
        Select Case Datentyp
            Case SQLiteFeldtypen.TEXT
                Return StringNOTDBNull(RESULT, "")
            Case SQLiteFeldtypen.PASSWORD
                RESULT = StringNOTDBNull(RESULT, "")
                RESULT = Text_Entschluesseln(SQLitePROTECTIONKEY, CStr(RESULT), True)
                Return RESULT
            Case SQLiteFeldtypen.BLOB
                Return StringNOTDBNull(RESULT, "")
            Case SQLiteFeldtypen.INTEGER
                Return IntegerNotDBNull(RESULT, 0)
            Case SQLiteFeldtypen.REAL
                Return DoubleNOTDBNull(RESULT, 0)
        End Select
        Return RESULT
    End Function
    ''' <summary>
    ''' Writes one parameter by upper-cased name: an INSERT when SQLiteGetIDVALUE finds no CSID,
    ''' otherwise an UPDATE by name. The value is bound as a parameter and stored unchanged for
    ''' every kind, including PASSWORD; SQLiteGetProgrammParameter decrypts PASSWORD values on read.
    ''' </summary>
    Public Function SQLiteSetProgrammParameter(Parametername As String, Datentyp As SQLiteFeldtypen, Parameterwert As Object, Optional Tablename As String = "APPDATA", Optional SQLiteCON As SQLiteConnection = Nothing) As Boolean
        If IsNothing(SQLiteCON) Then SQLiteCON = SQLite_Tabellen
        Parametername = UCase(Parametername)
        Tablename = UCase(Tablename)

        Dim SQL As String
        SQL = "Select CSID from " & Tablename & " where ParaName='" & Replace(Parametername, "'", "''") & "';"
        ' A failed lookup also returns 0 and therefore leads to an insert.
        If (SQLiteGetIDVALUE(SQL) = 0) Then
            SQL = "insert into " & Tablename & "(ParaName,"
            Select Case Datentyp
                Case SQLiteFeldtypen.BLOB
                    SQL = SQL & "STRINGVALUE"
                Case SQLiteFeldtypen.TEXT
                    SQL = SQL & "STRINGVALUE"
                Case SQLiteFeldtypen.PASSWORD
                    SQL = SQL & "STRINGVALUE"
                Case SQLiteFeldtypen.INTEGER
                    SQL = SQL & "INTVALUE"
                Case SQLiteFeldtypen.REAL
                    SQL = SQL & "REALVALUE"
            End Select
            SQL = SQL & ") values ("
            SQL = SQL & "@Paraname,@Parameterwert);"

        Else
            SQL = "Update " & Tablename & " SET "
            Select Case Datentyp
                Case SQLiteFeldtypen.BLOB
                    SQL = SQL & "STRINGVALUE=@Parameterwert"
                Case SQLiteFeldtypen.TEXT
                    SQL = SQL & "STRINGVALUE=@Parameterwert"
                Case SQLiteFeldtypen.PASSWORD
                    SQL = SQL & "STRINGVALUE=@Parameterwert"
                Case SQLiteFeldtypen.INTEGER
                    SQL = SQL & "INTVALUE=@Parameterwert"
                Case SQLiteFeldtypen.REAL
                    SQL = SQL & "REALVALUE=@Parameterwert"
            End Select
            SQL = SQL & " where ParaName=@Paraname;"
        End If

        Dim CMD As New SQLiteCommand(SQL, SQLiteCON)
        CMD.Parameters.AddWithValue("@Paraname", Parametername)
        CMD.Parameters.AddWithValue("@Parameterwert", Parameterwert)
        ' SQLiteExecuteQueryWithParameter disposes the command itself, so both later Dispose calls
        ' are wrapped in Try.
        If Not SQLiteExecuteQueryWithParameter(CMD).Result Then
            Try
                CMD.Dispose()
            Catch ex As Exception

            End Try
            Return False
        End If
        Try
            CMD.Dispose()
        Catch ex As Exception
        End Try
        Return True
    End Function
    Public Function SQLiteCheckComputerName() As Boolean
        ' ------------------------------------------------------------------------
        Dim GETPCNAME As String = ""
        Dim SETPCNAME As String = ""
        ' The stored ComputerName is read through SQLiteGetProgrammParameter, which creates an
        ' empty entry on first use; an empty value skips the check.
        SETPCNAME = StringNOTDBNull(SQLiteGetProgrammParameter("ComputerName", SQLiteFeldtypen.TEXT), "")
        GETPCNAME = My.Computer.Name.ToUpper
        ' Names are compared upper-case. When a different machine name is stored, the user is
        ' asked, with Cancel as the default button; Cancel returns False without writing anything.
        If SETPCNAME <> "" And SETPCNAME.ToUpper <> GETPCNAME Then
            Dim Bestaetigung As DialogResult
            Meldung = "Laut Datenbankeinstellung ist das Programm bereits auf dem Rechner mit den Namen: " & SETPCNAME & " gestartet." & vbCrLf
            Meldung = Meldung & "Diese Anwendung darf nicht zeitgleich auf unterschiedlichen Rechnern laufen!" & vbCrLf
            Meldung = Meldung & "Wurde die Anwendung auf dem anderen Rechner nicht korrekt beendet, ist jetzt aber nicht gestartet klicken Sie auf 'OK'" & vbCrLf
            Meldung = Meldung & "Klicken Sie OK, wenn Sie die Software startet wollen oder klicken Sie abbrechen, wenn die Software nicht gestartet werden soll." & vbCrLf
            Bestaetigung = MessageBox.Show(Meldung, "ACHTUNG - darf nicht auf mehreren PC gleichzeitig gestartet sein!", MessageBoxButtons.OKCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button2)
            If Bestaetigung = Windows.Forms.DialogResult.Cancel Then
                Return False
            End If
        End If
        ' OK, an equal name or an empty entry all lead here, and the current machine name is
        ' stored. This method never clears the entry, so the warning appears after any start on
        ' another machine until that machine writes its own name.
        SQLiteSetProgrammParameter("ComputerName", SQLiteFeldtypen.TEXT, GETPCNAME)
        ' ---------------------------------------------------------------------
        Return True
    End Function
End Module
