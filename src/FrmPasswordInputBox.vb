Public Class FrmPasswordInputBox

    ''' <summary>
    ''' Nur der Freischaltcode des Programms (PWPROTECTIONKEY) gibt OK zurück; ein falscher Code
    ''' leert das Feld und lässt das Fenster offen.
    ''' </summary>
    Private Sub CmdOK_Click(sender As Object, e As EventArgs) Handles CmdOK.Click
        If TxtKennwort.Text = PWPROTECTIONKEY Then
            Me.DialogResult = DialogResult.OK
        Else
            MessageBox.Show("Der Freischaltcode ist falsch.")
            TxtKennwort.Text = ""
        End If
    End Sub
End Class
