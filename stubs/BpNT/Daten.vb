' Stand-in for the ERP host program's automation API (namespace BpNT), which is not to be had
' here: the data behind it. Everything comes from one plain XML file whose path the environment
' variable BPNT_DATEN names (see Beispieldaten.xml for its layout).
Namespace BpNT

    Friend Class FeldDef
        Public Name As String
        Public Typ As FieldType
        Public Groesse As Integer
        Public Info As String
    End Class

    Friend Class IndexDef
        Public Name As String
        Public Felder As New List(Of FeldDef)
    End Class

    Friend Class TabellenDef
        Public Name As String
        ''' <summary>Document area code (e.g. ART) of a table that documents can belong to.</summary>
        Public Bereich As String = ""
        Public Felder As New List(Of FeldDef)
        Public Indizes As New List(Of IndexDef)
        Public Unter As New List(Of TabellenDef)
        ''' <summary>Records of a top-level table; nested records live in their parent record.</summary>
        Public Datensaetze As New List(Of Datensatz)

        Public Function Feld(name As String) As FeldDef
            Return Felder.FirstOrDefault(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Friend Class Datensatz
        Public Werte As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Public Unter As New Dictionary(Of String, List(Of Datensatz))(StringComparer.OrdinalIgnoreCase)
    End Class

    ''' <summary>Value of a Bild field: embedded bytes, or a link (file path or bpref://…@Bld:Nr/n).</summary>
    Friend Class BildWert
        Public Typ As ImageType
        Public TypGesetzt As Boolean
        Public Daten As Byte()
        Public Link As String = ""
    End Class

    Friend Class MandantDaten
        Public MandNr As String
        Public Tabellen As New List(Of TabellenDef)

        Public Function Tabelle(name As String) As TabellenDef
            Return Tabellen.FirstOrDefault(Function(t) String.Equals(t.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Friend Class Datenbestand
        Public Kundennummer As String = ""
        Public Firmenname As String = ""
        Public Postleitzahl As String = ""
        Public Version As String = ""
        Public Benutzer As New Dictionary(Of String, String)(StringComparer.Ordinal)
        Public Mandanten As New List(Of MandantDaten)

        Public Shared Function Laden(pfad As String) As Datenbestand
            Dim doc = XDocument.Load(pfad)
            Dim wurzel = doc.Root
            Dim d As New Datenbestand
            Dim firma = wurzel.Element("Firma")
            If firma Is Nothing Then Throw New InvalidDataException(pfad & ": Element <Firma> fehlt.")
            d.Kundennummer = Attr(firma, "Kundennummer")
            d.Firmenname = Attr(firma, "Firmenname")
            d.Postleitzahl = Attr(firma, "Postleitzahl")
            d.Version = If(wurzel.Element("Version")?.Value, "")
            For Each b In wurzel.Elements("Benutzer")
                d.Benutzer(Attr(b, "Name")) = Attr(b, "Kennwort")
            Next
            For Each m In wurzel.Elements("Mandant")
                Dim md As New MandantDaten With {.MandNr = Attr(m, "MandNr")}
                For Each t In m.Elements("Tabelle")
                    md.Tabellen.Add(TabelleLaden(t))
                Next
                d.Mandanten.Add(md)
            Next
            Return d
        End Function

        Private Shared Function Attr(e As XElement, name As String) As String
            Return If(e.Attribute(name)?.Value, "")
        End Function

        Private Shared Function TabelleLaden(t As XElement) As TabellenDef
            Dim td As New TabellenDef With {.Name = Attr(t, "Name"), .Bereich = Attr(t, "Bereich")}
            For Each f In t.Elements("Feld")
                Dim typ As FieldType
                If Not [Enum].TryParse(Attr(f, "Typ"), True, typ) Then
                    Throw New InvalidDataException("Tabelle " & td.Name & ", Feld " & Attr(f, "Name") & ": unbekannter Typ '" & Attr(f, "Typ") & "'.")
                End If
                td.Felder.Add(New FeldDef With {
                    .Name = Attr(f, "Name"),
                    .Typ = typ,
                    .Groesse = If(f.Attribute("Groesse") Is Nothing, 0, CInt(f.Attribute("Groesse").Value)),
                    .Info = Attr(f, "Info")})
            Next
            For Each i In t.Elements("Index")
                Dim idx As New IndexDef With {.Name = Attr(i, "Name")}
                For Each n In Attr(i, "Felder").Split(","c)
                    Dim fd = td.Feld(n.Trim)
                    If fd Is Nothing Then Throw New InvalidDataException("Tabelle " & td.Name & ", Index " & idx.Name & ": Feld '" & n.Trim & "' fehlt.")
                    idx.Felder.Add(fd)
                Next
                td.Indizes.Add(idx)
            Next
            For Each u In t.Elements("Tabelle")
                td.Unter.Add(TabelleLaden(u))
            Next
            For Each r In t.Elements("Datensatz")
                td.Datensaetze.Add(SatzLaden(td, r))
            Next
            Return td
        End Function

        Private Shared Function SatzLaden(td As TabellenDef, r As XElement) As Datensatz
            Dim ds As New Datensatz
            For Each e In r.Elements()
                Dim name = e.Name.LocalName
                Dim fd = td.Feld(name)
                If fd IsNot Nothing Then
                    ds.Werte(fd.Name) = WertLaden(fd, e)
                    Continue For
                End If
                Dim ut = td.Unter.FirstOrDefault(Function(u) String.Equals(u.Name, name, StringComparison.OrdinalIgnoreCase))
                If ut Is Nothing Then Throw New InvalidDataException("Tabelle " & td.Name & ": unbekanntes Feld '" & name & "'.")
                ds.Unter(ut.Name) = e.Elements("Datensatz").Select(Function(x) SatzLaden(ut, x)).ToList()
            Next
            Return ds
        End Function

        Private Shared Function WertLaden(fd As FeldDef, e As XElement) As Object
            Select Case fd.Typ
                Case FieldType.Bild
                    Dim b As New BildWert With {.Link = Attr(e, "Link")}
                    If e.Attribute("Typ") IsNot Nothing Then
                        b.Typ = BildTyp(Attr(e, "Typ"))
                        b.TypGesetzt = True
                    End If
                    If e.Value.Trim <> "" Then
                        If Not b.TypGesetzt Then Throw New InvalidDataException("Feld " & fd.Name & ": ein eingebettetes Bild braucht das Attribut Typ.")
                        b.Daten = Convert.FromBase64String(e.Value.Trim)
                    End If
                    Return b
                Case FieldType.Blob, FieldType.Bytes
                    Return Convert.FromBase64String(e.Value.Trim)
                Case Else
                    Return Umwandeln(fd.Typ, e.Value, CultureInfo.InvariantCulture)
            End Select
        End Function

        ''' <summary>Image type from its name in the data file: JPEG, PNG, Icon or Bitmap.</summary>
        Friend Shared Function BildTyp(name As String) As ImageType
            Dim t As ImageType
            If Not [Enum].TryParse("img" & name, True, t) Then Throw New InvalidDataException("Unbekannter Bildtyp '" & name & "'.")
            Return t
        End Function

        ''' <summary>The .NET type a field of the given type holds.</summary>
        Friend Shared Function NetTyp(typ As FieldType) As Type
            Select Case typ
                Case FieldType.AutoInc, FieldType.Int64 : Return GetType(Long)
                Case FieldType.Integer : Return GetType(Integer)
                Case FieldType.SmallInt : Return GetType(Short)
                Case FieldType.Byte : Return GetType(Byte)
                Case FieldType.Boolean : Return GetType(Boolean)
                Case FieldType.Single : Return GetType(Single)
                Case FieldType.Double : Return GetType(Double)
                Case FieldType.Date, FieldType.DateTime, FieldType.Time : Return GetType(Date)
                Case FieldType.Bild : Return GetType(BildWert)
                Case FieldType.Blob, FieldType.Bytes : Return GetType(Byte())
                Case Else : Return GetType(String)
            End Select
        End Function

        ''' <summary>Converts a value to the type a field of type typ holds.</summary>
        Friend Shared Function Umwandeln(typ As FieldType, wert As Object, kultur As CultureInfo) As Object
            Dim ziel = NetTyp(typ)
            If ziel Is GetType(BildWert) OrElse ziel Is GetType(Byte()) Then
                Throw New InvalidOperationException("Ein Feld vom Typ " & typ.ToString & " kann nicht als Wert gesetzt werden.")
            End If
            If ziel Is GetType(String) Then Return Convert.ToString(wert, kultur)
            Return Convert.ChangeType(If(TypeOf wert Is String, CStr(wert).Trim, wert), ziel, kultur)
        End Function
    End Class

End Namespace
