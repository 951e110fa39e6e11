Imports BpNT
Imports System.Data.SQLite

Partial Public Class FrmHauptform
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the missing SQLite columns for one dataset of the backup and rebuilds its acquire
    ''' string and field positions. It writes descriptions, types and lengths to
    ''' CS_FELDBEZEICHNUNGEN, creates the standard indexes for top-level tables, then calls itself
    ''' for every nested dataset.
    ''' </summary>
    Public Function BPSQLITEFelderAnlegen(Aufruftabelle As String, Welches_Dataset As BpNT.AutoDataSetInfo) As Boolean
        'Diese funktion muss rekursiv aufgerufen werden

        Dim AlleFelder As New List(Of String)

        Dim AlleAkquiriertenFelder As String = ""

        Dim FeldLfNr As Integer
        Dim ExistingCSID As Integer = 0

        Dim FieldInfo As String
        Dim BP_Tabname As String = ""

        Dim SQLStatement As String = ""

        Dim KeinArrayIndex As Boolean = False
        Dim BPTabname_Mainname As String

        Dim z As Integer = 0
        Dim BPFieldname As String
        Dim FBFieldname As String

        Dim DieseTabellenFelder As New HashSet(Of String)

        Dim SelektionFields As New List(Of String)

        'Struktur der neuen Hashtabelle SQLTabNameBPFeldname_Platzierung_Hash
        ' Enthält:
        ' Tabellen- und Feldname , dann die Akquisereihenfolge für die Datenbankinhalte.
        ' Der Key enthält alle großgeschrieben und mit "." seperiert und als Seperator wird wieder ":" verwendet
        ' SQLTabNameBPFeldname_Platzierung_Hash.add((TabellentypName:FBFeldname), Feldlaufnummer)


        Dim SchlüsselfeldschonInDB As Boolean = False

        'der neue Teil enthält allte Fehder Key der Feldname (Fremdsprache mit . seperiert), Value der (deutsche) Beschreibung
        Dim BP_Field_descriptions_Hash As New Hashtable

        'der neue Teil enthält allte Fehder Key der Feldname (Fremdsprache mit . seperiert), Value der Feldtyp (Deutsch)
        Dim BP_Field_Fieldtype_Hash As New Hashtable
        'der neue Teil enthält allte Fehder Key der Feldname (Fremdsprache mit . seperiert), Value der Feldlänge
        Dim BP_Field_Fieldsize_Hash As New Hashtable


        'Für die Fortschrittsanzeige
        Dim Feldzaehler As Integer

        'Für die Anzahl VK Felder und Preise in artikeln
        Dim AnzahlVKFelder As Integer

        ' The only explicit result is True, at the end.
        BPSQLITEFelderAnlegen = False

        'Im Ersten Schritt werden alle Felder verarbeitet
        ' danach werdeen die anderen Subtables der Tabelle verabreitet

        ' Setzen der FeldVariablen.

        'AktuelleTabelle ist Welches_Dataset.Name

        Aufruftabelle = Aufruftabelle.Replace("/", "_")

        ' Tabellennamen umwandeln

        BP_Tabname = Aufruftabelle.ToUpper

        ' das erste Array zwischenspeichern, um zu sehen, ob es das MainTable Array ist oder nicht


        If Not BP_Tabname.Contains("_") Then
            ' No underscore means a top-level dataset, because nested names arrive joined with "/"
            ' and are turned into "_" above. A top-level name that itself contains "_" would be
            ' treated as nested.
            KeinArrayIndex = True
            ' Tabelllenname ohne Fremdsprache -> anderer Tabanem
            BPTabname_Mainname = BP_Tabname
        Else
            KeinArrayIndex = False
            ' The part before the first underscore, e.g. "DOKUMENTE_MOB" -> "DOKUMENTE".
            ' Descriptions of nested sets are stored under this main name.
            BPTabname_Mainname = Strings.Left(BP_Tabname, InStr(BP_Tabname, "_") - 1)
        End If


        ' ZWISCHENSTRUKTUR wird geleert
        '--------------------------------

        AlleFelder = SQLiteGetFieldnames(BP_Tabname, Nothing)

        ' Felder aus der ersten Selektions in die ZwischenVariable kopieren

        If SQLiteExistsTable(BP_Tabname & "SEL") Then
            ' The SEL columns live in a separate table. They are merged here so one existence
            ' check covers both tables. That check is a case-sensitive List.Contains against the
            ' upper-case column name.
            SelektionFields = SQLiteGetFieldnames(BP_Tabname & "SEL", Nothing)
            AlleFelder.AddRange(SelektionFields)
        End If

        ' Spezialteil für artikelvKs
        If BP_Tabname.ToUpper = "ARTIKEL" Then

            ' ARTIKEL prices are spread over the tables ARTIKELVK0 to ARTIKELVK50. The columns of
            ' every one that exists join the existence check.
            For AnzahlVKFelder = 50 To 0 Step -1
                If SQLiteExistsTable(BP_Tabname & "VK" & AnzahlVKFelder.ToString) Then

                    SelektionFields.Clear()
                    SelektionFields = SQLiteGetFieldnames(BP_Tabname & "VK" & AnzahlVKFelder.ToString, Nothing)
                    AlleFelder.AddRange(SelektionFields)

                End If
            Next
        End If


        ' in und Sortstring ebenfalls leeren
        '------------------------------------

        If SQLTabname_Acquirestring_Hash.ContainsKey(BP_Tabname) Then
            ' Removed so the Add after the field loop does not throw when the same table is
            ' processed again. If no field of the dataset has an acquire type, the table is left
            ' with no acquire string.
            SQLTabname_Acquirestring_Hash.Remove(BP_Tabname)
        End If

        ' die bestehenden Fieldnames löschen, die für die aktuelle Enhälter sind.
        'Dann die existierenden Enhalte löschen, da die neuen Daten sonst nicht kommen. 

        For Each FirstEntry As DictionaryEntry In SQLTabNameBPFeldname_Platzierung_Hash
            ' oldstring enthält den kompletten Namen inkl. Tabellenname
            If FirstEntry.Key.ToString.StartsWith(BP_Tabname & ":") Then
                ' kompletter Name hinzufügen
                DieseTabellenFelder.Add(FirstEntry.Key.ToString)
            End If
        Next

        If DieseTabellenFelder.Count > 0 Then
            ' Matching keys are gathered first and removed here because a Hashtable cannot be
            ' changed while it is being enumerated. The prefix ends in ":", so "ARTIKEL:" never
            ' matches the keys of "ARTIKEL_X".
            For Each x In DieseTabellenFelder
                SQLTabNameBPFeldname_Platzierung_Hash.Remove(x)
            Next
        End If

        ' Spalten Einträge für die akquistions-Liste
        'Zählvariable setzen, für korrekten Akquisespaltenauftrag
        FeldLfNr = 0

        'Alle Einträge mit Infos auf Null setzen
        '--------------------------------------

        BP_Field_descriptions_Hash.Clear()
        BP_Field_Fieldtype_Hash.Clear()
        BP_Field_Fieldsize_Hash.Clear()

        ' These are form controls changed directly, so this method has to run on the UI thread.
        TxtAuslesenAnzahlFelder.Text = Welches_Dataset.Fields.Count.ToString
        TxtAuslesenAnzahlDatensätze.Text = Welches_Dataset.Fields.Count.ToString
        TxtAuslesenAnzahlDatensatzcounter.Text = "0"

        TxtAuslesenTabelle.Text = Aufruftabelle
        LblAuslesenAnzahlDatensätze.Text = "Anzahl Felder"
        PBarTabellenfortschritt.Value = 0
        PBarTabellenfortschritt.Maximum = Welches_Dataset.Fields.Count


        ' Felder Durchgehen

        For Each BP_Dataset_Field As BpNT.IAutoFieldInfo In Welches_Dataset.Fields

            ' Feldname aufbereitet is HalleinesPunktnotation, erst 51 dann 501

            BPFieldname = BP_Dataset_Field.Name
            ' The column name uses underscores for dots and is upper case, e.g. "Sel1.Name" ->
            ' "SEL1_NAME". Two fields that map to the same name make the Add to the type table
            ' throw.
            FBFieldname = BPFieldname.Replace(".", "_").ToUpper
            SQLStatement = ""

            ' unterschied für sel1 und vkX -felder; dies wird in der Tablellennanemvariable zusammengebaut

            If BPFieldname.ToUpper.StartsWith("SEL1") Or
                    BPFieldname.ToUpper.StartsWith("SEL2") Or
                    BPFieldname.ToUpper.StartsWith("SEL3") Or
                    BPFieldname.ToUpper.StartsWith("SEL4") Or
                    BPFieldname.ToUpper.StartsWith("SEL5") Or
                    BPFieldname.ToUpper.StartsWith("SEL6") Or
                    BPFieldname.ToUpper.StartsWith("SEL7") Or
                    BPFieldname.ToUpper.StartsWith("SEL8") Or
                    BPFieldname.ToUpper.StartsWith("SEL9") Then
                ' Sel-Tabelle als Ziel
                SQLStatement = "Alter Table '" & BP_Tabname & "SEL" & "' "

            Else
                'Standard bzw. VK Sonderfall
                '--------------------------------

                If BP_Tabname.ToUpper = "ARTIKEL" Then
                    ' Counts down from 50 so the longest number wins: "VK10.Preis" also starts
                    ' with "VK1", and checking 10 before 1 sends it to ARTIKELVK10, not
                    ' ARTIKELVK1. Keep this range equal to the loops that merge the VK tables and
                    ' delete them.
                    For z = 50 To 0 Step -1
                        If BPFieldname.ToUpper.StartsWith("VK" & z.ToString) Then
                            'kein SEL-Feld
                            ' Im Artikel die Tabename dynamisch ermitteln 
                            SQLStatement = "Alter Table '" & BP_Tabname & "VK" & z.ToString & "' "
                            'Break out of the For-loop
                            Exit For
                        End If
                    Next
                End If
                ' nach dem zusätzlichen Artikelteil die Tabellenänderung ausprobieren
                If SQLStatement = "" Then
                    ' kein Eintrag bedeutet, dass es das Standard-Feld ist
                    SQLStatement = "Alter Table '" & BP_Tabname & "' "
                End If

            End If

            FieldInfo = BP_Dataset_Field.Info

            FieldInfo = FieldInfo.Replace(";", "_")

            BP_Field_Fieldtype_Hash.Add(FBFieldname, BP_Dataset_Field.FieldType.ToString)

            If BP_Dataset_Field.FieldType.ToString.ToUpper = "UNICODESTRING" Then BP_Field_Fieldsize_Hash.Add(FBFieldname, BP_Dataset_Field.Size)

            Protokoll.WriteEntry(BP_Tabname & ":" & FBFieldname & "(" & BPFieldname & ") - " & FieldInfo, 999)

            ' Unterprozedur aufrufen, die je nach Feldtyp das notwendige Feld anlegt, wenn das Feld nicht existiert, z.B. a saal mit vL
            ' Die Unterscheidung zwischen Sreing Date und Textdaten kommt erst später.
            'diese Abfarge der länge beim Insert, bzw. als memo-Feld wird für jede Akquirstruktur nur einmal gemacht.
            ' da die Textfelder dynamisch hinzukommen, bei einer festen größe muss das jedes mal gemacht werden

            ' wird benötigt für Tabellenübergreifenden abgleich bei selektionsargabe in deutsch bei fremdsprachen
            ' Es geht darum, dass der User immer den deutschen ODER den fremden Feldnamen eingeben kann 

            ' Hashtable neu aufbauen

            Select Case BP_Dataset_Field.FieldType.ToString.ToUpper
                ' A type must appear in this Select and in the acquire Select below. A type
                ' missing from either one shows a message box for every such field, and processing
                ' then goes on.
                Case "AUTOINC", "BYTE", "BYTES", "SMALLINT", "BOOLEAN", "INTEGER", "INT64"

                    ' A description is only recorded when the column is created here. Columns that
                    ' already exist get no new description row, but they still get type and size
                    ' updates below.
                    If Not AlleFelder.Contains(FBFieldname) Then
                        SQLStatement = SQLStatement & " ADD " & "'" & FBFieldname & "' " & "INTEGER;"
                        SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
                        BP_Field_descriptions_Hash.Add(FBFieldname, FieldInfo)
                    End If


                    ' This map is keyed by the upper-case column name. The map below is keyed by
                    ' the call name and the original field name, so a field can be looked up in
                    ' either form. The first entry for a key is kept.
                    If Not AlleTabellen_mitAllenFeldernFBNamenHash.ContainsKey(BP_Tabname & ":" & FBFieldname) Then AlleTabellen_mitAllenFeldernFBNamenHash.Add(BP_Tabname & ":" & FBFieldname, "INTEGER")


                    If AlleTabellen_mitAllenFeldernBPNamenHash.Contains(Aufruftabelle & ":" & BPFieldname) Then
                        ' zu was ist gemapped?
                    Else
                        AlleTabellen_mitAllenFeldernBPNamenHash.Add(Aufruftabelle & ":" & BPFieldname, BP_Dataset_Field.FieldType.ToString.ToUpper)
                    End If


                Case "UNICODESTRING", "DATETIME", "GUID", "REFNR", "STRINGLIST", "MODIFYLSN", "INSERTLSN", "STRING", "DATE", "TIME"


                    If Not AlleFelder.Contains(FBFieldname) Then
                        ' A size of 0 and DATETIME give plain TEXT; otherwise the size is written,
                        ' e.g. 40 -> TEXT(40). SQLite does not enforce the length and gives both
                        ' forms text affinity.
                        If BP_Dataset_Field.Size = 0 Or BP_Dataset_Field.FieldType.ToString.ToUpper = "DATETIME" Then
                            SQLStatement = SQLStatement & " ADD " & "'" & FBFieldname & "' " & "TEXT;"
                        Else
                            SQLStatement = SQLStatement & " ADD " & "'" & FBFieldname & "' " & "TEXT(" & BP_Dataset_Field.Size.ToString & ");"
                        End If

                        SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
                        BP_Field_descriptions_Hash.Add(FBFieldname, FieldInfo)

                    End If


                    If Not AlleTabellen_mitAllenFeldernFBNamenHash.ContainsKey(BP_Tabname & ":" & FBFieldname) Then AlleTabellen_mitAllenFeldernFBNamenHash.Add(BP_Tabname & ":" & FBFieldname, "STRING")


                    If AlleTabellen_mitAllenFeldernBPNamenHash.Contains(Aufruftabelle & ":" & BPFieldname) Then
                        ' zu was ist gemapped?
                    Else
                        AlleTabellen_mitAllenFeldernBPNamenHash.Add(Aufruftabelle & ":" & BPFieldname, BP_Dataset_Field.FieldType.ToString.ToUpper)
                    End If

                ' An INFO or HTML field gets four text columns: the base name plus RTF, HTMLMS and
                ' HTMLOS. Only the base name is checked. Whenever it exists, the three variant
                ' columns are taken to exist as well.
                Case "INFO", "HTML"
                    ' stringdaten

                    ' unterscheidung ob info-field existiert; der FBFieldname entspricht der Standardvarante des Textfeldes, der Integer bei Text einem RTF string, oder 4 weitere INteger für die html-und CSS-versionen mit posistiontext und ohne Posiotn(=browser)

                    If Not AlleFelder.Contains(FBFieldname) Then
                        ' SQLite ALTER TABLE adds one column per statement. That is why each
                        ' variant column below rebuilds the ALTER prefix before adding its own
                        ' clause.
                        SQLStatement = SQLStatement & " ADD " & "'" & FBFieldname & "' " & "TEXT;"
                        SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)

                        'RTF-Version des Feldes
                        If FBFieldname.ToUpper.StartsWith("SEL1") Or
                            FBFieldname.ToUpper.StartsWith("SEL2") Or
                            FBFieldname.ToUpper.StartsWith("SEL3") Or
                            FBFieldname.ToUpper.StartsWith("SEL4") Or
                            FBFieldname.ToUpper.StartsWith("SEL5") Or
                            FBFieldname.ToUpper.StartsWith("SEL6") Or
                            FBFieldname.ToUpper.StartsWith("SEL7") Or
                            FBFieldname.ToUpper.StartsWith("SEL8") Or
                            FBFieldname.ToUpper.StartsWith("SEL9") Then
                            ' Sel-Tabelle als Ziel
                            SQLStatement = "Alter Table '" & BP_Tabname & "SEL" & "' "

                        Else
                            'Standard bzw. VK Sonderfall
                            '--------------------------------

                            SQLStatement = "Alter Table '" & BP_Tabname & "' "

                        End If
                        SQLStatement = SQLStatement & " ADD " & "'" & FBFieldname & "RTF" & "' " & "TEXT;"
                        SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)

                        ' HTMLversion mit Absolutepositionierung
                        If FBFieldname.ToUpper.StartsWith("SEL1") Or
                            FBFieldname.ToUpper.StartsWith("SEL2") Or
                            FBFieldname.ToUpper.StartsWith("SEL3") Or
                            FBFieldname.ToUpper.StartsWith("SEL4") Or
                            FBFieldname.ToUpper.StartsWith("SEL5") Or
                            FBFieldname.ToUpper.StartsWith("SEL6") Or
                            FBFieldname.ToUpper.StartsWith("SEL7") Or
                            FBFieldname.ToUpper.StartsWith("SEL8") Or
                            FBFieldname.ToUpper.StartsWith("SEL9") Then
                            ' Sel-Tabelle als Ziel
                            SQLStatement = "Alter Table '" & BP_Tabname & "SEL" & "' "

                        Else
                            'Standard bzw. VK Sonderfall
                            '--------------------------------

                            SQLStatement = "Alter Table '" & BP_Tabname & "' "

                        End If
                        SQLStatement = SQLStatement & " ADD " & "'" & FBFieldname & "HTMLMS" & "' " & "TEXT;"
                        SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)

                        ' Offsetversion für MailSysteme 
                        If FBFieldname.ToUpper.StartsWith("SEL1") Or
                            FBFieldname.ToUpper.StartsWith("SEL2") Or
                            FBFieldname.ToUpper.StartsWith("SEL3") Or
                            FBFieldname.ToUpper.StartsWith("SEL4") Or
                            FBFieldname.ToUpper.StartsWith("SEL5") Or
                            FBFieldname.ToUpper.StartsWith("SEL6") Or
                            FBFieldname.ToUpper.StartsWith("SEL7") Or
                            FBFieldname.ToUpper.StartsWith("SEL8") Or
                            FBFieldname.ToUpper.StartsWith("SEL9") Then
                            ' Sel-Tabelle als Ziel
                            SQLStatement = "Alter Table '" & BP_Tabname & "SEL" & "' "

                        Else
                            'Standard bzw. VK Sonderfall
                            '--------------------------------

                            SQLStatement = "Alter Table '" & BP_Tabname & "' "

                        End If
                        SQLStatement = SQLStatement & " ADD " & "'" & FBFieldname & "HTMLOS" & "' " & "TEXT;"
                        SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)


                        BP_Field_descriptions_Hash.Add(FBFieldname, FieldInfo)
                        BP_Field_descriptions_Hash.Add(FBFieldname & "RTF", FieldInfo)
                        BP_Field_descriptions_Hash.Add(FBFieldname & "HTMLMS", FieldInfo)
                        BP_Field_descriptions_Hash.Add(FBFieldname & "HTMLOS", FieldInfo)


                    End If


                    If Not AlleTabellen_mitAllenFeldernFBNamenHash.ContainsKey(BP_Tabname & ":" & FBFieldname) Then AlleTabellen_mitAllenFeldernFBNamenHash.Add(BP_Tabname & ":" & FBFieldname, "INFO")


                    If Not AlleTabellen_mitAllenFeldernBPNamenHash.Contains(Aufruftabelle & ":" & BPFieldname) Then
                        ' zu was ist gemapped?
                        AlleTabellen_mitAllenFeldernBPNamenHash.Add(Aufruftabelle & ":" & BPFieldname, BP_Dataset_Field.FieldType.ToString.ToUpper)
                    End If

                    ' Types for the variant columns are added even when the columns already
                    ' existed. This lets the type update below reach their description rows as
                    ' well.
                    If Not BP_Field_Fieldtype_Hash.ContainsKey(FBFieldname & "RTF") Then BP_Field_Fieldtype_Hash.Add(FBFieldname & "RTF", "Info")
                    If Not BP_Field_Fieldtype_Hash.ContainsKey(FBFieldname & "HTMLMS") Then BP_Field_Fieldtype_Hash.Add(FBFieldname & "HTMLMS", "Info")
                    If Not BP_Field_Fieldtype_Hash.ContainsKey(FBFieldname & "HTMLOS") Then BP_Field_Fieldtype_Hash.Add(FBFieldname & "HTMLOS", "Info")

                Case "DOUBLE", "SINGLE"

                    If Not AlleFelder.Contains(FBFieldname) Then
                        SQLStatement = SQLStatement & " ADD " & "'" & FBFieldname & "' " & "REAL;"
                        SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
                        BP_Field_descriptions_Hash.Add(FBFieldname, FieldInfo)
                    End If


                    If Not AlleTabellen_mitAllenFeldernFBNamenHash.ContainsKey(BP_Tabname & ":" & FBFieldname) Then AlleTabellen_mitAllenFeldernFBNamenHash.Add(BP_Tabname & ":" & FBFieldname, "REAL")


                    If Not AlleTabellen_mitAllenFeldernBPNamenHash.Contains(Aufruftabelle & ":" & BPFieldname) Then
                        ' zu was ist gemapped?
                        AlleTabellen_mitAllenFeldernBPNamenHash.Add(Aufruftabelle & ":" & BPFieldname, BP_Dataset_Field.FieldType.ToString.ToUpper)
                    End If

                Case "BILD"


                    If Not AlleFelder.Contains(FBFieldname) Then
                        SQLStatement = SQLStatement & " ADD " & "'" & FBFieldname & "' " & "BLOB;"
                        SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
                        BP_Field_descriptions_Hash.Add(FBFieldname, FieldInfo)
                    End If


                    If Not AlleTabellen_mitAllenFeldernFBNamenHash.ContainsKey(BP_Tabname & ":" & FBFieldname) Then AlleTabellen_mitAllenFeldernFBNamenHash.Add(BP_Tabname & ":" & FBFieldname, "BLOB")

                    If Not AlleTabellen_mitAllenFeldernBPNamenHash.Contains(Aufruftabelle & ":" & BPFieldname) Then
                        ' zu was ist gemapped?
                        AlleTabellen_mitAllenFeldernBPNamenHash.Add(Aufruftabelle & ":" & BPFieldname, BP_Dataset_Field.FieldType.ToString.ToUpper)
                    End If

                Case "ARRAY", "TABLE", "BLOB", "BLOBTABLE", "FILTERBITS"
                    ' Arrays und Blobs in Bild, Memo oder  behandelt: Historiekram, Formulare, Übersetzungen..
                Case Else
                    Meldung = "unbekannter Feldtyp entdeckt: " & BP_Dataset_Field.FieldType.ToString.ToUpper & " - Tabname: " & BP_Tabname
                    Protokoll.WriteErrorEntry(Meldung)
                    MessageBox.Show(Meldung)
            End Select


            ' This second Select builds the acquire list in the form "Name:TYPE,", e.g.
            ' "ID:INT64,Name:TEXT,LtzAend:DATETIME". FeldLfNr is the 0-based position in that
            ' list. Types in the empty branch, including BYTE and STRINGLIST, have a column but
            ' take no position.
            Select Case BP_Dataset_Field.FieldType.ToString.ToUpper
                Case "AUTOINC", "INT64"
                    AlleAkquiriertenFelder = AlleAkquiriertenFelder & BPFieldname & ":INT64,"
                    ' The key uses the unchanged field name and this table name. Hashtable.Add
                    ' throws on a duplicate, so the placement entries for this table were removed
                    ' above before this loop adds them again.
                    SQLTabNameBPFeldname_Platzierung_Hash.Add(BP_Tabname & ":" & BPFieldname, FeldLfNr)
                    FeldLfNr = FeldLfNr + 1

                Case "INTEGER", "SMALLINT"
                    AlleAkquiriertenFelder = AlleAkquiriertenFelder & BPFieldname & ":INTEGER,"
                    SQLTabNameBPFeldname_Platzierung_Hash.Add(BP_Tabname & ":" & BPFieldname, FeldLfNr)
                    FeldLfNr = FeldLfNr + 1


                Case "DATE", "DATETIME", "TIME"

                    AlleAkquiriertenFelder = AlleAkquiriertenFelder & BPFieldname & ":DATETIME,"
                    SQLTabNameBPFeldname_Platzierung_Hash.Add(BP_Tabname & ":" & BPFieldname, FeldLfNr)
                    FeldLfNr = FeldLfNr + 1
                Case "DOUBLE", "SINGLE"

                    AlleAkquiriertenFelder = AlleAkquiriertenFelder & BPFieldname & ":FLOAT,"
                    SQLTabNameBPFeldname_Platzierung_Hash.Add(BP_Tabname & ":" & BPFieldname, FeldLfNr)
                    FeldLfNr = FeldLfNr + 1

                Case "BOOLEAN"

                    AlleAkquiriertenFelder = AlleAkquiriertenFelder & BPFieldname & ":BOOLEAN,"
                    SQLTabNameBPFeldname_Platzierung_Hash.Add(BP_Tabname & ":" & BPFieldname, FeldLfNr)
                    FeldLfNr = FeldLfNr + 1

                ' INFO takes two acquire positions. For example, a field "Memo" at position 3
                ' becomes "Memo:TEXT" at 3 and "MemoCSRTF" as DATASTRING at 4. Every later field
                ' moves up by one.
                Case "INFO"
                    ' Textdaten(+RTF-Daten) , 1. Feld für die Textdaten, 2. für die Formatdaten
                    AlleAkquiriertenFelder = AlleAkquiriertenFelder & BPFieldname & ":TEXT,"  ' Inhaltsfeld (Textversion ohne Formatierung oder RTF-String als Text)
                    SQLTabNameBPFeldname_Platzierung_Hash.Add(BP_Tabname & ":" & BPFieldname, FeldLfNr)
                    FeldLfNr = FeldLfNr + 1
                    AlleAkquiriertenFelder = AlleAkquiriertenFelder & BPFieldname & ":DATASTRING,"  ' Formatdatenfeld (RTF-String als Streamobjekt aka Blob)
                    SQLTabNameBPFeldname_Platzierung_Hash.Add(BP_Tabname & ":" & BPFieldname & "CSRTF", FeldLfNr)
                    FeldLfNr = FeldLfNr + 1

                Case "STRING", "UNICODESTRING", "REFNR", "GUID", "MODIFYLSN", "INSERTLSN", "HTML"
                    'hier muss zukünftzig unterschieden werden, ob eine Textdatei oder ein Schlüsselfeld
                    AlleAkquiriertenFelder = AlleAkquiriertenFelder & BPFieldname & ":TEXT,"
                    SQLTabNameBPFeldname_Platzierung_Hash.Add(BP_Tabname & ":" & BPFieldname, FeldLfNr)
                    FeldLfNr = FeldLfNr + 1

                Case "BILD"

                    AlleAkquiriertenFelder = AlleAkquiriertenFelder & BPFieldname & ":DATASTREAM,"
                    SQLTabNameBPFeldname_Platzierung_Hash.Add(BP_Tabname & ":" & BPFieldname, FeldLfNr)
                    FeldLfNr = FeldLfNr + 1

                Case "STRINGLIST", "BYTE", "BYTES", "ARRAY", "TABLE", "BLOB", "BLOBTABLE", "FILTERBITS"

                Case Else
                    Meldung = "Fehler beim Hinzufügen der Acquirelist (Punkt 5) - unbekannter Typ: " & BP_Dataset_Field.FieldType.ToString.ToUpper
                    Protokoll.WriteErrorEntry(Meldung)
                    MessageBox.Show(Meldung)
            End Select

            Feldzaehler = Feldzaehler + 1

            ' The display is refreshed every 50 fields. The bar is set to its maximum after the
            ' loop.
            If (Feldzaehler Mod 50) = 0 Then


                TxtAuslesenAnzahlDatensatzcounter.Text = Feldzaehler.ToString
                PBarTabellenfortschritt.Value = Feldzaehler
            End If

        Next BP_Dataset_Field


        TxtAuslesenAnzahlDatensatzcounter.Text = Feldzaehler.ToString
        PBarTabellenfortschritt.Value = PBarTabellenfortschritt.Maximum

        ' Drops the trailing comma. An empty list stores no acquire string.
        If AlleAkquiriertenFelder.EndsWith(",") Then
            AlleAkquiriertenFelder = Strings.Left(AlleAkquiriertenFelder, AlleAkquiriertenFelder.Length - 1)
            ' der Aufruftname ist nicht der Tabellenname; z.B. dokumente_mob
            SQLTabname_Acquirestring_Hash.Add(BP_Tabname, AlleAkquiriertenFelder)

        End If
        ' DOKUMENTE gets two extra BLOB columns that are not in the backup structure. Only the
        ' top-level name matches; "DOKUMENTE_MOB" does not.
        If BP_Tabname.ToUpper = "DOKUMENTE" Then
            If Not AlleFelder.Contains("CSDATA") Then
                SQLStatement = "Alter Table '" & "DOKUMENTE" & "' ADD " & "'" & "CSDATA" & "' " & "BLOB;"
                SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
                BP_Field_descriptions_Hash.Add("CSDATA", "CS Binary mit Dokumentendaten")
            End If
            If Not AlleTabellen_mitAllenFeldernFBNamenHash.ContainsKey((BP_Tabname & ":" & "CSDATA")) Then AlleTabellen_mitAllenFeldernFBNamenHash.Add(BP_Tabname & ":" & "CSDATA", "DOKUMENT")

            ' Den CSABWDATA in das Feld aufnehmmen
            If Not AlleFelder.Contains("CSABWDATA") Then
                SQLStatement = "Alter Table '" & "DOKUMENTE" & "' ADD " & "'" & "CSABWDATA" & "' " & "BLOB;"
                SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
                BP_Field_descriptions_Hash.Add("CSABWDATA", "CS Binary mit Dokumentendaten")
            End If
            If Not AlleTabellen_mitAllenFeldernFBNamenHash.ContainsKey((BP_Tabname & ":" & "CSABWDATA")) Then AlleTabellen_mitAllenFeldernFBNamenHash.Add(BP_Tabname & ":" & "CSABWDATA", "DOKUMENT")
        End If

        ' Runs after the field loop, so columns added in this call already count. Any ARTIKELVKn
        ' table without its VKn_PREIS column is dropped.
        If BP_Tabname.ToUpper = "ARTIKEL" Then
            ' die untertabellen entfernen, die innerhalb der nestedLine evt. nicht vorhanden sind. Dies kann sein, wenn
            ' bei der Akquirierung hier ein Fehler passiert und die Subtabelle angelegt wird, aber dann kein Eintrag für
            ' das nestdedline-Feld angelegt wird.
            For z = 50 To 0 Step -1
                If Not SQLiteCheckIfFieldExists("ARTIKELVK" & z.ToString, "VK" & z.ToString & "_PREIS", Nothing) Then
                    If SQLiteExistsTable("ARTIKELVK" & z.ToString) Then
                        ' Tabelle löschen
                        SQLiteDeleteTable("ARTIKELVK" & z.ToString, Nothing)
                    End If
                End If
            Next
        End If

        ' A row is inserted unless the same table, field and comment text already exist. A changed
        ' comment therefore adds a second row for the field. Single quotes are doubled for the SQL
        ' literal.
        For Each SecondEntry As DictionaryEntry In BP_Field_descriptions_Hash

            SQLStatement = "Select csid from 'CS_FELDBEZEICHNUNGEN' where Tabelle='" & BPTabname_Mainname.ToUpper & "' and Feld='" & SecondEntry.Key.ToString & "' and kommentar='" & SecondEntry.Value.ToString.Replace("'", "''") & "';"

            ExistingCSID = SQLiteGetOneIntegerValue(SQLStatement, 0, Nothing)

            If ExistingCSID = 0 Then
                SQLStatement = "Insert into CS_FELDBEZEICHNUNGEN (TABELLE,FELD,KOMMENTAR) values ('" & BPTabname_Mainname.ToUpper & "','" & SecondEntry.Key.ToString & "','" & SecondEntry.Value.ToString.Replace("'", "''") & "');"
                SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
            End If
        Next


        For Each SecondEntry As DictionaryEntry In BP_Field_Fieldtype_Hash
            ' The row is found by table and field only. A result of 0 is taken as no row, and
            ' nothing is updated then.
            SQLStatement = "Select csid from 'CS_FELDBEZEICHNUNGEN' where Tabelle='" & BPTabname_Mainname.ToUpper & "' and Feld='" & SecondEntry.Key.ToString & "';"

            ExistingCSID = SQLiteGetOneIntegerValue(SQLStatement, 0, Nothing)

            If ExistingCSID <> 0 Then
                SQLStatement = "Update CS_FELDBEZEICHNUNGEN set FELDTYP='" & SecondEntry.Value.ToString.Replace("'", "''") & "' where csid=" & ExistingCSID.ToString & ";"
                SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
            End If
        Next


        ' Only UNICODESTRING sizes are collected. Every other field keeps FELDLAENGE null until
        ' the next statement.
        For Each SecondEntry As DictionaryEntry In BP_Field_Fieldsize_Hash
            SQLStatement = "Select csid from 'CS_FELDBEZEICHNUNGEN' where Tabelle='" & BPTabname_Mainname.ToUpper & "' and Feld='" & SecondEntry.Key.ToString & "';"

            ExistingCSID = SQLiteGetOneIntegerValue(SQLStatement, 0, Nothing)

            If ExistingCSID <> 0 Then
                SQLStatement = "Update CS_FELDBEZEICHNUNGEN set FELDLAENGE=" & SecondEntry.Value.ToString & " where csid=" & ExistingCSID.ToString & ";"
                SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)
            End If
        Next

        ' Applies to all tables, not only this one.
        SQLStatement = "Update CS_FELDBEZEICHNUNGEN set FELDLAENGE=0 where FELDLAENGE is null;"
        SQLiteExecuteSQLNonQuery(SQLStatement, Nothing)

        ' bei der Haupttabelle abhängig von der fremdsprache jeweils einen Sucheintrag erzeugen
        If KeinArrayIndex Then
            SQLStatement = "SELECT * FROM sqlite_master WHERE Type = 'index' and tbl_name = '" & BPTabname_Mainname.ToUpper & "';"
            ' The index list is read once before any index is created. The three checks use
            ' different name suffixes, so none of them needs to see an index made by another.
            SQLiteFillDataset("AlleIndizes", ResultSetType.Datareader, "", SQLStatement, "", Nothing, Nothing)

            ' wenn id-feld existiert,  Name des ID-Indezies, falls
            If SQLiteCheckIfFieldExists(BP_Tabname, "ID", Nothing) Then
                SchlüsselfeldschonInDB = False

                For Each dr As DataRow In SQLiteDataset.Tables("AlleIndizes").Rows
                    ' An existing index counts by the suffix of its name alone, whatever number it
                    ' carries.
                    If dr.Item("Name").ToString.EndsWith("_ID") Then
                        SchlüsselfeldschonInDB = True
                        Exit For
                    End If
                Next

                ' Es ist nicht alles ok, also wieder anlegen
                If SchlüsselfeldschonInDB = False Then
                    ' SQLite index names share one namespace per database. The global counter
                    ' keeps "IDX<n>_..." unique across all tables, e.g. IDX7_ID, then
                    ' IDX8_LTZAEND.
                    GlobaleIndexNummerierung = GlobaleIndexNummerierung + 1
                    SQLiteCreateTableFieldIndex(BP_Tabname, "ID", "IDX" & GlobaleIndexNummerierung.ToString & "_ID", True, Nothing)
                End If
            End If

            'das Boolean kann auf der Hashtable vielleicht auch sauberer abgefragt 
            If SQLiteCheckIfFieldExists(BP_Tabname, "LtzAend", Nothing) Then
                SchlüsselfeldschonInDB = False

                For Each dr As DataRow In SQLiteDataset.Tables("AlleIndizes").Rows
                    If dr.Item("Name").ToString.EndsWith("_LTZAEND") Then
                        SchlüsselfeldschonInDB = True
                        Exit For
                    End If
                Next

                ' Es ist nicht alles ok, also wieder anlegen
                If SchlüsselfeldschonInDB = False Then
                    GlobaleIndexNummerierung = GlobaleIndexNummerierung + 1
                    SQLiteCreateTableFieldIndex(BP_Tabname, "LtzAend", "IDX" & GlobaleIndexNummerierung.ToString & "_LTZAEND", False, Nothing)
                End If

            End If

            'das Boolean kann auf der Hashtable vielleicht auch sauberer abgefragt 
            If SQLiteCheckIfFieldExists(BP_Tabname, "AendDat", Nothing) Then
                SchlüsselfeldschonInDB = False

                For Each dr As DataRow In SQLiteDataset.Tables("AlleIndizes").Rows
                    If dr.Item("Name").ToString.EndsWith("_AENDDAT") Then
                        SchlüsselfeldschonInDB = True
                        Exit For
                    End If
                Next

                ' Es ist nicht alles ok, also wieder anlegen
                If SchlüsselfeldschonInDB = False Then
                    GlobaleIndexNummerierung = GlobaleIndexNummerierung + 1
                    SQLiteCreateTableFieldIndex(BP_Tabname, "AendDat", "IDX" & GlobaleIndexNummerierung.ToString & "_AENDDAT", False, Nothing)
                End If
            End If

        End If

        'Unterproceduranruf für nestedDatasets

        ' alle unterfelder (nestedDataset) durchgehen und wieder die ganze Prozedur durchlaufen
        For Each NestedLine As BpNT.AutoDataSetInfo In Welches_Dataset.NestedDataSets

            ' The nested name is joined with "/", e.g. "Dokumente/Mob", and becomes
            ' "DOKUMENTE_MOB" on entry. Each nested call resets the progress controls and clears
            ' them when it ends.
            BPSQLITEFelderAnlegen(Aufruftabelle & "/" & NestedLine.Name, NestedLine)

            ' Ende der Rekursion

        Next NestedLine

        TxtAuslesenAnzahlDatensatzcounter.Text = ""
        TxtAuslesenAnzahlDatensätze.Text = ""
        TxtAuslesenAnzahlFelder.Text = ""


        Return True

    End Function

End Class
