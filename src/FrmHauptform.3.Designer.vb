Partial Class FrmHauptform
    Inherits System.Windows.Forms.Form

    Friend WithEvents LblDBSQLite As Label
    Friend WithEvents ChkOptionMirror As CheckBox
    Friend WithEvents ComboTabellenauswahl As ComboBox
    Friend WithEvents LblTabellenauswahl As Label
    Friend WithEvents LblMandant As Label
    Friend WithEvents Cmd_JoinTabellen As Button
    Friend WithEvents LblLizenz As Label
End Class
