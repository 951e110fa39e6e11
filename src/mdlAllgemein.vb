Imports System.IO

''' <summary>
''' Allgemeine Programmteile: Protokoll, Werte-Hilfen, Programm-Hilfen und TreeView-Hilfen.
''' </summary>
Module mdlAllgemein

    ''' <summary>
    ''' Holds the program's shared state and helper routines. The log file object Protokoll is
    ''' written to by the form steps and the background thread, and it must be assigned before any
    ''' of them log. Other helpers turn database values that may be Nothing or DBNull into plain
    ''' values, measure times, count running copies, check for updates and export a DataSet to CSV.
    ''' TreeView_keys is shared with PopulateTreeViewWithPath, which uses it to reuse nodes across
    ''' calls. Meldung is reused as scratch text by many callers.
    ''' </summary>
    Public Meldung As String = ""
    Public CommonAppDataFolder As String = ""
    Public Protokollfunktion As Boolean = False
    Public Protokoll As Protokolldatei
    Public Knotengefunden As Boolean = False
    ''' <summary>
    ''' Maps a path key with its trailing separator, such as "Vorgang/", to its TreeNode. Nothing
    ''' here ever removes entries, so a key found here returns the node that was stored earlier.
    ''' </summary>
    Public TreeView_keys As New Hashtable

    Public Enum Enumlog
        Common = 0
    End Enum

    Public Enum ErrorLevel
        AllgemeineMeldung = 1
        SQLFehltabelle = 2
    End Enum

    Public Enum BGW_Status
        AUS = 0
    End Enum

    Public Enum BGWProgressArt
        FORTSCHRITTSANZEIGE = 0
        DGVSTATUSMELDUNG = 1
        BERECHNUNG = 2
    End Enum

    ''' <summary>
    ''' Wird als DataAdapter-Platz an SQLiteFillDataset übergeben, daher ein freier Wert unter 1000.
    ''' </summary>
    Public Enum ResultSetType
        Datareader = 500
    End Enum

    Public Structure BGWProgress
        Public Art As BGWProgressArt
        Public Rekordanzahl As Long
        Public Counter As Long
        Public Startzeit As Date
        Public Meldung As String
    End Structure

    ''' <summary>
    ''' Die Protokolldatei des Programms. Jeder Eintrag steht mit Uhrzeit in einer Zeile; auch
    ''' der Hintergrund-Thread schreibt hinein.
    ''' </summary>
    Public Class Protokolldatei
        Private ReadOnly Dateiname As String
        ''' <summary>
        ''' Serializes appends from the UI and the background thread so that two entries never mix
        ''' within one line.
        ''' </summary>
        Private ReadOnly Sperre As New Object

        Public Sub New(fileName As String)
            Dateiname = fileName
            ' The constructor writes at once, so the file is created or appended to as soon as the
            ' object exists.
            Schreiben("Protokoll gestartet")
        End Sub

        Private Sub Schreiben(text As String)
            SyncLock Sperre
                ' AppendAllText opens and closes the file on each call and creates it if it is
                ' missing, so no handle stays open between entries.
                File.AppendAllText(Dateiname, Now.ToString("dd.MM.yyyy HH:mm:ss") & " " & text & vbCrLf)
            End SyncLock
        End Sub

        Public Sub WriteEntry(text As String, level As Integer)
            ' The level is written as its number, so EventLogEntryType.Information appears as its
            ' integer value.
            Schreiben("[" & level.ToString & "] " & text)
        End Sub

        Public Sub WriteErrorEntry(text As String)
            Schreiben("[FEHLER] " & text)
        End Sub

        Public Sub WriteEntryProcedure(text As String, level As Integer)
            ' GetCallingProcedure skips two frames, itself and this method, so the name logged is
            ' that of the method that called WriteEntryProcedure; for example, PDFdatei_Aufrufen
            ' logs under its own name.
            Schreiben("[" & level.ToString & "] " & GetCallingProcedure() & ": " & text)
        End Sub

        Public Sub Close()
            ' Only writes a closing line, so later writes still succeed.
            Schreiben("Protokoll beendet")
        End Sub
    End Class

    Public Function StringNOTDBNull(Wert As Object, Optional Standard As String = "") As String
        If IsNothing(Wert) OrElse IsDBNull(Wert) Then Return Standard
        Return Wert.ToString
    End Function

    Public Function DateNOTDBNull(Wert As Object, Optional Standard As Date = Nothing) As Date
        ' Unlike the other converters, this one also returns Standard for a value that is not a
        ' date instead of throwing.
        If IsNothing(Wert) OrElse IsDBNull(Wert) OrElse Not IsDate(Wert) Then Return Standard
        Return CDate(Wert)
    End Function

    Public Function LongNotDBNull(Wert As Object, Optional Standard As Long = 0) As Long
        If IsNothing(Wert) OrElse IsDBNull(Wert) Then Return Standard
        ' Only Nothing and DBNull are caught here; CLng of text such as "abc" throws, and
        ' CLng(2.5) rounds to 2.
        Return CLng(Wert)
    End Function

    Public Function IntegerNotDBNull(Wert As Object, Optional Standard As Integer = 0) As Integer
        If IsNothing(Wert) OrElse IsDBNull(Wert) Then Return Standard
        Return CInt(Wert)
    End Function

    Public Function DoubleNOTDBNull(Wert As Object, Optional Standard As Double = 0) As Double
        If IsNothing(Wert) OrElse IsDBNull(Wert) Then Return Standard
        Return CDbl(Wert)
    End Function

    Public Function BooleanNotDBnull(Wert As Object, Optional Standard As Boolean = False) As Boolean
        If IsNothing(Wert) OrElse IsDBNull(Wert) Then Return Standard
        Return CBool(Wert)
    End Function

    Public Function Replacestr(Text As String, Suchen As String, Ersetzen As String) As String
        ' Returns "" rather than Nothing for empty input; Suchen must not be empty, because
        ' String.Replace rejects an empty search string.
        If String.IsNullOrEmpty(Text) Then Return ""
        Return Text.Replace(Suchen, Ersetzen)
    End Function

    Public Function CountChars(Text As String, Zeichen As Char) As Integer
        ' Text must not be Nothing, since Count enumerates its characters.
        Return Text.Count(Function(c) c = Zeichen)
    End Function

    ''' <summary>Sekunden von Startzeit bis Endezeit.</summary>
    Public Function ZeitdifferenzZweiUhrzeiten(Startzeit As Date, Endezeit As Date) As Long
        ' The result is negative when Endezeit is earlier; the form steps raise 0 to 1 before
        ' dividing with it.
        Return DateDiff(DateInterval.Second, Startzeit, Endezeit)
    End Function

    Public Function IsIde() As Boolean
        Return Debugger.IsAttached
    End Function

    Public Function GetProgrammversion(Lang As Boolean) As String
        Dim Version As Version = My.Application.Info.Version
        If Lang Then Return Version.ToString
        Return Version.ToString(3)
    End Function

    ''' <summary>
    ''' Wie viele Kopien des Programms laufen, diese eingeschlossen. Unter Windows zählt der
    ''' Prozessname. Unter Mono heißt nur die eigene Kopie nach dem Programm, die anderen nach der
    ''' Laufzeit (mono-sgen); dort zählt jeder Prozess, dessen Befehlszeile die .exe nennt.
    ''' </summary>
    Public Function WieOftLäuftEigenesProgrammBereits(Programmname As String) As Integer
        Dim Anzahl As Integer = 0
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            For Each Prozess As Process In Process.GetProcesses
                Try
                    ' Processes whose command line cannot be read throw and are simply not
                    ' counted.
                    If File.ReadAllText("/proc/" & Prozess.Id & "/cmdline").Contains(Programmname & ".exe") Then Anzahl += 1
                Catch ex As Exception
                End Try
            Next
        Else
            Anzahl = Process.GetProcessesByName(Programmname).Length
        End If
        ' The current copy is always running, so the result is never less than 1 even if no match
        ' was found.
        Return Math.Max(Anzahl, 1)
    End Function

    Public Function GetCallingProcedure() As String
        ' Frame 0 is this function and frame 1 is its caller, so frame 2 is the caller's caller;
        ' the ?. operator gives Nothing when the stack is shallower.
        Dim Methode = New StackTrace().GetFrame(2)?.GetMethod
        If IsNothing(Methode) Then Return ""
        Return Methode.Name
    End Function

    Public Function ConvertImage2ByteArray(Dateiname As String) As Byte()
        Return File.ReadAllBytes(Dateiname)
    End Function

    Public Sub DeleteFilesAfterXDays(Ordner As String, Tage As Integer, Endung As String)
        If Not Directory.Exists(Ordner) Then Exit Sub
        For Each Datei As String In Directory.GetFiles(Ordner)
            ' The extension is compared without its dot and case-insensitively, so an Endung of
            ' "log" matches "a.LOG". A file is deleted when its last write is more than Tage days
            ' before now, and files that cannot be deleted are skipped.
            If Path.GetExtension(Datei).TrimStart("."c).ToUpper = Endung.ToUpper AndAlso
               File.GetLastWriteTime(Datei) < Now.AddDays(-Tage) Then
                Try
                    File.Delete(Datei)
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' True, wenn der Server unter Adresse eine höhere Versionsnummer nennt als Version.
    ''' </summary>
    Public Function CheckForUpdate(Adresse As String, Version As Integer) As Boolean
        Try
            Dim Anfrage = Net.WebRequest.Create(Adresse)
            ' Any failure, including a timeout after 3000 ms, ends in the Catch and returns False.
            ' Val reads only a leading number, so a reply of "12" is compared as 12.
            Anfrage.Timeout = 3000
            Using Antwort = Anfrage.GetResponse, Leser As New StreamReader(Antwort.GetResponseStream)
                Return Val(Leser.ReadToEnd.Trim) > Version
            End Using
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Sub PDFdatei_Aufrufen(Dateiname As String)
        If Not File.Exists(Dateiname) Then
            Meldung = "Kann Datei: " & Dateiname & " nicht finden."
            ' The ?. operator lets this log line be skipped when Protokoll has not been created
            ' yet.
            Protokoll?.WriteEntryProcedure(Meldung, 999)
            MsgBox(Meldung, vbOKOnly)
            Exit Sub
        End If
        Try
            Process.Start(Dateiname)
        Catch ex As Exception
            MsgBox("Die Datei: " & Dateiname & " kann nicht geöffnet werden: " & ex.Message, vbOKOnly)
        End Try
    End Sub

    Public Function ExportDataSet2CSV(Daten As DataSet, Tabellenname As String, Trennzeichen As String,
                                      Dateiname As String, MitKopfzeile As Boolean) As Boolean
        ' Ein Wert mit Trennzeichen, Anführungszeichen oder Zeilenumbruch steht in Anführungszeichen
        ' (darin verdoppelt), damit er ein Feld bleibt: a;b wird "a;b".
        Dim Feld As Func(Of String, String) = Function(Wert) If(Wert.IndexOfAny((Trennzeichen & """" & vbCrLf).ToCharArray) < 0, Wert, """" & Wert.Replace("""", """""") & """")
        Try
            ' A Tabellenname that is not in the DataSet gives Nothing here; the next access
            ' throws, and the Catch logs it and returns False.
            Dim Tabelle As DataTable = Daten.Tables(Tabellenname)
            ' False overwrites an existing file rather than appending to it.
            Using Schreiber As New StreamWriter(Dateiname, False, Text.Encoding.UTF8)
                If MitKopfzeile Then
                    Schreiber.WriteLine(String.Join(Trennzeichen, Tabelle.Columns.Cast(Of DataColumn).Select(Function(Spalte) Feld(Spalte.ColumnName))))
                End If
                For Each Zeile As DataRow In Tabelle.Rows
                    ' DBNull values become empty fields through StringNOTDBNull before quoting.
                    Schreiber.WriteLine(String.Join(Trennzeichen, Zeile.ItemArray.Select(Function(Wert) Feld(StringNOTDBNull(Wert)))))
                Next
            End Using
            Return True
        Catch ex As Exception
            Protokoll?.WriteErrorEntry("ExportDataSet2CSV: " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Baut die Knoten aus Pfaden wie "Vorgang/Position"; jeder Knoten trägt als Name seinen Pfad
    ''' mit abschließendem Trennzeichen ("Vorgang/", "Vorgang/Position/").
    ''' </summary>
    Public Sub PopulateTreeViewWithPath(Baum As TreeView, Pfade As IEnumerable(Of String), Trennzeichen As Char)
        For Each Pfad As String In Pfade
            Dim Schlüssel As String = ""
            Dim Knoten As TreeNode = Nothing
            For Each Teil As String In Pfad.Split(Trennzeichen)
                ' Keys grow one part at a time; "Vorgang/Position" with "/" gives "Vorgang/" and
                ' then "Vorgang/Position/", so a later "Vorgang/Kopf" reuses the "Vorgang/" node.
                Schlüssel &= Teil & Trennzeichen
                ' The shared flag is overwritten for each part, so after the call it only tells
                ' whether the last part of the last path already existed.
                Knotengefunden = TreeView_keys.ContainsKey(Schlüssel)
                If Knotengefunden Then
                    Knoten = TreeView_keys(Schlüssel)
                Else
                    ' The first part goes into the tree's root collection; each later part goes
                    ' under the node from the previous part.
                    Knoten = If(Knoten Is Nothing, Baum.Nodes, Knoten.Nodes).Add(Schlüssel, Teil)
                    TreeView_keys.Add(Schlüssel, Knoten)
                End If
            Next
        Next
    End Sub

    Public Sub SortNodes(Knoten As TreeNodeCollection, Rekursiv As Boolean, Aufsteigend As Boolean)
        ' Sorting is by the visible text, ignoring case in the current culture; descending order
        ' is the ascending list reversed.
        Dim Liste = Knoten.Cast(Of TreeNode).OrderBy(Function(k) k.Text, StringComparer.CurrentCultureIgnoreCase).ToList
        If Not Aufsteigend Then Liste.Reverse()
        ' The same node objects are cleared and then added back in sorted order; with Rekursiv,
        ' each child collection is sorted right after its parent is re-added.
        Knoten.Clear()
        For Each Einzelknoten As TreeNode In Liste
            Knoten.Add(Einzelknoten)
            If Rekursiv Then SortNodes(Einzelknoten.Nodes, True, Aufsteigend)
        Next
    End Sub

End Module
