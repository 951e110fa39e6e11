Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Programmname, Lizenzdaten und die symmetrische Verschlüsselung von Texten mit einem Schlüssel.
''' </summary>
Module mdlVerschlüsselung

    Public Structure CSLizenzStruktur
        Public LizenzMindestDatum As Date
        Public LizenzEndeDatum As Date
        Public ProgrammName As String
        Public KDName As String
        Public KDPLZ As String
        Public KDNr As String
        Public KDOrt As String
        Public IST_DEMOVERSION As Boolean
        Public LizenzIstGueltig As Boolean
        Public EnterpriseEdition As Boolean
        Public ModulAdressupload As Boolean
        Public ModulVorgangPDFupload As Boolean
    End Structure

    Public CSProgrammName As String = ""
    Public CSProgrammLizenz As CSLizenzStruktur

    Private Function Verschlüsseler(Schlüssel As String) As Aes
        Dim Ableitung As New Rfc2898DeriveBytes(Schlüssel, Encoding.UTF8.GetBytes(Schlüssel & "CS-Salz"), 1000)
        Dim Verfahren As Aes = Aes.Create()
        Verfahren.Key = Ableitung.GetBytes(32)
        Verfahren.IV = Ableitung.GetBytes(16)
        Return Verfahren
    End Function

    ''' <summary>Verschlüsselt Text mit Schlüssel (AES) und gibt das Ergebnis als Base64 zurück.</summary>
    Public Function Text_Verschluesseln(Schlüssel As String, Text As String) As String
        Using Verfahren = Verschlüsseler(Schlüssel)
            Dim Klartext As Byte() = Encoding.UTF8.GetBytes(If(Text, ""))
            Return Convert.ToBase64String(Verfahren.CreateEncryptor.TransformFinalBlock(Klartext, 0, Klartext.Length))
        End Using
    End Function

    ''' <summary>
    ''' Entschlüsselt, was Text_Verschluesseln mit demselben Schlüssel erzeugt hat. Passt der
    ''' Schlüssel nicht oder ist der Text kaputt, gibt es bei FehlerIgnorieren "" zurück, sonst
    ''' wird der Fehler weitergereicht.
    ''' </summary>
    Public Function Text_Entschluesseln(Schlüssel As String, Text As String, FehlerIgnorieren As Boolean) As String
        Try
            Using Verfahren = Verschlüsseler(Schlüssel)
                Dim Geheimtext As Byte() = Convert.FromBase64String(If(Text, "").Trim)
                Return Encoding.UTF8.GetString(Verfahren.CreateDecryptor.TransformFinalBlock(Geheimtext, 0, Geheimtext.Length))
            End Using
        Catch ex As Exception
            If Not FehlerIgnorieren Then Throw
            Return ""
        End Try
    End Function

End Module
