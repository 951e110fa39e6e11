''' <summary>The login job (FrmLogin, bpnextklein) against the büro+ stand-in, and the licence check.</summary>
Public Class LoginTests

    <Fact>
    Public Sub Anmeldung_öffnet_das_Hauptfenster_und_falsches_Kennwort_lässt_den_Login_offen()
        Ausführen(Sub()
                      Dim Haupt = Hauptfenster("DEMO")
                      Assert.Equal("Mandant:DEMO", Haupt.LblMandant.Text)
                      Assert.True(Haupt.Visible)
                      Assert.Equal("KEINE LIZENZ", Haupt.LblLizenz.Text)

                      My.MyProject.Forms.FrmHauptform = Nothing
                      My.MyProject.Forms.FrmLogin = Nothing
                      Dim Login = Anmelden("DEMO", "falsch")
                      Assert.True(Login.Visible)
                      Assert.Equal("", Login.TxtBPKennwort.Text)
                      Assert.True(Login.CmdOK.Enabled)
                      Assert.False(My.MyProject.Forms.FrmHauptform.Visible)
                  End Sub)
        Assert.Contains("Zugangsdaten ungültig", AlleMeldungen)
    End Sub
End Class
