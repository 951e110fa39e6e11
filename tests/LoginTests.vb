''' <summary>The login job (FrmLogin, bpnextklein) against the büro+ stand-in, and the licence check.</summary>
Public Class LoginTests

    <Fact>
    Public Sub Anmeldung_öffnet_das_Hauptfenster_und_falsches_Kennwort_lässt_den_Login_offen()
        ' The whole login sequence runs on the single UI thread so that the My.Forms default
        ' instances the program creates are the same ones these asserts read. Message boxes are
        ' answered there by a timer, and their texts are only checked after Ausführen returns.
        Ausführen(Sub()
                      Dim Haupt = Hauptfenster("DEMO")
                      Assert.Equal("Mandant:DEMO", Haupt.LblMandant.Text)
                      Assert.True(Haupt.Visible)
                      Assert.Equal("KEINE LIZENZ", Haupt.LblLizenz.Text)
                      ' The client list in the settings key is comma separated. Splitting it means
                      ' DEMO must be a whole entry, not just a substring of another name.
                      Assert.Contains("DEMO", CStr(Microsoft.Win32.Registry.GetValue(Einstellungen, "BPMANDANTENLISTE", "")).Split(","c))
                      ' The password is saved encrypted and comes back for the autologon (/M).
                      Dim Gespeichert = CStr(Microsoft.Win32.Registry.GetValue(Einstellungen, "BPKENNWORT", ""))
                      ' The stored value must differ from the plain password but decrypt back to
                      ' it when the third argument is True. Together the two checks show a
                      ' reversible encryption rather than a plain copy.
                      Assert.NotEqual("geheim", Gespeichert)
                      Assert.Equal("geheim", Text_Entschluesseln("<PASSWORD-ENCRYPTION-KEY>", Gespeichert, True))

                      ' Clearing both default instances forces new forms. Without this, the second
                      ' login would reuse the main window that is already open and visible.
                      My.MyProject.Forms.FrmHauptform = Nothing
                      My.MyProject.Forms.FrmLogin = Nothing
                      Dim Login = Anmelden("DEMO", "falsch")
                      Assert.True(Login.Visible)
                      ' A rejected password leaves the login form open, clears the password box
                      ' and enables OK again, so the user can retry.
                      Assert.Equal("", Login.TxtBPKennwort.Text)
                      Assert.True(Login.CmdOK.Enabled)
                      Assert.False(My.MyProject.Forms.FrmHauptform.Visible)
                  End Sub)
        Assert.Contains("Zugangsdaten ungültig", AlleMeldungen)
    End Sub

    <Fact>
    Public Sub Autologon_mit_abgelehnter_Eingabe_gibt_die_Knöpfe_wieder_frei()
        ' Other tests leave texts in the shared message list. Clearing it first lets the exact
        ' comparison at the end see only this test's message.
        Meldungen.Clear()
        Ausführen(Sub()
                      My.MyProject.Forms.FrmHauptform = Nothing
                      My.MyProject.Forms.FrmLogin = Nothing
                      StandInEinrichten()
                      ' An empty logon name combined with start parameter m triggers the automatic
                      ' logon (/M) and makes it fail at the name check.
                      Microsoft.Win32.Registry.SetValue(Einstellungen, "BPANMELDENAME", "")
                      ProgrammStartParameterHashTable("m") = "DEMO"
                      Try
                          Dim Login = My.MyProject.Forms.FrmLogin
                          Login.Show()
                          ' After the rejected autologon both buttons must be usable again;
                          ' otherwise the user could neither retry nor cancel.
                          Assert.True(Login.CmdOK.Enabled)
                          Assert.True(Login.CmdAbbruch.Enabled)
                          Assert.False(My.MyProject.Forms.FrmHauptform.Visible)
                      Finally
                          ' The start parameter table is shared program state. Removing m in
                          ' Finally stops later tests from logging on automatically, even when an
                          ' assert above fails.
                          ProgrammStartParameterHashTable.Remove("m")
                      End Try
                  End Sub)
        Assert.Equal("Der Anmeldename ist noch nicht korrekt.", AlleMeldungen)
    End Sub

    <Fact>
    Public Sub Unbekannter_Mandant_lässt_den_Login_offen()
        Meldungen.Clear()
        Ausführen(Sub()
                      My.MyProject.Forms.FrmHauptform = Nothing
                      My.MyProject.Forms.FrmLogin = Nothing
                      StandInEinrichten()
                      Dim Login = Anmelden("GIBTESNICHT")
                      Assert.True(Login.Visible)
                      Assert.Equal("", Login.TxtBPKennwort.Text)
                  End Sub)
        Assert.Contains("Die Anmeldung an den Mandanten ist ungültig", AlleMeldungen)
    End Sub

    <Fact>
    Public Sub Ohne_Lizenzdatei_läuft_das_Programm_als_ungültige_Demo()
        Ausführen(Sub()
                      StandInEinrichten()
                      CSProgrammName = "BPBackup2SQL"
                      ' The licence fields start with valid, non-demo values, so each assert below
                      ' proves the check overwrote them because no licence file exists.
                      CSProgrammLizenz.LizenzMindestDatum = CDate("01.09.2023")
                      CSProgrammLizenz.LizenzIstGueltig = True
                      CSProgrammLizenz.IST_DEMOVERSION = False
                      CSProgrammLizenz.KDName = "Alt"
                      CSProgrammLizenzcheck()
                  End Sub)
        ' The licence file would sit in the common app-data folder under Lizenz, named after
        ' CSProgrammName plus .CS.
        Assert.False(File.Exists(Path.Combine(CommonAppDataFolder, "Lizenz", "BPBackup2SQL.CS")))
        Assert.False(CSProgrammLizenz.LizenzIstGueltig)
        Assert.True(CSProgrammLizenz.IST_DEMOVERSION)
        Assert.Equal("", CSProgrammLizenz.KDName)
        ' An end date already in the past marks the demo as expired.
        Assert.True(CSProgrammLizenz.LizenzEndeDatum < Now)
    End Sub

    <Fact>
    Public Sub Versionsprüfung_liest_die_registrierte_büroplus_Datei()
        StandInEinrichten()
        Dim Mit = BPVersion_Registry()
        ' The result has the form name|number. With the program path registered, the number after
        ' the separator is 7012.
        Assert.EndsWith("|7012", Mit)
        Assert.StartsWith("Büroplus NexT", Mit)
        Using Schlüssel = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\microtech\Buero Plus\NexT", True)
            Schlüssel.DeleteValue("Programmpfad")
        End Using
        Try
            Dim Ohne = BPVersion_Registry()
            Assert.Equal("0", Mid(Ohne, InStr(Ohne, "|") + 1))
        Finally
            StandInEinrichten()
        End Try
    End Sub
End Class
