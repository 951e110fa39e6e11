' Stand-in for the ERP host program's automation API (namespace BpNT), which is not to be had
' here: an open table with a cursor, indices, key search, ranges, field lists and the nested
' tables of the current record.
Namespace BpNT

    Public Class AutoIndex
        Private ReadOnly _ds As AutoDataSet
        Friend ReadOnly Def As IndexDef

        Friend Sub New(ds As AutoDataSet, def As IndexDef)
            _ds = ds
            Me.Def = def
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Def.Name
            End Get
        End Property

        ''' <summary>Makes this the dataset's index: records run in its order; a range is cancelled.</summary>
        Public Sub [Select]()
            _ds.IndexWaehlen(Def)
        End Sub
    End Class

    Public Class AutoDataSet
        Private Enum Modus
            Blaettern
            Schluessel
            BereichAnfang
            BereichEnde
        End Enum

        Friend ReadOnly Def As TabellenDef
        Friend ReadOnly Mandant As MandantDaten
        Private ReadOnly _alle As List(Of Datensatz)
        Private _sicht As List(Of Datensatz)
        Private _pos As Integer
        Private _index As IndexDef
        Private _modus As Modus = Modus.Blaettern
        Private ReadOnly _schluessel As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _anfang As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _ende As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Private _bereich As Boolean
        Private _liste As List(Of KeyValuePair(Of FeldDef, String))

        Private Shared ReadOnly ListenArten As String() = {"INT64", "INTEGER", "FLOAT", "BOOLEAN", "DATETIME", "TEXT", "DATASTRING", "DATASTREAM"}

        Friend Sub New(def As TabellenDef, saetze As List(Of Datensatz), mandant As MandantDaten)
            Me.Def = def
            Me.Mandant = mandant
            _alle = saetze
            _sicht = New List(Of Datensatz)(saetze)
            Fields = New AutoCollection(Of IAutoField)(def.Felder.Select(Function(f) CType(New AutoField(Me, f), IAutoField)), Function(f) f.Name, "Feld")
            Indices = New AutoCollection(Of AutoIndex)(def.Indizes.Select(Function(i) New AutoIndex(Me, i)), Function(i) i.Name, "Index")
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return Def.Name
            End Get
        End Property

        Public ReadOnly Property Fields As AutoCollection(Of IAutoField)

        Public ReadOnly Property Indices As AutoCollection(Of AutoIndex)

        ''' <summary>The current record, Nothing at the end.</summary>
        Friend ReadOnly Property Aktuell As Datensatz
            Get
                If _pos < _sicht.Count Then Return _sicht(_pos)
                Return Nothing
            End Get
        End Property

        ''' <summary>Stored value of a field in the current record, Nothing when it has none.</summary>
        Friend Function Wert(f As FeldDef) As Object
            Dim w As Object = Nothing
            If Aktuell IsNot Nothing Then Aktuell.Werte.TryGetValue(f.Name, w)
            Return w
        End Function

        Public Sub First()
            _modus = Modus.Blaettern
            _pos = 0
        End Sub

        Public Sub [Next]()
            _modus = Modus.Blaettern
            If _pos < _sicht.Count Then _pos += 1
        End Sub

        Public ReadOnly Property Eof As Boolean
            Get
                Return _pos >= _sicht.Count
            End Get
        End Property

        ''' <summary>Number of records, only those inside the range when one is applied.</summary>
        Public ReadOnly Property RecordCount As Integer
            Get
                Return _sicht.Count
            End Get
        End Property

        ''' <summary>The nested tables of the current record, each opened on its records.</summary>
        Public ReadOnly Property NestedDataSets As AutoCollection(Of AutoDataSet)
            Get
                Dim satz = Aktuell
                Return New AutoCollection(Of AutoDataSet)(
                    Def.Unter.Select(Function(u) New AutoDataSet(u, UnterSaetze(satz, u), Mandant)),
                    Function(d) d.Name, "Tabelle")
            End Get
        End Property

        Private Shared Function UnterSaetze(satz As Datensatz, u As TabellenDef) As List(Of Datensatz)
            Dim l As List(Of Datensatz) = Nothing
            If satz IsNot Nothing AndAlso satz.Unter.TryGetValue(u.Name, l) Then Return l
            Return New List(Of Datensatz)
        End Function

        ' ---- index, key search and range ----

        Friend Sub IndexWaehlen(idx As IndexDef)
            _index = idx
            _bereich = False
            _modus = Modus.Blaettern
            Neuaufbauen()
        End Sub

        Private Function GewaehlterIndex() As IndexDef
            If _index Is Nothing Then Throw New InvalidOperationException("Für die Tabelle " & Name & " ist kein Index gewählt.")
            Return _index
        End Function

        ''' <summary>Starts entering a key; the following field assignments fill it.</summary>
        Public Sub SetKey()
            _schluessel.Clear()
            _modus = Modus.Schluessel
            KeyFieldCount = If(_index Is Nothing, 0, _index.Felder.Count)
        End Sub

        ''' <summary>How many leading index fields GotoKey compares (set after SetKey).</summary>
        Public Property KeyFieldCount As Integer

        ''' <summary>Moves to the first record (in index order) whose leading index fields equal the key.</summary>
        Public Function GotoKey() As Boolean
            Dim idx = GewaehlterIndex()
            _modus = Modus.Blaettern
            Dim n = KeyFieldCount
            If n < 1 OrElse n > idx.Felder.Count Then n = idx.Felder.Count
            For i = 0 To _sicht.Count - 1
                If Vergleichen(_sicht(i), _schluessel, idx, n) = 0 Then
                    _pos = i
                    Return True
                End If
            Next
            Return False
        End Function

        Public Sub SetRangeStart()
            _anfang.Clear()
            _modus = Modus.BereichAnfang
        End Sub

        Public Sub SetRangeEnd()
            _ende.Clear()
            _modus = Modus.BereichEnde
        End Sub

        ''' <summary>Keeps only the records between range start and end (inclusive) on the selected index.</summary>
        Public Sub ApplyRange()
            GewaehlterIndex()
            _modus = Modus.Blaettern
            _bereich = True
            Neuaufbauen()
            _pos = 0
        End Sub

        Public Sub CancelRange()
            _modus = Modus.Blaettern
            _bereich = False
            Neuaufbauen()
        End Sub

        Public ReadOnly Property IsRanged As Boolean
            Get
                Return _bereich
            End Get
        End Property

        ''' <summary>Stores a value typed into the key or range buffer that is being entered.</summary>
        Friend Sub PufferSetzen(f As FeldDef, wert As Object, kultur As CultureInfo)
            Dim puffer As Dictionary(Of String, Object)
            Select Case _modus
                Case Modus.Schluessel : puffer = _schluessel
                Case Modus.BereichAnfang : puffer = _anfang
                Case Modus.BereichEnde : puffer = _ende
                Case Else
                    Throw New InvalidOperationException("Feldwerte der Tabelle " & Name & " können nur nach SetKey, SetRangeStart oder SetRangeEnd gesetzt werden.")
            End Select
            puffer(f.Name) = Datenbestand.Umwandeln(f.Typ, wert, kultur)
        End Sub

        Private Sub Neuaufbauen()
            Dim vorher = Aktuell
            Dim q As IEnumerable(Of Datensatz) = _alle
            If _bereich Then
                Dim nAnfang = Belegt(_anfang)
                Dim nEnde = Belegt(_ende)
                q = q.Where(Function(s) Vergleichen(s, _anfang, _index, nAnfang) >= 0 AndAlso Vergleichen(s, _ende, _index, nEnde) <= 0)
            End If
            If _index IsNot Nothing Then q = q.OrderBy(Function(s) s, New SatzVergleicher(_index))
            _sicht = q.ToList()
            _pos = If(vorher Is Nothing, 0, Math.Max(0, _sicht.IndexOf(vorher)))
        End Sub

        ''' <summary>How many leading fields of the selected index the buffer holds.</summary>
        Private Function Belegt(puffer As Dictionary(Of String, Object)) As Integer
            Dim n = 0
            While n < _index.Felder.Count AndAlso puffer.ContainsKey(_index.Felder(n).Name)
                n += 1
            End While
            Return n
        End Function

        ''' <summary>Compares a record with a buffer on the first n fields of an index.</summary>
        Private Shared Function Vergleichen(s As Datensatz, puffer As Dictionary(Of String, Object), idx As IndexDef, n As Integer) As Integer
            For k = 0 To n - 1
                Dim name = idx.Felder(k).Name
                Dim a As Object = Nothing, b As Object = Nothing
                s.Werte.TryGetValue(name, a)
                puffer.TryGetValue(name, b)
                Dim c = WertVergleich(a, b)
                If c <> 0 Then Return c
            Next
            Return 0
        End Function

        Friend Shared Function WertVergleich(a As Object, b As Object) As Integer
            If a Is Nothing Then Return If(b Is Nothing, 0, -1)
            If b Is Nothing Then Return 1
            If TypeOf a Is String OrElse TypeOf b Is String Then Return String.Compare(Convert.ToString(a, CultureInfo.InvariantCulture), Convert.ToString(b, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase)
            If TypeOf a Is Date Then Return CDate(a).CompareTo(CDate(b))
            If TypeOf a Is Boolean Then Return CBool(a).CompareTo(CBool(b))
            Return Convert.ToDouble(a).CompareTo(Convert.ToDouble(b))
        End Function

        Private Class SatzVergleicher
            Implements IComparer(Of Datensatz)

            Private ReadOnly _idx As IndexDef

            Public Sub New(idx As IndexDef)
                _idx = idx
            End Sub

            Public Function Compare(x As Datensatz, y As Datensatz) As Integer Implements IComparer(Of Datensatz).Compare
                For Each f In _idx.Felder
                    Dim a As Object = Nothing, b As Object = Nothing
                    x.Werte.TryGetValue(f.Name, a)
                    y.Werte.TryGetValue(f.Name, b)
                    Dim c = WertVergleich(a, b)
                    If c <> 0 Then Return c
                Next
                Return 0
            End Function
        End Class

        ' ---- field lists ----

        ''' <summary>
        ''' Takes a list "Name:TYPE,Name:TYPE,…" (TYPE one of INT64, INTEGER, FLOAT, BOOLEAN,
        ''' DATETIME, TEXT, DATASTRING, DATASTREAM) for the reads below. Returns the number of
        ''' entries, or -1 when no entry names a field of this table with a known type. Entries that
        ''' are not valid keep their place and read as DBNull.
        ''' </summary>
        Public Function AcquireFieldList(liste As String) As Integer
            Dim eintraege As New List(Of KeyValuePair(Of FeldDef, String))
            Dim gueltig = 0
            For Each teil In liste.Split(","c)
                Dim p = teil.LastIndexOf(":"c)
                Dim f = Def.Feld(If(p < 0, teil, teil.Substring(0, p)).Trim)
                Dim art = If(p < 0, "", teil.Substring(p + 1).Trim.ToUpperInvariant)
                If Not ListenArten.Contains(art) Then f = Nothing
                If f IsNot Nothing Then gueltig += 1
                eintraege.Add(New KeyValuePair(Of FeldDef, String)(f, art))
            Next
            If gueltig = 0 Then
                _liste = Nothing
                Return -1
            End If
            _liste = eintraege
            Return eintraege.Count
        End Function

        ''' <summary>The current record's values of the first count list entries, in list order.</summary>
        Public Function ReadFieldListValues(count As Integer) As Object()
            If _liste Is Nothing Then Throw New InvalidOperationException("Für die Tabelle " & Name & " ist keine gültige Feldliste angefordert.")
            If Aktuell Is Nothing Then Throw New InvalidOperationException("Die Tabelle " & Name & " steht auf keinem Datensatz.")
            Return Zeile(Aktuell, count)
        End Function

        ''' <summary>
        ''' Up to blockSize rows (each an Object() as from ReadFieldListValues) from the current
        ''' record on, moving past them; read gets the number of rows, 0 at the end.
        ''' </summary>
        Public Function ReadFieldListValuesChunk(count As Integer, blockSize As Integer, ByRef read As Integer) As Object()
            If _liste Is Nothing Then Throw New InvalidOperationException("Für die Tabelle " & Name & " ist keine gültige Feldliste angefordert.")
            Dim zeilen As New List(Of Object)
            While zeilen.Count < blockSize AndAlso _pos < _sicht.Count
                zeilen.Add(Zeile(_sicht(_pos), count))
                _pos += 1
            End While
            read = zeilen.Count
            Return zeilen.ToArray()
        End Function

        Private Function Zeile(s As Datensatz, count As Integer) As Object()
            Dim n = Math.Min(count, _liste.Count)
            Dim werte(n - 1) As Object
            For i = 0 To n - 1
                werte(i) = ListenWert(s, _liste(i).Key, _liste(i).Value)
            Next
            Return werte
        End Function

        Private Shared Function ListenWert(s As Datensatz, f As FeldDef, art As String) As Object
            Dim w As Object = Nothing
            If f Is Nothing OrElse Not s.Werte.TryGetValue(f.Name, w) OrElse w Is Nothing Then Return DBNull.Value
            Dim inv = CultureInfo.InvariantCulture
            Select Case art
                Case "INT64" : Return Convert.ToInt64(w, inv)
                Case "INTEGER" : Return Convert.ToInt32(w, inv)
                Case "FLOAT" : Return Convert.ToDouble(w, inv)
                Case "BOOLEAN" : Return Convert.ToBoolean(w, inv)
                Case "DATETIME" : Return Convert.ToDateTime(w, inv)
                Case "TEXT" : Return Anzeigetext(f, w)
                Case "DATASTRING" : Return If(TypeOf w Is String, w, Anzeigetext(f, w))
                Case Else ' DATASTREAM
                    If TypeOf w Is BildWert Then Return If(CType(w, BildWert).Daten, CObj(DBNull.Value))
                    If TypeOf w Is Byte() Then Return w
                    Return Encoding.UTF8.GetBytes(Anzeigetext(f, w))
            End Select
        End Function

        ''' <summary>A stored value as text; an INFO field's RTF gives its plain text.</summary>
        Friend Shared Function Anzeigetext(f As FeldDef, w As Object) As String
            If w Is Nothing Then Return ""
            Select Case f.Typ
                Case FieldType.Info : Return RtfText.NachText(CStr(w))
                Case FieldType.Date : Return CDate(w).ToShortDateString()
                Case FieldType.Time : Return CDate(w).ToLongTimeString()
                Case FieldType.Bild, FieldType.Blob, FieldType.Bytes : Return ""
                Case Else : Return Convert.ToString(w)
            End Select
        End Function
    End Class

    Public Interface IAutoField
        ReadOnly Property Name As String
        ReadOnly Property FieldType As BpNT.FieldType
        ReadOnly Property Value As Object
        ReadOnly Property Text As String
        Property AsString As String
        Property AsInteger As Integer
        Property AsDateTime As Date
        Function GetEditObject(typ As EditTyp) As Object
    End Interface

    ''' <summary>
    ''' A field of an open dataset. Reading gives the current record's value; assigning fills the
    ''' key or range buffer after SetKey / SetRangeStart / SetRangeEnd.
    ''' </summary>
    Friend Class AutoField
        Implements IAutoField

        Private ReadOnly _ds As AutoDataSet
        Private ReadOnly _def As FeldDef

        Friend Sub New(ds As AutoDataSet, def As FeldDef)
            _ds = ds
            _def = def
        End Sub

        Public ReadOnly Property Name As String Implements IAutoField.Name
            Get
                Return _def.Name
            End Get
        End Property

        Public ReadOnly Property FieldType As BpNT.FieldType Implements IAutoField.FieldType
            Get
                Return _def.Typ
            End Get
        End Property

        ''' <summary>The value, DBNull when the record has none (or there is no current record).</summary>
        Public ReadOnly Property Value As Object Implements IAutoField.Value
            Get
                Dim w = _ds.Wert(_def)
                If w Is Nothing Then Return DBNull.Value
                If _def.Typ = BpNT.FieldType.Info Then Return RtfText.NachText(CStr(w))
                If TypeOf w Is BildWert Then Return If(CType(w, BildWert).Daten, CObj(DBNull.Value))
                Return w
            End Get
        End Property

        Public ReadOnly Property Text As String Implements IAutoField.Text
            Get
                Return AutoDataSet.Anzeigetext(_def, _ds.Wert(_def))
            End Get
        End Property

        Public Property AsString As String Implements IAutoField.AsString
            Get
                Return AutoDataSet.Anzeigetext(_def, _ds.Wert(_def))
            End Get
            Set(value As String)
                _ds.PufferSetzen(_def, value, CultureInfo.CurrentCulture)
            End Set
        End Property

        Public Property AsInteger As Integer Implements IAutoField.AsInteger
            Get
                Dim w = _ds.Wert(_def)
                Return If(w Is Nothing, 0, Convert.ToInt32(w))
            End Get
            Set(value As Integer)
                _ds.PufferSetzen(_def, value, CultureInfo.CurrentCulture)
            End Set
        End Property

        Public Property AsDateTime As Date Implements IAutoField.AsDateTime
            Get
                Dim w = _ds.Wert(_def)
                Return If(w Is Nothing, Date.MinValue, Convert.ToDateTime(w))
            End Get
            Set(value As Date)
                _ds.PufferSetzen(_def, value, CultureInfo.CurrentCulture)
            End Set
        End Property

        ''' <summary>For a Bild field: the image object (IAutoImage) of the current record.</summary>
        Public Function GetEditObject(typ As EditTyp) As Object Implements IAutoField.GetEditObject
            If typ <> EditTyp.FieldEditObjectImage OrElse _def.Typ <> BpNT.FieldType.Bild Then
                Throw New NotSupportedException("Das Feld " & _def.Name & " (" & _def.Typ.ToString & ") hat kein Bearbeitungsobjekt " & typ.ToString & ".")
            End If
            Return New AutoImage(CType(_ds.Wert(_def), BildWert), _ds.Mandant)
        End Function
    End Class

End Namespace
