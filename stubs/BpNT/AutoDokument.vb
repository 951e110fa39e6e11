' Stand-in for the ERP host program's automation API (namespace BpNT), which is not to be had
' here: the document component. The documents are the records of the client's table Dokumente;
' one belongs to a master record when its DBBkzBez is the master table's area (Bereich in the data
' file) and its Nr is the master's value of the first field of the index IxName names (the master
' table's first index when IxName is empty); for area MAND every such document belongs to it.
' The document's content is its Blob field.
Namespace BpNT

    Public Interface IAutoDokument2
        Sub InitDB(master As AutoDataSet)
        ReadOnly Property DataSet As AutoDataSet
        Sub GetDokData(fileName As String)
    End Interface

    Friend Class AutoDokument
        Implements IAutoDokument2

        Private ReadOnly _mandant As MandantDaten
        Private _ds As AutoDataSet

        Friend Sub New(mandant As MandantDaten)
            _mandant = mandant
        End Sub

        ''' <summary>Binds the component to the current record of master and opens its documents.</summary>
        Public Sub InitDB(master As AutoDataSet) Implements IAutoDokument2.InitDB
            Dim satz = master.Aktuell
            If satz Is Nothing Then Throw New InvalidOperationException("Die Tabelle " & master.Name & " steht auf keinem Datensatz.")
            Dim bereich = master.Def.Bereich
            If bereich = "" Then Throw New InvalidOperationException("Zur Tabelle " & master.Name & " gibt es keine Dokumente.")
            Dim dok = _mandant.Tabelle("Dokumente")
            If dok Is Nothing Then Throw New InvalidOperationException("Der Mandant " & _mandant.MandNr & " hat keine Tabelle Dokumente.")
            Dim saetze = dok.Datensaetze.Where(Function(d) Gehoert(d, bereich, master.Def, satz)).ToList()
            _ds = New AutoDataSet(dok, saetze, _mandant)
        End Sub

        ''' <summary>The documents of the master given to InitDB (the same dataset on every call).</summary>
        Public ReadOnly Property DataSet As AutoDataSet Implements IAutoDokument2.DataSet
            Get
                If _ds Is Nothing Then Throw New InvalidOperationException("InitDB wurde noch nicht aufgerufen.")
                Return _ds
            End Get
        End Property

        ''' <summary>Writes the content of the DataSet's current document to fileName.</summary>
        Public Sub GetDokData(fileName As String) Implements IAutoDokument2.GetDokData
            Dim satz = DataSet.Aktuell
            If satz Is Nothing Then Throw New InvalidOperationException("Es ist kein Dokument gewählt.")
            Dim feld = _ds.Def.Felder.FirstOrDefault(Function(f) f.Typ = FieldType.Blob)
            Dim inhalt As Object = Nothing
            If feld Is Nothing OrElse Not satz.Werte.TryGetValue(feld.Name, inhalt) Then Throw New InvalidOperationException("Das Dokument hat keinen Inhalt.")
            File.WriteAllBytes(fileName, CType(inhalt, Byte()))
        End Sub

        Private Shared Function Gehoert(d As Datensatz, bereich As String, master As TabellenDef, satz As Datensatz) As Boolean
            If Not String.Equals(Wert(d, "DBBkzBez"), bereich, StringComparison.OrdinalIgnoreCase) Then Return False
            If String.Equals(bereich, "MAND", StringComparison.OrdinalIgnoreCase) Then Return True
            Dim ixName = Wert(d, "IxName")
            Dim idx = If(ixName = "", master.Indizes.FirstOrDefault(),
                         master.Indizes.FirstOrDefault(Function(i) String.Equals(i.Name, ixName, StringComparison.OrdinalIgnoreCase)))
            If idx Is Nothing Then Return False
            Return String.Equals(Wert(d, "Nr"), Wert(satz, idx.Felder(0).Name), StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function Wert(s As Datensatz, feld As String) As String
            Dim w As Object = Nothing
            s.Werte.TryGetValue(feld, w)
            Return Convert.ToString(w, CultureInfo.InvariantCulture).Trim()
        End Function
    End Class

End Namespace
