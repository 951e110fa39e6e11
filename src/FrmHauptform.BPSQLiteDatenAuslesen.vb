' Mirrors one büro+ dataset, and recursively every nested dataset of each record, into SQLite
' tables named after the nesting path. On the top-level call it first decides how to continue.
' With ID plus LtzAend or AendDat it loads the stored IDs and timestamps into BESTANDSDATEN and
' skips unchanged records; otherwise it clears the table and its nested tables, except for the
' append-only set. Each record's values are converted per büro+ field type, including images and
' documents, and inserted; SEL and ARTIKEL VK columns go to side tables linked by CSID. Nested
' calls receive the record's CSIDFORCHILD, taken from the shared GlobaleIDCounter, as their
' CSParentID. An optional mirror pass then deletes SQLite rows whose ID no longer exists in büro+,
' together with their side rows and orphaned nested rows.
Imports System.ComponentModel
Imports System.IO
Imports BpNT

Partial Public Class FrmHauptform
    Inherits Form

    ''' <summary>
    ''' The result is True whenever the Fertig label is reached and False only through Abbruch.
    ''' Abbruch is reached only when cancellation is pending while the main table is being read. The
    ''' incoming CSIDFORCHILD value is never read: it is overwritten for each record, and the
    ''' recursive calls pass 0 for it.
    ''' </summary>
    Public Function BPSQLiteDatenAuslesen(Aufruftabelle As String, ParentDataset As AutoDataSet, AusleseDataset As AutoDataSet,
                                          CSParentID As Long, CSIDFORCHILD As Long, ByVal worker As BackgroundWorker) As Boolean

        '' Eine Datentabelle aus büro+ kann unter Umständen mehrere nested Tabellen enthalten.
        '' Mit dieser rekursiven Funktion werden alle Tabellen nach und nach ausgelesen.
        '' In CSParentID wird zu jedem Datensatz die ID (CSIDFORCHILD) der übergeordneten Tabelle mitgegeben.
        '' Jeder SQLite Datensatz bekommt selbst eine eindeutige ID mitgegeben (CSIDFORCHILD),
        '' diese wird von der Funktion rekursiv jeder Tochtertabelle als ParentID mitgegeben.

        '' Parameter
        '' Aufruftabelle gibt immer die ganze Struktur mittels Trennzeichen an. z.B.: Vorgang/Position/Auftrag
        '' AusleseDataset ist die Nested Tabelle, die gerade verarbeitet wird.
        '' für dieses AusleseDataset ist ParentDataset der parent Dataset

        '' return true  = Die Tabelle wurde samt ihren Nested Tabellen verarbeitet.
        ''        false = Die Verarbeitung wurde abgebrochen.

        Dim StartzeitBeginnTabellenauslese As Date
        ' Counts the records visited in this call, starting at 1 for the first. It feeds the log
        ' lines, the progress counter and the demo limit.
        Dim StatusZählerAnzahlEinträgeInZielDatei As Integer
        ' The CSIDFORCHILD of the current record, taken from GlobaleIDCounter. It is also handed
        ' to every nested call as that call's CSParentID.
        Dim NeueCSIDFORCHILD As Long
        ' Holds the uppercased nesting path with underscores, for example "Vorgang/Position"
        ' becomes "VORGANG_POSITION", and is used as the SQLite table name throughout.
        Dim AktuelleTabelleINSQLite As String
        Dim BPFeldname As String
        ' Set only in the main-table branch. For nested calls it stays "", so the append-only
        ' checks against NieGeleerteTabellenHash never match a nested table.
        Dim AktuellerBPTabellenname As String = ""
        Dim SQLiteSpaltenname As String
        Dim InsertHashtable As New Hashtable() '' muss eine Hashtable sein, wegen SQLiteSQL_UpdateOrInsert_Hash
        ' Reused twice per record: first for the SEL columns, then once per ARTIKEL price group
        ' for the VK side tables.
        Dim SELHash As New Hashtable()
        Dim VKHash As New Hashtable() '' für ArtikelVK Preise
        ' Keys are collected here and removed after the For Each loops end, because a Hashtable
        ' must not be changed while it is being enumerated.
        Dim RemoveHash As New HashSet(Of String)
        ' The SQLite CSID of a row. It is used both to delete the SEL and VK side rows of a
        ' replaced record and to link newly inserted side rows to their main row.
        Dim CSIDLöschwert As Integer
        Dim Schluessel As String
        Dim IstHaupttabelle As Boolean = False '' gibt an ob man sich in der Haupttabelle befindet
        ' Starts as the parent dataset for the main table; the nested branch later replaces it
        ' with AusleseDataset, so all record reading below goes through this one variable.
        Dim ParentDATENDataset As AutoDataSet = ParentDataset
        Dim AktuellesBPFeld As String
        Dim AnzahlDatensätzeDerTabelle As Integer ' RecordCount ist Integer
        ' A single progress record that is filled and sent through worker.ReportProgress many
        ' times; fields such as Startzeit keep their last value between reports.
        Dim BGWProgressData As BGWProgress
        BGWProgressData = Nothing
        Dim Acquirestring As String = ""
        Dim FieldCount As Integer
        ' One element per acquired field, in the order of the acquire string, so index CRF lines
        ' up with the placement keys in GEFelderHash.
        Dim ValueList As Array
        Dim CRF As Integer ' CRF = CurrentRowField
        Dim GEFelderHash As New Hashtable() '' Key = Platzierung des Feldes, Value = büro+ Feldname
        Dim SQLStatement As String
        Dim Zaehler As Integer = 0
        ' These four flags decide incremental reading. They are set only in the main-table branch,
        ' so nested tables are always read in full.
        Dim LtzAendExist As Boolean
        Dim LtzAendIndexExist As Boolean
        Dim AENDDATExist As Boolean
        Dim IDExist As Boolean
        Dim CurrentBPID As Long
        Dim CurrentSQLAENDDateTime As Date
        Dim CurrentSQLLastChangeDateTime As Date
        ' True when the current record already exists unchanged in SQLite. Such a record is
        ' neither inserted again nor are its nested tables read.
        Dim BadDBKey As Boolean
        Dim CurrentBPImageObject As IAutoImage
        Dim TempfileName As String = ""
        Dim BinaryContent() As Byte
        Dim TempBPNr As String
        Dim DComponent As IAutoDokument2
        Dim DokumentBereich As String
        Dim DokumentMasterNr As String
        Dim DokumentenID As Integer
        Dim MasterExistsinBP As Boolean
        Dim Indexname As String
        Dim RTFText As String
        Dim RTFHTMLText As String
        Dim AusgewaehlteFelder As String
        ' Fixed once per call; the upper bound of the LtzAend range is derived from it.
        Dim Aenderungszeitpunkt As DateTime = Now
        Dim LetzteLtzAendInSQLite As DateTime
        Dim Zufallszahl As Integer
        ' Supplies the numeric suffix (1000 to 99999) of temporary image and document file names.
        Dim Zufall As New Random()
        Dim GelesenImBlock As Integer
        Dim BlockZaehler As Integer
        ' Number of ID rows fetched per chunk during the mirror pass.
        Dim BlockSizeAusleseInternOffset As Short = 10000
        Dim IDBlock As Array
        Dim AktuellerZeiger As Long
        ' IDs currently present in büro+, filled during the mirror pass; the following set
        ' receives the SQLite IDs missing from it.
        Dim ZeigerHash As New HashSet(Of Long)
        Dim NichtmehrvorhandeneZeigerHASH As New HashSet(Of Long)
        Dim SQLiteIDZeile As DataRow
        Dim AktuelleTabelleinnerhalbderSQLiteDB As String
        Dim ParentTabellenname As String
        Dim ChildTabellenname As String
        ' Tables in this set are never cleared. Without date fields they are only extended: a
        ' record whose ID already exists in BESTANDSDATEN is skipped. Names are compared in upper
        ' case against the büro+ dataset name.
        Dim NieGeleerteTabellenHash As New HashSet(Of String)
        NieGeleerteTabellenHash.Clear()
        NieGeleerteTabellenHash.Add("EREIGNISPROTOKOLL")
        NieGeleerteTabellenHash.Add("LAGERBUCH")
        NieGeleerteTabellenHash.Add("PROTOKOLLE")
        NieGeleerteTabellenHash.Add("VORGANGPOSITION")
        NieGeleerteTabellenHash.Add("VORGANGPOSITIONARCHIV")

        ' Turns the nesting path into a table name. The mixed-case result is still used as the key
        ' prefix for the field-type lookup. Recursive calls append "/" plus the nested name to
        ' this already converted value, so each level converts its own new separator.
        Aufruftabelle = Aufruftabelle.Replace("/", "_")
        AktuelleTabelleINSQLite = Aufruftabelle.ToUpper

        ' Reset for every call; the nested branch never sets them, which keeps nested tables out
        ' of incremental skipping and the mirror pass.
        IDExist = False
        AENDDATExist = False
        LtzAendExist = False
        LtzAendIndexExist = False
        BadDBKey = False '' true = Datensatz gibt es schon --> nested Tabellen werden übersprungen

        ' CSParentID = 0 marks the top-level call; nested calls receive the current record's
        ' CSIDFORCHILD instead.
        If CSParentID = 0 Then
            '' eigener Zweig für Haupttabelle (Parent)
            Try
                ParentDATENDataset = ParentDataset
                IstHaupttabelle = True
                ' The uppercase büro+ name is what NieGeleerteTabellenHash is checked against, not
                ' the SQLite table name.
                AktuellerBPTabellenname = ParentDATENDataset.Name.ToUpper

                ' IDExist shows whether an "ID" field can be read. A missing field
                ' raises the exception and the flag stays False.
                Try
                    '' hier wird versucht ob es ein "ID" Feld gibt
                    CurrentBPID = ParentDATENDataset.Fields("ID").Value
                    IDExist = True
                Catch ex As Exception
                End Try

                If IDExist = True Then
                    Try
                        ' The field value itself is discarded; reading it only tests whether
                        ' LTZAEND exists. If it does, the stored ID and LtzAend pairs are loaded
                        ' into BESTANDSDATEN for the skip check later.
                        CurrentSQLLastChangeDateTime = ParentDATENDataset.Fields("LTZAEND").Value
                        LtzAendExist = True
                        ' strftime reduces the stored timestamp to whole seconds in the same
                        ' pattern that Format(..., "yyyy-MM-dd HH:mm:ss") produces in the record
                        ' loop, so the text comparison there matches equal times.
                        AusgewaehlteFelder = "Select ID,strftime('%Y-%m-%d %H:%M:%S', LtzAend) as LtzAend from '" & AktuelleTabelleINSQLite & "';"
                        'SQLiteFillDataset (startet auch Connection, falls noch nicht geöffnet)
                        SQLiteFillDataset("BESTANDSDATEN", 17, "", AusgewaehlteFelder, "", Nothing, Nothing)
                        '' Nur wenn es in büro+ auch einen Index für LtzAend gibt, kann mit einer Range auf LtzAend gearbeitet werden.
                        For Each Index As AutoIndex In ParentDATENDataset.Indices
                            ' A range on LtzAend can only be set when büro+ has an index with
                            ' this name, so LtzAendIndexExist decides whether the range is used.
                            If Index.Name.ToLower = "ltzaend" Then
                                LtzAendIndexExist = True
                            End If
                        Next
                    Catch ex As Exception
                    End Try
                    ' AENDDAT is used only as a fallback when no LTZAEND field could be read.
                    If LtzAendExist = False Then
                        Try
                            CurrentSQLAENDDateTime = ParentDATENDataset.Fields("AENDDAT").Value
                            AENDDATExist = True
                            If LtzAendExist = False Then
                                ' Loads ID and AendDat into BESTANDSDATEN, formatted to whole
                                ' seconds like the LtzAend variant.
                                AusgewaehlteFelder = "Select ID,strftime('%Y-%m-%d %H:%M:%S', AendDat) as AendDat from '" & AktuelleTabelleINSQLite & "';"
                                SQLiteFillDataset("BESTANDSDATEN", 17, "", AusgewaehlteFelder, "", Nothing, Nothing)
                            End If

                        Catch ex As Exception
                        End Try
                    End If
                End If

                ' Without a readable date field, changed records cannot be told apart from
                ' unchanged ones. The table is therefore either only extended (append-only set) or
                ' emptied and read again completely.
                If (LtzAendExist = False) And (AENDDATExist = False) Then
                    ''  Keine Datumsfelder verfügbar
                    If NieGeleerteTabellenHash.Contains(AktuellerBPTabellenname) Then
                        ' Append-only tables load only their IDs; the loop later skips any record
                        ' whose ID is already among them.
                        AusgewaehlteFelder = "Select ID from '" & AktuelleTabelleINSQLite & "';"
                        SQLiteFillDataset("BESTANDSDATEN", 17, "", AusgewaehlteFelder, "", Nothing, Nothing)
                        Protokoll.WriteEntry("Sondertabelle: " & AktuellerBPTabellenname & " wird nicht zunächst geleert sondern immer nur erweitert.", Enumlog.Common)
                    Else
                        If Not IsNothing(Protokoll) Then
                            Protokoll.WriteEntry("Fortsetzen bei Haupttabelle nicht möglich - Tabelle wird geleert:" & AktuelleTabelleINSQLite, Enumlog.Common)
                        End If
                        ' Emptying the main table also empties its nested tables below, since
                        ' their rows would otherwise refer to parent rows that no longer exist.
                        SQLiteDeleteTableContent(AktuelleTabelleINSQLite, Nothing)
                        '' wenn es eine Haupttabelle ist, die geleert wird, dann werden alle Nested Tabellen mitgeleert

                        SQLStatement = "SELECT name FROM sqlite_schema WHERE type ='table' AND name NOT LIKE 'sqlite_%';"
                        ' Lists all user tables. Nested tables are matched by the prefix "NAME_",
                        ' so emptying VORGANG also empties VORGANG_POSITION, but not
                        ' VORGANGPOSITION, which lacks the underscore.
                        SQLiteFillDataset("Tabellen", 87, "", SQLStatement, "", Nothing, Nothing)
                        For Each NestedSQLTabreihe As DataRow In SQLiteDataset.Tables("Tabellen").Rows
                            If NestedSQLTabreihe("name").ToString.Trim.StartsWith(AktuelleTabelleINSQLite & "_") Then
                                Protokoll.WriteEntry("Fortsetzen bei Haupttabelle nicht möglich, daher wird auch Nested Tabelle geleert: " & NestedSQLTabreihe("name").ToString.Trim, Enumlog.Common)
                                SQLiteDeleteTableContent(NestedSQLTabreihe("name").ToString.Trim, Nothing)
                            End If
                        Next
                    End If
                Else
                    Protokoll.WriteEntry("Fortsetzen möglich - Datenbanktabelle wurde nicht geleert.", Enumlog.Common)
                End If

            Catch ex As Exception
                ' After this message the method carries on with whatever flags were set before the
                ' failure.
                MessageBox.Show("Fehler beim Versuch auf das Dataset der Tabelle: " & AusleseDataset.Name & " zuzugreifen: " & ex.Message)
                '' so wird am ehesten erkannt, dass eine Tabellenstruktur nicht stimmt,
                '' wenn Z.B. ein Feld in büro+ umbenannt wurde
            End Try
        Else
            '' Zweig für jede Nested Table
            Try
                ' For nested tables IDExist and the date flags stay False. Their
                ' records are therefore never skipped as unchanged and take no part in the
                ' mirror check.
                ParentDATENDataset = AusleseDataset
                ' Nested records are read directly from the nested dataset positioned for the
                ' current parent record.
                IstHaupttabelle = False
            Catch ex As Exception
            End Try
        End If

        ' The dataset is moved to its first record. Any range left on the dataset object is
        ' removed so that the count and the loop start from the whole table, or from the range
        ' applied below.
        ParentDATENDataset.First()

        If ParentDATENDataset.IsRanged = True Then
            ParentDATENDataset.CancelRange()
        End If

        ' OptionOhneLtzAend forces a full scan even when an LtzAend index exists; a range is only
        ' possible for the main table, since only that branch sets LtzAendIndexExist.
        If OptionOhneLtzAend Then
            Protokoll.WriteEntry("Es soll nicht nach LtzAend geprüft werden - es werden nun alle Datensätze der Tabelle neu gescannt.", Enumlog.Common)
        ElseIf LtzAendIndexExist Then
            '' Es werden nur die Datensätze ausgelesen, die seit dem letzten LtzAend in der SQLite Tabelle geändert wurden.
            '' der Index wird mit Rangebedingungen verkleinert
            AusgewaehlteFelder = "select max(strftime('%Y-%m-%d %H:%M:%S', LTZAEND)) as LtzAend from '" & AktuelleTabelleINSQLite & "';"

            ' Takes the latest stored LtzAend; an empty table yields NULL and thus the
            ' DateNOTDBNull fallback, so the range then starts early enough to cover every record.
            LetzteLtzAendInSQLite = DateNOTDBNull(SQLiteGetOneStringValue(AusgewaehlteFelder, "FEHLERFEHLERFEHLER", Nothing), #1/1/1900#)

            ' The index has to be selected before the range bounds are set, because SetRangeStart
            ' and SetRangeEnd take their values from the fields of the selected index.
            ParentDATENDataset.Indices("LtzAend").Select()
            ParentDATENDataset.First()

            ParentDATENDataset.Indices("LtzAend").Select()
            ParentDATENDataset.SetRangeStart()
            ' Example: if the newest stored change is 10:00:00, reading starts at 09:55:00.
            ' Records in that window that are unchanged are then dropped by the ID plus LtzAend
            ' check in the loop.
            ParentDATENDataset.Fields("LtzAend").AsDateTime = DateAdd(DateInterval.Minute, -5, LetzteLtzAendInSQLite) '' 5 Minuten Puffer
            ParentDATENDataset.SetRangeEnd()
            ' The upper bound lies ten days after the call started, so records whose LtzAend is
            ' somewhat in the future are still included.
            ParentDATENDataset.Fields("LtzAend").AsDateTime = DateAdd(DateInterval.Day, 10, Aenderungszeitpunkt)
            ParentDATENDataset.ApplyRange()

            Protokoll.WriteEntry("büro+ Tabelle: " & ParentDATENDataset.Name & " (Datenbanktabelle:" & AktuelleTabelleINSQLite & ") wird ausgelesen ab Uhrzeit: " & (DateAdd(DateInterval.Minute, -5, LetzteLtzAendInSQLite)).ToString, Enumlog.Common)
        Else
            Protokoll.WriteEntry("büro+ Tabelle: " & ParentDATENDataset.Name & " (Datenbanktabelle:" & AktuelleTabelleINSQLite & ") wird komplett ausgelesen", Enumlog.Common)
        End If

        Try
            ' Read after the range is applied, so for a ranged table this counts only the records
            ' in the range; the progress display and the demo limit use this number.
            AnzahlDatensätzeDerTabelle = ParentDATENDataset.RecordCount
            Try
                If IstHaupttabelle Then
                    Protokoll.WriteEntry("Tabelle: " & ParentDATENDataset.Name & " wird ausgelesen - " & AnzahlDatensätzeDerTabelle & " Datensätze", Enumlog.Common)
                Else
                    Protokoll.WriteEntry("    nested Tabelle: " & ParentDATENDataset.Name & " wird ausgelesen - " & AnzahlDatensätzeDerTabelle & " Datensätze --> " & Aufruftabelle, Enumlog.Common)
                End If

            Catch ex As Exception
            End Try
        Catch ex As Exception
            '' wenn es ein Problem mit dem Zugriff auf AnzahlDatensätzeDerTabelle gibt
            AnzahlDatensätzeDerTabelle = 0
            ' With the count set to 0, the record loop is skipped and processing goes on to the
            ' mirror pass.
            Protokoll.WriteErrorEntry("Es gab ein Problem die Datensatzanzahl der Tabelle: " & ParentDATENDataset.Name & " auszulesen: " & ex.Message)
        End Try

        ' With no records the loop is skipped, but the mirror pass below still runs, so deletions
        ' in büro+ are mirrored even when nothing changed.
        If Not AnzahlDatensätzeDerTabelle = 0 Then
            If IstHaupttabelle Then
                StartzeitBeginnTabellenauslese = Now
                ' The first report announces the table. Meldung carries the büro+ field count as
                ' text and Rekordanzahl the record count.
                BGWProgressData.Art = BGWProgressArt.DGVSTATUSMELDUNG
                BGWProgressData.Rekordanzahl = AnzahlDatensätzeDerTabelle
                BGWProgressData.Meldung = ParentDATENDataset.Fields.Count.ToString '' in Meldung wird die Anzahl der Felder aus büro+ mitgegeben
                BGWProgressData.Startzeit = StartzeitBeginnTabellenauslese

                worker.ReportProgress(0, BGWProgressData)
            End If

            Try
                ' A missing key makes Item return Nothing, so ToString throws and the string
                ' becomes "". The jump to Fertig then returns True without reading records or
                ' running the mirror pass.
                Acquirestring = SQLTabname_Acquirestring_Hash.Item(AktuelleTabelleINSQLite).ToString
            Catch ex As Exception
                Protokoll.WriteEntry("Keine lesbaren Datenfelder in der Tabelle gefunden." & ex.Message, Enumlog.Common)
                Acquirestring = ""
            End Try
            If Acquirestring = "" Then
                GoTo Fertig
            End If

            ' Example: a key "ARTIKEL:ArtNr" with value 0 yields the entry 0 → "ArtNr", so the
            ' value at position 0 of ValueList belongs to ArtNr.
            GEFelderHash.Clear()
            '' GEFelderHash ist eine HashTabelle, die als Key die Platzierung und als Value den büro+ Feldnamen hat
            '' Diese Hashtable ist nötig um schneller als mit foreach arbeiten zu können.
            For Each PlatzierungEintrag As DictionaryEntry In SQLTabNameBPFeldname_Platzierung_Hash
                '' Key for SQLTabNameBPFeldname_Platzierung_Hash = AktuelleTabelleINSQLite & ":" + BPFeldname
                If PlatzierungEintrag.Key.ToString.ToUpper.StartsWith(AktuelleTabelleINSQLite & ":") Then
                    ' Everything after the first colon is the büro+ field name, with its original
                    ' casing kept.
                    BPFeldname = Mid(PlatzierungEintrag.Key.ToString, InStr(PlatzierungEintrag.Key.ToString, ":") + 1)
                    GEFelderHash.Add(PlatzierungEintrag.Value, BPFeldname)
                End If
            Next

            If IstHaupttabelle Then
                ' Switches the display to a progress bar at counter 1 before the first record is
                ' read.
                BGWProgressData.Art = BGWProgressArt.FORTSCHRITTSANZEIGE
                BGWProgressData.Rekordanzahl = AnzahlDatensätzeDerTabelle
                BGWProgressData.Counter = 1
                BGWProgressData.Startzeit = StartzeitBeginnTabellenauslese

                worker.ReportProgress(0, BGWProgressData)
            End If

            '' hier wird die AcquireList (also die Zugriffsliste für die Spalten) aufgebaut
            FieldCount = ParentDATENDataset.AcquireFieldList(Acquirestring)

            ' -1 means büro+ accepted none of the requested fields; the table is skipped and True
            ' is returned without the mirror pass.
            If FieldCount = -1 Then
                Protokoll.WriteEntry("  !!  Die Tabelle: " & AktuelleTabelleINSQLite & " hat keine gültigen Datenfelder zurückgeliefert und wird übersprungen.", Enumlog.Common)
                GoTo Fertig
            End If

            StatusZählerAnzahlEinträgeInZielDatei = 0

            ' One pass per record. Every path through the body, including skipped and failed
            ' records, reaches NächsterDatensatz and with it Next, so the loop always advances.
            While ParentDATENDataset.Eof = False

                StatusZählerAnzahlEinträgeInZielDatei = StatusZählerAnzahlEinträgeInZielDatei + 1
                ' Reset for each record so that a skip from the previous record does not suppress
                ' this record's nested tables.
                BadDBKey = False

                Try
                    ' Reads the acquired fields of the current record in acquire-string order. A
                    ' failure skips the whole record, including insertion and nested tables.
                    ValueList = ParentDATENDataset.ReadFieldListValues(FieldCount)
                Catch ex As Exception
                    Protokoll.WriteErrorEntry(ex.Message & " Ein Fehler ist aufgetreten beim Einlesen des Datensatzes. Datensatz wird übersprungen. BPAcquireList:" & FieldCount.ToString & " Acquirestring: " & Acquirestring)
                    GoTo NächsterDatensatz
                End Try

                If IstHaupttabelle Then
                    Protokoll.WriteEntry("Datensatz: " & StatusZählerAnzahlEinträgeInZielDatei.ToString & " / " & AnzahlDatensätzeDerTabelle, Enumlog.Common)
                Else
                    Protokoll.WriteEntry("    nested Datensatz: " & StatusZählerAnzahlEinträgeInZielDatei.ToString & " / " & AnzahlDatensätzeDerTabelle, Enumlog.Common)
                End If

                ' Checked before the date-based rule, so tables in the append-only set are skipped
                ' by ID alone even when they have date fields.
                If NieGeleerteTabellenHash.Contains(AktuellerBPTabellenname) Then
                    '' in diesen Tabellen werden alle Datensätze beibehalten
                    CurrentBPID = ParentDATENDataset.Fields("ID").Value
                    ' Example filter: "ID=42". Any match means the record is already stored; the
                    ' jump past insertion also skips its nested tables.
                    If SQLiteDataset.Tables("BESTANDSDATEN").Select("ID=" & CurrentBPID).Length > 0 Then
                        Protokoll.WriteEntry("Den Datensatz mit der ID: " & CurrentBPID.ToString & " gibt es schon (ID)", Enumlog.Common)
                        BadDBKey = True
                        GoTo BadDBKeyExit
                    End If
                ElseIf IDExist And (AENDDATExist Or LtzAendExist) Then
                    '' Wenn ein Datensatz in büro+ geändert wurde, dann ändert sich auch LtzAend bzw. AendDat.
                    '' Unveränderte Datensätze werden übersprungen, geänderte werden in SQLite gelöscht und neu eingefügt.
                    CurrentBPID = ParentDATENDataset.Fields("ID").Value
                    ' LtzAend takes precedence; AendDat is compared only when the table has no
                    ' LtzAend.
                    If LtzAendExist Then
                        CurrentSQLLastChangeDateTime = ParentDATENDataset.Fields("LTZAEND").Value

                        ' Both sides are text in the pattern "yyyy-MM-dd HH:mm:ss"; a match on ID
                        ' and second-exact timestamp marks the record as unchanged.
                        If SQLiteDataset.Tables("BESTANDSDATEN").Select("ID=" & CurrentBPID & " AND LtzAend='" & Format(CurrentSQLLastChangeDateTime, "yyyy-MM-dd HH:mm:ss") & "'").Length > 0 Then
                            Protokoll.WriteEntry("Den Datensatz mit der ID: " & CurrentBPID.ToString & " gibt es schon (ID + LtzAend)", Enumlog.Common)
                            BadDBKey = True
                            GoTo BadDBKeyExit
                        End If
                    Else
                        CurrentSQLAENDDateTime = ParentDATENDataset.Fields("AENDDAT").Value
                        If SQLiteDataset.Tables("BESTANDSDATEN").Select("ID=" & CurrentBPID & " AND AendDat='" & Format(CurrentSQLAENDDateTime, "yyyy-MM-dd HH:mm:ss") & "'").Length > 0 Then
                            '' wenn der Datensatz schon vorhanden ist.
                            Protokoll.WriteEntry("Den Datensatz mit der ID: " & CurrentBPID.ToString & " gibt es schon (ID + AendDat)", Enumlog.Common)
                            BadDBKey = True
                            GoTo BadDBKeyExit
                        End If
                    End If

                    ' Reaching here means the record is new or changed. An existing row with this
                    ' ID is looked up first so that it and its side rows can be removed before the
                    ' new version is inserted.
                    SQLStatement = "Select CSID from '" & AktuelleTabelleINSQLite & "' where ID = " & CurrentBPID.ToString & ";"
                    '' wenn es den Datensatz in SQLite schon gibt, muss er gelöscht werden
                    CSIDLöschwert = SQLiteGetOneIntegerValue(SQLStatement, 0, Nothing)
                    ' 0 is the default returned when no row exists, so brand-new records skip the
                    ' delete.
                    If CSIDLöschwert > 0 Then
                        '' Löschen nach ID
                        SQLStatement = "Delete from '" & AktuelleTabelleINSQLite & "' where ID = " & CurrentBPID.ToString & ";"
                        SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
                        ' Wrapped in Try because the SEL side table does not exist for every
                        ' table.
                        Try
                            SQLStatement = "Delete from '" & AktuelleTabelleINSQLite & "SEL' where CSID = " & CSIDLöschwert.ToString & ";"
                            SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
                        Catch ex As Exception
                        End Try

                        If AktuelleTabelleINSQLite = "ARTIKEL" Then
                            ' Each price-column table ARTIKELVK50 down to ARTIKELVK0 is checked
                            ' for existence first, and the side row of the old CSID is removed
                            ' from each one present.
                            For cnter As Integer = 50 To 0 Step -1
                                If SQLiteExistsTable("ARTIKELVK" & cnter.ToString) Then
                                    SQLStatement = "Delete from '" & AktuelleTabelleINSQLite & "VK" & cnter.ToString & "' where CSID = " & CSIDLöschwert.ToString & ";"
                                    SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
                                End If
                            Next cnter
                        End If
                    End If
                End If

                '' Hier wird die eindeutige ID vergeben
                GlobaleIDCounter = GlobaleIDCounter + 1
                ' The counter is shared by every recursion level, so rows inserted during one run
                ' receive increasing, distinct CSIDFORCHILD values across all tables.
                NeueCSIDFORCHILD = GlobaleIDCounter
                ' Copying into the parameter lets the read-back query after the insert find
                ' exactly this row by CSPARENTID and CSIDFORCHILD.
                CSIDFORCHILD = NeueCSIDFORCHILD

                ' CSPARENTID is 0 for main-table rows and the parent row's CSIDFORCHILD for nested
                ' rows, which is the link the orphan cleanup in the mirror pass relies on.
                InsertHashtable.Clear()
                InsertHashtable.Add("CSPARENTID", CSParentID) '' kommt mit originaler Parent Tabellen ID
                InsertHashtable.Add("CSIDFORCHILD", NeueCSIDFORCHILD)

                ' A position without an entry in GEFelderHash logs an error and its value is
                ' dropped, because an empty field name skips the conversion.
                For CRF = 0 To ValueList.Length - 1 ' beginnt bei Null...
                    Try
                        BPFeldname = GEFelderHash.Item(CRF).ToString
                    Catch ex As Exception
                        If Not IsNothing(Protokoll) Then
                            Protokoll.WriteErrorEntry("Fehler beim Versuch den Feldnamen zu bekommen: " & ex.Message)
                        End If
                        BPFeldname = ""
                    End Try
                    If Not BPFeldname = "" Then
                        ' Dots are not kept in column names: "Adr.Name" becomes column "Adr_Name".
                        SQLiteSpaltenname = BPFeldname.Replace(".", "_")

                        ' Fields ending in CSRTF are treated as INFO text. Example: column
                        ' "TextCSRTF" becomes "TextRTF", which then also gets the HTML variants
                        ' below.
                        If BPFeldname.EndsWith("CSRTF") Then
                            AktuellesBPFeld = "INFO"
                            SQLiteSpaltenname = Strings.Left(SQLiteSpaltenname, Len(SQLiteSpaltenname) - 5) & "RTF"
                        Else
                            Try
                                ' The type is looked up by "path:field", e.g.
                                ' "Vorgang_Position:Menge"; if the lookup fails, the value is
                                ' stored as a string.
                                AktuellesBPFeld = AlleTabellen_mitAllenFeldernBPNamenHash.Item(Aufruftabelle & ":" & BPFeldname).ToString ' Gibt den Feldtyp aus... z.B.: UNICODESTRING...
                            Catch ex As Exception
                                Protokoll.WriteErrorEntry("Es gab einen Fehler den Feldtyp zu erkennen. Aufruftabelle: " & Aufruftabelle & " Feldname: " & BPFeldname & " " & ex.Message)
                                AktuellesBPFeld = "UNICODESTRING"
                            End Try
                        End If

                        ' Each converter replaces DBNull with the given default (0, False, "" or
                        ' the fixed date), so the insert never receives DBNull for these types.
                        ' BYTE, STRINGLIST and DOKUMENT add nothing, so those columns are left out
                        ' of the insert.
                        Select Case AktuellesBPFeld
                            Case "DOUBLE", "SINGLE"
                                InsertHashtable.Add(SQLiteSpaltenname, DoubleNOTDBNull(ValueList.GetValue(CRF), 0))
                            Case "BOOLEAN"
                                InsertHashtable.Add(SQLiteSpaltenname, BooleanNotDBnull(ValueList.GetValue(CRF), False))
                            Case "INFO"
                                RTFText = StringNOTDBNull(ValueList.GetValue(CRF), "")
                                InsertHashtable.Add(SQLiteSpaltenname, RTFText) '' die Basisdbspalte

                                ' Continuing the example: "TextRTF" loses "RTF" and becomes
                                ' "TextHTMLOS" (second ConvertRTF2HTML argument False). That name
                                ' then loses "HTMLOS" and becomes "TextHTMLMS" (argument True). A
                                ' failed conversion stores "".
                                If SQLiteSpaltenname.EndsWith("RTF") Then
                                    '' zusätzlich wird der Text als HTML in zwei Varianten abgelegt
                                    SQLiteSpaltenname = Strings.Left(SQLiteSpaltenname, SQLiteSpaltenname.Length - 3) & "HTMLOS"
                                    Try
                                        RTFHTMLText = ConvertRTF2HTML(RTFText, False)
                                    Catch ex As Exception
                                        RTFHTMLText = ""
                                    End Try
                                    InsertHashtable.Add(SQLiteSpaltenname, RTFHTMLText)
                                    SQLiteSpaltenname = Strings.Left(SQLiteSpaltenname, SQLiteSpaltenname.Length - 6) & "HTMLMS"
                                    Try
                                        RTFHTMLText = ConvertRTF2HTML(RTFText, True)
                                    Catch ex As Exception
                                        RTFHTMLText = ""
                                    End Try
                                    InsertHashtable.Add(SQLiteSpaltenname, RTFHTMLText)
                                End If
                            Case "STRING", "GUID"
                                InsertHashtable.Add(SQLiteSpaltenname, StringNOTDBNull(ValueList.GetValue(CRF), ""))
                            ' No value is added, so this column does not appear in the insert.
                            Case "BYTE"

                            Case "DATE", "DATETIME", "TIME"
                                InsertHashtable.Add(SQLiteSpaltenname, DateNOTDBNull(ValueList.GetValue(CRF), #1/1/1900#))
                            Case "INTEGER", "SMALLINT"
                                InsertHashtable.Add(SQLiteSpaltenname, IntegerNotDBNull(ValueList.GetValue(CRF), 0))
                            Case "AUTOINC", "INT64"
                                InsertHashtable.Add(SQLiteSpaltenname, LongNotDBNull(ValueList.GetValue(CRF), 0))
                            Case "UNICODESTRING"
                                InsertHashtable.Add(SQLiteSpaltenname, StringNOTDBNull(ValueList.GetValue(CRF), ""))
                            Case "MODIFYLSN", "INSERTLSN", "REFNR"
                                InsertHashtable.Add(SQLiteSpaltenname, StringNOTDBNull(ValueList.GetValue(CRF), ""))
                            Case "STRINGLIST"

                            Case "BILD"
                                '' zunächst einen zufälligen temporären Dateinamen zuweisen
                                TempfileName = TempOrdner & "\BPBild"
                                ' The suffix lies between 1000 and 99999; the extension is
                                ' appended later according to the image type.
                                Zufallszahl = Zufall.Next(1000, 100000)
                                TempfileName = TempfileName & Zufallszahl.ToString

                                Try
                                    ' If the image object cannot be obtained, only this field is
                                    ' skipped; the rest of the record is still stored.
                                    CurrentBPImageObject = ParentDATENDataset.Fields(BPFeldname).GetEditObject(EditTyp.FieldEditObjectImage)
                                Catch ex As Exception
                                    '' Fehler in büro+....Bild kann nicht ausgelesen werden
                                    Protokoll.WriteEntry("Es gab einen Fehler beim Versuch auf das Bild vom Feld: " & BPFeldname & " zuzugreifen: " & ex.Message, Enumlog.Common)
                                    Continue For
                                End Try

                                ' ImageType -1 is treated as "no image", and the column is left
                                ' out of the insert.
                                If CurrentBPImageObject.ImageType = -1 Then
                                    Continue For
                                End If

                                ' The image is taken from one of three sources: embedded in büro+,
                                ' a bpref reference into the picture table BPBilder, or a linked
                                ' file that exists on disk. If none applies, the column is
                                ' skipped.
                                If CurrentBPImageObject.LinkFileName = "" Then  ' -> Es handelt sich um ein Bild das direkt in büro+ eingebunden wurde
                                    Select Case CurrentBPImageObject.ImageType
                                        Case ImageType.imgJPEG
                                            TempfileName = TempfileName & ".jpg"
                                            Try
                                                '' das aktuelle Bild wird in eine temporäre Datei gespeichert.
                                                CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgJPEG)
                                            Catch ex As Exception
                                                If Not IsNothing(Protokoll) Then
                                                    Protokoll.WriteErrorEntry("Fehler beim Bildexport JPG: " & TempfileName & " " & ex.Message)
                                                End If
                                            End Try
                                        Case ImageType.imgPNG
                                            TempfileName = TempfileName & ".png"
                                            Try
                                                CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgPNG)
                                            Catch ex As Exception
                                                If Not IsNothing(Protokoll) Then
                                                    Protokoll.WriteErrorEntry("Fehler beim Bildexport PNG: " & TempfileName & " " & ex.Message)
                                                End If
                                            End Try
                                        Case ImageType.imgIcon
                                            TempfileName = TempfileName & ".ico"
                                            Try
                                                CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgIcon)
                                            Catch ex As Exception
                                                If Not IsNothing(Protokoll) Then
                                                    Protokoll.WriteErrorEntry("Fehler beim Bildexport ICO: " & TempfileName & " " & ex.Message)
                                                End If
                                            End Try
                                        Case ImageType.imgBitmap
                                            TempfileName = TempfileName & ".bmp"
                                            Try
                                                CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgBitmap)
                                            Catch ex As Exception
                                                If Not IsNothing(Protokoll) Then
                                                    Protokoll.WriteErrorEntry("Fehler beim Bildexport BMP: " & TempfileName & " " & ex.Message)
                                                End If
                                            End Try
                                        Case Else ' sonstiges annehmen
                                            '' immer als .jpg speichern
                                            TempfileName = TempfileName & ".jpg"
                                            Try
                                                CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgJPEG)
                                            Catch ex As Exception
                                                If Not IsNothing(Protokoll) Then
                                                    Protokoll.WriteErrorEntry("Fehler beim Bildexport JPG: " & TempfileName & " " & ex.Message)
                                                End If
                                            End Try
                                    End Select
                                ElseIf Strings.Left(CurrentBPImageObject.LinkFileName, 8) = "bpref://" Then '' Verweis auf ein Bild aus der Bildertabelle
                                    ' The picture number is the text after the marker "@Bld:Nr/",
                                    ' and it is looked up in BPBilder through the Nr index.
                                    TempBPNr = Mid(CurrentBPImageObject.LinkFileName, InStr(CurrentBPImageObject.LinkFileName, "@Bld:Nr/") + 8)
                                    BPBilder.Indices("Nr").Select()
                                    BPBilder.SetKey()
                                    BPBilder.Fields("BldNr").AsString = TempBPNr
                                    If BPBilder.GotoKey = True Then
                                        ' The current image object is replaced by the picture
                                        ' stored in BPBilder, and that picture is exported below.
                                        CurrentBPImageObject = BPBilder.Fields("Bild").GetEditObject(EditTyp.FieldEditObjectImage)

                                        Select Case CurrentBPImageObject.ImageType
                                            Case ImageType.imgJPEG
                                                TempfileName = TempfileName & ".jpg"
                                                Try
                                                    CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgJPEG)
                                                Catch ex As Exception
                                                    If Not IsNothing(Protokoll) Then
                                                        Protokoll.WriteErrorEntry("Fehler beim Bildexport JPG: " & TempfileName & " " & ex.Message)
                                                    End If
                                                End Try

                                            Case ImageType.imgPNG
                                                TempfileName = TempfileName & ".png"
                                                Try
                                                    CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgPNG)
                                                Catch ex As Exception
                                                    If Not IsNothing(Protokoll) Then
                                                        Protokoll.WriteErrorEntry("Fehler beim Bildexport PNG: " & TempfileName & " " & ex.Message)
                                                    End If
                                                End Try

                                            Case ImageType.imgIcon
                                                TempfileName = TempfileName & ".ico"
                                                Try
                                                    CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgIcon)
                                                Catch ex As Exception
                                                    If Not IsNothing(Protokoll) Then
                                                        Protokoll.WriteErrorEntry("Fehler beim Bildexport ICO: " & TempfileName & " " & ex.Message)
                                                    End If
                                                End Try
                                            Case ImageType.imgBitmap
                                                TempfileName = TempfileName & ".bmp"
                                                Try
                                                    CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgBitmap)
                                                Catch ex As Exception
                                                    If Not IsNothing(Protokoll) Then
                                                        Protokoll.WriteErrorEntry("Fehler beim Bildexport BMP: " & TempfileName & " " & ex.Message)
                                                    End If
                                                End Try

                                            Case Else ' sonstiges annehmen
                                                TempfileName = TempfileName & ".jpg"
                                                Try
                                                    CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgJPEG)
                                                Catch ex As Exception
                                                    If Not IsNothing(Protokoll) Then
                                                        Protokoll.WriteErrorEntry("Fehler beim Bildexport JPG: " & TempfileName & " " & ex.Message)
                                                    End If
                                                End Try
                                        End Select
                                    Else
                                        '' Wenn die Bildnr. nicht existiert, wird kein Bild übernommen
                                        Continue For
                                    End If
                                ElseIf IO.File.Exists(CurrentBPImageObject.LinkFileName) Then
                                    '' Bild ist im Originalpfad verfügbar
                                    Select Case CurrentBPImageObject.ImageType
                                        ' For a linked file that exists, the image object is
                                        ' exported to the temporary file in the same way as an
                                        ' embedded image, instead of copying the original file.
                                        Case ImageType.imgJPEG
                                            TempfileName = TempfileName & ".jpg"
                                            Try
                                                CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgJPEG)
                                            Catch ex As Exception
                                                If Not IsNothing(Protokoll) Then
                                                    Protokoll.WriteErrorEntry("Fehler beim Bildexport JPG: " & TempfileName & " " & ex.Message)
                                                End If
                                            End Try

                                        Case ImageType.imgPNG
                                            TempfileName = TempfileName & ".png"
                                            Try
                                                CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgPNG)
                                            Catch ex As Exception
                                                If Not IsNothing(Protokoll) Then
                                                    Protokoll.WriteErrorEntry("Fehler beim Bildexport PNG: " & TempfileName & " " & ex.Message)
                                                End If
                                            End Try
                                        Case ImageType.imgIcon
                                            TempfileName = TempfileName & ".ico"
                                            Try
                                                CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgIcon)
                                            Catch ex As Exception
                                                If Not IsNothing(Protokoll) Then
                                                    Protokoll.WriteErrorEntry("Fehler beim Bildexport ICO: " & TempfileName & " " & ex.Message)
                                                End If
                                            End Try
                                        Case ImageType.imgBitmap
                                            TempfileName = TempfileName & ".bmp"
                                            Try
                                                CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgBitmap)
                                            Catch ex As Exception
                                                If Not IsNothing(Protokoll) Then
                                                    Protokoll.WriteErrorEntry("Fehler beim Bildexport BMP: " & TempfileName & " " & ex.Message)
                                                End If
                                            End Try
                                        Case Else ' sonstiges annehmen
                                            TempfileName = TempfileName & ".jpg"
                                            Try
                                                CurrentBPImageObject.SaveToFileEx(TempfileName, ImageType.imgJPEG)
                                            Catch ex As Exception
                                                If Not IsNothing(Protokoll) Then
                                                    Protokoll.WriteErrorEntry("Fehler beim Bildexport JPG: " & TempfileName & " " & ex.Message)
                                                End If
                                            End Try

                                    End Select
                                Else
                                    ' A link to a missing file gives no image; the column is left
                                    ' out.
                                    Continue For
                                End If

                                '' Das Bild wird als Binärwert in die SQLite Tabelle übernommen
                                Try
                                    ' If the export above failed, reading the file throws; the
                                    ' error is logged and the column is left out of the insert.
                                    BinaryContent = ConvertImage2ByteArray(TempfileName)
                                    InsertHashtable.Add(SQLiteSpaltenname, BinaryContent)
                                Catch ex As Exception
                                    Protokoll.WriteEntry("Bild: Binärdatei konnte nicht verarbeitet werden: " & TempfileName & " " & ex.Message, Enumlog.Common)
                                End Try
                                Try
                                    BinaryContent = Nothing
                                Catch ex As Exception
                                End Try
                                '' die temporäre Datei wieder löschen
                                Try
                                    ' The temporary file is always removed after its bytes have
                                    ' been read, whether or not that reading succeeded.
                                    File.Delete(TempfileName)
                                Catch ex As Exception
                                    If Not IsNothing(Protokoll) Then
                                        Protokoll.WriteErrorEntry("Konnte Bilddatei nicht löschen: " & TempfileName & " " & ex.Message)
                                    End If
                                End Try
                            Case "DOKUMENT"

                            ' An unknown type halts in the debugger when running inside the IDE;
                            ' otherwise it is logged and the field is not stored.
                            Case Else
                                If IsIde() Then
                                    Stop
                                Else
                                    If Not IsNothing(Protokoll) Then
                                        Protokoll.WriteErrorEntry("Ein unbekannter büro+ Feldtyp wurde erkannt: " & AktuellesBPFeld)
                                    End If
                                End If
                        End Select
                    End If

                Next CRF

