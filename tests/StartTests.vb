''' <summary>The start-up job: the command-line rules of the splash and the log it opens.</summary>
Public Class StartTests

    ''' <summary>
    ''' Starten runs this test assembly under mono with the given arguments, so Testprogramm's Main
    ''' performs the splash's parameter check in a fresh process with its own command line, and it
    ''' returns everything that process printed.
    ''' </summary>
    Private Shared Function Starten(Parameter As String) As String
        Dim Aufruf As New ProcessStartInfo("mono", """" & GetType(StartTests).Assembly.Location & """ " & Parameter) With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .StandardOutputEncoding = Text.Encoding.UTF8}
        Using Prozess = Process.Start(Aufruf)
            ' Standard output is read to the end before WaitForExit, so a full output pipe cannot
            ' stall the child while the test waits for it.
            Dim Ausgabe = Prozess.StandardOutput.ReadToEnd
            Prozess.WaitForExit()
            Return Ausgabe
        End Using
    End Function

    <Fact>
    Public Sub Startparameter_folgen_ihren_Regeln()
        ' Keys come out lowercase and sorted, so "/M:Demo /A:2" prints a before m, and "/J" alone
        ' stores 0; stripping vbCr makes CRLF output match.
        Assert.Equal("PARAMETER:a=2" & vbLf & "PARAMETER:m=Demo" & vbLf, Starten("/M:Demo /A:2").Replace(vbCr, ""))
        Assert.Equal("PARAMETER:j=0" & vbLf & "PARAMETER:m=Demo" & vbLf, Starten("/m:Demo /J").Replace(vbCr, ""))

        Dim NurM = Starten("/M:Demo")
        Assert.Contains("'M' kann nur in Verbindung mit 'A:' oder 'J'", NurM)
        ' A failed check must leave no parameter stored, so nothing is printed.
        Assert.DoesNotContain("PARAMETER:", NurM)
        Dim NurJ = Starten("/J")
        Assert.Contains("'J' benötigt ebenfalls den Parameter M", NurJ)
        Assert.DoesNotContain("PARAMETER:", NurJ)
        Dim NurA = Starten("/A:1")
        Assert.Contains("'A' benötigt ebenfalls den Parameter M", NurA)
        Assert.DoesNotContain("PARAMETER:", NurA)
        ' An A of 5 is out of range, so M also reports its missing partner.
        Dim FalschesA = Starten("/M:Demo /A:5")
        Assert.Contains("nur Werte mit 1,2,3 oder 4", FalschesA)
        Assert.Contains("'M' kann nur in Verbindung", FalschesA)
        Assert.DoesNotContain("PARAMETER:", FalschesA)
        Assert.Contains("fehlt die Bezeichnung des Mandanten", Starten("/M: /J"))
        Assert.Contains("Folgende Parameter sind möglich", Starten("/?"))
    End Sub

    <Fact>
    Public Sub Protokoll_wird_im_Programmordner_angelegt()
        Assert.True(Protokolldatei_erstellen())
        Dim Ordner = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Allerex", "BPBackup2SQL")
        Assert.Equal(Ordner, CommonAppDataFolder)
        ' The newest .txt by write time is taken as the log just created.
        Dim Datei = New DirectoryInfo(Path.Combine(Ordner, "Protokoll")).GetFiles("*.txt").OrderBy(Function(f) f.LastWriteTime).Last
        Assert.StartsWith("Protokoll ", Datei.Name)
        Assert.Contains("Instanz 1", Datei.Name)
        Assert.Contains("gestartet", File.ReadAllText(Datei.FullName))
    End Sub
End Class
