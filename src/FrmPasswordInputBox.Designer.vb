<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPasswordInputBox
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblKennwortVorgabe = New System.Windows.Forms.Label()
        Me.TxtKennwort = New System.Windows.Forms.TextBox()
        Me.CmdOK = New System.Windows.Forms.Button()
        Me.CmdAbbruch = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblKennwortVorgabe
        '
        Me.lblKennwortVorgabe.Location = New System.Drawing.Point(12, 12)
        Me.lblKennwortVorgabe.Name = "lblKennwortVorgabe"
        Me.lblKennwortVorgabe.Size = New System.Drawing.Size(260, 20)
        Me.lblKennwortVorgabe.TabIndex = 0
        '
        'TxtKennwort
        '
        Me.TxtKennwort.Location = New System.Drawing.Point(12, 38)
        Me.TxtKennwort.Name = "TxtKennwort"
        Me.TxtKennwort.Size = New System.Drawing.Size(260, 20)
        Me.TxtKennwort.TabIndex = 1
        Me.TxtKennwort.UseSystemPasswordChar = True
        '
        'CmdOK
        '
        Me.CmdOK.Location = New System.Drawing.Point(116, 70)
        Me.CmdOK.Name = "CmdOK"
        Me.CmdOK.Size = New System.Drawing.Size(75, 25)
        Me.CmdOK.TabIndex = 2
        Me.CmdOK.Text = "OK"
        '
        'CmdAbbruch
        '
        Me.CmdAbbruch.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdAbbruch.Location = New System.Drawing.Point(197, 70)
        Me.CmdAbbruch.Name = "CmdAbbruch"
        Me.CmdAbbruch.Size = New System.Drawing.Size(75, 25)
        Me.CmdAbbruch.TabIndex = 3
        Me.CmdAbbruch.Text = "Abbruch"
        '
        'FrmPasswordInputBox
        '
        Me.AcceptButton = Me.CmdOK
        Me.CancelButton = Me.CmdAbbruch
        Me.ClientSize = New System.Drawing.Size(284, 107)
        Me.Controls.Add(Me.lblKennwortVorgabe)
        Me.Controls.Add(Me.TxtKennwort)
        Me.Controls.Add(Me.CmdOK)
        Me.Controls.Add(Me.CmdAbbruch)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmPasswordInputBox"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Freischaltcode"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblKennwortVorgabe As Label
    Friend WithEvents TxtKennwort As TextBox
    Friend WithEvents CmdOK As Button
    Friend WithEvents CmdAbbruch As Button
End Class
