' These are the event handlers of the main form's controls. They cover a document export, folder
' pickers and launchers, help texts for the instruction label, buttons that snap the window to a
' screen corner, and per-client settings in the current user's registry. The export walks the
' "Dokumente" dataset and, for each row, finds the parent record in the matching master dataset.
' It stores that record in the shared field bpnextklein.BPMasterTabelle and hands it to the
' document display object through InitDB before looking up the document by ID. A change of the
' client label loads folder paths, option check boxes and the saved window geometry from that
' client's registry key. The table-selection combo box loads or saves the checked tree nodes under
' the same key, so it relies on the label holding "…: clientname".
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Net.Mail
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices
Imports BPBackup2SQL.mdlAllgemein
Imports BPBackup2SQL.mdlBPBackup2SQL
Imports Microsoft.Win32
Imports BpNT

Partial Public Class FrmHauptform
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Writes every document of the document table into the temp folder. DBBkzBez picks the master
    ''' dataset: article, address, order or client. The master record is positioned by the row's Nr,
    ''' and once it is found the document display object is bound to it and the document with the
    ''' row's ID is written out. Any row whose parent can't be resolved is logged and skipped, and
    ''' the walk goes on with the next row.
    ''' </summary>
    Private Sub CmdDokumente_Click(sender As System.Object, e As System.EventArgs) Handles CmdDokumente.Click
        ' The backslash is appended here once, so the folder text must not end with one already;
        ' an empty text box yields a bare "\" as the folder.
        Dim Tempordner As String = TxtTempDokOrdner.Text & "\"
        Dim BPDokumente As AutoDataSet
        Dim BPDokument As IAutoDokument2
        Dim StrDokKlasse As String
        Dim CurrentDokItem As Integer
        Dim StrNr As String
        ' Each branch that reaches the export check below sets this flag first; every branch that
        ' fails jumps to the label and never reads it.
        Dim DokItemFound As Boolean 'Gibt es das Item, zudem, das Dokument gehört

        BPDokumente = bpnextklein.BPapp.DataSetInfos("Dokumente").CreateDataSet
        ' One document display object serves all rows; InitDB rebinds it to the current master
        ' record for each document.
        BPDokument = bpnextklein.BPapp.GetSpecialObject(BpNT.SpecialObjects.soDOCDISPLAY)
        With BPDokumente
            ' The walk runs from the first row until EOF. .Next sits after the NÄCHSTE_SCHLEIFE
            ' label, so every skipped row still advances the cursor and the loop ends.
            .First()
            Do Until .EOF
                ' The class is upper-cased so the Select matches regardless of stored case; a null
                ' field becomes "" and lands in Case Else.
                StrDokKlasse = StringNOTDBNull(.Fields("DBBkzBez").Value, "").ToUpper 'Dokumentenklasse = Bereich der Datenbank
                StrNr = StringNOTDBNull(.Fields("Nr").Value, "").Trim 'Nr des übergeordneten Bereichs
                CurrentDokItem = IntegerNotDBNull(.Fields("ID").Value, 0) 'ID des Dokuments in der Dokumententabelle
                Dim StrIndexName As String = StringNOTDBNull(.Fields("IxName").Value, "").Trim 'jeweils die Indexgrundlage möchte man auslesen

                ' Rows without a parent number are skipped, except client-level documents, which
                ' belong to the client record and need no number.
                If StrNr <> "" Or StrDokKlasse = "MAND" Then
                    Select Case StrDokKlasse
                        Case "ART"
                            ' A fresh master dataset is created per document and replaces the one
                            ' left in the shared field by the previous row.
                            bpnextklein.BPMasterTabelle = bpnextklein.BPapp.DataSetInfos("Artikel").CreateDataSet
                            bpnextklein.BPMasterTabelle.First()
                            ' The Nr index is selected and, after SetKey, the article number is
                            ' written as the key value; a False from GotoKey is treated as
                            ' "article not found".
                            bpnextklein.BPMasterTabelle.Indices("Nr").Select()
                            bpnextklein.BPMasterTabelle.SetKey()
                            bpnextklein.BPMasterTabelle.Fields("ArtNr").AsString = StrNr
                            If bpnextklein.BPMasterTabelle.GotoKey = False Then
                                ' Logged with event id 999 together with the document's DSINFO
                                ' text, then the row is skipped.
                                Protokoll.WriteEntry("Zum Dokument: " & StringNOTDBNull(.Fields("DSINFO").Value, "") & " wurde der Artikel: " & StrNr & " nicht gefunden", 999)
                                GoTo NÄCHSTE_SCHLEIFE
                            Else
                                DokItemFound = True
                            End If
                        Case "ADR"
                            bpnextklein.BPMasterTabelle = bpnextklein.BPapp.DataSetInfos("Adressen").CreateDataSet
                            bpnextklein.BPMasterTabelle.First()
                            bpnextklein.BPMasterTabelle.Indices("Nr").Select()
                            bpnextklein.BPMasterTabelle.SetKey()
                            bpnextklein.BPMasterTabelle.Fields("AdrNR").AsString = StrNr
                            If bpnextklein.BPMasterTabelle.GotoKey = False Then
                                Protokoll.WriteEntry("Zum Dokument: " & StringNOTDBNull(.Fields("DSINFO").Value, "") & " wurde die Adresse: " & StrNr & " nicht gefunden", 999)
                                GoTo NÄCHSTE_SCHLEIFE
                            Else
                                DokItemFound = True
                            End If
                        Case "VOG"
                            ' Order documents are only handled when their index name is AUFTRNR,
                            ' because only then is Nr an order number; empty or other index names
                            ' are logged as errors and skipped.
                            If StrIndexName = "" Then
                                Protokoll.WriteErrorEntry("Es soll das Dokument mit der ID: " & CStr(CurrentDokItem) & " gespeichert werden - der Vorgang dazu kann nicht erkannt werden: " & StrNr)
                                GoTo NÄCHSTE_SCHLEIFE
                            End If
                            If StrIndexName.ToUpper <> "AUFTRNR" Then
                                Protokoll.WriteErrorEntry("Es soll das Dokument mit der ID: " & CStr(CurrentDokItem) & " gespeichert werden - der Vorgang dazu kann nicht erkannt werden: " & StrNr & " Indexname: " & StrIndexName)
                                GoTo NÄCHSTE_SCHLEIFE
                            End If

                            bpnextklein.BPMasterTabelle = bpnextklein.BPapp.DataSetInfos("Vorgang").CreateDataSet
                            bpnextklein.BPMasterTabelle.First()
                            bpnextklein.BPMasterTabelle.Indices("AUFTRNR").Select()
                            bpnextklein.BPMasterTabelle.SetKey()
                            bpnextklein.BPMasterTabelle.Fields("AUFTRNR").AsString = StrNr
                            ' The key is limited to one field, the AUFTRNR value just written, so
                            ' the seek matches on the order number alone.
                            bpnextklein.BPMasterTabelle.KeyFieldCount = 1
                            If bpnextklein.BPMasterTabelle.GotoKey = False Then
                                Protokoll.WriteEntry("Zum Dokument: " & StringNOTDBNull(.Fields("DSINFO").Value, "") & " wurde der Vorgang: " & StrNr & " nicht gefunden", 999)
                                GoTo NÄCHSTE_SCHLEIFE
                            Else
                                DokItemFound = True
                            End If

                        Case "MAND"
                            ' For client documents nothing is searched; the first record of the
                            ' MANDANT dataset is the parent.
                            bpnextklein.BPMasterTabelle = bpnextklein.BPapp.DataSetInfos("MANDANT").CreateDataSet
                            bpnextklein.BPMasterTabelle.First()
                            DokItemFound = True
                        ' Any other class is logged and leaves the flag False, so no file is
                        ' written for it.
                        Case Else
                            DokItemFound = False
                            Protokoll.WriteEntry("Dokument extrahieren: Zum Bereich: " & StrDokKlasse & " können keine Dokumente eingelesen werden.", 999)
                            'Bisher haben wir nur Dokumente für Mandant, Vorgang, Adresse, Artikel
                    End Select

                    If DokItemFound = True Then
                        ' The document object is bound to the positioned master record; only then
                        ' is the ID seek run in its own dataset.
                        BPDokument.InitDB(bpnextklein.BPMasterTabelle)
                        BPDokument.DataSet.Indices("ID").Select()
                        BPDokument.DataSet.SetKey()
                        BPDokument.DataSet.KeyFieldCount = 1
                        BPDokument.DataSet.Fields("ID").AsInteger = CurrentDokItem
                        ' A document ID missing here is skipped without a log entry. The file name
                        ' is ID, hyphen and the EXT text with no dot added, e.g. ID 42 and EXT
                        ' "PDF" give "42-PDF" in the temp folder.
                        If BPDokument.DataSet.GotoKey Then
                            'Dokument vorhanden
                            BPDokument.GetDokData(Tempordner & CurrentDokItem.ToString & "-" & StringNOTDBNull(BPDokumente.Fields("EXT").Text, ""))
                        End If
                    End If
                End If
' Every skip path jumps here, so the cursor still moves on and the loop cannot stall on one row.
NÄCHSTE_SCHLEIFE:
                .Next()

            Loop
        End With
    End Sub


    ''' <summary>
    ''' Hands the path in the text box to the operating system to open; any exception is reported in
    ''' a message box that names the path.
    ''' </summary>
    Private Sub CmdDBSQLiteFolder_Click(sender As System.Object, e As System.EventArgs) Handles CmdDBSQLiteFolder.Click
        Dim StartInfo As New ProcessStartInfo

        StartInfo.FileName = TxtDBSQLite.Text
        StartInfo.WindowStyle = ProcessWindowStyle.Normal
        Try
            Process.Start(StartInfo)
        Catch ex As Exception
            MessageBox.Show("Fehler beim Öffnen des Ordners: " & TxtDBSQLite.Text)
        End Try
    End Sub

    ''' <summary>
    ''' The folder dialog starts at the current temp folder if one is set. An invalid preset is
    ''' ignored, and only OK overwrites the text box.
    ''' </summary>
    Private Sub CmdTempDokOrdner_Click(sender As System.Object, e As System.EventArgs) Handles CmdTempDokOrdner.Click
        Dim BrowseFolderDialog As New FolderBrowserDialog
        Cursor.Current = Cursors.WaitCursor
        BrowseFolderDialog.ShowNewFolderButton = True
        If Len(TxtTempDokOrdner.Text) > 0 Then
            Try
                BrowseFolderDialog.SelectedPath = TxtTempDokOrdner.Text
            Catch ex As Exception
            End Try
        End If
        Cursor.Current = Cursors.Default
        If BrowseFolderDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            TxtTempDokOrdner.Text = BrowseFolderDialog.SelectedPath
        End If
        BrowseFolderDialog.Dispose()
    End Sub

    Private Sub Cmd1_Anmelden_MouseHover(sender As Object, e As EventArgs)
        LblAnleitung.Text = "macht die Anmeldung an die büro+ Datenbank"
    End Sub


    Private Sub Cmd1_Auslesen_MouseHover(sender As Object, e As EventArgs) Handles Cmd1_Auslesen.MouseHover
        LblAnleitung.Text = "liest alle Datenbanktabellen von büro+ aus"
    End Sub


    Private Sub Cmd2_DatenbankAnlegen_MouseHover(sender As Object, e As EventArgs) Handles Cmd2_DatenbankAnlegen.MouseHover
        LblAnleitung.Text = "Legt alle Datenbankendateien im angegebenen Ordner an. Sollten die Dateien schon vorhanden sein, werden sie nicht angetastet."
    End Sub

    Private Sub Cmd3_TabellenAnlegen_MouseHover(sender As Object, e As EventArgs) Handles Cmd3_TabellenAnlegen.MouseHover
        LblAnleitung.Text = "Legt die angekreuzten Datenbanktabellen in den jeweiligen Datenbankdateien an. Sollten die Tabellen schon vorhanden sein, werden sie nicht angetastet."
    End Sub

    Private Sub Cmd4_FelderAnlegen_MouseHover(sender As Object, e As EventArgs) Handles Cmd4_FelderAnlegen.MouseHover
        LblAnleitung.Text = "Legt die Datenfelder der angekreuzten Datenbanktabellen in den jeweiligen Datenbankdateien an. Sollten die Felder schon vorhanden sein, werden sie nicht angetastet."
    End Sub

    Private Sub Cmd5_DatenAuslesen_MouseHover(sender As Object, e As EventArgs) Handles Cmd5_DatenAuslesen.MouseHover
        LblAnleitung.Text = "Datenbank wird ausgelesen. Bei Datenbanken, die es gestatten weiter zu machen, wird weiter gemacht. Datenbanken, die keine ID Fehler haben werden geleert und komplett neu gefüllt."
    End Sub

    Private Sub PanelOben_MouseHover(sender As Object, e As EventArgs) Handles PanelOben.MouseHover
        LblAnleitung.Text = ""
    End Sub

    Private Sub CmdTVHakenAlle_MouseHover(sender As Object, e As EventArgs) Handles CmdTVHakenAlle.MouseHover
        LblAnleitung.Text = "kreuzt alle Datenbanktabellen mit Untertabellen an"
    End Sub

    Private Sub CmdTVHakenKeine_MouseHover(sender As Object, e As EventArgs) Handles CmdTVHakenKeine.MouseHover
        LblAnleitung.Text = "wählt alle Datenbanktabellen mit Untertabellen ab"
    End Sub

    Private Sub CmdTV1_AB_MouseHover(sender As Object, e As EventArgs)
        LblAnleitung.Text = "Markiert alle Datenbanktabellen, deren erster Buchstabe A + B ist"
    End Sub

    Private Sub CmdTV1_CK_MouseHover(sender As Object, e As EventArgs)
        LblAnleitung.Text = "Markiert alle Datenbanktabellen, deren erster Buchstabe C, D, E, F, G, H, I, J, K ist"
    End Sub

    Private Sub CmdTV1_LZ_MouseHover(sender As Object, e As EventArgs)
        LblAnleitung.Text = "Markiert alle Datenbanktabellen, deren erster Buchstabe L-Z ist"
    End Sub

    Private Sub CmdProtokollordner_Öffnen_MouseHover(sender As Object, e As EventArgs) Handles CmdProtokollordner_Öffnen.MouseHover
        LblAnleitung.Text = "öffnet den Protokollordner"
    End Sub

    Private Sub CmdSQLiteBrowser_MouseHover(sender As Object, e As EventArgs) Handles CmdSQLiteBrowser.MouseHover
        LblAnleitung.Text = "öffnet den SQL Datenbankbrowser"
    End Sub

    Private Sub TxtDBSQLite_MouseHover(sender As Object, e As EventArgs) Handles TxtDBSQLite.MouseHover
        LblAnleitung.Text = "der Ordner, in dem die Datenbankdateien abgelegt werden"
    End Sub

    Private Sub TxtTempDokOrdner_MouseHover(sender As Object, e As EventArgs) Handles TxtTempDokOrdner.MouseHover
        LblAnleitung.Text = "der Ordner, in dem temporäre Dateien (Bilder, Dokumente) abgelegt werden. Der Ordner sollte auf einer schnellen Platte sein!"
    End Sub

    Private Sub TxtBPAnmeldename_MouseHover(sender As Object, e As EventArgs)
        LblAnleitung.Text = "Anmeldename am büro+ ! Groß- / Kleinschreibung ist wichtig!"
    End Sub

    Private Sub TxtBPKennwort_MouseHover(sender As Object, e As EventArgs)
        LblAnleitung.Text = "Kennwort für büro+ ! Groß- / Kleinschreibung ist wichtig!"
    End Sub

    ''' <summary>
    ''' Check changes are cancelled while the data-reading background worker runs, so the set of
    ''' tables it is processing cannot change underneath it.
    ''' </summary>
    Private Sub TVBPTabellen_BeforeCheck(sender As Object, e As TreeViewCancelEventArgs) Handles TVBPTabellen.BeforeCheck
        If BGW6_SQLiteDatenAuslesen.IsBusy Then 'Während laufendem Prozess kann man den Haken nicht umstellen
            e.Cancel = True
        End If
    End Sub


    ''' <summary>
    ''' Snapping uses the working area, which excludes the taskbar. For a 1920×1040 working area,
    ''' this corner gives Left 0 and Top 0.
    ''' </summary>
    Private Sub PBoxLinksOben_Click(sender As System.Object, e As System.EventArgs) Handles PBoxLinksOben.Click
        Dim screen As Rectangle = SystemInformation.WorkingArea

        Me.Left = screen.X
        Me.Top = screen.Y
    End Sub

    ''' <summary>
    ''' Example: a working area 1920 wide and a form 800 wide give Left = 1920 − 800 = 1120, with
    ''' Top at the area's top edge.
    ''' </summary>
    Private Sub PBoxRechtsOben_Click(sender As System.Object, e As System.EventArgs) Handles PBoxRechtsOben.Click
        Dim screen As Rectangle = SystemInformation.WorkingArea

        Me.Top = screen.Y
        Me.Left = screen.Right - Me.Width
    End Sub

    ''' <summary>
    ''' Example: a working area 1040 high and a form 600 high give Top = 1040 − 600 = 440, flush
    ''' with the left edge.
    ''' </summary>
    Private Sub PBoxLinksUnten_Click(sender As System.Object, e As System.EventArgs) Handles PBoxLinksUnten.Click
        Dim screen As Rectangle = SystemInformation.WorkingArea

        Me.Left = screen.X
        Me.Top = screen.Bottom - Me.Height
    End Sub

    ''' <summary>
    ''' Both offsets apply here; with the sizes above, the form lands at Left 1120 and Top 440.
    ''' </summary>
    Private Sub PBoxRechtsUnten_Click(sender As System.Object, e As System.EventArgs) Handles PBoxRechtsUnten.Click
        Dim screen As Rectangle = SystemInformation.WorkingArea

        Me.Top = screen.Bottom - Me.Height
        Me.Left = screen.Right - Me.Width
    End Sub

    ''' <summary>
    ''' Opens the manual "BPBackup2SQL Anleitung.pdf" from the application's startup folder.
    ''' </summary>
    Private Sub CmdAnleitung_Click(sender As Object, e As EventArgs) Handles CmdAnleitung.Click
        PDFdatei_Aufrufen(System.Windows.Forms.Application.StartupPath & "\BPBackup2SQL" & " Anleitung.pdf")
    End Sub

    ''' <summary>
    ''' Loads the per-client settings whenever the client label changes. The client name is the
    ''' trimmed text after the first colon, so "Mandant: Test" gives "Test". A label without a
    ''' colon, or with nothing after it, leaves every setting untouched.
    ''' </summary>
    Private Sub LblMandant_TextChanged(sender As Object, e As EventArgs) Handles LblMandant.TextChanged
        Dim StrMandant As String
        Dim BlnschonVorhanden As Boolean

        StrMandant = LblMandant.Text

        If InStr(StrMandant, ":") > 0 Then
            StrMandant = Mid(StrMandant, InStr(StrMandant, ":") + 1).Trim
            If StrMandant <> "" Then
                Try
                    ' The client key is created if it is missing. Registry.GetValue returns
                    ' Nothing for a missing key but the given default for a missing value, so this
                    ' keeps the reads below on their "" defaults.
                    Dim Mandantenschlüssel As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Allerex\" & "BPBackup2SQL\" & StrMandant)
                    If Mandantenschlüssel IsNot Nothing Then
                        BlnschonVorhanden = True
                        Mandantenschlüssel.Close()
                    End If
                Finally
                    My.Computer.Registry.CurrentUser.Close()
                End Try

                If BlnschonVorhanden = False Then
                    My.Computer.Registry.CurrentUser.CreateSubKey("Software\Allerex\" & "BPBackup2SQL" & "\" & StrMandant)
                End If

                TxtDBSQLite.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Allerex\" & "BPBackup2SQL\" & StrMandant, "DBSQLITE", "")
                TxtTempDokOrdner.Text = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Allerex\" & "BPBackup2SQL\" & StrMandant, "TEMPDOKORDNER", "")

                ' An option counts as checked only when its value is the string "1"; a missing or
                ' any other value unchecks the box.
                If CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Allerex\" & "BPBackup2SQL\" & StrMandant, "OPTIONOHNELTZAEND", "")) = "1" Then
                    ChkOptionOhneLtzAend.Checked = True
                Else
                    ChkOptionOhneLtzAend.Checked = False
                End If
                If CStr(My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Allerex\" & "BPBackup2SQL\" & StrMandant, "OPTIONMIRROR", "")) = "1" Then
                    ChkOptionMirror.Checked = True
                Else
                    ChkOptionMirror.Checked = False
                End If

                ' The instance number is computed only once (0 means not yet known) from the count
                ' of running copies of the program. It picks the geometry value name, so each copy
                ' keeps its own window position.
                If ProgrammInstanzNummer = 0 Then ProgrammInstanzNummer = WieOftLäuftEigenesProgrammBereits("BPBackup2SQL")


                '1 = links oben
                '2 = rechts oben
                '3 = links unten
                '4 = rechts unten
                Dim StrFormparam As String = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Allerex\" & "BPBackup2SQL\" & StrMandant, "TopLeftHeightWidth_" & ProgrammInstanzNummer.ToString, "")
                ' Without saved geometry, instances 1 to 4 snap to the corners in the order listed
                ' above and the sub ends. Any higher instance keeps the form where it is.
                If StrFormparam = "" Then
                    Select Case ProgrammInstanzNummer
                        Case 1
                            PBoxLinksOben_Click(Nothing, Nothing)
                            Exit Sub
                        Case 2
                            PBoxRechtsOben_Click(Nothing, Nothing)
                            Exit Sub
                        Case 3
                            PBoxLinksUnten_Click(Nothing, Nothing)
                            Exit Sub
                        Case 4
                            PBoxRechtsUnten_Click(Nothing, Nothing)
                            Exit Sub
                        Case Else
                            Exit Sub
                    End Select
                End If

                ' The stored format is "Top,Left,Height,Width"; for example "10,20,600,800" gives
                ' Top 10, Left 20, Height 600 and Width 800.
                Dim SplitStrFormparam() As String
                Try
                    SplitStrFormparam = StrFormparam.Split(",")
                Catch ex As Exception
                    ReDim SplitStrFormparam(4)
                    SplitStrFormparam(0) = "0"
                    SplitStrFormparam(1) = "0"
                    SplitStrFormparam(2) = "600"
                    SplitStrFormparam(3) = "600"
                End Try


                ' Each part is assigned on its own through implicit string-to-integer conversion,
                ' so a missing or non-numeric part only resets its own property. Top and Left fall
                ' back to 0; Height and Width fall back to the screen size minus the current size
                ' minus 50, e.g. 1080 − 600 − 50 = 430.
                Try
                    Me.Top = SplitStrFormparam(0)
                Catch ex As Exception
                    Me.Top = 0
                End Try
                Try
                    Me.Left = SplitStrFormparam(1)
                Catch ex As Exception
                    Me.Left = 0
                End Try
                Try
                    Me.Height = SplitStrFormparam(2)
                Catch ex As Exception
                    Me.Height = My.Computer.Screen.Bounds.Size.Height - Me.Height - 50
                End Try
                Try
                    Me.Width = SplitStrFormparam(3)
                Catch ex As Exception
                    Me.Width = My.Computer.Screen.Bounds.Size.Width - Me.Width - 50
                End Try
            End If
        End If
    End Sub


    ''' <summary>
    ''' The combo box works as a command menu: "1 laden" to "4 laden" check tree nodes from saved
    ''' selection AUSWAHL1 to AUSWAHL4, and "als n speichern" writes the current checks into the
    ''' matching slot. The client name comes from the label exactly as in LblMandant_TextChanged,
    ''' and an empty text does nothing.
    ''' </summary>
    Private Sub ComboTabellenauswahl_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboTabellenauswahl.SelectedIndexChanged
        Dim StrAuswahlListe As String
        Dim LstDBTabellen As New List(Of String)
        Dim StrMandant As String
        Dim StrLabeltext As String
        StrMandant = LblMandant.Text
        If InStr(StrMandant, ":") > 0 Then
            StrMandant = Mid(StrMandant, InStr(StrMandant, ":") + 1).Trim
            Cursor.Current = Cursors.WaitCursor
            Select Case ComboTabellenauswahl.Text.Trim
                Case ""
                Case "1 laden", "2 laden", "3 laden", "4 laden"
                    Select Case ComboTabellenauswahl.Text.Trim
                        Case "1 laden"
                            StrAuswahlListe = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Allerex\" & "BPBackup2SQL\" & StrMandant, "AUSWAHL1", "")
                        Case "2 laden"
                            StrAuswahlListe = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Allerex\" & "BPBackup2SQL\" & StrMandant, "AUSWAHL2", "")
                        Case "3 laden"
                            StrAuswahlListe = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Allerex\" & "BPBackup2SQL\" & StrMandant, "AUSWAHL3", "")
                        Case "4 laden"
                            StrAuswahlListe = My.Computer.Registry.GetValue("HKEY_CURRENT_USER\Software\Allerex\" & "BPBackup2SQL\" & StrMandant, "AUSWAHL4", "")
                    End Select
                    ' The saved list is upper-cased, comma-separated table names. An empty value
                    ' yields a list with one empty entry, which unchecks every node.
                    StrAuswahlListe = StrAuswahlListe.ToUpper
                    LstDBTabellen = New List(Of String)(StrAuswahlListe.Split(","))

                    ' Only top-level nodes are compared. A node's name is its upper-cased text up
                    ' to the first space, so the text "Artikel 12" matches "ARTIKEL". Checked is
                    ' only assigned when it has to change.
                    For Each TVNode As TreeNode In TVBPTabellen.Nodes
                        StrLabeltext = TVNode.Text.ToUpper.Trim
                        If InStr(StrLabeltext, " ") > 0 Then
                            StrLabeltext = Strings.Left(StrLabeltext, InStr(StrLabeltext, " ") - 1).Trim
                        End If
                        If LstDBTabellen.Contains(StrLabeltext) Then
                            If Not TVNode.Checked Then TVNode.Checked = True
                        ElseIf TVNode.Checked Then
                            TVNode.Checked = False
                        End If
                    Next
                ' The list of checked names is built for any other text, but only the four "als n
                ' speichern" entries write it to the registry.
                Case Else
                    'gekreuzte Tabellen abspeichern
                    StrAuswahlListe = ""
                    For Each TVNode As TreeNode In TVBPTabellen.Nodes
                        If TVNode.Checked Then
                            StrLabeltext = TVNode.Text.ToUpper.Trim
                            If InStr(StrLabeltext, " ") > 0 Then
                                StrLabeltext = Strings.Left(StrLabeltext, InStr(StrLabeltext, " ") - 1).Trim
                            End If
                            StrAuswahlListe &= StrLabeltext.Trim.ToUpper & ","
                        End If
                    Next
                    ' The trailing comma is dropped; with no node checked, an empty string is
                    ' saved, and loading that slot later unchecks everything.
                    If StrAuswahlListe.EndsWith(",") Then StrAuswahlListe = Strings.Left(StrAuswahlListe, StrAuswahlListe.Length - 1)
                    StrAuswahlListe = StrAuswahlListe.ToUpper

                    Select Case ComboTabellenauswahl.Text.Trim
                        Case "als 1 speichern"
                            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allerex\" & "BPBackup2SQL\" & StrMandant, "AUSWAHL1", StrAuswahlListe)
                        Case "als 2 speichern"
                            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allerex\" & "BPBackup2SQL\" & StrMandant, "AUSWAHL2", StrAuswahlListe)
                        Case "als 3 speichern"
                            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allerex\" & "BPBackup2SQL\" & StrMandant, "AUSWAHL3", StrAuswahlListe)
                        Case "als 4 speichern"
                            My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\Allerex\" & "BPBackup2SQL\" & StrMandant, "AUSWAHL4", StrAuswahlListe)
                    End Select
            End Select
        End If
        ' The text is cleared after every action, even without a valid client, so the box never
        ' shows a command as if it were a selection.
        ComboTabellenauswahl.Text = ""
        Cursor.Current = Cursors.Default
    End Sub


End Class
