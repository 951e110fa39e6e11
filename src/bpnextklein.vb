' Wraps one shared BpNT COM application object and the module-wide state read through it: customer
' data, version numbers and a set of dataset slots. BPVersion_Registry reads the installation from
' the registry and the executable's file version to find which program and build are present.
' BPgetKundendaten initializes the COM object and reads the customer data. Table and client
' queries then run against BPapp, and BPAPP_ComObject_loeschen logs off and releases it. Both the
' teardown and every failure in BPgetKundendaten leave BPapp as Nothing, so the query functions
' need a new application object assigned before further use.
Imports System.IO
Imports System.Runtime.InteropServices

Module bpnextklein
    ''' <summary>
    ''' Filled by BPgetKundendaten. The three Object fields are passed ByRef to the COM call, which
    ''' writes into them, and Version receives the text from GetVersion.
    ''' </summary>
    Public Structure BPKundendatenStruktur
        Public Kundennummer As Object
        Public Firmenname As Object
        Public Postleitzahl As Object
        Public Version As String
    End Structure
    ''' <summary>
    ''' Created by a module field initializer, so the COM server object exists from the first use of
    ''' any member of this module. Other members test it against Nothing because failures and
    ''' teardown clear it.
    ''' </summary>
    Public BPapp As BpNT.Application = New BpNT.ApplicationClass
    Public BPProgrammversion As String = ""
    Public BPKundendaten As BPKundendatenStruktur
    ''' <summary>
    ''' Win32 SetWindowPos from user32.dll; it returns nonzero on success and zero on failure.
    ''' </summary>
    Public Declare Function SetWindowPos Lib "user32.dll" (ByVal hwnd As IntPtr, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Public BPDataset As BpNT.AutoDataSet
    Public BPNestedDataset As BpNT.AutoDataSet
    Public BPIAutoStrings As BpNT.IAutoStrings
    ''' <summary>
    ''' Set by BPVersion_Registry from the higher major part and the higher build number of the two
    ''' registry installations.
    ''' </summary>
    Public BPProgrammversionHauptnummer As Integer
    Public BPProgrammversionBuildNummer As Integer
    Public Const BPMindestversion As Integer = 6873
    Public BPArtikel As BpNT.AutoDataSet
    Public BPVorgangarten As BpNT.AutoDataSet
    Public BPVorgangarchiv As BpNT.AutoDataSet
    Public BPAdressen As BpNT.AutoDataSet
    Public BPAnschriften As BpNT.AutoDataSet
    Public BPAnsprechpartner As BpNT.AutoDataSet
    Public BPMasterTabelle As BpNT.AutoDataSet

    ''' <summary>
    ''' Returns True only when Init, the customer data read and GetVersion all succeed. Each failure
    ''' shows a message box, resets the cursor, sets BPapp to Nothing and returns False, so callers
    ''' must not touch BPapp after a False result.
    ''' </summary>
    Public Function BPgetKundendaten() As Boolean
        Try
            BPapp.Init("GetKundendaten", "", "", "")
        Catch ex As Exception
            Meldung = "Modul: BPgetKundendaten: Bei dem Versuch die Kundendaten aus büro+ zu ermitteln ist ein Fehler aufgetreten: " & vbCrLf
            Meldung = Meldung & ex.Message
            Cursor.Current = Cursors.Default
            MsgBox(Meldung, MsgBoxStyle.Critical, "Fehler beim Zugriff auf büro+")
            BPgetKundendaten = False
            If Not IsNothing(BPapp) Then
                BPapp = Nothing
            End If
            Exit Function
        End Try
        Try
            ' The three fields receive their values through ByRef arguments, which works here
            ' because BPKundendaten is a module field rather than a property.
            BPapp.GetKundendaten(BPKundendaten.Kundennummer, BPKundendaten.Firmenname, BPKundendaten.Postleitzahl)
        Catch exB As Exception
            ' Only this exact message text triggers a new Init and a second read. Any other wording
            ' takes the Else branch and ends the function with False.
            If exB.Message = "Büro Plus ist nicht initialisiert" Then
                ' A second attempt after re-initializing. If either call fails again, the function
                ' ends with False and does not retry further.
                Try
                    BPapp.Init("GetKundendaten", "", "", "")
                    BPapp.GetKundendaten(BPKundendaten.Kundennummer, BPKundendaten.Firmenname, BPKundendaten.Postleitzahl)
                Catch exCB As Exception
                    Meldung = "Modul: BPgetKundendaten: Ein Fehler ist aufgetreten bei BPapp.GetKundendaten"
                    Cursor.Current = Cursors.Default
                    MessageBox.Show(Meldung, "Fehler",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                    BPgetKundendaten = False
                    If Not IsNothing(BPapp) Then
                        BPapp = Nothing
                    End If
                    Exit Function
                End Try
            Else
            Meldung = "Modul: BPgetKundendaten: Ein Fehler ist aufgetreten bei BPapp.GetKundendaten"
                Cursor.Current = Cursors.Default
                MessageBox.Show(Meldung, "Fehler",
                                    MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                BPgetKundendaten = False
                If Not IsNothing(BPapp) Then
                    BPapp = Nothing
                End If
                Exit Function
            End If
        End Try
        Try
            ' Only reached after the customer data read succeeded, so Version is left unchanged
            ' when any earlier step fails.
            BPKundendaten.Version = BPapp.GetVersion
        Catch ex As Exception
            Meldung = "Modul: BPgetKundendaten: Ein Fehler ist aufgetreten bei BPapp.GetVersion"
            Cursor.Current = Cursors.Default
            MessageBox.Show(Meldung, "Fehler",
                                MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            BPgetKundendaten = False
            If Not IsNothing(BPapp) Then
                BPapp = Nothing
            End If
            Exit Function
        End Try
        BPgetKundendaten = True
    End Function
    ''' <summary>
    ''' Teardown order matters: data set infos are released while the application is still alive,
    ''' and LogOff runs before the final ReleaseComObject. Each step swallows its exception so later
    ''' steps still run, and the Finally clears BPapp even if the release throws.
    ''' </summary>
    Public Sub BPAPP_ComObject_loeschen()

        If Not IsNothing(BPapp) Then
            Try
                Dim datasetinfo As BpNT.AutoDataSetInfo
                ' Releases the runtime wrapper of each enumerated data set info. An error during
                ' enumeration abandons the remaining entries but not the rest of the teardown.
                For Each datasetinfo In BPapp.DataSetInfos
                    If Not IsNothing(datasetinfo) Then
                        Marshal.ReleaseComObject(datasetinfo)
                        datasetinfo = Nothing
                    End If
                Next
            Catch ex As Exception

            End Try
        End If
        If Not IsNothing(BPapp) Then
            Try
                BPapp.LogOff()
            Catch ex As Exception

            End Try
        End If
        Try
            ' Forces a generation 0 collection before the final release, so unreferenced
            ' short-lived runtime wrappers can be reclaimed first.
            GC.Collect(0)
        Catch ex As Exception

        End Try

        If Not IsNothing(BPapp) Then
            Try
                Marshal.ReleaseComObject(BPapp)
            Catch ex As Exception
            Finally
                BPapp = Nothing
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Checks two product key families for a "Programmpfad" value. For each it tries the native
    ''' path first and the Wow6432Node path, used by 32-bit entries on 64-bit Windows, only when the
    ''' native value is missing. Returns "label fileversion|build" and sets BPProgrammversion,
    ''' BPProgrammversionHauptnummer and BPProgrammversionBuildNummer as side effects.
    ''' </summary>
    Public Function BPVersion_Registry() As String
        Dim Wert_Registry As String = ""
        Dim Wert_String As String = Nothing
        'Registry Büro+
        Wert_Registry = "HKEY_LOCAL_MACHINE\SOFTWARE\microtech\Buero Plus\NexT\"
        Dim Wert_bpVersion As String = ""
        Dim Wert_mtVersion As String = ""
        Dim Wert_BuildNummerBp As Integer = 0
        Dim Wert_BuildNummerMt As Integer = 0
        Dim Wert_HauptnummerBp As Integer = 0
        Dim Wert_HauptnummerMt As Integer = 0
        Dim Wert_Version_BpReg As String = ""

        'Büro+
        Try
            ' GetValue returns Nothing when the key or value is absent, and only that sends the
            ' code to the Wow6432Node path. A value pointing to a missing file does not trigger
            ' the fallback.
            Wert_String = My.Computer.Registry.GetValue(Wert_Registry, "Programmpfad", Nothing)
        Catch ex As Exception
            Wert_String = Nothing

        End Try
        Wert_BuildNummerBp = 0
        Wert_HauptnummerBp = 0
        If Not IsNothing(Wert_String) Then
            If File.Exists(Wert_String) Then
                Dim Dateiversion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Wert_String)
                ' Of the four version parts, the last one above 3000 in the order private, minor,
                ' major, build wins, so the build part takes precedence. Example: file version
                ' 2.0.7012.0 gives "2.0.7012.0|7012", major 2 and build 7012. A version with no
                ' part above 3000 yields "0".
                Wert_Version_BpReg = "0"
                If Dateiversion.FilePrivatePart > 3000 Then Wert_Version_BpReg = Dateiversion.FilePrivatePart
                If Dateiversion.FileMinorPart > 3000 Then Wert_Version_BpReg = Dateiversion.FileMinorPart
                If Dateiversion.FileMajorPart > 3000 Then Wert_Version_BpReg = Dateiversion.FileMajorPart
                If Dateiversion.FileBuildPart > 3000 Then Wert_Version_BpReg = Dateiversion.FileBuildPart
                ' The text joins the product label, the full file version and the derived build
                ' after a "|", so callers can split the build off at that character.
                Wert_bpVersion = "Büroplus NexT " & New String(Dateiversion.FileVersion.ToCharArray) & "|" & Wert_Version_BpReg

                Wert_HauptnummerBp = Dateiversion.FileMajorPart
                ' Wert_Version_BpReg holds the number as text through implicit conversion, so CInt
                ' turns it back into an Integer.
                Wert_BuildNummerBp = CInt(Wert_Version_BpReg)


            Else
                ' A registered path whose file is missing counts as not installed: "0|0" and zero
                ' numbers.
                Wert_bpVersion = "Büroplus NexT 0|0"
                Wert_HauptnummerBp = 0
                Wert_BuildNummerBp = 0

            End If
        Else
            'Registry Pfad für 32 Bit auf 64 Bit System
            Wert_Registry = "HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\microtech\Buero Plus\NexT\"
            Try
                Wert_String = My.Computer.Registry.GetValue(Wert_Registry, "Programmpfad", Nothing)
            Catch ex As Exception
                Wert_String = Nothing

            End Try
            If Not IsNothing(Wert_String) Then
                If File.Exists(Wert_String) Then
                    Dim Dateiversion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Wert_String)
                    Wert_Version_BpReg = "0"
                    If Dateiversion.FilePrivatePart > 3000 Then Wert_Version_BpReg = Dateiversion.FilePrivatePart
                    If Dateiversion.FileMinorPart > 3000 Then Wert_Version_BpReg = Dateiversion.FileMinorPart
                    If Dateiversion.FileMajorPart > 3000 Then Wert_Version_BpReg = Dateiversion.FileMajorPart
                    If Dateiversion.FileBuildPart > 3000 Then Wert_Version_BpReg = Dateiversion.FileBuildPart
                    Wert_bpVersion = "Büroplus NexT " & New String(Dateiversion.FileVersion.ToCharArray) & "|" & Wert_Version_BpReg
                    Wert_BuildNummerBp = CInt(Wert_Version_BpReg)
                    Wert_HauptnummerBp = Dateiversion.FileMajorPart

                Else
                    Wert_bpVersion = "Büroplus NexT 0|0"

                    Wert_HauptnummerBp = 0
                    Wert_BuildNummerBp = 0
                End If

            Else

                Wert_bpVersion = "Büroplus NexT 0|0"

                Wert_HauptnummerBp = 0
                Wert_BuildNummerBp = 0
            End If
        End If

        'Registry Topkontor ERP
        Wert_Registry = "HKEY_LOCAL_MACHINE\SOFTWARE\BlueSolution\TopKontor ERP\Buero Plus\NexT\"
        ' The same lookup for the second product's key family, producing Wert_mtVersion and its
        ' numbers in the same way.
        Try
            Wert_String = My.Computer.Registry.GetValue(Wert_Registry, "Programmpfad", Nothing)
        Catch ex As Exception
            Wert_String = Nothing
        End Try
        'Registry auslesen
        Wert_HauptnummerMt = 0
        'datei exitsiert
        If Not IsNothing(Wert_String) Then
            If File.Exists(Wert_String) Then
                Dim Dateiversion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Wert_String)
                Wert_Version_BpReg = "0"
                If Dateiversion.FilePrivatePart > 3000 Then Wert_Version_BpReg = Dateiversion.FilePrivatePart
                If Dateiversion.FileMinorPart > 3000 Then Wert_Version_BpReg = Dateiversion.FileMinorPart
                If Dateiversion.FileMajorPart > 3000 Then Wert_Version_BpReg = Dateiversion.FileMajorPart
                If Dateiversion.FileBuildPart > 3000 Then Wert_Version_BpReg = Dateiversion.FileBuildPart
                Wert_mtVersion = "Topkontor ERP " & New String(Dateiversion.FileVersion.ToCharArray) & "|" & Wert_Version_BpReg
                Wert_HauptnummerMt = Dateiversion.FileMajorPart
                Wert_BuildNummerMt = CInt(Wert_Version_BpReg)
            Else
                Wert_mtVersion = "Topkontor ERP 0|0"
                Wert_HauptnummerMt = 0
                Wert_BuildNummerMt = 0
            End If
        Else
            '32 bit Resultat auf 64 bit System
            Wert_Registry = "HKEY_LOCAL_MACHINE\SOFTWARE\Wow6432Node\BlueSolution\TopKontor ERP\Buero Plus\NexT\"
            Try
                Wert_String = My.Computer.Registry.GetValue(Wert_Registry, "Programmpfad", Nothing)
            Catch ex As Exception
                Wert_String = Nothing
            End Try
            'Registry auslesen
            'datei exitsiert
            If Not IsNothing(Wert_String) Then
                If File.Exists(Wert_String) Then
                    Dim Dateiversion As FileVersionInfo = FileVersionInfo.GetVersionInfo(Wert_String)
                    Wert_Version_BpReg = "0"
                    If Dateiversion.FilePrivatePart > 3000 Then Wert_Version_BpReg = Dateiversion.FilePrivatePart
                    If Dateiversion.FileMinorPart > 3000 Then Wert_Version_BpReg = Dateiversion.FileMinorPart
                    If Dateiversion.FileMajorPart > 3000 Then Wert_Version_BpReg = Dateiversion.FileMajorPart
                    If Dateiversion.FileBuildPart > 3000 Then Wert_Version_BpReg = Dateiversion.FileBuildPart

                    Wert_mtVersion = "Topkontor ERP " & New String(Dateiversion.FileVersion.ToCharArray) & "|" & Wert_Version_BpReg

                    Wert_HauptnummerMt = Dateiversion.FileMajorPart
                    Wert_BuildNummerMt = CInt(Wert_Version_BpReg)

                Else
                    Wert_mtVersion = "Topkontor ERP 0|0"
                    Wert_HauptnummerMt = 0
                    Wert_BuildNummerMt = 0
                End If
            Else
                Wert_mtVersion = "Topkontor ERP 0|0"
                Wert_BuildNummerMt = 0

            End If
        End If
        ' Build and major numbers are chosen independently, so the stored major can come from one
        ' installation and the build from the other. On equal majors the first installation's
        ' value is kept.
        If Wert_BuildNummerBp > Wert_BuildNummerMt Then
            BPProgrammversionBuildNummer = Wert_BuildNummerBp
        Else
            BPProgrammversionBuildNummer = Wert_BuildNummerMt
        End If
        If Wert_HauptnummerBp >= Wert_HauptnummerMt Then
            BPProgrammversionHauptnummer = Wert_HauptnummerBp
        Else
            BPProgrammversionHauptnummer = Wert_HauptnummerMt
        End If

        ' The first label is chosen only when its build is above zero and at least the second
        ' one's; otherwise the second label is used, even if neither is installed. Example: builds
        ' 6900 and 7012 select the second; 7012 and 0 select the first; 0 and 0 return the second
        ' label with "0|0".
        If Wert_BuildNummerBp > 0 Then
            If Wert_BuildNummerBp >= Wert_BuildNummerMt Then
                If Wert_BuildNummerMt > 0 Then
                    BPProgrammversion = "büro+"
                    Wert_String = Wert_bpVersion
                Else
                    BPProgrammversion = "büro+"
                    Wert_String = Wert_bpVersion
                End If
            Else

                BPProgrammversion = "Topkontor ERP"
                Wert_String = Wert_mtVersion
            End If

        Else
            BPProgrammversion = "Topkontor ERP"
            Wert_String = Wert_mtVersion

        End If
        Return Wert_String
    End Function
    ''' <summary>
    ''' Finds records whose key field equals Suchwert1 in the named table and writes every field of
    ''' each one to Protokoll. Returns "OK" after the dump, or "FEHLER" when the table cannot be
    ''' opened, the key cannot be set or no record matches. The field values themselves are not
    ''' returned.
    ''' </summary>
    Public Function BPReadAllValues(Tabellenname As String, Suchwert1 As String) As String
        ' Normalizing makes the name case-insensitive for the data set lookup and for the Select
        ' Case labels below, which are all upper case.
        Tabellenname = Tabellenname.Trim.ToUpper

        Dim Tabelle As BpNT.AutoDataSet
        Dim NeuerWert As String = ""

        Try
            Tabelle = BPapp.DataSetInfos(Tabellenname).CreateDataSet
        Catch ex As Exception
            Meldung = "Fehler beim Versuch die Tabelle " & Tabellenname & " zu initialisieren." & vbCrLf
            Meldung = Meldung & ex.Message
            MsgBox(Meldung, MsgBoxStyle.Critical, "Fehler beim Zugriff auf " & BPProgrammversion)
            Return "FEHLER"
        End Try
        ' Removes any range left on the data set so the key search covers the whole table.
        If Tabelle.IsRanged Then Tabelle.CancelRange()
        Tabelle.First()

        Try

            ' Each case selects an index and fills its key field. A table name outside these cases
            ' sets no key and leaves NeuerWert empty, so the dump loop below runs only when
            ' Suchwert1 is empty as well.
            Select Case Tabellenname
                Case "ARTIKEL"
                    Tabelle.Indices("Nr").Select()
                    Tabelle.SetKey()
                    Tabelle.Fields("ARTNR").AsString = Suchwert1
                Case "ARTIKELKATEGORIEN"
                    Tabelle.Indices("Nr").Select()
                    Tabelle.SetKey()
                    Tabelle.Fields("Nr").AsString = Suchwert1
                Case "ARTIKELLIEFERANTEN"
                    Tabelle.Indices("ArtNrAdrNr").Select()
                    Tabelle.SetKey()
                    Tabelle.Fields("ARTNR").AsString = Suchwert1
                    ' Limits the key to the first field of the composite index, so only ARTNR has
                    ' to match and the loop can then walk every row with that number.
                    Tabelle.KeyFieldCount = 1
                Case "VORGANG"
                    Tabelle.Indices("BelegNr").Select()
                    Tabelle.SetKey()
                    Tabelle.Fields("Belegnr").AsString = Suchwert1

                Case "VORGANGPOSITION"
                    Tabelle.Indices("Nr").Select()
                    Tabelle.SetKey()
                    Tabelle.Fields("BelegNr").AsString = Suchwert1
                    Tabelle.KeyFieldCount = 1
                Case "VORGANGPOSITIONARCHIV"
                    Tabelle.Indices("Nr").Select()
                    Tabelle.SetKey()
                    Tabelle.Fields("BelegNr").AsString = Suchwert1

                Case "ADRESSEN"
                    Tabelle.Indices("Nr").Select()
                    Tabelle.SetKey()
                    Tabelle.Fields("ADRNR").AsString = Suchwert1
                Case "ANSCHRIFTEN"
                    Tabelle.Indices("AdrNrAnsNr").Select()
                    Tabelle.SetKey()
                    Tabelle.Fields("ADRNR").AsString = Suchwert1
                    Tabelle.KeyFieldCount = 1
                Case "ANSPRECHPARTNER"
                    Tabelle.Indices("AdrNrAnsNrAspNr").Select()
                    Tabelle.SetKey()
                    Tabelle.Fields("ADRNR").AsString = Suchwert1
                    Tabelle.KeyFieldCount = 1
                Case "DOKUMENTE"
                    Tabelle.Indices("Nr").Select()
                    Tabelle.SetKey()
                    Tabelle.Fields("ID").AsString = Suchwert1
                Case "LAGER"
                    Tabelle.Indices("ArtNrLagNR").Select()
                    Tabelle.SetKey()
                    Tabelle.Fields("ArtNR").AsString = Suchwert1
                    Tabelle.KeyFieldCount = 1

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return "FEHLER"
        End Try
        ' GotoKey reports whether a record with the key was found. On a miss the user gets a
        ' message box and the function returns "FEHLER".
        If Not (Tabelle.GotoKey()) Then

            MessageBox.Show("Der Datensatz: " & Suchwert1 & " kann nicht in der Tabelle: " & Tabellenname & " gefunden werden.")
            Return "FEHLER"
        End If

        ' Reads the key value of the found row from the same field used for the search, so the
        ' loop condition can compare it with Suchwert1.
        Select Case Tabellenname
            Case "ARTIKEL"
                NeuerWert = Tabelle.Fields("ArtNR").Text

            Case "ARTIKELKATEGORIEN"
                NeuerWert = Tabelle.Fields("Nr").Text

            Case "ARTIKELLIEFERANTEN"
                NeuerWert = Tabelle.Fields("ArtNR").Text

            Case "VORGANG"
                NeuerWert = Tabelle.Fields("BELEGNR").Text

            Case "VORGANGPOSITION"
                NeuerWert = Tabelle.Fields("BELEGNR").Text

            Case "VORGANGPOSITIONARCHIV"
                NeuerWert = Tabelle.Fields("BELEGNR").Text

            Case "ADRESSEN"
                NeuerWert = Tabelle.Fields("ADRNR").Text

            Case "ANSCHRIFTEN"
                NeuerWert = Tabelle.Fields("ADRNR").Text

            Case "ANSPRECHPARTNER"
                NeuerWert = Tabelle.Fields("ADRNR").Text

            Case "DOKUMENTE"
                NeuerWert = Tabelle.Fields("ID").Text

            Case "LAGER"
                NeuerWert = Tabelle.Fields("ArtNR").Text

        End Select
        ' Continues while rows remain and the current key value equals Suchwert1, ignoring case,
        ' so all consecutive rows sharing the key are dumped. Example: a document number with
        ' three positions dumps three blocks, and the fourth row's different number ends the loop.
        Do While Not Tabelle.Eof And (NeuerWert.ToUpper = Suchwert1.ToUpper)
            Meldung = vbCrLf & vbCrLf & vbCrLf
            Meldung = Meldung & "----------------------------------------" & vbCrLf
            Meldung = Meldung & "**     " & Tabellenname & "     **" & vbCrLf
            Meldung = Meldung & "----------------------------------------" & vbCrLf


            ' The header block is written with id 999 and each field line with id 987, which keeps
            ' the two kinds apart in the log.
            Protokoll.WriteEntry(Meldung, 999)

            For Each feld As BpNT.IAutoField In Tabelle.Fields
                Try
                    ' Numeric, date and byte types are written from Value with a "V:" prefix,
                    ' everything else from Text with "T:". A field that throws is skipped, so one
                    ' bad field does not stop the dump.
                    Select Case feld.FieldType.ToString.ToUpper
                        Case "INTEGER", "FLOAT", "DATE", "DATETIME", "BYTES", "BYTE"

                            Protokoll.WriteEntry("V: " & feld.Name & " - " & (Tabelle.Fields(feld.Name).Value).ToString, 987)
                        Case Else
                            Protokoll.WriteEntry("T: " & feld.Name & " - " & Tabelle.Fields(feld.Name).Text, 987)
                    End Select
                Catch ex As Exception

                End Try
            Next
            Try
                ' A failing Next is ignored, and the key re-read below decides whether the loop
                ' continues.
                Tabelle.Next()
            Catch ex As Exception

            End Try

            Try
                Select Case Tabellenname
                    Case "ARTIKEL"
                        NeuerWert = Tabelle.Fields("ArtNR").Text

                    Case "ARTIKELKATEGORIEN"
                        NeuerWert = Tabelle.Fields("Nr").Text

                    Case "ARTIKELLIEFERANTEN"
                        NeuerWert = Tabelle.Fields("ArtNR").Text

                    Case "VORGANG"
                        NeuerWert = Tabelle.Fields("BELEGNR").Text

                    Case "VORGANGPOSITION"
                        NeuerWert = Tabelle.Fields("BELEGNR").Text

                    Case "VORGANGPOSITIONARCHIV"
                        NeuerWert = Tabelle.Fields("BELEGNR").Text

                    Case "ADRESSEN"
                        NeuerWert = Tabelle.Fields("ADRNR").Text

                    Case "ANSCHRIFTEN"
                        NeuerWert = Tabelle.Fields("ADRNR").Text

                    Case "ANSPRECHPARTNER"
                        NeuerWert = Tabelle.Fields("ADRNR").Text

                    Case "DOKUMENTE"
                        NeuerWert = Tabelle.Fields("ID").Text

                    Case "LAGER"
                        NeuerWert = Tabelle.Fields("ArtNR").Text

                End Select
            Catch ex As Exception
                ' "***" will not match a normal search value, so a failed read ends the loop.
                NeuerWert = "***"
            End Try
        Loop
        Return "OK"
    End Function
    ''' <summary>
    ''' Returns a comma-separated list of client numbers from MandList, starting with EigenerMandant
    ''' and followed by every other number in list order. Example: own "2" with list 1, 2, 5 gives
    ''' "2,1,5"; an empty list gives just "2".
    ''' </summary>
    Public Function BPMandanten_Auflisten(EigenerMandant As String) As String
        Dim DatenSet As BpNT.AutoDataSet = BPapp.MandList
        Dim Manliste As String
        Manliste = EigenerMandant & ","
        DatenSet.First()
        Do While Not DatenSet.Eof
            ' An exact, case-sensitive text comparison skips only entries equal to EigenerMandant,
            ' so it is not listed twice.
            If DatenSet.Fields("MandNr").Text <> EigenerMandant Then
                Manliste = Manliste & DatenSet.Fields("MandNr").Text & ","
            End If
            DatenSet.Next()
        Loop
        If Not IsNothing(DatenSet) Then
            Try
                Marshal.ReleaseComObject(DatenSet)
            Catch ex As Exception

            End Try
        End If
        ' Drops the trailing comma; the string always ends with one, so there is always a
        ' character to remove.
        Manliste = Manliste.Substring(0, Manliste.Length - 1)
        Return Manliste
    End Function

End Module
