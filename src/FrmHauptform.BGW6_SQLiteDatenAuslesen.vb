' Runs BPSQLiteDatenAuslesen on a BackgroundWorker and shows its progress on the main form. DoWork
' passes the call parameters to that routine and turns its result into Cancelled or a Result of
' 100. The ProgressChanged handlers read a BGWProgress object from UserState and turn it into
' record counts, a progress bar and an estimated end time. RunWorkerCompleted logs the outcome and
' sets BGW6_FelderAuslesen_Status back to AUS. Other buttons request cancellation, pick the SQLite
' folder, and open a viewer form for that folder when no read-out is running.
Imports System.ComponentModel
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Management
Imports System.Runtime.InteropServices
Imports PureComponents.EntrySet
Imports System.IO

Partial Public Class FrmHauptform
    Inherits System.Windows.Forms.Form

#Region "BGW6_SQLiteFelderAuslesen"
    ''' <summary>
    ''' Updates the read-out boxes from the BGWProgress in UserState; the first report (Counter 1)
    ''' sets the record total, the start time and the bar's range.
    ''' </summary>
    Private Sub BGW6_FelderAuslesen_ProgressChanged(sender As Object, e As ProgressChangedEventArgs)
        Dim Wert As BGWProgress = e.UserState
        Dim Neuzeit As Long

        If Wert.Art = BGWProgressArt.FORTSCHRITTSANZEIGE Then
            If Wert.Counter = 1 Then
                Me.TxtAuslesenAnzahlDatensätze.Text = Wert.Rekordanzahl.ToString
                Me.TxtZeitStart.Text = Wert.Startzeit.ToString
                ' An empty table still gets a Maximum of at least 1.
                If CInt(Wert.Rekordanzahl) < 1 Then
                    Me.PBarTabellenfortschritt.Maximum = 1
                Else
                    Me.PBarTabellenfortschritt.Maximum = Wert.Rekordanzahl
                End If
            End If

            ' Screen updates are throttled by table size: every record up to 50 records, every
            ' 10th record for 51 to 499, every 100th record from 500 on, and always the first
            ' record.
            If ((Wert.Rekordanzahl > 50 And Wert.Rekordanzahl < 500) And Wert.Counter Mod 10 = 0) Or _
               Wert.Rekordanzahl <= 50 Or _
               Wert.Counter = 1 Or _
               (Wert.Rekordanzahl >= 500 And Wert.Counter Mod 100 = 0) Then
                Me.TxtAuslesenAnzahlDatensatzcounter.Text = Wert.Counter.ToString
                ' A Counter above Maximum makes the setter throw, and the bar is then shown full
                ' instead.
                Try
                    Me.PBarTabellenfortschritt.Value = Wert.Counter
                Catch ex As Exception
                    Me.PBarTabellenfortschritt.Value = Me.PBarTabellenfortschritt.Maximum
                End Try
                Me.TxtZeitJetzt.Text = Now.ToString
                ' Neuzeit is the elapsed time, added as seconds by DateAdd; the end time
                ' extrapolates linearly, e.g. 1000 records with 100 done after 20 s gives
                ' Startzeit plus 1000*20/100 = 200 s.
                Neuzeit = ZeitdifferenzZweiUhrzeiten(Wert.Startzeit, Now)
                ' An elapsed value of 0 would put the estimate at the start time, so it is raised
                ' to 1.
                If Neuzeit = 0 Then Neuzeit = 1
                Me.TxtZeitStop.Text = DateAdd(DateInterval.Second, CInt((Wert.Rekordanzahl * Neuzeit) / Wert.Counter), Wert.Startzeit).ToString
                Me.TxtZeitJetzt.Text = Now.ToString
            End If

            ' Every 1000th record, the start and planned end times are logged with code 999,
            ' regardless of the screen throttling.
            If Wert.Counter Mod 1000 = 0 Then
                Protokoll.WriteEntry("Startzeit war: " & Me.TxtZeitStart.Text & " geplante Endezeit: " & Me.TxtZeitStop.Text, 999)
            End If
        ElseIf Wert.Art = BGWProgressArt.DGVSTATUSMELDUNG Then
            Me.TxtAuslesenAnzahlDatensätze.Text = Wert.Rekordanzahl.ToString
            Me.TxtAuslesenAnzahlFelder.Text = Wert.Meldung
        End If
    End Sub

    Private Sub CmdAbbruch_Click(sender As Object, e As EventArgs) Handles CmdAbbruch.Click
        ' Abbruch_Geklickt makes repeated clicks do nothing. Cancellation is requested only while
        ' the worker is busy, and it takes effect only when the worker checks CancellationPending.
        If Not Abbruch_Geklickt Then
            If Me.BGW6_SQLiteDatenAuslesen.IsBusy = True Then
                Me.BGW6_SQLiteDatenAuslesen.CancelAsync()
                Abbruch_Geklickt = True
            End If
            ' The read button is enabled again even when no worker was running.
            Me.Cmd5_DatenAuslesen.Enabled = True
        End If
    End Sub

    Private Sub CmdDBSQLite_Click(sender As Object, e As EventArgs) Handles CmdDBSQLite.Click
        Dim Ordnerdialog As New FolderBrowserDialog

        ' The wait cursor covers only the dialog setup and is reset before the dialog is shown.
        Cursor.Current = Cursors.WaitCursor
        Ordnerdialog.ShowNewFolderButton = True
        ' Presets the dialog to the current folder; a path the dialog rejects is ignored, and it
        ' opens at its default.
        If Len(Me.TxtDBSQLite.Text) > 0 Then
            Try
                Ordnerdialog.SelectedPath = Me.TxtDBSQLite.Text
            Catch ex As Exception

            End Try
        End If
        Cursor.Current = Cursors.Default
        If Ordnerdialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Me.TxtDBSQLite.Text = Ordnerdialog.SelectedPath
        End If
        ' The dialog is disposed whether or not a folder was chosen.
        Ordnerdialog.Dispose()

    End Sub

    Private Sub CmdSQLiteBrowser_Click(sender As Object, e As EventArgs) Handles CmdSQLiteBrowser.Click
        ' The viewer form may not open during a read-out. It also needs an existing database
        ' folder, which it receives through its TxtSQLiteDBOrdner box after Show.
        If Me.BGW6_SQLiteDatenAuslesen.IsBusy Then
            MessageBox.Show("Während die Daten ausgelesen werden kann nicht mit dem integrierten Viewer gearbeitet werden." & vbNewLine & "https://sqlitestudio.pl/")
            Exit Sub
        End If
        If Not Directory.Exists(Me.TxtDBSQLite.Text) Then
            MessageBox.Show("Der Datenbankordner für die SQLite Dateien ist nicht vorhanden.")
            Exit Sub
        End If
        FrmEinstReorgSQLite.Show()
        FrmEinstReorgSQLite.TxtSQLiteDBOrdner.Text = Me.TxtDBSQLite.Text
    End Sub

    Private Sub BGW6_SQLiteDatenAuslesen_DoWork(sender As Object, e As DoWorkEventArgs) Handles BGW6_SQLiteDatenAuslesen.DoWork
        Dim Ergebnis As Boolean
        Dim Wert As BGW6Aufrufparameter = e.Argument
        Dim worker As BackgroundWorker = CType(sender, BackgroundWorker)

        Ergebnis = BPSQLiteDatenAuslesen(Wert.Datasetname, Wert.ParentDataset, Wert.AusleseDataset, Wert.CSParentid, Wert.CSIDForChild, worker)
        ' A failed run and a cancelled run both end as Cancelled, so RunWorkerCompleted treats
        ' them alike; only a Result of 100 marks success.
        If worker.CancellationPending = True Or Not Ergebnis Then
            e.Cancel = True
        Else
            e.Result = 100
            Exit Sub
        End If
        e.Result = 0
    End Sub

    Private Sub BGW6_SQLiteDatenAuslesen_ProgressChanged(sender As Object, e As ProgressChangedEventArgs) Handles BGW6_SQLiteDatenAuslesen.ProgressChanged
        Dim Wert As BGWProgress = e.UserState
        Dim Neuzeit As Long

        If Wert.Art = BGWProgressArt.FORTSCHRITTSANZEIGE Then
            ' Names ending in MIRROR come from the BERECHNUNG report below. That phase updates the
            ' counter and bar on every report, with no throttling or end-time estimate, and keeps
            ' the bar value at least 1.
            If Me.TxtAuslesenTabelle.Text.EndsWith("MIRROR") Then
                Try
                    Me.PBarTabellenfortschritt.Value = IIf(CInt(Wert.Counter) < 1, 1, CInt(Wert.Counter))
                Catch ex As Exception
                    Me.PBarTabellenfortschritt.Value = Me.PBarTabellenfortschritt.Maximum
                End Try
                Me.TxtAuslesenAnzahlDatensatzcounter.Text = Wert.Counter.ToString
            Else
                If Wert.Counter = 1 Then
                    Me.TxtAuslesenAnzahlDatensätze.Text = Wert.Rekordanzahl.ToString
                    Me.LblAuslesenAnzahlDatensätze.Text = "Anzahl Datensätze"
                    Me.TxtZeitStart.Text = Wert.Startzeit.ToString
                    Try
                        ' A record count that CInt cannot convert throws, and the bar then falls
                        ' back to a Maximum of 1000000.
                        Me.PBarTabellenfortschritt.Maximum = IIf(CInt(Wert.Rekordanzahl) < 1, 1, CInt(Wert.Rekordanzahl))
                    Catch ex As Exception
                        Me.PBarTabellenfortschritt.Maximum = 1000000
                    End Try
                End If

                ' Uses the same throttling as the field reader: every record up to 50, every 10th
                ' up to 499, every 100th from 500 on, and always record 1.
                If ((Wert.Rekordanzahl > 50 And Wert.Rekordanzahl < 500) And Wert.Counter Mod 10 = 0) Or _
               Wert.Rekordanzahl <= 50 Or _
               Wert.Counter = 1 Or _
               (Wert.Rekordanzahl >= 500 And Wert.Counter Mod 100 = 0) Then
                    Me.TxtAuslesenAnzahlDatensatzcounter.Text = Wert.Counter.ToString
                    Try
                        ' Counter is clamped to at least 1 before setting the value; a value above
                        ' Maximum falls to the catch, which shows the bar full.
                        Me.PBarTabellenfortschritt.Value = IIf(CInt(Wert.Counter) < 1, 1, CInt(Wert.Counter))
                    Catch ex As Exception
                        Me.PBarTabellenfortschritt.Value = Me.PBarTabellenfortschritt.Maximum
                    End Try
                    Me.TxtZeitJetzt.Text = Now.ToString
                    Neuzeit = ZeitdifferenzZweiUhrzeiten(Wert.Startzeit, Now)
                    If Neuzeit = 0 Then Neuzeit = 1
                    Me.TxtZeitStop.Text = DateAdd(DateInterval.Second, CInt((Wert.Rekordanzahl * Neuzeit) / Wert.Counter), Wert.Startzeit).ToString
                    Me.TxtZeitJetzt.Text = Now.ToString
                End If

                ' Every 1000th record logs a separator line with the table name, followed by the
                ' start and planned end times.
                If Wert.Counter Mod 1000 = 0 Then
                    Protokoll.WriteEntry("--------------------------------------- Tabelle: " & Me.TxtAuslesenTabelle.Text, 999)
                    Protokoll.WriteEntry("Startzeit war: " & Me.TxtZeitStart.Text & " geplante Endezeit: " & Me.TxtZeitStop.Text, 999)
                End If
            End If
        ElseIf Wert.Art = BGWProgressArt.DGVSTATUSMELDUNG Then
            ' Status messages put their text in the field-count box, not in the counter.
            Me.TxtAuslesenAnzahlDatensätze.Text = Wert.Rekordanzahl.ToString
            Me.TxtAuslesenAnzahlFelder.Text = Wert.Meldung
        ElseIf Wert.Art = BGWProgressArt.BERECHNUNG Then
            ' Starts the mirror phase. " - MIRROR" is appended only if the name has no hyphen yet,
            ' so a table name that already contains one keeps using the throttled branch above.
            If InStr(Me.TxtAuslesenTabelle.Text, "-") = 0 Then
                Me.TxtAuslesenTabelle.Text = Me.TxtAuslesenTabelle.Text.Trim()
                Me.TxtAuslesenTabelle.Text += " - MIRROR"
            End If
            ' The bar is emptied and then resized to the mirror phase's record count.
            Me.PBarTabellenfortschritt.Value = 0
            Me.PBarTabellenfortschritt.Maximum = Wert.Rekordanzahl
            Me.TxtAuslesenAnzahlDatensätze.Text = CInt(Wert.Rekordanzahl).ToString
        End If
    End Sub

    Private Sub BGW6_SQLiteDatenAuslesen_RunWorkerCompleted(sender As Object, e As RunWorkerCompletedEventArgs) Handles BGW6_SQLiteDatenAuslesen.RunWorkerCompleted
        ' Every outcome sets BGW6_FelderAuslesen_Status back to AUS. Errors are logged and shown
        ' in a message box, while cancellations are only logged.
        If e.Error IsNot Nothing Then
            Meldung = "Ein Fehler ist bei BGW6_SQLiteFelderAuslesen aufgetreten (Siehe Protokoll)" & vbNewLine
            Meldung += e.Error.Message
            Protokoll.WriteErrorEntry("BGW6_SQLiteFelderAuslesen_RunWorkerCompleted: " & Meldung)
            BGW6_FelderAuslesen_Status = BGW_Status.AUS
            MessageBox.Show(Meldung, "FEHLER", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ElseIf e.Cancelled Then
            BGW6_FelderAuslesen_Status = BGW_Status.AUS
            Protokoll.WriteEntry("BGW6_SQLiteFelderAuslesen_RunWorkerCompleted: ABBRUCH", 999)
        ElseIf CInt(e.Result) = 100 Then
            Me.TxtAuslesenAnzahlDatensatzcounter.Text = Me.TxtAuslesenAnzahlDatensätze.Text
            BGW6_FelderAuslesen_Status = BGW_Status.AUS
            Protokoll.WriteEntry("BGW6_SQLiteFelderAuslesen_RunWorkerCompleted: FERTIG", 999)
        Else
            Meldung = "Ein Fehler ist bei BGW6_SQLiteFelderAuslesen aufgetreten (Siehe Protokoll)" & vbNewLine
            Meldung += e.Error.Message
            Protokoll.WriteErrorEntry("BGW6_SQLiteFelderAuslesen_RunWorkerCompleted: " & Meldung)
            BGW6_FelderAuslesen_Status = BGW_Status.AUS
            MessageBox.Show(Meldung, "FEHLER", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If

    End Sub
#End Region

End Class
