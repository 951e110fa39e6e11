' Holds the program-wide state and the start-up and shut-down helpers of this module, plus the
' data structures for FTP, SSH, HTTP and JSON work declared after it. Protokolldatei_erstellen
' builds the per-instance log file and assigns Protokoll, which CSProgrammLizenzcheck and
' ConvertRTF2HTML write to, so it has to succeed before either of them runs. CSProgrammLizenzcheck
' reads and decrypts a license file, then compares its entries with the customer data. It fills
' the shared CSProgrammLizenz record and marks it valid on one success path only. Programm_beenden
' releases the COM object, closes the log and the login and splash forms, and then ends the
' process.
Imports System.IO
Imports BPBackup2SQL.Chilkat_Upload_Result
Imports SEC = PureComponents.EntrySet.QuickConnect


Module mdlBPBackup2SQL


    Public Const ProgrammPräfix = "B2S:"
    Public GlobaleIDCounter As Long = 0
    Public GlobaleIndexNummerierung As Long = 0
    Public Const SQLiteDataAdapter_ShowTables As Integer = 100
    ''' <summary>
    ''' The short number is the long one with its last three digits dropped (1005001 becomes 1005),
    ''' so change both together.
    ''' </summary>
    Public Const InterneProgrammVersionNummerLang As Integer = 1005001
    Public Const InterneProgrammVersionNummerKurz As Integer = 1005
    Public Const FBDataAdapter_BPParameter As Integer = 10
    Public BPParameter_ID As Long
    Public BPParameter2_ID As Long
    Public BPBilder As BpNT.AutoDataSet
    Public BPSpecialObjectDokument2 As BpNT.IAutoDokument2
    Public TempOrdner As String
    Public ProgrammInstanzNummer As Integer
    Public Const FBDataAdapter_ShowTables As Integer = 12
    Public BGW6_FelderAuslesen_Status As BGW_Status
    ''' <summary>
    ''' These hashtables are created when the module loads, so callers can Add to them at once
    ''' without checking for Nothing.
    ''' </summary>
    Public AlleTabellen_mitAllenFeldernFBNamenHash As New Hashtable
    Public AlleTabellen_mitAllenFeldernBPNamenHash As New Hashtable
    Public SQLTabname_Acquirestring_Hash As New Hashtable
    Public SQLTabNameBPFeldname_Platzierung_Hash As New Hashtable
    ''' <summary>
    ''' Starts False and is read as a shared cancel flag; code that sets it must reset it before a
    ''' new run.
    ''' </summary>
    Public Abbruch_Geklickt As Boolean = False
    Public OptionOhneLtzAend As Boolean = False
    Public OptionMirror As Boolean = False
    Public ProgrammStartParameterHashTable As New Hashtable
    ''' <summary>
    ''' Stays Nothing until a form is assigned, so callers must check it before use.
    ''' </summary>
    Public MediaQueueFormular As Form = Nothing
    Public Const PWPROTECTIONKEY As String = "<PW_PROTECTION_KEY>"


    Public Const Lizenzschlüssel_Individuell As String = ""
    '.................................................................................................................
    '####################################################################################################
    '###################### Ab hier nicht ändern oder nur in Absprache ##################################
    '####################################################################################################
    '.................................................................................................................
    Public Structure BGW6Aufrufparameter
        ''' <summary>
        ''' Bundles a dataset name, a parent and a read dataset and two ids so they can travel as
        ''' one argument value.
        ''' </summary>
        Public Datasetname As String
        Public ParentDataset As BpNT.AutoDataSet
        Public AusleseDataset As BpNT.AutoDataSet
        Public CSParentid As Long
        Public CSIDForChild As Long
    End Structure

    Public Sub Programm_Abbruch()
        '-------------------------------------------------
        'Beschreibung: Was immer zu beenden ist von den 
        '              offenen Formularen.
    End Sub

    ''' <summary>
    ''' Returns True only after every folder exists and the log file object has been created. A
    ''' folder that cannot be created shows a message and returns False through Fehler. A missing
    ''' common application data folder also ends with False, because the function result is never
    ''' assigned on that path.
    ''' </summary>
    Public Function Protokolldatei_erstellen() As Boolean
        Dim InstanceNummer As Integer
        Dim neuname As String
        ' A result from 1 to 4 adds a screen-corner word to the file name; any other count gets no
        ' suffix, but the name still stays unique through the time stamp and the instance number.
        InstanceNummer = WieOftLäuftEigenesProgrammBereits("BPBackup2SQL")
        ' Wie oft wird das Programm bereits ausgeführt?
        neuname = "\Protokoll" & " " & Now.ToString & " " & "Instanz " & InstanceNummer.ToString
        Select Case InstanceNummer
            Case 1
                neuname = neuname & " " & "LinksOben"
            Case 2
                neuname = neuname & " " & "RechtsOben"
            Case 3
                neuname = neuname & " " & "LinksUnten"
            Case 4
                neuname = neuname & " " & "RechtsUnten"
        End Select
        neuname = neuname & ".txt"
        ' The time part of Now.ToString holds colons, which Windows does not allow in file names.
        ' The replacement runs on the name alone, before the folder path is joined on, so the
        ' drive colon is never touched.
        neuname = Replace(neuname, ":", "-")
        '.................................................................................................................
        Protokollfunktion = True
        CommonAppDataFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)

        If Directory.Exists(CommonAppDataFolder) = False Then
            MessageBox.Show("Den allgemeinen Programmordner: " & CommonAppDataFolder & " gibt es nicht - das ist ein Windows System Ordner - hier stimmt was nicht!", "FEHLER",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)

        Else
            ' Each folder level is created separately, and the first one that fails jumps to
            ' Fehler, leaving Protokoll unassigned.
            CommonAppDataFolder = IO.Path.Combine(CommonAppDataFolder, "Allerex")
            If Directory.Exists(CommonAppDataFolder) = False Then
                Try

                    Directory.CreateDirectory(CommonAppDataFolder)
                Catch ex As Exception
                    Meldung = "Der Ordner " & CommonAppDataFolder & " kann nicht angelegt werden." & vbNewLine & ex.Message
                    MessageBox.Show(Meldung, "FEHLER",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                    GoTo Fehler
                End Try

            End If
            CommonAppDataFolder = IO.Path.Combine(CommonAppDataFolder, "BPBackup2SQL")
            If Directory.Exists(CommonAppDataFolder) = False Then
                Try
                    Directory.CreateDirectory(CommonAppDataFolder)
                Catch ex As Exception
                    Meldung = "Der Ordner " & CommonAppDataFolder & " kann nicht angelegt werden." & vbNewLine & ex.Message
                    MessageBox.Show(Meldung, "FEHLER",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                    GoTo Fehler
                End Try

            End If
            If Directory.Exists(CommonAppDataFolder & "\Protokoll") = False Then
                Try
                    Directory.CreateDirectory(CommonAppDataFolder & "\Protokoll")
                Catch ex As Exception
                    Meldung = "Der Ordner " & CommonAppDataFolder & "\Protokoll kann nicht angelegt werden." & vbNewLine & ex.Message
                    MessageBox.Show(Meldung, "FEHLER",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error)
                    GoTo Fehler
                End Try

            End If
            ' From here Protokoll is usable by the rest of the program; the start count and the
            ' program version are written as the first two entries.
            Protokoll = New Protokolldatei(CommonAppDataFolder & "\Protokoll\" & neuname)
            Meldung = "Das Programm BPBackup2SQL wurde zum " & InstanceNummer.ToString & ". mal gestartet."
            Protokoll.WriteEntry(Meldung, 999)
            Protokoll.WriteEntry("Programmversion: " & GetProgrammversion(True), 999)
            Protokolldatei_erstellen = True
        End If
        Exit Function
Fehler:
        Protokolldatei_erstellen = False
    End Function
    ''' <summary>
    ''' Every entry in the decrypted license text has the form KEY:value and ends at a carriage
    ''' return. The key is found case-insensitively, and the value is cut from the original text, so
    ''' it keeps its case. LizenzIstGueltig becomes True only on the single path where all checks
    ''' pass. Every other path reaches Lizenzungültig, which resets the license record to an invalid
    ''' demo state.
    ''' </summary>
    Public Sub CSProgrammLizenzcheck()
        Dim LizenzDateiname As String = mdlAllgemein.CommonAppDataFolder & "\Lizenz\" & CSProgrammName & ".CS"
        Dim inhalt As String
        Dim PosInhalt As Integer
        Dim KDNameFalsch As Boolean
        Dim KDPLZFalsch As Boolean
        Dim Enddatumfalsch As Boolean
        Dim Lizenzinhalt As String

        KDNameFalsch = False
        KDPLZFalsch = False
        Enddatumfalsch = False
        ' A Date field that was never assigned formats as 01.01.0001. In that case only a message
        ' appears, and control falls through to the reset at Lizenzungültig.
        If DateNOTDBNull(mdlVerschlüsselung.CSProgrammLizenz.LizenzMindestDatum) = "01.01.0001" Then
            MessageBox.Show("Kein Lizenzmindestdatum angegeben! - FRMSplashscreen - da wo auch der Programmname definiert wird")
        Else
            ' Customer data is loaded on demand. A False result goes straight to the invalid
            ' state, while an exception is swallowed and the checks continue.
            If BPKundendaten.Version = "" Then
                Try
                    If BPgetKundendaten() = False Then GoTo Lizenzungültig
                Catch ex As Exception

                End Try
            End If
            ' A missing file skips all parsing; no mismatch flag is set, so the reset below runs
            ' without showing the dialog.
            If IO.File.Exists(LizenzDateiname) = True Then
                inhalt = My.Computer.FileSystem.ReadAllText(LizenzDateiname)
                If IsNothing("") = False Then
                    inhalt = Text_Entschluesseln("<LICENSE_FILE_KEY>", inhalt, True)
                Else
                    inhalt = Text_Entschluesseln("<LICENSE_FILE_KEY>", inhalt, True)
                End If
                ' The program name is matched case-insensitively anywhere in the text; if it is
                ' absent, every other entry is ignored.
                If inhalt.ToUpper.Contains("PROGRAMMNAME:" & CSProgrammName.ToUpper) = False Then
                    mdlVerschlüsselung.CSProgrammLizenz.ProgrammName = ""
                    Protokoll.WriteEntry(mdlVerschlüsselung.CSProgrammName & " als Programmname in der Lizenzdatei nicht gefunden!", 999)
                Else
                    mdlVerschlüsselung.CSProgrammLizenz.ProgrammName = CSProgrammName.ToUpper
                    ' Worked example: for text containing "FIRMENNAME:Muster" followed by a
                    ' carriage return, Mid starts right after the 11-character key at "Muster",
                    ' InStr finds the carriage return at 7, and Left keeps the first 6 characters,
                    ' "Muster".
                    PosInhalt = InStr(inhalt.ToUpper, "FIRMENNAME:")   'Firmenname
                    If PosInhalt > 0 Then
                        mdlVerschlüsselung.CSProgrammLizenz.KDName = Mid(inhalt, PosInhalt + 11)
                        PosInhalt = InStr(mdlVerschlüsselung.CSProgrammLizenz.KDName, Chr(13))
                        mdlVerschlüsselung.CSProgrammLizenz.KDName = Left(mdlVerschlüsselung.CSProgrammLizenz.KDName, PosInhalt - 1)

                        ' The comparison is exact and case-sensitive, so an extra space counts as
                        ' a mismatch; the log wraps both values in asterisks to make such spaces
                        ' visible.
                        If mdlVerschlüsselung.CSProgrammLizenz.KDName <> StringNOTDBNull(BPKundendaten.Firmenname) Then
                            Meldung = "Kundenname aus der Lizenzdatei - mit * eingegrenzt: *" & mdlVerschlüsselung.CSProgrammLizenz.KDName & "*" & vbNewLine
                            Meldung = Meldung & "Kundenname aus büro+ - mit * eingegrenzt: *" & StringNOTDBNull(BPKundendaten.Firmenname) & "*"
                            Protokoll.WriteEntry(Meldung, 999)

                            KDNameFalsch = True
                        End If
                    Else
                        mdlVerschlüsselung.CSProgrammLizenz.KDName = ""
                        Protokoll.WriteEntry("FIRMENNAME als Wert in der Lizenzdatei nicht gefunden.", 999)
                        KDNameFalsch = True
                    End If


                    ' Same extraction as the company name, with the 13-character key POSTLEITZAHL.
                    PosInhalt = InStr(inhalt.ToUpper, "POSTLEITZAHL:")   'Postleitzahl
                    If PosInhalt > 0 Then
                        mdlVerschlüsselung.CSProgrammLizenz.KDPLZ = Mid(inhalt, PosInhalt + 13)
                        PosInhalt = InStr(mdlVerschlüsselung.CSProgrammLizenz.KDPLZ, Chr(13))
                        mdlVerschlüsselung.CSProgrammLizenz.KDPLZ = Left(mdlVerschlüsselung.CSProgrammLizenz.KDPLZ, PosInhalt - 1)
                        If mdlVerschlüsselung.CSProgrammLizenz.KDPLZ <> StringNOTDBNull(BPKundendaten.Postleitzahl) Then
                            Meldung = "PLZ aus der Lizenzdatei - mit * eingegrenzt: *" & mdlVerschlüsselung.CSProgrammLizenz.KDPLZ & "*" & vbNewLine
                            Meldung = Meldung & "PLZ aus büro+ mit * eingegrenzt: *" & StringNOTDBNull(BPKundendaten.Postleitzahl) & "*"
                            Protokoll.WriteEntry(Meldung, 999)
                            KDPLZFalsch = True
                        End If
                    Else
                        KDPLZFalsch = True
                        Protokoll.WriteEntry("POSTLEITZAHL als Wert in der Lizenzdatei nicht gefunden.", 999)
                        mdlVerschlüsselung.CSProgrammLizenz.KDPLZ = ""
                    End If

                    ' The customer number is optional and is never compared. The Try absorbs a
                    ' value without a trailing carriage return, because Left throws an
                    ' ArgumentException when given a negative length.
                    PosInhalt = InStr(inhalt.ToUpper, "KUNDENNUMMER:")   'Kundennummer - Das ist optional!
                    If PosInhalt > 0 Then
                        Try
                            mdlVerschlüsselung.CSProgrammLizenz.KDNr = Mid(inhalt, PosInhalt + 13)
                            PosInhalt = InStr(mdlVerschlüsselung.CSProgrammLizenz.KDNr, Chr(13))
                            mdlVerschlüsselung.CSProgrammLizenz.KDNr = Left(mdlVerschlüsselung.CSProgrammLizenz.KDNr, PosInhalt - 1)
                        Catch ex As Exception
                            mdlVerschlüsselung.CSProgrammLizenz.KDNr = ""
                        End Try
                    Else
                        mdlVerschlüsselung.CSProgrammLizenz.KDNr = ""
                    End If

                    ' An empty value or anything other than exactly NEIN (case-sensitive) makes a
                    ' demo version; a license without the DEMO key is treated as a full version.
                    PosInhalt = InStr(inhalt.ToUpper, "DEMO:")   'Demoversion
                    If PosInhalt > 0 Then
                        Lizenzinhalt = Mid(inhalt, PosInhalt + 5)
                        PosInhalt = InStr(Lizenzinhalt, Chr(13))
                        Lizenzinhalt = Left(Lizenzinhalt, PosInhalt - 1)
                        If Len(Lizenzinhalt) = 0 Then
                            mdlVerschlüsselung.CSProgrammLizenz.IST_DEMOVERSION = True
                        Else
                            If Lizenzinhalt <> "NEIN" Then
                                Meldung = "Es handelt sich um eine DEMO Version"
                                Protokoll.WriteEntryProcedure(Meldung, 999)
                                mdlVerschlüsselung.CSProgrammLizenz.IST_DEMOVERSION = True
                            Else
                                mdlVerschlüsselung.CSProgrammLizenz.IST_DEMOVERSION = False
                            End If
                        End If


                    Else
                        mdlVerschlüsselung.CSProgrammLizenz.IST_DEMOVERSION = False
                    End If

                    ' An empty end date stores a past date and fails the check. CDate parses the
                    ' value with the current culture's date format.
                    PosInhalt = InStr(inhalt.ToUpper, "ENDEDATUM:")    'Lizenz-Endedatum
                    If PosInhalt > 0 Then
                        Lizenzinhalt = Mid(inhalt, PosInhalt + 10)
                        PosInhalt = InStr(Lizenzinhalt, Chr(13))
                        Lizenzinhalt = Left(Lizenzinhalt, PosInhalt - 1)
                        If Len(Lizenzinhalt) = 0 Then
                            Enddatumfalsch = True
                            mdlVerschlüsselung.CSProgrammLizenz.LizenzEndeDatum = "31.12.1999"
                            Protokoll.WriteEntry("KEIN Lizenzendedatum in der Lizenzdatei gefunden.", 999)
                        Else
                            ' One day is added so that the license holds through the whole end
                            ' day. An end date parsed as midnight of day D stays valid until
                            ' midnight of day D plus one.
                            If DateAdd(DateInterval.Day, 1, CDate(Lizenzinhalt)) < Now Then
                                mdlVerschlüsselung.CSProgrammLizenz.LizenzEndeDatum = "31.12.1999"
                                Meldung = "Lizenzendedatum aus Lizenz: *" & DateAdd(DateInterval.Day, 1, CDate(Lizenzinhalt)).ToString
                                Protokoll.WriteEntry(Meldung, 999)
                                Enddatumfalsch = True
                            Else
                                mdlVerschlüsselung.CSProgrammLizenz.LizenzEndeDatum = Lizenzinhalt
                                Enddatumfalsch = False
                            End If
                        End If
                    End If

                    ' The checks form a strict chain, so only the first failure is logged. A
                    ' minimum date that lies in the future shows error 1722 and leaves the license
                    ' invalid, even when every license entry matched.
                    If KDNameFalsch = True Then
                        Protokoll.WriteEntry("Firmenname falsch!", 999)
                    ElseIf KDPLZFalsch = True Then
                        Protokoll.WriteEntry("PLZ falsch!", 999)
                    ElseIf Enddatumfalsch = True Then
                        Protokoll.WriteEntry("Lizenzendedatum falsch!", 999)
                    ElseIf mdlVerschlüsselung.CSProgrammLizenz.LizenzMindestDatum > Now Then
                        Meldung = "FEHLER 1722 beim Anmelden an die Datenbank." & vbNewLine & "Bitte kontaktieren Sie die Fa. Allerex Hard- & Software GmbH" & vbNewLine & "Das Programm läuft im DEMO Modus."
                        Protokoll.WriteEntry("Lizenzprüfung: " & Meldung, 999)
                        MessageBox.Show(Meldung, "FEHLER 1722", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
                    Else
                        mdlVerschlüsselung.CSProgrammLizenz.LizenzIstGueltig = True
                        Exit Sub
                    End If

                End If
            End If
        End If
' Reached on every path except the successful Exit Sub above.
Lizenzungültig:
        If KDPLZFalsch Or KDNameFalsch And Not IsIde() Then
            ' The dialog shows the license-file values and the customer values side by side, each
            ' wrapped in asterisks so that leading or trailing spaces can be seen.
            Meldung = "Die Lizenzdatei passt nicht zu den Kundendaten im büro+" & vbNewLine
            Meldung = Meldung & "Folgende Informationen sind hinterlegt:" & vbNewLine
            Meldung = Meldung & "Die zusätzlichen * Zeichen dienen nur der Abgrenzung um eventuell Leerzeichen zu finden." & vbNewLine
            Meldung = Meldung & "Lizenzdatei" & Space(40) & "büro+ Kundenndaten" & vbNewLine
            Meldung = Meldung & "-------------" & Space(40) & "-------------------------" & vbNewLine
            Meldung = Meldung & "*" & mdlVerschlüsselung.CSProgrammLizenz.KDPLZ & "*" & Space(47) & "*" & StringNOTDBNull(BPKundendaten.Postleitzahl) & "*" & vbNewLine
            Meldung = Meldung & "*" & mdlVerschlüsselung.CSProgrammLizenz.KDName & "*" & Space(10) & "*" & StringNOTDBNull(BPKundendaten.Firmenname) & "*" & vbNewLine
            Protokoll.WriteEntry("Lizenzprüfung: " & Meldung, 999)
            MessageBox.Show(Meldung, "Falsche Lizenz", MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If

        ' Setting the end date to one day before now makes any later expiry comparison see the
        ' license as already run out; demo is switched on and all modules are switched off.
        mdlVerschlüsselung.CSProgrammLizenz.LizenzEndeDatum = DateAdd(DateInterval.Day, -1, Now)
        mdlVerschlüsselung.CSProgrammLizenz.KDName = ""
        mdlVerschlüsselung.CSProgrammLizenz.KDNr = ""
        mdlVerschlüsselung.CSProgrammLizenz.KDOrt = ""
        mdlVerschlüsselung.CSProgrammLizenz.ProgrammName = ""
        mdlVerschlüsselung.CSProgrammLizenz.IST_DEMOVERSION = True
        mdlVerschlüsselung.CSProgrammLizenz.EnterpriseEdition = False
        mdlVerschlüsselung.CSProgrammLizenz.ModulAdressupload = False
        mdlVerschlüsselung.CSProgrammLizenz.ModulVorgangPDFupload = False
        mdlVerschlüsselung.CSProgrammLizenz.LizenzIstGueltig = False

    End Sub

    Public Function Pure_Formularfelder_Schreiben(FRM As Form, Optional Tabellenname As String = "APPPARAMETER",
                                                  Optional SQLiteCON As SQLite.SQLiteConnection = Nothing, Optional AlleControlsImFormular As ArrayList = Nothing) As Boolean
        Return True
    End Function

    Public Function Pure_Formularfelder_Laden(ByVal frm As Form, Optional Tabellenname As String = "APPPARAMETER",
                                              Optional SQLiteCON As SQLite.SQLiteConnection = Nothing, Optional AlleControlsImFormular As ArrayList = Nothing) As Boolean

        Return True
    End Function
    Public Function SQLite_CheckTableState() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Each Close has its own Try, so one failing close does not stop the others. End then stops
    ''' the process at once, so nothing after a call to this method runs.
    ''' </summary>
    Public Sub Programm_beenden()
        BPAPP_ComObject_loeschen()
        If Not IsNothing(Protokoll) Then
            Try
                Protokoll.Close()
            Catch ex As Exception

            End Try
        End If
        Try
            FrmLogin.Close()
        Catch ex As Exception

        End Try
        Try
            FrmSplashScreen.Close()
        Catch ex As Exception

        End Try
        End
    End Sub

    Public Function ChilkatFtp_Verbindung_Aufbauen(Optional ResetVerbindung As Boolean = False) As String
        Return ""
    End Function

    ' gibt den konvertierten Text zurück. Für HMTL Mails kann der RTF-Text hier direkt in den Mailtext eingetragen werden.
    Public Sub MediaQueueFormularupdate(Anzeigebild As Image, Prozent As Integer)

    End Sub
    ''' <summary>
    ''' Input made of several RTF documents joined together is split at each header and converted
    ''' piece by piece. Split removes the delimiter, so each piece gets the header back before
    ''' conversion. Example: "{\rtf1\A}{\rtf1\B}" splits into "", "A}" and "B}"; the empty first
    ''' piece is skipped, and "{\rtf1\A}" and "{\rtf1\B}" are converted and joined.
    ''' </summary>
    Public Function ConvertRTF2HTML(RTFtext As String, HTMLSchrift As Boolean) As String
        Dim OutputStr As String
        Dim RTFConverter As SautinSoft.RtfToHtml
        Dim RTFTextteile() As String
        ' An empty input returns at once, before any converter is created, and logs nothing.
        If RTFtext = "" Then
            ConvertRTF2HTML = ""
            Exit Function
        End If
        RTFConverter = New SautinSoft.RtfToHtml()
        RTFTextteile = Split(RTFtext, "{\rtf1\")

        ' To set a license:
        RTFConverter.Serial = "<SAUTINSOFT_SERIAL>"

        ' To specify that only the text within the <BODY></BODY> region should be returned,
        '  we'd do the following:
        RTFConverter.OutputFormat = SautinSoft.RtfToHtml.eOutputFormat.XHTML_10_transitional
        ' Only the body content is returned, so the pieces can be joined and placed inside a mail
        ' body without nested html or head tags.
        RTFConverter.HtmlParts = SautinSoft.RtfToHtml.eHtmlParts.ContentBody

        'To set style of CSS code use TextStyle property:
        RTFConverter.TextStyle.InlineCSS = True
        ' False selects Times, and True selects Arial.
        If HTMLSchrift = False Then
            RTFConverter.TextStyle.Font = SautinSoft.RtfToHtml.eFont.Times
        Else
            RTFConverter.TextStyle.Font = SautinSoft.RtfToHtml.eFont.Arial
        End If
        'Rich text formatted. (Windows Character Set ANSI)
        RTFConverter.Encoding = SautinSoft.RtfToHtml.eEncoding.Standart_1252__Windows_Arabic

        RTFConverter.UseNumericCharacterReference = True
        ' Images are embedded in the HTML itself, so the result needs no separate image files.
        RTFConverter.ImageStyle.IncludeImageInHtml = True
        OutputStr = ""
        For i As Integer = 0 To RTFTextteile.Length - 1

            If RTFTextteile(i).Length > 0 Then
                RTFTextteile(i) = "{\rtf1\" & RTFTextteile(i)
                OutputStr = OutputStr & "" & RTFConverter.ConvertString(RTFTextteile(i))
            End If
        Next
        ' Line breaks are removed from the joined output, so the HTML comes back as one line.
        OutputStr = Replacestr(OutputStr, vbNewLine, "")

        ' A non-empty input that yields no HTML is logged with the full RTF text, and the empty
        ' string is still returned.
        If OutputStr = "" AndAlso Len(RTFtext) > 0 Then
            Meldung = "Konvertierung des RTF Textes Textes fehlgeschlagen: " & RTFtext
            Protokoll.WriteErrorEntry("ConvertRTF2HTML: RTF2HTML Konvertierung: " & Meldung)
        End If
        Return OutputStr

    End Function


End Module

    ''' <summary>
    ''' Holds the user, password, host, listen address and the three port numbers of an SSH tunnel
    ''' as plain values, with no logic of its own.
    ''' </summary>
    Friend Structure Chilkat_SSHTunnel_Struktur
        Dim SSHTunnelUsername As String
        Dim SSHTunnelPassword As String
        Dim SSHTunnelHost As String
        Dim SSHTunnelListenIP As String
        Dim SSHTunnelRemotePort As Integer
        Dim SSHTunnelPort As Integer
        Dim SSHTunnelLocalPort As Integer
    End Structure
    ''' <summary>
    ''' Keeps the folder both as a Uri and as separate host, port and root folder fields, alongside
    ''' the passive mode, SSL type, timeout and SSH switch.
    ''' </summary>
    Friend Structure Chilkat_FTPZugang_Struktur
        Dim FTP_Benutzername As String
        Dim FTP_Kennwort As String
        Dim FTP_Ordneradresse As Uri
        Dim FTP_Rootfolder As String
        Dim FTP_UsePassive As Boolean
        Dim FTP_Hostname As String
        Dim FTP_Port As Integer
        Dim FTP_SSLArt As String
        Dim FTP_TimeOut As Integer
        Dim FTP_SSH As Boolean

    End Structure
    ''' <summary>
    ''' One entry of a remote file listing: full name split into path and name, size, permission
    ''' text, directory flag and last write time.
    ''' </summary>
    Public Structure Chilkat_FTPDatei_struktur
        Dim FullFileName As String
        Dim Pathname As String
        Dim Filename As String
        Dim FileLength As Long
        Dim Permissions As String
        Dim IsDirectory As Boolean
        Dim LastWriteTime As Date
    End Structure
    Public Enum Chilkat_Upload_Result
        ''' <summary>
        ''' Left without a number, empty is 0, the default value of an enum, so a result variable
        ''' that was never assigned reads as empty.
        ''' </summary>
        empty        ' empty = 0
        sourcenotfound = 1
        success = 2
        existing = 3
        [error] = 4
    End Enum

    ''' <summary>
    ''' The two authentication flags are independent fields, so callers decide what it means when
    ''' both or neither are set.
    ''' </summary>
    Friend Structure Chilkat_HTTPDaten_Struktur
        Dim Shopadresse As String
        Dim APIUser As String
        Dim APIPassword As String
        Dim UseDigestAuth As Boolean
        Dim UseBasicAuth As Boolean
    End Structure

    '------------------------------------------------------------Beginn Json ------------------------------------------------------------------
    Public Enum JsonFeldTypEnum
        ''' <summary>
        ''' STRING is in brackets because it is a Visual Basic keyword; the values are fixed at 0 to
        ''' 4.
        ''' </summary>
        [STRING] = 0
        NUMBER = 1
        INT = 2
        BOOL = 3
        ARRAY = 4
    End Enum
    ''' <summary>
    ''' The value is held as Object, and JsonFeldTyp tells the reader which type to cast it to.
    ''' </summary>
    Friend Structure JsonWerteStrukt
        Public JsonFeldTyp As JsonFeldTypEnum
        Public JSonKey As String
        Public JSonValue As Object
    End Structure
    ''' <summary>
    ''' Pairs a field name with a Chilkat JSON object, so a nested object can be stored together
    ''' with the key it belongs under.
    ''' </summary>
    Friend Structure ChilkatJSonObjectFeldNameInhaltStrukt
        Public JsonFeldname As String
        Public JSonobjekt As Chilkat.JsonObject
    End Structure
    ''' <summary>
    ''' Same pairing as the object structure above, but for a JSON array stored under a field name.
    ''' </summary>
    Friend Structure ChilkatJSonArrayFeldNameInhaltStrukt
        Public JsonFeldname As String
        Public JSonArray As Chilkat.JsonArray
    End Structure
