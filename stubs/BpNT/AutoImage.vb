' Stand-in for the ERP host program's automation API (namespace BpNT), which is not to be had
' here: the image object of a Bild field. An image is embedded (bytes in the data file), a link to
' a file, or a link "bpref://…@Bld:Nr/<n>" to the record with BldNr n in the client's table Bilder.
Namespace BpNT

    Public Interface IAutoImage
        ReadOnly Property ImageType As BpNT.ImageType
        ReadOnly Property LinkFileName As String
        Sub SaveToFileEx(fileName As String, typ As BpNT.ImageType)
    End Interface

    Friend Class AutoImage
        Implements IAutoImage

        Private ReadOnly _bild As BildWert
        Private ReadOnly _mandant As MandantDaten

        Friend Sub New(bild As BildWert, mandant As MandantDaten)
            _bild = bild
            _mandant = mandant
        End Sub

        ''' <summary>"" for an embedded image (or none), else the link as stored.</summary>
        Public ReadOnly Property LinkFileName As String Implements IAutoImage.LinkFileName
            Get
                Return If(_bild Is Nothing, "", _bild.Link)
            End Get
        End Property

        ''' <summary>Format of the image (of the linked one for a link); -1 when there is none.</summary>
        Public ReadOnly Property ImageType As BpNT.ImageType Implements IAutoImage.ImageType
            Get
                Dim q = Quelle(_bild)
                Return If(q Is Nothing, CType(-1, BpNT.ImageType), q.Typ)
            End Get
        End Property

        ''' <summary>Writes the image to fileName in the given format.</summary>
        Public Sub SaveToFileEx(fileName As String, typ As BpNT.ImageType) Implements IAutoImage.SaveToFileEx
            Dim q = Quelle(_bild)
            If q Is Nothing Then Throw New InvalidOperationException("Es ist kein Bild vorhanden.")
            Dim daten = If(q.Daten, File.ReadAllBytes(q.Link))
            If typ = q.Typ Then
                File.WriteAllBytes(fileName, daten)
                Return
            End If
            Dim format As System.Drawing.Imaging.ImageFormat
            Select Case typ
                Case BpNT.ImageType.imgJPEG : format = System.Drawing.Imaging.ImageFormat.Jpeg
                Case BpNT.ImageType.imgPNG : format = System.Drawing.Imaging.ImageFormat.Png
                Case BpNT.ImageType.imgBitmap : format = System.Drawing.Imaging.ImageFormat.Bmp
                Case Else : Throw New NotSupportedException("Ein Bild kann nicht in das Format " & typ.ToString & " umgewandelt werden.")
            End Select
            Using ms As New MemoryStream(daten), img = System.Drawing.Image.FromStream(ms)
                img.Save(fileName, format)
            End Using
        End Sub

        ''' <summary>The image the value stands for: itself, the linked file, or the Bilder record.</summary>
        Private Function Quelle(b As BildWert) As BildWert
            If b Is Nothing Then Return Nothing
            If b.Link = "" Then Return If(b.Daten Is Nothing, Nothing, b)
            Dim p = b.Link.IndexOf("@Bld:Nr/", StringComparison.OrdinalIgnoreCase)
            If b.Link.StartsWith("bpref://", StringComparison.OrdinalIgnoreCase) AndAlso p >= 0 Then
                Dim nr = b.Link.Substring(p + 8)
                Dim bilder = _mandant.Tabelle("Bilder")
                If bilder Is Nothing OrElse bilder.Feld("BldNr") Is Nothing Then Return Nothing
                For Each s In bilder.Datensaetze
                    Dim w As Object = Nothing
                    If s.Werte.TryGetValue("BldNr", w) AndAlso String.Equals(Convert.ToString(w, CultureInfo.InvariantCulture), nr.Trim, StringComparison.OrdinalIgnoreCase) Then
                        Dim bild As Object = Nothing
                        s.Werte.TryGetValue("Bild", bild)
                        Dim ziel = TryCast(bild, BildWert)
                        If ziel Is Nothing OrElse ziel.Link.StartsWith("bpref://", StringComparison.OrdinalIgnoreCase) Then Return Nothing
                        Return Quelle(ziel)
                    End If
                Next
                Return Nothing
            End If
            ' a file link: the format comes from the Typ the data file gives, else from the extension
            If b.TypGesetzt Then Return b
            Return New BildWert With {.Link = b.Link, .Typ = TypAusEndung(b.Link), .TypGesetzt = True}
        End Function

        Private Shared Function TypAusEndung(pfad As String) As BpNT.ImageType
            Select Case Path.GetExtension(pfad.Replace("\"c, "/"c)).ToLowerInvariant()
                Case ".png" : Return BpNT.ImageType.imgPNG
                Case ".ico" : Return BpNT.ImageType.imgIcon
                Case ".bmp" : Return BpNT.ImageType.imgBitmap
                Case Else : Return BpNT.ImageType.imgJPEG
            End Select
        End Function
    End Class

End Namespace
