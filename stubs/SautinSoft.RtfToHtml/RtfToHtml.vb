' Stand-in for an RTF-to-HTML converter library that is not to be had here.
' It offers the members the program sets in ConvertRTF2HTML (mdlBPBackup2SQL.vb) and leaves the
' conversion itself to the RtfPipe package; the options chosen here shape what is put around
' and into RtfPipe's HTML (body only or whole page, default font, character references, images).
Imports System.IO
Imports RtfPipe

Namespace SautinSoft

    ''' <summary>Converts RTF text to HTML.</summary>
    Public Class RtfToHtml

        Public Enum eOutputFormat
            XHTML_10_transitional
        End Enum

        Public Enum eHtmlParts
            ''' <summary>A whole page: doctype, html, head and body.</summary>
            Complete
            ''' <summary>Only what goes inside the body element.</summary>
            ContentBody
        End Enum

        Public Enum eFont
            Times
            Arial
        End Enum

        Public Enum eEncoding
            ''' <summary>Windows code page 1252.</summary>
            Standart_1252__Windows_Arabic
        End Enum

        ''' <summary>Settings for the text: where the CSS goes and the default font.</summary>
        Public Class TextStyleSettings
            ''' <summary>True: the font goes into a style attribute; False: into a style element.</summary>
            Public Property InlineCSS As Boolean = True
            ''' <summary>Font for all text that the RTF does not give a font of its own.</summary>
            Public Property Font As eFont = eFont.Times
        End Class

        ''' <summary>Settings for pictures in the RTF.</summary>
        Public Class ImageStyleSettings
            ''' <summary>True: pictures are put into the HTML as data: URIs.</summary>
            Public Property IncludeImageInHtml As Boolean
        End Class

        ''' <summary>Licence serial; kept, but this stand-in needs none.</summary>
        Public Property Serial As String = ""
        Public Property OutputFormat As eOutputFormat = eOutputFormat.XHTML_10_transitional
        Public Property HtmlParts As eHtmlParts = eHtmlParts.Complete
        ''' <summary>The character set the HTML is written for; characters outside it become numeric references.</summary>
        Public Property Encoding As eEncoding = eEncoding.Standart_1252__Windows_Arabic
        ''' <summary>True: every character beyond ASCII is written as a numeric reference (&amp;#NNN;).</summary>
        Public Property UseNumericCharacterReference As Boolean
        Public ReadOnly Property TextStyle As New TextStyleSettings()
        Public ReadOnly Property ImageStyle As New ImageStyleSettings()

        ''' <summary>Converts one RTF document to HTML, as chosen by the properties.</summary>
        Public Function ConvertString(rtf As String) As String
            Dim settings As New RtfHtmlSettings()
            If ImageStyle.IncludeImageInHtml Then
                settings.ImageUriGetter = Function(pic As Picture) "data:" & pic.MimeType() & ";base64," & Convert.ToBase64String(pic.Bytes)
            End If
            Dim content As String = RtfPipe.Rtf.ToHtml(New RtfSource(New StringReader(rtf)), settings)
            content = EncodeCharacters(content)

            Dim fontFamily As String = If(TextStyle.Font = eFont.Arial, "Arial, Helvetica, sans-serif", "'Times New Roman', Times, serif")
            Dim styleElement As String = ""
            If TextStyle.InlineCSS Then
                content = "<div style=""font-family:" & fontFamily & """>" & content & "</div>"
            Else
                styleElement = "<style type=""text/css"">.rtf{font-family:" & fontFamily & "}</style>"
                content = "<div class=""rtf"">" & content & "</div>"
            End If

            If HtmlParts = eHtmlParts.ContentBody Then
                Return styleElement & content
            End If
            Dim page As New StringBuilder()
            page.Append("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">")
            page.Append("<html xmlns=""http://www.w3.org/1999/xhtml""><head>")
            page.Append("<meta http-equiv=""Content-Type"" content=""text/html; charset=" & OutputEncoding().WebName & """ />")
            page.Append(styleElement)
            page.Append("</head><body>").Append(content).Append("</body></html>")
            Return page.ToString()
        End Function

        Private Function OutputEncoding() As Encoding
            ' Only one character set can be chosen: Windows-1252.
            Return System.Text.Encoding.GetEncoding(1252)
        End Function

        ''' <summary>Writes characters as numeric references: all beyond ASCII if so asked, else those the character set lacks.</summary>
        Private Function EncodeCharacters(html As String) As String
            Dim enc As Encoding = System.Text.Encoding.GetEncoding(OutputEncoding().CodePage, EncoderFallback.ExceptionFallback, DecoderFallback.ExceptionFallback)
            Dim result As New StringBuilder(html.Length)
            Dim i As Integer = 0
            While i < html.Length
                Dim c As Char = html(i)
                If AscW(c) < 128 Then
                    result.Append(c)
                    i += 1
                    Continue While
                End If
                Dim codePoint As Integer
                Dim width As Integer = 1
                If Char.IsHighSurrogate(c) AndAlso i + 1 < html.Length AndAlso Char.IsLowSurrogate(html(i + 1)) Then
                    codePoint = Char.ConvertToUtf32(c, html(i + 1))
                    width = 2
                Else
                    codePoint = AscW(c)
                End If
                If UseNumericCharacterReference OrElse Not CanEncode(enc, html.Substring(i, width)) Then
                    result.Append("&#").Append(codePoint).Append(";"c)
                Else
                    result.Append(html, i, width)
                End If
                i += width
            End While
            Return result.ToString()
        End Function

        Private Shared Function CanEncode(enc As Encoding, s As String) As Boolean
            Try
                enc.GetBytes(s)
                Return True
            Catch ex As EncoderFallbackException
                Return False
            End Try
        End Function

    End Class

End Namespace
