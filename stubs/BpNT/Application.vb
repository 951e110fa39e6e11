' Stand-in for the ERP host program's automation API (namespace BpNT), which is not to be had
' here: the application object. Init reads the data file that the environment variable
' BPNT_DATEN names and checks company, user and password against it; SelectMand opens a client.
Namespace BpNT

    Public Interface Application
        Sub Init(firma As String, zusatz As String, benutzer As String, kennwort As String)
        Sub GetKundendaten(ByRef kundennummer As Object, ByRef firmenname As Object, ByRef postleitzahl As Object)
        Function GetVersion() As String
        Sub SelectMand(mandant As String)
        ReadOnly Property DataSetInfos As AutoCollection(Of AutoDataSetInfo)
        ReadOnly Property MandList As AutoDataSet
        Function GetSpecialObject(art As SpecialObjects) As Object
        Sub LogOff()
    End Interface

    Public Class ApplicationClass
        Implements Application

        Private Const NichtInitialisiert As String = "Büro Plus ist nicht initialisiert"

        Private _daten As Datenbestand
        Private _angemeldet As Boolean
        Private _mandant As MandantDaten
        Private _infos As AutoCollection(Of AutoDataSetInfo)

        ''' <summary>
        ''' Loads the data file and logs in. The firm "GetKundendaten" only loads the data (no
        ''' login) so that the company data can be read; an existing login is kept then.
        ''' </summary>
        Public Sub Init(firma As String, zusatz As String, benutzer As String, kennwort As String) Implements Application.Init
            Dim pfad = Environment.GetEnvironmentVariable("BPNT_DATEN")
            If String.IsNullOrEmpty(pfad) Then Throw New InvalidOperationException("Die Umgebungsvariable BPNT_DATEN (Pfad der Datendatei) ist nicht gesetzt.")
            If firma = "GetKundendaten" Then
                If _daten Is Nothing Then _daten = Datenbestand.Laden(pfad)
                Return
            End If
            Dim daten = Datenbestand.Laden(pfad)
            If firma <> daten.Firmenname Then Throw New UnauthorizedAccessException("Die Firma '" & firma & "' ist nicht bekannt.")
            Dim soll As String = Nothing
            If Not daten.Benutzer.TryGetValue(benutzer, soll) OrElse soll <> kennwort Then
                Throw New UnauthorizedAccessException("Benutzername oder Kennwort ist falsch.")
            End If
            _daten = daten
            _angemeldet = True
            _mandant = Nothing
            _infos = Nothing
        End Sub

        Private Sub Pruefen()
            If _daten Is Nothing Then Throw New InvalidOperationException(NichtInitialisiert)
        End Sub

        Public Sub GetKundendaten(ByRef kundennummer As Object, ByRef firmenname As Object, ByRef postleitzahl As Object) Implements Application.GetKundendaten
            Pruefen()
            kundennummer = _daten.Kundennummer
            firmenname = _daten.Firmenname
            postleitzahl = _daten.Postleitzahl
        End Sub

        Public Function GetVersion() As String Implements Application.GetVersion
            Pruefen()
            Return _daten.Version
        End Function

        ''' <summary>Opens the client with this MandNr (case is ignored).</summary>
        Public Sub SelectMand(mandant As String) Implements Application.SelectMand
            Pruefen()
            If Not _angemeldet Then Throw New InvalidOperationException("Es ist kein Benutzer angemeldet.")
            Dim m = _daten.Mandanten.FirstOrDefault(Function(x) String.Equals(x.MandNr, mandant, StringComparison.OrdinalIgnoreCase))
            If m Is Nothing Then Throw New ArgumentException("Den Mandanten '" & mandant & "' gibt es nicht.")
            _mandant = m
            _infos = New AutoCollection(Of AutoDataSetInfo)(m.Tabellen.Select(Function(t) New AutoDataSetInfo(t, m, True)), Function(i) i.Name, "Tabelle")
        End Sub

        ''' <summary>The tables of the selected client.</summary>
        Public ReadOnly Property DataSetInfos As AutoCollection(Of AutoDataSetInfo) Implements Application.DataSetInfos
            Get
                Pruefen()
                If _infos Is Nothing Then Throw New InvalidOperationException("Es ist kein Mandant gewählt.")
                Return _infos
            End Get
        End Property

        ''' <summary>The clients, as a dataset with the field MandNr.</summary>
        Public ReadOnly Property MandList As AutoDataSet Implements Application.MandList
            Get
                Pruefen()
                Dim feld As New FeldDef With {.Name = "MandNr", .Typ = FieldType.UnicodeString, .Info = "Mandant"}
                Dim def As New TabellenDef With {.Name = "Mandanten"}
                def.Felder.Add(feld)
                Dim saetze = _daten.Mandanten.Select(
                    Function(m)
                        Dim s As New Datensatz
                        s.Werte(feld.Name) = m.MandNr
                        Return s
                    End Function).ToList()
                Return New AutoDataSet(def, saetze, Nothing)
            End Get
        End Property

        ''' <summary>Both special objects the program asks for are the document component.</summary>
        Public Function GetSpecialObject(art As SpecialObjects) As Object Implements Application.GetSpecialObject
            Pruefen()
            If _mandant Is Nothing Then Throw New InvalidOperationException("Es ist kein Mandant gewählt.")
            Select Case art
                Case SpecialObjects.SPObjDocCom2, SpecialObjects.soDOCDISPLAY
                    Return New AutoDokument(_mandant)
                Case Else
                    Throw New ArgumentException("Unbekanntes Spezialobjekt " & CInt(art).ToString & ".")
            End Select
        End Function

        Public Sub LogOff() Implements Application.LogOff
            _daten = Nothing
            _angemeldet = False
            _mandant = Nothing
            _infos = Nothing
        End Sub
    End Class

End Namespace