' Document records get their file content as an extra CSDATA column. The values are read straight
' from the dataset fields, not from ValueList.
TabellenDurchlaufEnde:
                '''' Behandeln jeder einzelnen Dokumentendatei.
                If AktuelleTabelleINSQLite.ToUpper = "DOKUMENTE" Then
                    DokumentBereich = StringNOTDBNull(ParentDATENDataset.Fields("DBBkzBez").Value, "").ToUpper ' Bereichstabelle z.B.: ART, ADR, VOG
                    DokumentMasterNr = StringNOTDBNull(ParentDATENDataset.Fields("Nr").Value, "").Trim
                    DokumentenID = IntegerNotDBNull(ParentDATENDataset.Fields("ID").Value, 0)
                    Indexname = StringNOTDBNull(ParentDATENDataset.Fields("IxName").Value, "").Trim

                    ' An empty master number is accepted only for the MAND area; for every other
                    ' area the document block is skipped.
                    If Not (DokumentMasterNr = "" And DokumentBereich <> "MAND") Then

                        MasterExistsinBP = False

                        ' The master record the document belongs to is located per area; if it
                        ' cannot be found, the row is still inserted, only without CSDATA.
                        Select Case DokumentBereich
                            Case "ART"
                                ' A new dataset is created for each document and stored in the
                                ' shared BPMasterTabelle, which is then passed to the document
                                ' component.
                                BPMasterTabelle = BPapp.DataSetInfos.Item("Artikel").CreateDataSet
                                BPMasterTabelle.First()
                                BPMasterTabelle.Indices("Nr").Select()
                                BPMasterTabelle.SetKey()
                                BPMasterTabelle.Fields("ArtNr").AsString = DokumentMasterNr

                                If BPMasterTabelle.GotoKey = False Then
                                    '' kein Master vorhanden, Dokument kann nicht gespeichert werden.
                                    Protokoll.WriteEntry("Zum Dokument: " & StringNOTDBNull(ParentDATENDataset.Fields("DSINFO").Value, "") & " wurde der Artikel: " & DokumentMasterNr & " nicht gefunden", Enumlog.Common)
                                    GoTo skipping
                                End If
                                MasterExistsinBP = True
                            Case "ADR"
                                BPMasterTabelle = BPapp.DataSetInfos.Item("Adressen").CreateDataSet
                                BPMasterTabelle.First()
                                BPMasterTabelle.Indices("Nr").Select()
                                BPMasterTabelle.SetKey()
                                BPMasterTabelle.Fields("AdrNR").AsString = DokumentMasterNr

                                If BPMasterTabelle.GotoKey = False Then
                                    Protokoll.WriteEntry("Zum Dokument: " & StringNOTDBNull(ParentDATENDataset.Fields("DSINFO").Value, "") & " wurde die Adresse: " & DokumentMasterNr & " nicht gefunden", Enumlog.Common)
                                    GoTo skipping
                                End If
                                MasterExistsinBP = True
                            Case "VOG"
                                '' Das Dokument ist ein Vorgangsdokument
                                If Indexname = "" Then
                                    Protokoll.WriteErrorEntry("Es soll das Dokument mit der ID: " & DokumentenID & " gespeichert werden - der Vorgang dazu kann nicht erkannt werden: " & DokumentMasterNr)
                                    GoTo skipping
                                End If
                                ' Only documents indexed by AUFTRNR can be matched to a Vorgang;
                                ' any other index name skips the content.
                                If Not Indexname.ToUpper = "AUFTRNR" Then
                                    Protokoll.WriteErrorEntry("Es soll das Dokument mit der ID: " & DokumentenID & " gespeichert werden - der Vorgang dazu kann nicht erkannt werden: " & DokumentMasterNr & " Indexname: " & Indexname)
                                    GoTo skipping
                                End If
                                BPMasterTabelle = BPapp.DataSetInfos.Item("Vorgang").CreateDataSet
                                BPMasterTabelle.First()
                                BPMasterTabelle.Indices("AUFTRNR").Select()
                                BPMasterTabelle.SetKey()
                                BPMasterTabelle.Fields("AUFTRNR").AsString = DokumentMasterNr
                                ' Only the first key field is used, so GotoKey searches by AUFTRNR
                                ' alone.
                                BPMasterTabelle.KeyFieldCount = 1
                                If BPMasterTabelle.GotoKey = False Then
                                    Protokoll.WriteEntry("Zum Dokument: " & StringNOTDBNull(ParentDATENDataset.Fields("DSINFO").Value, "") & " wurde der Vorgang: " & DokumentMasterNr & " nicht gefunden", Enumlog.Common)
                                    GoTo skipping
                                End If
                                MasterExistsinBP = True
                            Case "MAND"
                                ' For MAND the first record of the MANDANT dataset serves as
                                ' master; no key search is done.
                                BPMasterTabelle = BPapp.DataSetInfos.Item("MANDANT").CreateDataSet
                                BPMasterTabelle.First()
                                MasterExistsinBP = True

                            Case Else
                                Protokoll.WriteErrorEntry("Dokument extrahieren: Zum Bereich: " & DokumentBereich & " können keine Dokumente eingelesen werden.")
                                GoTo skipping

                        End Select

                        If MasterExistsinBP Then
                            '' lokale Temp Datei für die Dokumentdaten
                            TempfileName = TempOrdner & "\BPDatei"
                            Zufallszahl = Zufall.Next(1000, 100000)
                            TempfileName = TempfileName & Zufallszahl.ToString
                            ' The file name ends with the value of Ext, so the exported file keeps
                            ' the document's extension.
                            TempfileName = TempfileName & StringNOTDBNull(ParentDATENDataset.Fields("Ext").Value, "")

                            ' An existing file with the same name is removed first; if that fails,
                            ' the document content is skipped rather than reading an older file.
                            If IO.File.Exists(TempfileName) = True Then
                                Try
                                    Kill(TempfileName)
                                Catch ex As Exception
                                    Meldung = "Die Datei: " & TempfileName & " konnte nicht gelöscht werden." & ex.Message
                                    Protokoll.WriteErrorEntry("Dokument speichern: " & Meldung)
                                    GoTo skipping
                                End Try
                            End If

                            ' The document component is bound to the master record and then
                            ' positioned on the document ID; the content is exported only when
                            ' that ID is found.
                            DComponent = BPapp.GetSpecialObject(SpecialObjects.SPObjDocCom2)
                            DComponent.InitDB(BPMasterTabelle) ' der Master-Datensatz, auf den sich das Dokument bezieht

                            DComponent.DataSet.Indices("ID").Select()
                            DComponent.DataSet.SetKey()
                            DComponent.DataSet.KeyFieldCount = 1
                            DComponent.DataSet.Fields("ID").AsInteger = DokumentenID
                            If DComponent.DataSet.GotoKey Then
                                Try
                                    DComponent.GetDokData(TempfileName)
                                Catch ex As Exception
                                    If Not IsNothing(Protokoll) Then
                                        Protokoll.WriteErrorEntry("Ein Fehler ist aufgetreten beim Versuch ein Dokument zu laden. DokumentID: " & DokumentenID.ToString & " Dokumentbereich: " & DokumentBereich & " MasterID: " & DokumentMasterNr & " Fehler: " & ex.Message)
                                    End If
                                End Try

                                Try
                                    BinaryContent = ConvertImage2ByteArray(TempfileName)
                                    ' A load failure above leaves the file missing, which makes
                                    ' this read fail; the row is then inserted without CSDATA.
                                    InsertHashtable.Add("CSDATA", BinaryContent)
                                Catch ex As Exception
                                    Protokoll.WriteEntry("Dokument: Binärdatei konnte nicht verarbeitet werden: " & TempfileName & " " & ex.Message, Enumlog.Common)
                                End Try

                                Try
                                    BinaryContent = Nothing
                                Catch ex As Exception
                                End Try

                                If IO.File.Exists(TempfileName) = True Then
                                    Try
                                        Kill(TempfileName)
                                    Catch ex As Exception
                                        Meldung = "Die Datei: " & TempfileName & " konnte nicht gelöscht werden." & ex.Message
                                        Protokoll.WriteErrorEntry("Dokument speichern: " & Meldung)
                                    End Try
                                End If
                            End If
                        End If
                    End If
                End If
' Every record that is not skipped as unchanged arrives here, including documents whose master was
' not found.
skipping:
                '' Felder für die SEL Tabelle und die VK Tabellen aus dem InsertHashtable herausnehmen
                RemoveHash.Clear()
                SELHash.Clear()
                VKHash.Clear()
                For Each SELEintrag As DictionaryEntry In InsertHashtable
                    ' Columns whose names start with SEL1 to SEL9 are moved out of the main insert
                    ' into SELHash, for the separate SEL table.
                    If SELEintrag.Key.ToString.ToUpper.StartsWith("SEL1") Or SELEintrag.Key.ToString.ToUpper.StartsWith("SEL2") Or SELEintrag.Key.ToString.ToUpper.StartsWith("SEL3") Or SELEintrag.Key.ToString.ToUpper.StartsWith("SEL4") Or SELEintrag.Key.ToString.ToUpper.StartsWith("SEL5") Or SELEintrag.Key.ToString.ToUpper.StartsWith("SEL6") Or SELEintrag.Key.ToString.ToUpper.StartsWith("SEL7") Or SELEintrag.Key.ToString.ToUpper.StartsWith("SEL8") Or SELEintrag.Key.ToString.ToUpper.StartsWith("SEL9") Then
                        SELHash.Add(SELEintrag.Key, SELEintrag.Value)
                        RemoveHash.Add(SELEintrag.Key.ToString)
                    End If
                Next
                For Each Schluessel In RemoveHash
                    InsertHashtable.Remove(Schluessel)
                Next
                RemoveHash.Clear()
                ' Price columns of ARTIKEL are moved to VKHash with upper-case keys. Numbers are
                ' tried from 50 down, so "VK12_PREIS" matches VK12 and not VK1, since VK12 comes
                ' first in the descending order.
                If AktuelleTabelleINSQLite = "ARTIKEL" Then
                    For Each VKEintrag As DictionaryEntry In InsertHashtable
                        For VKNummer As Integer = 50 To 0 Step -1
                            If VKEintrag.Key.ToString.ToUpper.StartsWith("VK" & VKNummer.ToString) Then
                                VKHash.Add(VKEintrag.Key.ToString.ToUpper, VKEintrag.Value)
                                RemoveHash.Add(VKEintrag.Key.ToString)
                                Exit For
                            End If
                        Next
                    Next
                End If
                ' For BARCODES the ID column is not written into the SQLite table.
                If AktuelleTabelleINSQLite = "BARCODES" Then
                    RemoveHash.Add("ID")
                End If
                For Each Schluessel In RemoveHash
                    InsertHashtable.Remove(Schluessel)
                Next

                Try
                    ' A failed insert is only logged; the CSID read-back below then finds no row,
                    ' so no side rows are written for this record.
                    SQLiteSQL_UpdateOrInsert_Hash(SQLiteUorI_ENUM.INSERT, AktuelleTabelleINSQLite, InsertHashtable, "")
                Catch ex As Exception
                    Protokoll.WriteErrorEntry("Fehler beim Posten des SQL Befehls: " & ex.Message)
                End Try

                ' CSID is not part of the insert, so it is read back through the CSPARENTID and
                ' CSIDFORCHILD pair of the row just written.
                AusgewaehlteFelder = "Select CSID from '" & AktuelleTabelleINSQLite & "' where CSPARENTID = " & CSParentID.ToString & " and CSIDFORCHILD = " & CSIDFORCHILD.ToString & ";"
                CSIDLöschwert = SQLiteGetOneIntegerValue(AusgewaehlteFelder, 0, Nothing)
                ' 0 means the inserted row was not found, and the SEL and VK rows are then not
                ' written.
                If Not CSIDLöschwert = 0 Then

                    If SELHash.Count > 0 Then
                        ' CSID links the SEL row to its main row; the mirror pass and the update
                        ' path delete side rows by this value.
                        SELHash.Add("CSID", CSIDLöschwert)
                        Try
                            SQLiteSQL_UpdateOrInsert_Hash(SQLiteUorI_ENUM.INSERT, AktuelleTabelleINSQLite & "SEL", SELHash, "")
                        Catch ex As Exception
                            Protokoll.WriteErrorEntry("Fehler beim Posten des SQL Befehls: " & ex.Message)
                        End Try
                    End If

                    If AktuelleTabelleINSQLite = "ARTIKEL" Then
                        '' Die VK Preise werden je Preisspalte in eine eigene Tabelle geschrieben
                        RemoveHash.Clear()
                        ' One row goes to ARTIKELVKn for every price group that has a VKn_PREIS
                        ' key. Groups run from 50 down, so the keys of VK12 are already removed
                        ' from VKHash when VK1 later collects every key starting with "VK1".
                        For ArtikelVKNummer As Integer = 50 To 0 Step -1
                            If (VKHash.ContainsKey("VK" & ArtikelVKNummer.ToString & "_PREIS")) Then
                                ' SELHash is reused for each price group and is cleared before
                                ' that group's keys are collected.
                                SELHash.Clear()
                                For Each RowOfLine As DictionaryEntry In VKHash
                                    Schluessel = RowOfLine.Key.ToString
                                    If Schluessel.StartsWith("VK" & ArtikelVKNummer.ToString) Then
                                        SELHash.Add(RowOfLine.Key, RowOfLine.Value)
                                        RemoveHash.Add(RowOfLine.Key.ToString)
                                    End If
                                Next

                                SELHash.Add("CSID", CSIDLöschwert)

                                Try
                                    SQLiteSQL_UpdateOrInsert_Hash(SQLiteUorI_ENUM.INSERT, AktuelleTabelleINSQLite & "VK" & ArtikelVKNummer.ToString, SELHash, "")
                                Catch ex As Exception
                                    Protokoll.WriteErrorEntry("Fehler beim Posten des SQL Befehls für VKPreise: " & ex.Message)
                                End Try

                                '' erst nach den DB Writes die keys aus dem hash entfernen
                                For Each Schluessel In RemoveHash
                                    ' Removing only after the enumeration avoids changing VKHash
                                    ' while iterating it. RemoveHash keeps the keys of earlier
                                    ' groups, and removing them again has no effect.
                                    VKHash.Remove(Schluessel)
                                Next
                            End If
                        Next
                    End If
                End If
' Unchanged records jump here directly, which skips both their insertion and their nested tables.
BadDBKeyExit:
                If BadDBKey = False Then
                    '' nested Tabellen des aktuellen Datensatzes rekursiv auslesen
                    For Each NestedDataset As AutoDataSet In ParentDATENDataset.NestedDataSets
                        If Not BPSQLiteDatenAuslesen(Aufruftabelle & "/" & NestedDataset.Name, ParentDATENDataset, ParentDATENDataset.NestedDataSets.Item(NestedDataset.Name), NeueCSIDFORCHILD, 0, worker) Then
                            Protokoll.WriteEntry("Der Aufruf der Nested Tabelle wurde nicht mit OK zurückgegeben. Weitere Nested Tabellen werden nicht mehr aufgerufen: " & Aufruftabelle & "/" & NestedDataset.Name, Enumlog.Common)
                            GoTo NächsterDatensatz
                        End If
                    Next
                End If
NächsterDatensatz:
                ' Cancellation is checked only at main-table level between records, so the nested
                ' tables of the current record are completed first.
                If worker.CancellationPending And IstHaupttabelle Then
                    If worker.CancellationPending Then
                        Protokoll.WriteEntry("BPSQLiteDatenAuslesen: Abbruch wurde geklickt - Cancel ird ausgeführt.", Enumlog.Common)
                    End If
                    GoTo Abbruch
                End If

                ' Demo limit example: with 25 records, CInt(2.5) rounds to 2, so reading stops
                ' after the second record. With 2000 records it stops at 100, and it also stops
                ' once the SQLite table holds 100 rows.
                If mdlVerschlüsselung.CSProgrammLizenz.IST_DEMOVERSION Then
                    If StatusZählerAnzahlEinträgeInZielDatei >= CInt(AnzahlDatensätzeDerTabelle / 10) Or StatusZählerAnzahlEinträgeInZielDatei >= 100 Then
                        Meldung = "In der Demo Version werden nur wenige Datensätze in die SQLite Datenbanktabellen übernommen. Hier wird abgebrochen."
                        Protokoll.WriteEntry(Meldung, Enumlog.Common)
                        ' The jump leaves the record loop; the mirror pass still runs for what has
                        ' been read so far.
                        GoTo MirrorPruefung
                    End If
                    If SQLiteGetRecordcount(AktuelleTabelleINSQLite, "") >= 100 Then
                        Meldung = "In der Demo Version werden nur wenige Datensätze in die SQLite Datenbanktabellen übernommen. Hier wird abgebrochen."
                        Protokoll.WriteEntry(Meldung, Enumlog.Common)
                        GoTo MirrorPruefung
                    End If
                End If

                ' Counter carries the number of records visited so far, so the bar advances once
                ' per main-table record.
                If IstHaupttabelle Then
                    BGWProgressData.Art = BGWProgressArt.FORTSCHRITTSANZEIGE
                    BGWProgressData.Rekordanzahl = AnzahlDatensätzeDerTabelle
                    BGWProgressData.Counter = StatusZählerAnzahlEinträgeInZielDatei
                    worker.ReportProgress(0, BGWProgressData)
                End If

                ' Advances the cursor; once the dataset reports Eof the loop ends and the mirror
                ' pass follows.
                ParentDATENDataset.Next()
            End While
        End If

' The mirror pass runs after reading whether the loop finished, hit the demo limit or had no
' records; only the jumps to Fertig and Abbruch bypass it.
MirrorPruefung:
        '' Mirror: Datensätze, die es in büro+ nicht mehr gibt, werden aus der SQLite Tabelle entfernt.
        If OptionMirror = False Then
            Protokoll.WriteEntry("Mirror ist nicht aktiv - es wird nicht geprüft, ob die ausgelesenen Tabellen evtl. mehr Datensätze enthalten als aktuell im büro+ sind.", Enumlog.Common)
        ElseIf Not IDExist Then
            ' Nested tables always end here when the mirror option is on, because IDExist is never
            ' set for them.
            Protokoll.WriteEntry("Mirror ist aktiv, aber diese Tabelle hat keinen ID Wert - wurde daher ohnehin komplett neu eingelesen - ein Prüfen, welche Datensätze es nicht mehr gibt ist somit überflüssig.", Enumlog.Common)
        Else
            ' Without date fields the table was emptied and refilled, so nothing stale can remain;
            ' only append-only tables still need the check.
            If (LtzAendExist = False) And (AENDDATExist = False) Then
                '' Tabellen ohne Datumsfelder wurden komplett neu eingelesen, eine Prüfung ist daher unnötig.
                If NieGeleerteTabellenHash.Contains(AktuellerBPTabellenname) Then
                    Protokoll.WriteEntry("Sonderfall Tabelle: " & AktuellerBPTabellenname & " Mirror wird geprüft.", Enumlog.Common)
                Else
                    Protokoll.WriteEntry("Bei dieser Tabelle wurden alle Datensätze zunächst gelöscht und neu eingelesen. Ein Mirror kann es hier nicht geben.", Enumlog.Common)
                    GoTo Fertig
                End If
            End If

            If IstHaupttabelle = False Then
                Protokoll.WriteEntry("Keine Haupttabelle (sondern nested), die aktuell bearbeitet wird, daher wird die ID Prüfung hier übersprungen.", Enumlog.Common)
            Else
                ' Only the ID is acquired, and position 0 of every row returned below holds it.
                FieldCount = ParentDATENDataset.AcquireFieldList("ID:Integer,ID:Integer")

                GelesenImBlock = 0
                BlockZaehler = 0
                ZeigerHash.Clear()
                ' The range is removed so that every büro+ ID is collected; with the LtzAend range
                ' still applied, all unchanged records would look deleted.
                If ParentDATENDataset.IsRanged = True Then
                    ParentDATENDataset.CancelRange()
                End If
                ParentDATENDataset.First()

                BGWProgressData.Art = BGWProgressArt.BERECHNUNG
                BGWProgressData.Rekordanzahl = ParentDATENDataset.RecordCount
                worker.ReportProgress(0, BGWProgressData)

                Do
                    '' Alle IDs in Blöcken der Größe BlockSizeAusleseInternOffset einlesen.
                    IDBlock = ParentDATENDataset.ReadFieldListValuesChunk(FieldCount, BlockSizeAusleseInternOffset, GelesenImBlock)
                    If GelesenImBlock = 0 Then
                        Exit Do
                    End If
                    For Zaehler = 0 To GelesenImBlock - 1
                        AktuellerZeiger = CType(IDBlock.GetValue(Zaehler), Object())(0) '' ID Wert ist Index Null
                        ZeigerHash.Add(AktuellerZeiger)
                    Next

                    BGWProgressData.Art = BGWProgressArt.FORTSCHRITTSANZEIGE
                    BGWProgressData.Rekordanzahl = ParentDATENDataset.RecordCount
                    ' Example: the third block with 4000 rows gives 2 * 10000 + 4000 = 24000.
                    BGWProgressData.Counter = BlockZaehler * BlockSizeAusleseInternOffset + GelesenImBlock
                    worker.ReportProgress(0, BGWProgressData)
                    BlockZaehler = BlockZaehler + 1
                Loop

                ' Every ID stored in SQLite is compared against the set of büro+ IDs; the ones
                ' missing there are collected for deletion.
                SQLStatement = "Select ID from " & AktuelleTabelleINSQLite & ";"
                SQLiteFillDataset("ALLEIDS", 123, "", SQLStatement, "", Nothing, Nothing)
                NichtmehrvorhandeneZeigerHASH.Clear()

                BGWProgressData.Art = BGWProgressArt.BERECHNUNG
                BGWProgressData.Rekordanzahl = SQLiteDataset.Tables("ALLEIDS").Rows.Count
                worker.ReportProgress(0, BGWProgressData)

                Zaehler = 0
                For Each SQLiteIDZeile In SQLiteDataset.Tables("ALLEIDS").Rows
                    If Not ZeigerHash.Contains(CLng(SQLiteIDZeile("ID"))) Then
                        NichtmehrvorhandeneZeigerHASH.Add(CLng(SQLiteIDZeile("ID")))
                    End If
                    Zaehler = Zaehler + 1
                    ' Progress is reported every 100 rows to keep ReportProgress calls few on
                    ' large tables.
                    If Zaehler Mod 100 = 0 Then
                        BGWProgressData.Art = BGWProgressArt.FORTSCHRITTSANZEIGE
                        BGWProgressData.Rekordanzahl = ParentDATENDataset.RecordCount
                        BGWProgressData.Counter = Zaehler
                        worker.ReportProgress(0, BGWProgressData)
                    End If
                Next

                BGWProgressData.Art = BGWProgressArt.FORTSCHRITTSANZEIGE
                BGWProgressData.Rekordanzahl = ParentDATENDataset.RecordCount
                BGWProgressData.Counter = Zaehler
                worker.ReportProgress(0, BGWProgressData)

                If NichtmehrvorhandeneZeigerHASH.Count = 0 Then
                    Protokoll.WriteEntry("Es wurden in der SQLite Datenbanktabelle keine Einträge gefunden, die es nicht auch im büro+ gibt.", Enumlog.Common)
                Else
                    For Each NichtmehrvorhandeneID As Long In NichtmehrvorhandeneZeigerHASH
                        ' The CSID is fetched before the row is deleted, because it is the only
                        ' link to the SEL and VK side rows.
                        SQLStatement = "Select CSID from '" & AktuelleTabelleINSQLite & "' where id=" & NichtmehrvorhandeneID.ToString & ";"
                        CSIDLöschwert = SQLiteGetOneIntegerValue(SQLStatement, 0, Nothing)

                        SQLStatement = "delete from " & AktuelleTabelleINSQLite & " where id=" & NichtmehrvorhandeneID.ToString & ";"
                        SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)

                        ' A CSID of 0 means no row was found, and no side rows are touched.
                        If CSIDLöschwert > 0 Then
                            If SQLiteExistsTable(AktuelleTabelleINSQLite & "SEL") Then
                                SQLStatement = "delete from '" & AktuelleTabelleINSQLite & "SEL' where csid=" & CSIDLöschwert.ToString & ";"
                                SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
                            End If

                            If AktuelleTabelleINSQLite = "ARTIKEL" Then
                                For Artikelvk As Integer = 50 To 0 Step -1
                                    If SQLiteExistsTable(AktuelleTabelleINSQLite & "VK" & Artikelvk.ToString) Then
                                        SQLStatement = "delete from '" & AktuelleTabelleINSQLite & "VK" & Artikelvk.ToString & "' where csid=" & CSIDLöschwert.ToString & ";"
                                        SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
                                    End If
                                Next
                            End If
                        End If
                    Next

                    '' Datensätze der Nested Tabellen, deren Parent nicht mehr existiert, werden entfernt.
                    AusgewaehlteFelder = "SELECT * FROM sqlite_master where type='table' and name<>'sqlite_sequence'"
                    ' All tables are loaded so that nested tables of the current table can be
                    ' found by name prefix.
                    SQLiteFillDataset("ALLETABELLEN", 28, "", AusgewaehlteFelder, "", Nothing, Nothing)

                    For Each AktuelleTabellenzeile As DataRow In SQLiteDataset.Tables("ALLETABELLEN").Rows
                        AktuelleTabelleinnerhalbderSQLiteDB = AktuelleTabellenzeile("Name").ToString

                        ' A non-zero underscore count marks a nested table. Example:
                        ' "VORGANG_POSITION_AUFTRAG" has parent "VORGANG_POSITION", and its rows
                        ' whose csparentid no longer appears as a csidforchild there are deleted.
                        ' Names without an underscore, such as ARTIKELSEL or ARTIKELVK1, are left
                        ' alone.
                        If AktuelleTabelleinnerhalbderSQLiteDB.StartsWith(AktuelleTabelleINSQLite) Then
                            If CountChars(AktuelleTabelleinnerhalbderSQLiteDB, "_") Then
                                ParentTabellenname = Strings.Left(AktuelleTabelleinnerhalbderSQLiteDB, InStrRev(AktuelleTabelleinnerhalbderSQLiteDB, "_") - 1)
                                ChildTabellenname = AktuelleTabelleinnerhalbderSQLiteDB
                                AusgewaehlteFelder = "delete from " & ChildTabellenname & " where " & ChildTabellenname & ".csparentid not in (select csidforchild from " & ParentTabellenname & ");"
                                SQLiteExecuteSQLNonQuery(AusgewaehlteFelder, Nothing)
                            End If
                        End If
                    Next
                End If
            End If
        End If

' Normal end, also reached when a table has no acquire string or no valid fields.
Fertig:
        BPSQLiteDatenAuslesen = True
        Exit Function
' Reached only when the user cancelled during the main table; the caller then knows the run was
' not completed.
Abbruch:
        BPSQLiteDatenAuslesen = False
    End Function

End Class
