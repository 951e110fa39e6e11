' Stand-in for the ERP host program's automation API (namespace BpNT), which is not to be had
' here: turns the RTF an INFO field stores into the plain text the API reads out as text.
Namespace BpNT

    Friend Module RtfText

        ' Groups with these control words hold no text of the document.
        Private ReadOnly Auslassen As String() = {"fonttbl", "colortbl", "stylesheet", "info", "pict", "header", "footer", "listtable", "listoverridetable", "generator", "themedata", "latentstyles"}

        Function NachText(rtf As String) As String
            If Not rtf.TrimStart().StartsWith("{\rtf", StringComparison.Ordinal) Then Return rtf
            Dim ansi = Encoding.GetEncoding(1252)
            Dim sb As New StringBuilder
            Dim stapel As New Stack(Of Boolean)
            Dim weg = False
            Dim i = 0
            While i < rtf.Length
                Dim c = rtf(i)
                If c = "{"c Then
                    stapel.Push(weg)
                    i += 1
                ElseIf c = "}"c Then
                    If stapel.Count > 0 Then weg = stapel.Pop()
                    i += 1
                ElseIf c = vbCr OrElse c = vbLf Then
                    i += 1
                ElseIf c <> "\"c Then
                    If Not weg Then sb.Append(c)
                    i += 1
                ElseIf i + 1 >= rtf.Length Then
                    i += 1
                Else
                    Dim z = rtf(i + 1)
                    If z = "\"c OrElse z = "{"c OrElse z = "}"c Then
                        If Not weg Then sb.Append(z)
                        i += 2
                    ElseIf z = "'"c AndAlso i + 3 < rtf.Length Then
                        If Not weg Then sb.Append(ansi.GetString({Convert.ToByte(rtf.Substring(i + 2, 2), 16)}))
                        i += 4
                    ElseIf z = "*"c Then
                        weg = True
                        i += 2
                    ElseIf Char.IsLetter(z) Then
                        Dim j = i + 1
                        While j < rtf.Length AndAlso Char.IsLetter(rtf(j))
                            j += 1
                        End While
                        Dim wort = rtf.Substring(i + 1, j - i - 1)
                        Dim k = j
                        If k < rtf.Length AndAlso rtf(k) = "-"c Then k += 1
                        While k < rtf.Length AndAlso Char.IsDigit(rtf(k))
                            k += 1
                        End While
                        Dim zahl = rtf.Substring(j, k - j)
                        If k < rtf.Length AndAlso rtf(k) = " "c Then k += 1
                        i = k
                        If Auslassen.Contains(wort) Then weg = True
                        If Not weg Then
                            Select Case wort
                                Case "par", "line" : sb.AppendLine()
                                Case "tab" : sb.Append(vbTab)
                                Case "u"
                                    Dim n = CInt(zahl)
                                    sb.Append(ChrW(If(n < 0, n + 65536, n)))
                                    ' skip the one fallback character that follows \uN
                                    If i < rtf.Length AndAlso rtf(i) = "\"c AndAlso i + 1 < rtf.Length AndAlso rtf(i + 1) = "'"c Then
                                        i += 4
                                    ElseIf i < rtf.Length AndAlso rtf(i) <> "\"c AndAlso rtf(i) <> "{"c AndAlso rtf(i) <> "}"c Then
                                        i += 1
                                    End If
                            End Select
                        End If
                    Else
                        If Not weg AndAlso z = "~"c Then sb.Append(" "c)
                        i += 2
                    End If
                End If
            End While
            Return sb.ToString().TrimEnd()
        End Function

    End Module

End Namespace
