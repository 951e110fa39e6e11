Partial Class FrmHauptform
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmHauptform))
        Me.PanelOben = New System.Windows.Forms.Panel()
        Me.LblLizenz = New System.Windows.Forms.Label()
        Me.Cmd_JoinTabellen = New System.Windows.Forms.Button()
        Me.LblMandant = New System.Windows.Forms.Label()
        Me.CmdAnleitung = New System.Windows.Forms.Button()
        Me.PBoxRechtsUnten = New System.Windows.Forms.PictureBox()
        Me.PBoxLinksUnten = New System.Windows.Forms.PictureBox()
        Me.PBoxRechtsOben = New System.Windows.Forms.PictureBox()
        Me.PBoxLinksOben = New System.Windows.Forms.PictureBox()
        Me.LblAnleitung = New System.Windows.Forms.Label()
        Me.CmdDokumente = New System.Windows.Forms.Button()
        Me.GrpBoxOptionen = New System.Windows.Forms.GroupBox()
        Me.ChkOptionMirror = New System.Windows.Forms.CheckBox()
        Me.ChkOptionOhneLtzAend = New System.Windows.Forms.CheckBox()
        Me.LblDBSQLite = New System.Windows.Forms.Label()
        Me.CmdTempDokOrdner = New System.Windows.Forms.Button()
        Me.TxtTempDokOrdner = New System.Windows.Forms.TextBox()
        Me.LblTempDokOrdner = New System.Windows.Forms.Label()
        Me.CmdDBSQLiteFolder = New System.Windows.Forms.Button()
        Me.CmdDBSQLite = New System.Windows.Forms.Button()
        Me.TxtDBSQLite = New System.Windows.Forms.TextBox()
        Me.CmdAbbruch = New System.Windows.Forms.Button()
        Me.CmdSQLiteBrowser = New System.Windows.Forms.Button()
        Me.CmdProtokollordner_Öffnen = New System.Windows.Forms.Button()
        Me.PBarFortschritt = New System.Windows.Forms.ProgressBar()
        Me.Cmd5_DatenAuslesen = New System.Windows.Forms.Button()
        Me.Cmd4_FelderAnlegen = New System.Windows.Forms.Button()
        Me.Cmd3_TabellenAnlegen = New System.Windows.Forms.Button()
        Me.Cmd2_DatenbankAnlegen = New System.Windows.Forms.Button()
        Me.Cmd1_Auslesen = New System.Windows.Forms.Button()
        Me.CmdExit = New System.Windows.Forms.Button()
        Me.LblPBarFortschritt = New System.Windows.Forms.Label()
        Me.TVBPTabellen = New System.Windows.Forms.TreeView()
        Me.LblAuslesenTabelle = New System.Windows.Forms.Label()
        Me.TxtAuslesenTabelle = New System.Windows.Forms.TextBox()
        Me.LblAuslesenAnzahlFelder = New System.Windows.Forms.Label()
        Me.TxtAuslesenAnzahlFelder = New System.Windows.Forms.TextBox()
        Me.LblAuslesenAnzahlDatensätze = New System.Windows.Forms.Label()
        Me.TxtAuslesenAnzahlDatensätze = New System.Windows.Forms.TextBox()
        Me.PBarTabellenfortschritt = New System.Windows.Forms.ProgressBar()
        Me.TxtAuslesenAnzahlDatensatzcounter = New System.Windows.Forms.TextBox()
        Me.LblSchraegstrich = New System.Windows.Forms.Label()
        Me.LblZeitStart = New System.Windows.Forms.Label()
        Me.LblZeitStop = New System.Windows.Forms.Label()
        Me.TxtZeitStart = New System.Windows.Forms.TextBox()
        Me.TxtZeitStop = New System.Windows.Forms.TextBox()
        Me.LblZeitJetzt = New System.Windows.Forms.Label()
        Me.TxtZeitJetzt = New System.Windows.Forms.TextBox()
        Me.ChkKannFortsetzen = New System.Windows.Forms.CheckBox()
        Me.BGW6_SQLiteDatenAuslesen = New System.ComponentModel.BackgroundWorker()
        Me.LblRotHinweis = New System.Windows.Forms.Label()
        Me.ComboTabellenauswahl = New System.Windows.Forms.ComboBox()
        Me.LblTabellenauswahl = New System.Windows.Forms.Label()
        Me.CmdTVHakenKeine = New System.Windows.Forms.Button()
        Me.CmdTVHakenAlle = New System.Windows.Forms.Button()
        Me.PanelOben.SuspendLayout()
        CType(Me.PBoxRechtsUnten, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PBoxLinksUnten, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PBoxRechtsOben, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PBoxLinksOben, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GrpBoxOptionen.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelOben
        '
        Me.PanelOben.BackColor = System.Drawing.Color.SteelBlue
        Me.PanelOben.Controls.Add(Me.LblLizenz)
        Me.PanelOben.Controls.Add(Me.Cmd_JoinTabellen)
        Me.PanelOben.Controls.Add(Me.LblMandant)
        Me.PanelOben.Controls.Add(Me.CmdAnleitung)
        Me.PanelOben.Controls.Add(Me.PBoxRechtsUnten)
        Me.PanelOben.Controls.Add(Me.PBoxLinksUnten)
        Me.PanelOben.Controls.Add(Me.PBoxRechtsOben)
        Me.PanelOben.Controls.Add(Me.PBoxLinksOben)
        Me.PanelOben.Controls.Add(Me.LblAnleitung)
        Me.PanelOben.Controls.Add(Me.CmdDokumente)
        Me.PanelOben.Controls.Add(Me.GrpBoxOptionen)
        Me.PanelOben.Controls.Add(Me.CmdAbbruch)
        Me.PanelOben.Controls.Add(Me.CmdSQLiteBrowser)
        Me.PanelOben.Controls.Add(Me.CmdProtokollordner_Öffnen)
        Me.PanelOben.Controls.Add(Me.PBarFortschritt)
        Me.PanelOben.Controls.Add(Me.Cmd5_DatenAuslesen)
        Me.PanelOben.Controls.Add(Me.Cmd4_FelderAnlegen)
        Me.PanelOben.Controls.Add(Me.Cmd3_TabellenAnlegen)
        Me.PanelOben.Controls.Add(Me.Cmd2_DatenbankAnlegen)
        Me.PanelOben.Controls.Add(Me.Cmd1_Auslesen)
        Me.PanelOben.Controls.Add(Me.CmdExit)
        Me.PanelOben.Controls.Add(Me.LblPBarFortschritt)
        Me.PanelOben.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelOben.Location = New System.Drawing.Point(0, 0)
        Me.PanelOben.Name = "PanelOben"
        Me.PanelOben.Size = New System.Drawing.Size(924, 195)
        Me.PanelOben.TabIndex = 3
        '
        'LblLizenz
        '
        Me.LblLizenz.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblLizenz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblLizenz.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblLizenz.ForeColor = System.Drawing.Color.White
        Me.LblLizenz.Location = New System.Drawing.Point(781, 170)
        Me.LblLizenz.Name = "LblLizenz"
        Me.LblLizenz.Size = New System.Drawing.Size(131, 19)
        Me.LblLizenz.TabIndex = 16
        Me.LblLizenz.Text = "Lizenz"
        Me.LblLizenz.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Cmd_JoinTabellen
        '
        Me.Cmd_JoinTabellen.Location = New System.Drawing.Point(677, 146)
        Me.Cmd_JoinTabellen.Name = "Cmd_JoinTabellen"
        Me.Cmd_JoinTabellen.Size = New System.Drawing.Size(88, 42)
        Me.Cmd_JoinTabellen.TabIndex = 51
        Me.Cmd_JoinTabellen.Text = "Join Tabellen"
        Me.Cmd_JoinTabellen.UseVisualStyleBackColor = True
        '
        'LblMandant
        '
        Me.LblMandant.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblMandant.ForeColor = System.Drawing.Color.White
        Me.LblMandant.Location = New System.Drawing.Point(612, 12)
        Me.LblMandant.Name = "LblMandant"
        Me.LblMandant.Size = New System.Drawing.Size(265, 23)
        Me.LblMandant.TabIndex = 50
        Me.LblMandant.Text = "Mandant..."
        Me.LblMandant.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CmdAnleitung
        '
        Me.CmdAnleitung.Image = My.Resources.Resources.AdobePDF16
        Me.CmdAnleitung.Location = New System.Drawing.Point(882, 5)
        Me.CmdAnleitung.Name = "CmdAnleitung"
        Me.CmdAnleitung.Size = New System.Drawing.Size(30, 30)
        Me.CmdAnleitung.TabIndex = 5
        Me.CmdAnleitung.UseVisualStyleBackColor = True
        '
        'PBoxRechtsUnten
        '
        Me.PBoxRechtsUnten.Image = My.Resources.Resources.icons8_unausgefüllte_checkbox_20x20
        Me.PBoxRechtsUnten.Location = New System.Drawing.Point(31, 168)
        Me.PBoxRechtsUnten.Name = "PBoxRechtsUnten"
        Me.PBoxRechtsUnten.Size = New System.Drawing.Size(20, 20)
        Me.PBoxRechtsUnten.TabIndex = 49
        Me.PBoxRechtsUnten.TabStop = False
        '
        'PBoxLinksUnten
        '
        Me.PBoxLinksUnten.Image = My.Resources.Resources.icons8_unausgefüllte_checkbox_20x20
        Me.PBoxLinksUnten.Location = New System.Drawing.Point(13, 168)
        Me.PBoxLinksUnten.Name = "PBoxLinksUnten"
        Me.PBoxLinksUnten.Size = New System.Drawing.Size(20, 20)
        Me.PBoxLinksUnten.TabIndex = 49
        Me.PBoxLinksUnten.TabStop = False
        '
        'PBoxRechtsOben
        '
        Me.PBoxRechtsOben.Image = My.Resources.Resources.icons8_unausgefüllte_checkbox_20x20
        Me.PBoxRechtsOben.Location = New System.Drawing.Point(31, 148)
        Me.PBoxRechtsOben.Name = "PBoxRechtsOben"
        Me.PBoxRechtsOben.Size = New System.Drawing.Size(20, 20)
        Me.PBoxRechtsOben.TabIndex = 49
        Me.PBoxRechtsOben.TabStop = False
        '
        'PBoxLinksOben
        '
        Me.PBoxLinksOben.Image = My.Resources.Resources.icons8_unausgefüllte_checkbox_20x20
        Me.PBoxLinksOben.Location = New System.Drawing.Point(13, 148)
        Me.PBoxLinksOben.Name = "PBoxLinksOben"
        Me.PBoxLinksOben.Size = New System.Drawing.Size(20, 20)
        Me.PBoxLinksOben.TabIndex = 49
        Me.PBoxLinksOben.TabStop = False
        '
        'LblAnleitung
        '
        Me.LblAnleitung.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblAnleitung.BackColor = System.Drawing.Color.LightYellow
        Me.LblAnleitung.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblAnleitung.Location = New System.Drawing.Point(778, 38)
        Me.LblAnleitung.Name = "LblAnleitung"
        Me.LblAnleitung.Size = New System.Drawing.Size(134, 130)
        Me.LblAnleitung.TabIndex = 48
        Me.LblAnleitung.Text = "Anleitung"
        '
        'CmdDokumente
        '
        Me.CmdDokumente.Location = New System.Drawing.Point(550, 119)
        Me.CmdDokumente.Name = "CmdDokumente"
        Me.CmdDokumente.Size = New System.Drawing.Size(50, 22)
        Me.CmdDokumente.TabIndex = 47
        Me.CmdDokumente.Text = "Dokumente"
        Me.CmdDokumente.UseVisualStyleBackColor = True
        '
        'GrpBoxOptionen
        '
        Me.GrpBoxOptionen.Controls.Add(Me.ChkOptionMirror)
        Me.GrpBoxOptionen.Controls.Add(Me.ChkOptionOhneLtzAend)
        Me.GrpBoxOptionen.Controls.Add(Me.LblDBSQLite)
        Me.GrpBoxOptionen.Controls.Add(Me.CmdTempDokOrdner)
        Me.GrpBoxOptionen.Controls.Add(Me.TxtTempDokOrdner)
        Me.GrpBoxOptionen.Controls.Add(Me.LblTempDokOrdner)
        Me.GrpBoxOptionen.Controls.Add(Me.CmdDBSQLiteFolder)
        Me.GrpBoxOptionen.Controls.Add(Me.CmdDBSQLite)
        Me.GrpBoxOptionen.Controls.Add(Me.TxtDBSQLite)
        Me.GrpBoxOptionen.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GrpBoxOptionen.ForeColor = System.Drawing.Color.White
        Me.GrpBoxOptionen.Location = New System.Drawing.Point(72, 12)
        Me.GrpBoxOptionen.Name = "GrpBoxOptionen"
        Me.GrpBoxOptionen.Size = New System.Drawing.Size(534, 100)
        Me.GrpBoxOptionen.TabIndex = 46
        Me.GrpBoxOptionen.TabStop = False
        Me.GrpBoxOptionen.Text = "Optionen"
        '
        'ChkOptionMirror
        '
        Me.ChkOptionMirror.AutoSize = True
        Me.ChkOptionMirror.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkOptionMirror.ForeColor = System.Drawing.Color.White
        Me.ChkOptionMirror.Location = New System.Drawing.Point(298, 71)
        Me.ChkOptionMirror.Name = "ChkOptionMirror"
        Me.ChkOptionMirror.Size = New System.Drawing.Size(140, 17)
        Me.ChkOptionMirror.TabIndex = 51
        Me.ChkOptionMirror.Text = "Spiegeln (auch löschen)"
        Me.ChkOptionMirror.UseVisualStyleBackColor = True
        '
        'ChkOptionOhneLtzAend
        '
        Me.ChkOptionOhneLtzAend.AutoSize = True
        Me.ChkOptionOhneLtzAend.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ChkOptionOhneLtzAend.ForeColor = System.Drawing.Color.White
        Me.ChkOptionOhneLtzAend.Location = New System.Drawing.Point(94, 71)
        Me.ChkOptionOhneLtzAend.Name = "ChkOptionOhneLtzAend"
        Me.ChkOptionOhneLtzAend.Size = New System.Drawing.Size(169, 17)
        Me.ChkOptionOhneLtzAend.TabIndex = 51
        Me.ChkOptionOhneLtzAend.Text = "LtzAend nicht berücksichtigen"
        Me.ChkOptionOhneLtzAend.UseVisualStyleBackColor = True
        '
        'LblDBSQLite
        '
        Me.LblDBSQLite.AutoSize = True
        Me.LblDBSQLite.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblDBSQLite.ForeColor = System.Drawing.Color.White
        Me.LblDBSQLite.Location = New System.Drawing.Point(14, 22)
        Me.LblDBSQLite.Name = "LblDBSQLite"
        Me.LblDBSQLite.Size = New System.Drawing.Size(74, 13)
        Me.LblDBSQLite.TabIndex = 8
        Me.LblDBSQLite.Text = "SQLite Ordner"
        '
        'CmdTempDokOrdner
        '
        Me.CmdTempDokOrdner.Location = New System.Drawing.Point(474, 45)
        Me.CmdTempDokOrdner.Name = "CmdTempDokOrdner"
        Me.CmdTempDokOrdner.Size = New System.Drawing.Size(24, 20)
        Me.CmdTempDokOrdner.TabIndex = 7
        Me.CmdTempDokOrdner.Text = "..."
        Me.CmdTempDokOrdner.UseVisualStyleBackColor = True
        '
        'TxtTempDokOrdner
        '
        Me.TxtTempDokOrdner.Location = New System.Drawing.Point(94, 45)
        Me.TxtTempDokOrdner.Name = "TxtTempDokOrdner"
        Me.TxtTempDokOrdner.Size = New System.Drawing.Size(370, 20)
        Me.TxtTempDokOrdner.TabIndex = 5
        '
        'LblTempDokOrdner
        '
        Me.LblTempDokOrdner.AutoSize = True
        Me.LblTempDokOrdner.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTempDokOrdner.ForeColor = System.Drawing.Color.White
        Me.LblTempDokOrdner.Location = New System.Drawing.Point(20, 48)
        Me.LblTempDokOrdner.Name = "LblTempDokOrdner"
        Me.LblTempDokOrdner.Size = New System.Drawing.Size(68, 13)
        Me.LblTempDokOrdner.TabIndex = 4
        Me.LblTempDokOrdner.Text = "temp. Ordner"
        '
        'CmdDBSQLiteFolder
        '
        Me.CmdDBSQLiteFolder.Image = My.Resources.Resources.folder_star
        Me.CmdDBSQLiteFolder.Location = New System.Drawing.Point(504, 20)
        Me.CmdDBSQLiteFolder.Name = "CmdDBSQLiteFolder"
        Me.CmdDBSQLiteFolder.Size = New System.Drawing.Size(24, 20)
        Me.CmdDBSQLiteFolder.TabIndex = 3
        Me.CmdDBSQLiteFolder.UseVisualStyleBackColor = True
        '
        'CmdDBSQLite
        '
        Me.CmdDBSQLite.Location = New System.Drawing.Point(474, 20)
        Me.CmdDBSQLite.Name = "CmdDBSQLite"
        Me.CmdDBSQLite.Size = New System.Drawing.Size(24, 20)
        Me.CmdDBSQLite.TabIndex = 2
        Me.CmdDBSQLite.Text = "..."
        Me.CmdDBSQLite.UseVisualStyleBackColor = True
        '
        'TxtDBSQLite
        '
        Me.TxtDBSQLite.Location = New System.Drawing.Point(94, 19)
        Me.TxtDBSQLite.Name = "TxtDBSQLite"
        Me.TxtDBSQLite.Size = New System.Drawing.Size(370, 20)
        Me.TxtDBSQLite.TabIndex = 1
        '
        'CmdAbbruch
        '
        Me.CmdAbbruch.Enabled = False
        Me.CmdAbbruch.Image = My.Resources.Resources.cancel
        Me.CmdAbbruch.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdAbbruch.Location = New System.Drawing.Point(542, 166)
        Me.CmdAbbruch.Name = "CmdAbbruch"
        Me.CmdAbbruch.Size = New System.Drawing.Size(72, 22)
        Me.CmdAbbruch.TabIndex = 12
        Me.CmdAbbruch.Text = "Abbruch"
        Me.CmdAbbruch.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.CmdAbbruch.UseVisualStyleBackColor = True
        '
        'CmdSQLiteBrowser
        '
        Me.CmdSQLiteBrowser.Image = My.Resources.Resources.SQLite_32x32
        Me.CmdSQLiteBrowser.Location = New System.Drawing.Point(12, 102)
        Me.CmdSQLiteBrowser.Name = "CmdSQLiteBrowser"
        Me.CmdSQLiteBrowser.Size = New System.Drawing.Size(39, 39)
        Me.CmdSQLiteBrowser.TabIndex = 15
        Me.CmdSQLiteBrowser.UseVisualStyleBackColor = True
        '
        'CmdProtokollordner_Öffnen
        '
        Me.CmdProtokollordner_Öffnen.Image = My.Resources.Resources.folder_star
        Me.CmdProtokollordner_Öffnen.Location = New System.Drawing.Point(12, 57)
        Me.CmdProtokollordner_Öffnen.Name = "CmdProtokollordner_Öffnen"
        Me.CmdProtokollordner_Öffnen.Size = New System.Drawing.Size(39, 39)
        Me.CmdProtokollordner_Öffnen.TabIndex = 14
        Me.CmdProtokollordner_Öffnen.UseVisualStyleBackColor = True
        '
        'PBarFortschritt
        '
        Me.PBarFortschritt.Location = New System.Drawing.Point(615, 38)
        Me.PBarFortschritt.Name = "PBarFortschritt"
        Me.PBarFortschritt.Size = New System.Drawing.Size(150, 28)
        Me.PBarFortschritt.TabIndex = 40
        '
        'Cmd5_DatenAuslesen
        '
        Me.Cmd5_DatenAuslesen.Enabled = False
        Me.Cmd5_DatenAuslesen.Location = New System.Drawing.Point(448, 146)
        Me.Cmd5_DatenAuslesen.Name = "Cmd5_DatenAuslesen"
        Me.Cmd5_DatenAuslesen.Size = New System.Drawing.Size(88, 42)
        Me.Cmd5_DatenAuslesen.TabIndex = 11
        Me.Cmd5_DatenAuslesen.Text = "5. Daten auslesen"
        Me.Cmd5_DatenAuslesen.UseVisualStyleBackColor = True
        '
        'Cmd4_FelderAnlegen
        '
        Me.Cmd4_FelderAnlegen.Enabled = False
        Me.Cmd4_FelderAnlegen.Location = New System.Drawing.Point(354, 146)
        Me.Cmd4_FelderAnlegen.Name = "Cmd4_FelderAnlegen"
        Me.Cmd4_FelderAnlegen.Size = New System.Drawing.Size(88, 42)
        Me.Cmd4_FelderAnlegen.TabIndex = 10
        Me.Cmd4_FelderAnlegen.Text = "4. Felder anlegen"
        Me.Cmd4_FelderAnlegen.UseVisualStyleBackColor = True
        '
        'Cmd3_TabellenAnlegen
        '
        Me.Cmd3_TabellenAnlegen.Enabled = False
        Me.Cmd3_TabellenAnlegen.Location = New System.Drawing.Point(260, 146)
        Me.Cmd3_TabellenAnlegen.Name = "Cmd3_TabellenAnlegen"
        Me.Cmd3_TabellenAnlegen.Size = New System.Drawing.Size(88, 42)
        Me.Cmd3_TabellenAnlegen.TabIndex = 9
        Me.Cmd3_TabellenAnlegen.Text = "3. Tabellen anlegen"
        Me.Cmd3_TabellenAnlegen.UseVisualStyleBackColor = True
        '
        'Cmd2_DatenbankAnlegen
        '
        Me.Cmd2_DatenbankAnlegen.Enabled = False
        Me.Cmd2_DatenbankAnlegen.Location = New System.Drawing.Point(166, 146)
        Me.Cmd2_DatenbankAnlegen.Name = "Cmd2_DatenbankAnlegen"
        Me.Cmd2_DatenbankAnlegen.Size = New System.Drawing.Size(88, 42)
        Me.Cmd2_DatenbankAnlegen.TabIndex = 8
        Me.Cmd2_DatenbankAnlegen.Text = "2. Datenbank anlegen"
        Me.Cmd2_DatenbankAnlegen.UseVisualStyleBackColor = True
        '
        'Cmd1_Auslesen
        '
        Me.Cmd1_Auslesen.Location = New System.Drawing.Point(72, 146)
        Me.Cmd1_Auslesen.Name = "Cmd1_Auslesen"
        Me.Cmd1_Auslesen.Size = New System.Drawing.Size(88, 42)
        Me.Cmd1_Auslesen.TabIndex = 7
        Me.Cmd1_Auslesen.Text = "1. Tabellen auslesen"
        Me.Cmd1_Auslesen.UseVisualStyleBackColor = True
        '
        'CmdExit
        '
        Me.CmdExit.Image = My.Resources.Resources.door_out
        Me.CmdExit.Location = New System.Drawing.Point(12, 12)
        Me.CmdExit.Name = "CmdExit"
        Me.CmdExit.Size = New System.Drawing.Size(39, 39)
        Me.CmdExit.TabIndex = 13
        Me.CmdExit.UseVisualStyleBackColor = True
        '
        'LblPBarFortschritt
        '
        Me.LblPBarFortschritt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPBarFortschritt.ForeColor = System.Drawing.Color.White
        Me.LblPBarFortschritt.Location = New System.Drawing.Point(612, 69)
        Me.LblPBarFortschritt.Name = "LblPBarFortschritt"
        Me.LblPBarFortschritt.Size = New System.Drawing.Size(153, 18)
        Me.LblPBarFortschritt.TabIndex = 33
        Me.LblPBarFortschritt.Text = "Fortschritt..."
        Me.LblPBarFortschritt.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TVBPTabellen
        '
        Me.TVBPTabellen.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TVBPTabellen.CheckBoxes = True
        Me.TVBPTabellen.Location = New System.Drawing.Point(13, 247)
        Me.TVBPTabellen.Name = "TVBPTabellen"
        Me.TVBPTabellen.Size = New System.Drawing.Size(597, 154)
        Me.TVBPTabellen.TabIndex = 2
        '
        'LblAuslesenTabelle
        '
        Me.LblAuslesenTabelle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblAuslesenTabelle.AutoSize = True
        Me.LblAuslesenTabelle.Location = New System.Drawing.Point(619, 208)
        Me.LblAuslesenTabelle.Name = "LblAuslesenTabelle"
        Me.LblAuslesenTabelle.Size = New System.Drawing.Size(82, 13)
        Me.LblAuslesenTabelle.TabIndex = 3
        Me.LblAuslesenTabelle.Text = "aktuelle Tabelle"
        '
        'TxtAuslesenTabelle
        '
        Me.TxtAuslesenTabelle.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtAuslesenTabelle.Location = New System.Drawing.Point(721, 205)
        Me.TxtAuslesenTabelle.Name = "TxtAuslesenTabelle"
        Me.TxtAuslesenTabelle.ReadOnly = True
        Me.TxtAuslesenTabelle.Size = New System.Drawing.Size(183, 20)
        Me.TxtAuslesenTabelle.TabIndex = 4
        '
        'LblAuslesenAnzahlFelder
        '
        Me.LblAuslesenAnzahlFelder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblAuslesenAnzahlFelder.AutoSize = True
        Me.LblAuslesenAnzahlFelder.Location = New System.Drawing.Point(619, 261)
        Me.LblAuslesenAnzahlFelder.Name = "LblAuslesenAnzahlFelder"
        Me.LblAuslesenAnzahlFelder.Size = New System.Drawing.Size(71, 13)
        Me.LblAuslesenAnzahlFelder.TabIndex = 3
        Me.LblAuslesenAnzahlFelder.Text = "Anzahl Felder"
        '
        'TxtAuslesenAnzahlFelder
        '
        Me.TxtAuslesenAnzahlFelder.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtAuslesenAnzahlFelder.Location = New System.Drawing.Point(721, 258)
        Me.TxtAuslesenAnzahlFelder.Name = "TxtAuslesenAnzahlFelder"
        Me.TxtAuslesenAnzahlFelder.ReadOnly = True
        Me.TxtAuslesenAnzahlFelder.Size = New System.Drawing.Size(62, 20)
        Me.TxtAuslesenAnzahlFelder.TabIndex = 4
        '
        'LblAuslesenAnzahlDatensätze
        '
        Me.LblAuslesenAnzahlDatensätze.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblAuslesenAnzahlDatensätze.AutoSize = True
        Me.LblAuslesenAnzahlDatensätze.Location = New System.Drawing.Point(619, 287)
        Me.LblAuslesenAnzahlDatensätze.Name = "LblAuslesenAnzahlDatensätze"
        Me.LblAuslesenAnzahlDatensätze.Size = New System.Drawing.Size(96, 13)
        Me.LblAuslesenAnzahlDatensätze.TabIndex = 3
        Me.LblAuslesenAnzahlDatensätze.Text = "Anzahl Datensätze"
        '
        'TxtAuslesenAnzahlDatensätze
        '
        Me.TxtAuslesenAnzahlDatensätze.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtAuslesenAnzahlDatensätze.Location = New System.Drawing.Point(807, 284)
        Me.TxtAuslesenAnzahlDatensätze.Name = "TxtAuslesenAnzahlDatensätze"
        Me.TxtAuslesenAnzahlDatensätze.ReadOnly = True
        Me.TxtAuslesenAnzahlDatensätze.Size = New System.Drawing.Size(62, 20)
        Me.TxtAuslesenAnzahlDatensätze.TabIndex = 4
        '
        'PBarTabellenfortschritt
        '
        Me.PBarTabellenfortschritt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PBarTabellenfortschritt.Location = New System.Drawing.Point(721, 310)
        Me.PBarTabellenfortschritt.Name = "PBarTabellenfortschritt"
        Me.PBarTabellenfortschritt.Size = New System.Drawing.Size(183, 20)
        Me.PBarTabellenfortschritt.TabIndex = 5
        '
        'TxtAuslesenAnzahlDatensatzcounter
        '
        Me.TxtAuslesenAnzahlDatensatzcounter.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtAuslesenAnzahlDatensatzcounter.Location = New System.Drawing.Point(721, 284)
        Me.TxtAuslesenAnzahlDatensatzcounter.Name = "TxtAuslesenAnzahlDatensatzcounter"
        Me.TxtAuslesenAnzahlDatensatzcounter.ReadOnly = True
        Me.TxtAuslesenAnzahlDatensatzcounter.Size = New System.Drawing.Size(62, 20)
        Me.TxtAuslesenAnzahlDatensatzcounter.TabIndex = 4
        '
        'LblSchraegstrich
        '
        Me.LblSchraegstrich.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblSchraegstrich.AutoSize = True
        Me.LblSchraegstrich.Location = New System.Drawing.Point(789, 287)
        Me.LblSchraegstrich.Name = "LblSchraegstrich"
        Me.LblSchraegstrich.Size = New System.Drawing.Size(12, 13)
        Me.LblSchraegstrich.TabIndex = 6
        Me.LblSchraegstrich.Text = "/"
        '
        'LblZeitStart
        '
        Me.LblZeitStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblZeitStart.AutoSize = True
        Me.LblZeitStart.Location = New System.Drawing.Point(619, 339)
        Me.LblZeitStart.Name = "LblZeitStart"
        Me.LblZeitStart.Size = New System.Drawing.Size(45, 13)
        Me.LblZeitStart.TabIndex = 8
        Me.LblZeitStart.Text = "Startzeit"
        '
        'LblZeitStop
        '
        Me.LblZeitStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblZeitStop.AutoSize = True
        Me.LblZeitStop.Location = New System.Drawing.Point(619, 392)
        Me.LblZeitStop.Name = "LblZeitStop"
        Me.LblZeitStop.Size = New System.Drawing.Size(70, 13)
        Me.LblZeitStop.TabIndex = 8
        Me.LblZeitStop.Text = "voraus. Ende"
        '
        'TxtZeitStart
        '
        Me.TxtZeitStart.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtZeitStart.Location = New System.Drawing.Point(721, 336)
        Me.TxtZeitStart.Name = "TxtZeitStart"
        Me.TxtZeitStart.ReadOnly = True
        Me.TxtZeitStart.Size = New System.Drawing.Size(183, 20)
        Me.TxtZeitStart.TabIndex = 9
        '
        'TxtZeitStop
        '
        Me.TxtZeitStop.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtZeitStop.Location = New System.Drawing.Point(721, 389)
        Me.TxtZeitStop.Name = "TxtZeitStop"
        Me.TxtZeitStop.ReadOnly = True
        Me.TxtZeitStop.Size = New System.Drawing.Size(183, 20)
        Me.TxtZeitStop.TabIndex = 9
        '
        'LblZeitJetzt
        '
        Me.LblZeitJetzt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblZeitJetzt.AutoSize = True
        Me.LblZeitJetzt.Location = New System.Drawing.Point(619, 365)
        Me.LblZeitJetzt.Name = "LblZeitJetzt"
        Me.LblZeitJetzt.Size = New System.Drawing.Size(47, 13)
        Me.LblZeitJetzt.TabIndex = 8
        Me.LblZeitJetzt.Text = "Zeit jetzt"
        '
        'TxtZeitJetzt
        '
        Me.TxtZeitJetzt.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtZeitJetzt.Location = New System.Drawing.Point(721, 362)
        Me.TxtZeitJetzt.Name = "TxtZeitJetzt"
        Me.TxtZeitJetzt.ReadOnly = True
        Me.TxtZeitJetzt.Size = New System.Drawing.Size(183, 20)
        Me.TxtZeitJetzt.TabIndex = 9
        '
        'ChkKannFortsetzen
        '
        Me.ChkKannFortsetzen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ChkKannFortsetzen.AutoSize = True
        Me.ChkKannFortsetzen.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkKannFortsetzen.Enabled = False
        Me.ChkKannFortsetzen.Location = New System.Drawing.Point(799, 231)
        Me.ChkKannFortsetzen.Name = "ChkKannFortsetzen"
        Me.ChkKannFortsetzen.Size = New System.Drawing.Size(105, 17)
        Me.ChkKannFortsetzen.TabIndex = 10
        Me.ChkKannFortsetzen.Text = "kann fortsetzen?"
        Me.ChkKannFortsetzen.UseVisualStyleBackColor = True
        '
        'BGW6_SQLiteDatenAuslesen
        '
        Me.BGW6_SQLiteDatenAuslesen.WorkerReportsProgress = True
        Me.BGW6_SQLiteDatenAuslesen.WorkerSupportsCancellation = True
        '
        'LblRotHinweis
        '
        Me.LblRotHinweis.AutoSize = True
        Me.LblRotHinweis.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblRotHinweis.ForeColor = System.Drawing.Color.Red
        Me.LblRotHinweis.Location = New System.Drawing.Point(386, 228)
        Me.LblRotHinweis.Name = "LblRotHinweis"
        Me.LblRotHinweis.Size = New System.Drawing.Size(224, 13)
        Me.LblRotHinweis.TabIndex = 13
        Me.LblRotHinweis.Text = "rot: LtzAend Index nicht freigeschaltet"
        Me.LblRotHinweis.Visible = False
        '
        'ComboTabellenauswahl
        '
        Me.ComboTabellenauswahl.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTabellenauswahl.FormattingEnabled = True
        Me.ComboTabellenauswahl.Items.AddRange(New Object() {"", "1 laden", "2 laden", "3 laden", "4 laden", "als 1 speichern", "als 2 speichern", "als 3 speichern", "als 4 speichern"})
        Me.ComboTabellenauswahl.Location = New System.Drawing.Point(174, 220)
        Me.ComboTabellenauswahl.Name = "ComboTabellenauswahl"
        Me.ComboTabellenauswahl.Size = New System.Drawing.Size(182, 21)
        Me.ComboTabellenauswahl.TabIndex = 14
        '
        'LblTabellenauswahl
        '
        Me.LblTabellenauswahl.AutoSize = True
        Me.LblTabellenauswahl.Location = New System.Drawing.Point(119, 224)
        Me.LblTabellenauswahl.Name = "LblTabellenauswahl"
        Me.LblTabellenauswahl.Size = New System.Drawing.Size(47, 13)
        Me.LblTabellenauswahl.TabIndex = 15
        Me.LblTabellenauswahl.Text = "Auswahl"
        '
        'CmdTVHakenKeine
        '
        Me.CmdTVHakenKeine.Image = My.Resources.Resources.icons8_unausgefüllte_checkbox_26
        Me.CmdTVHakenKeine.Location = New System.Drawing.Point(58, 205)
        Me.CmdTVHakenKeine.Name = "CmdTVHakenKeine"
        Me.CmdTVHakenKeine.Size = New System.Drawing.Size(39, 36)
        Me.CmdTVHakenKeine.TabIndex = 5
        Me.CmdTVHakenKeine.UseVisualStyleBackColor = True
        '
        'CmdTVHakenAlle
        '
        Me.CmdTVHakenAlle.Image = My.Resources.Resources.icons8_ausgefüllte_checkbox_26
        Me.CmdTVHakenAlle.Location = New System.Drawing.Point(13, 205)
        Me.CmdTVHakenAlle.Name = "CmdTVHakenAlle"
        Me.CmdTVHakenAlle.Size = New System.Drawing.Size(39, 36)
        Me.CmdTVHakenAlle.TabIndex = 4
        Me.CmdTVHakenAlle.UseVisualStyleBackColor = True
        '
        'FrmHauptform
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.LightSteelBlue
        Me.ClientSize = New System.Drawing.Size(924, 411)
        Me.Controls.Add(Me.LblTabellenauswahl)
        Me.Controls.Add(Me.ComboTabellenauswahl)
        Me.Controls.Add(Me.LblRotHinweis)
        Me.Controls.Add(Me.ChkKannFortsetzen)
        Me.Controls.Add(Me.TxtZeitStop)
        Me.Controls.Add(Me.TxtZeitJetzt)
        Me.Controls.Add(Me.TxtZeitStart)
        Me.Controls.Add(Me.LblZeitJetzt)
        Me.Controls.Add(Me.LblZeitStop)
        Me.Controls.Add(Me.LblZeitStart)
        Me.Controls.Add(Me.CmdTVHakenKeine)
        Me.Controls.Add(Me.CmdTVHakenAlle)
        Me.Controls.Add(Me.LblSchraegstrich)
        Me.Controls.Add(Me.PBarTabellenfortschritt)
        Me.Controls.Add(Me.TxtAuslesenAnzahlDatensatzcounter)
        Me.Controls.Add(Me.TxtAuslesenAnzahlDatensätze)
        Me.Controls.Add(Me.LblAuslesenAnzahlDatensätze)
        Me.Controls.Add(Me.TxtAuslesenAnzahlFelder)
        Me.Controls.Add(Me.LblAuslesenAnzahlFelder)
        Me.Controls.Add(Me.TxtAuslesenTabelle)
        Me.Controls.Add(Me.LblAuslesenTabelle)
        Me.Controls.Add(Me.TVBPTabellen)
        Me.Controls.Add(Me.PanelOben)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(940, 450)
        Me.Name = "FrmHauptform"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "BPBackup2SQL - alle Daten in eine SQL Tabelle"
        Me.PanelOben.ResumeLayout(False)
        CType(Me.PBoxRechtsUnten, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PBoxLinksUnten, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PBoxRechtsOben, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PBoxLinksOben, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GrpBoxOptionen.ResumeLayout(False)
        Me.GrpBoxOptionen.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents PanelOben As Panel
    Friend WithEvents CmdExit As Button
    Friend WithEvents TVBPTabellen As TreeView
    Friend WithEvents Cmd1_Auslesen As Button
    Friend WithEvents Cmd2_DatenbankAnlegen As Button
    Friend WithEvents Cmd3_TabellenAnlegen As Button
    Friend WithEvents PBarFortschritt As ProgressBar
    Friend WithEvents LblPBarFortschritt As Label
    Friend WithEvents Cmd4_FelderAnlegen As Button
    Friend WithEvents Cmd5_DatenAuslesen As Button
    Friend WithEvents CmdProtokollordner_Öffnen As Button
    Friend WithEvents LblAuslesenTabelle As Label
    Friend WithEvents TxtAuslesenTabelle As TextBox
    Friend WithEvents LblAuslesenAnzahlFelder As Label
    Friend WithEvents TxtAuslesenAnzahlFelder As TextBox
    Friend WithEvents LblAuslesenAnzahlDatensätze As Label
    Friend WithEvents TxtAuslesenAnzahlDatensätze As TextBox
    Friend WithEvents PBarTabellenfortschritt As ProgressBar
    Friend WithEvents TxtAuslesenAnzahlDatensatzcounter As TextBox
    Friend WithEvents LblSchraegstrich As Label
    Friend WithEvents CmdTVHakenAlle As Button
    Friend WithEvents CmdTVHakenKeine As Button
    Friend WithEvents LblZeitStart As Label
    Friend WithEvents LblZeitStop As Label
    Friend WithEvents TxtZeitStart As TextBox
    Friend WithEvents TxtZeitStop As TextBox
    Friend WithEvents LblZeitJetzt As Label
    Friend WithEvents TxtZeitJetzt As TextBox
    Friend WithEvents CmdAbbruch As Button
    Friend WithEvents ChkKannFortsetzen As CheckBox
    Friend WithEvents GrpBoxOptionen As GroupBox
    Friend WithEvents CmdDBSQLite As Button
    Friend WithEvents TxtDBSQLite As TextBox
    Friend WithEvents CmdSQLiteBrowser As Button
    Friend WithEvents BGW6_SQLiteDatenAuslesen As System.ComponentModel.BackgroundWorker
    Friend WithEvents CmdDokumente As Button
    Friend WithEvents CmdDBSQLiteFolder As Button
    Friend WithEvents CmdTempDokOrdner As Button
    Friend WithEvents TxtTempDokOrdner As TextBox
    Friend WithEvents LblTempDokOrdner As Label
    Friend WithEvents LblAnleitung As Label
    Friend WithEvents PBoxLinksOben As PictureBox
    Friend WithEvents PBoxRechtsUnten As PictureBox
    Friend WithEvents PBoxLinksUnten As PictureBox
    Friend WithEvents PBoxRechtsOben As PictureBox
    Friend WithEvents CmdAnleitung As Button
    Friend WithEvents LblRotHinweis As Label
    Friend WithEvents ChkOptionOhneLtzAend As CheckBox
    Friend WithEvents LblDBSQLite As Label
    Friend WithEvents ChkOptionMirror As CheckBox
    Friend WithEvents ComboTabellenauswahl As ComboBox
    Friend WithEvents LblTabellenauswahl As Label
    Friend WithEvents LblMandant As Label
    Friend WithEvents Cmd_JoinTabellen As Button
    Friend WithEvents LblLizenz As Label
End Class
