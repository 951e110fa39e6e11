<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmEinstReorgSQLite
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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim LightGridImageResources1 As PureComponents.EntrySet.Lists.LightGridImageResources = New PureComponents.EntrySet.Lists.LightGridImageResources()
        Dim LightGridLocalization1 As PureComponents.EntrySet.Lists.LightGridLocalization = New PureComponents.EntrySet.Lists.LightGridLocalization()
        Dim LightGridLocalizationEditorValidation1 As PureComponents.EntrySet.Lists.LightGridLocalizationEditorValidation = New PureComponents.EntrySet.Lists.LightGridLocalizationEditorValidation()
        Dim LightGridLocalizationFilterMenu1 As PureComponents.EntrySet.Lists.LightGridLocalizationFilterMenu = New PureComponents.EntrySet.Lists.LightGridLocalizationFilterMenu()
        Dim LightGridLocalizationFilterRow1 As PureComponents.EntrySet.Lists.LightGridLocalizationFilterRow = New PureComponents.EntrySet.Lists.LightGridLocalizationFilterRow()
        Dim LightGridLocalizationListNavigatorRow1 As PureComponents.EntrySet.Lists.LightGridLocalizationListNavigatorRow = New PureComponents.EntrySet.Lists.LightGridLocalizationListNavigatorRow()
        Dim LightGridLocalizationTotalRow1 As PureComponents.EntrySet.Lists.LightGridLocalizationTotalRow = New PureComponents.EntrySet.Lists.LightGridLocalizationTotalRow()
        Dim LightGridStyle1 As PureComponents.EntrySet.Lists.LightGridStyle = New PureComponents.EntrySet.Lists.LightGridStyle()
        Dim LightGridBackgroundStyle1 As PureComponents.EntrySet.Lists.LightGridBackgroundStyle = New PureComponents.EntrySet.Lists.LightGridBackgroundStyle()
        Dim LightGridBandStyle1 As PureComponents.EntrySet.Lists.LightGridBandStyle = New PureComponents.EntrySet.Lists.LightGridBandStyle()
        Dim LightGridColumnHeaderStyle1 As PureComponents.EntrySet.Lists.LightGridColumnHeaderStyle = New PureComponents.EntrySet.Lists.LightGridColumnHeaderStyle()
        Dim LightGridFilterStyle1 As PureComponents.EntrySet.Lists.LightGridFilterStyle = New PureComponents.EntrySet.Lists.LightGridFilterStyle()
        Dim LightGridFxRowStyle1 As PureComponents.EntrySet.Lists.LightGridFxRowStyle = New PureComponents.EntrySet.Lists.LightGridFxRowStyle()
        Dim LightGridHeaderStyle1 As PureComponents.EntrySet.Lists.LightGridHeaderStyle = New PureComponents.EntrySet.Lists.LightGridHeaderStyle()
        Dim LightGridInsertStyle1 As PureComponents.EntrySet.Lists.LightGridInsertStyle = New PureComponents.EntrySet.Lists.LightGridInsertStyle()
        Dim LightGridListNavigatorStyle1 As PureComponents.EntrySet.Lists.LightGridListNavigatorStyle = New PureComponents.EntrySet.Lists.LightGridListNavigatorStyle()
        Dim LightGridListStyle1 As PureComponents.EntrySet.Lists.LightGridListStyle = New PureComponents.EntrySet.Lists.LightGridListStyle()
        Dim LightGridRowHeaderStyle1 As PureComponents.EntrySet.Lists.LightGridRowHeaderStyle = New PureComponents.EntrySet.Lists.LightGridRowHeaderStyle()
        Dim LightGridStatusRowStyle1 As PureComponents.EntrySet.Lists.LightGridStatusRowStyle = New PureComponents.EntrySet.Lists.LightGridStatusRowStyle()
        Dim LightGridTotalRowStyle1 As PureComponents.EntrySet.Lists.LightGridTotalRowStyle = New PureComponents.EntrySet.Lists.LightGridTotalRowStyle()
        Dim TabControlStyle1 As PureComponents.EntrySet.Controls.TabControlStyle = New PureComponents.EntrySet.Controls.TabControlStyle()
        Dim TabButtonStyle1 As PureComponents.EntrySet.Controls.TabButtonStyle = New PureComponents.EntrySet.Controls.TabButtonStyle()
        Dim TabControlStyle2 As PureComponents.EntrySet.Controls.TabControlStyle = New PureComponents.EntrySet.Controls.TabControlStyle()
        Dim TabButtonStyle2 As PureComponents.EntrySet.Controls.TabButtonStyle = New PureComponents.EntrySet.Controls.TabButtonStyle()
        Dim TabControlStyle3 As PureComponents.EntrySet.Controls.TabControlStyle = New PureComponents.EntrySet.Controls.TabControlStyle()
        Dim TabButtonStyle3 As PureComponents.EntrySet.Controls.TabButtonStyle = New PureComponents.EntrySet.Controls.TabButtonStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmEinstReorgSQLite))
        Me.PanelOben = New System.Windows.Forms.Panel()
        Me.PanelSQLFreischaltung = New System.Windows.Forms.Panel()
        Me.lblHeadline = New System.Windows.Forms.Label()
        Me.DGVSQLite = New PureComponents.EntrySet.Lists.LightGrid()
        Me.TC_SQLLite = New PureComponents.EntrySet.Controls.TabControl()
        Me.TP_SQLiteStatement = New PureComponents.EntrySet.Controls.TabPage()
        Me.TxtSQLliteStatement = New System.Windows.Forms.TextBox()
        Me.LblSQLiteStatementHinweis = New System.Windows.Forms.Label()
        Me.CmdSQLiteStatement = New System.Windows.Forms.Button()
        Me.TP_SQLiteTabellen = New PureComponents.EntrySet.Controls.TabPage()
        Me.PanelMitte = New System.Windows.Forms.Panel()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer()
        Me.LBoxSQLiteDateien = New System.Windows.Forms.ListBox()
        Me.CmdSQLiteDBOrdner = New System.Windows.Forms.Button()
        Me.LblSQLiteDBOrdner = New System.Windows.Forms.Label()
        Me.TxtSQLiteDBOrdner = New System.Windows.Forms.TextBox()
        Me.LBox_SQLitetabellen = New System.Windows.Forms.ListBox()
        Me.SplitContainer3 = New System.Windows.Forms.SplitContainer()
        Me.CmdNoLimit = New System.Windows.Forms.Button()
        Me.CmdLimiter = New System.Windows.Forms.Button()
        Me.lblSQLQuery = New System.Windows.Forms.Label()
        Me.txtSQLQuery = New System.Windows.Forms.TextBox()
        Me.TxtSQLite_CSVExportOrdner = New System.Windows.Forms.TextBox()
        Me.CmdVorschau = New System.Windows.Forms.Button()
        Me.LblSQLite_CSVExportOrdner = New System.Windows.Forms.Label()
        Me.CmdExportieren = New System.Windows.Forms.Button()
        Me.LblSQLiteExportLimiter = New System.Windows.Forms.Label()
        Me.CmdcsvOrdnerÖffnen = New System.Windows.Forms.Button()
        Me.TxtSQLiteExportLimiter = New System.Windows.Forms.TextBox()
        Me.cmdSQLite_CSVExportOrdner = New System.Windows.Forms.Button()
        Me.PanelUnten = New System.Windows.Forms.Panel()
        Me.PanelOben.SuspendLayout()
        CType(Me.DGVSQLite, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TC_SQLLite, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TC_SQLLite.SuspendLayout()
        Me.TP_SQLiteStatement.SuspendLayout()
        Me.TP_SQLiteTabellen.SuspendLayout()
        Me.PanelMitte.SuspendLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer3.Panel1.SuspendLayout()
        Me.SplitContainer3.Panel2.SuspendLayout()
        Me.SplitContainer3.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelOben
        '
        Me.PanelOben.BackColor = System.Drawing.Color.SteelBlue
        Me.PanelOben.Controls.Add(Me.PanelSQLFreischaltung)
        Me.PanelOben.Controls.Add(Me.lblHeadline)
        Me.PanelOben.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelOben.Location = New System.Drawing.Point(0, 0)
        Me.PanelOben.Name = "PanelOben"
        Me.PanelOben.Size = New System.Drawing.Size(912, 41)
        Me.PanelOben.TabIndex = 1
        '
        'PanelSQLFreischaltung
        '
        Me.PanelSQLFreischaltung.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelSQLFreischaltung.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.PanelSQLFreischaltung.Location = New System.Drawing.Point(844, 10)
        Me.PanelSQLFreischaltung.Name = "PanelSQLFreischaltung"
        Me.PanelSQLFreischaltung.Size = New System.Drawing.Size(30, 25)
        Me.PanelSQLFreischaltung.TabIndex = 3
        '
        'lblHeadline
        '
        Me.lblHeadline.AutoSize = True
        Me.lblHeadline.BackColor = System.Drawing.Color.SteelBlue
        Me.lblHeadline.Font = New System.Drawing.Font("Microsoft Sans Serif", 14.25!)
        Me.lblHeadline.ForeColor = System.Drawing.Color.White
        Me.lblHeadline.Location = New System.Drawing.Point(12, 9)
        Me.lblHeadline.Name = "lblHeadline"
        Me.lblHeadline.Size = New System.Drawing.Size(145, 24)
        Me.lblHeadline.TabIndex = 1
        Me.lblHeadline.Text = "SQLite Tabellen"
        '
        'DGVSQLite
        '
        Me.DGVSQLite.AllowDataItem = True
        Me.DGVSQLite.AllowDeleting = False
        Me.DGVSQLite.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DGVSQLite.HeaderText = "LightGrid"
        Me.DGVSQLite.ImageResources = LightGridImageResources1
        LightGridLocalization1.EditorValidation = LightGridLocalizationEditorValidation1
        LightGridLocalizationFilterMenu1.FxRow = "Fx Row"
        LightGridLocalization1.FilterMenu = LightGridLocalizationFilterMenu1
        LightGridLocalization1.FilterRow = LightGridLocalizationFilterRow1
        LightGridLocalization1.ListNavigatorRow = LightGridLocalizationListNavigatorRow1
        LightGridLocalization1.TotalRow = LightGridLocalizationTotalRow1
        Me.DGVSQLite.Localization = LightGridLocalization1
        Me.DGVSQLite.Location = New System.Drawing.Point(0, 0)
        Me.DGVSQLite.Name = "DGVSQLite"
        Me.DGVSQLite.ShowStatusRow = False
        Me.DGVSQLite.ShowTotalRow = False
        Me.DGVSQLite.Size = New System.Drawing.Size(679, 330)
        Me.DGVSQLite.StatusRowText = "Tabelle"
        LightGridStyle1.BackgroundStyle = LightGridBackgroundStyle1
        LightGridStyle1.BandStyle = LightGridBandStyle1
        LightGridStyle1.ColumnHeaderStyle = LightGridColumnHeaderStyle1
        LightGridStyle1.FilterStyle = LightGridFilterStyle1
        LightGridFxRowStyle1.FxForeColor = System.Drawing.Color.LightSlateGray
        LightGridStyle1.FxRowStyle = LightGridFxRowStyle1
        LightGridHeaderStyle1.Height = 21
        LightGridStyle1.GridHeaderStyle = LightGridHeaderStyle1
        LightGridInsertStyle1.LineColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        LightGridStyle1.InsertStyle = LightGridInsertStyle1
        LightGridStyle1.ListNavigatorStyle = LightGridListNavigatorStyle1
        LightGridStyle1.ListStyle = LightGridListStyle1
        LightGridStyle1.RowHeaderStyle = LightGridRowHeaderStyle1
        LightGridStyle1.StatusRowStyle = LightGridStatusRowStyle1
        LightGridTotalRowStyle1.Width = 90
        LightGridStyle1.TotalRowStyle = LightGridTotalRowStyle1
        Me.DGVSQLite.Style = LightGridStyle1
        Me.DGVSQLite.TabIndex = 23
        '
        'TC_SQLLite
        '
        Me.TC_SQLLite.Controls.Add(Me.TP_SQLiteTabellen)
        Me.TC_SQLLite.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TC_SQLLite.Location = New System.Drawing.Point(0, 41)
        Me.TC_SQLLite.Name = "TC_SQLLite"
        Me.TC_SQLLite.Pages.AddRange(New PureComponents.EntrySet.Controls.TabPage() {Me.TP_SQLiteTabellen, Me.TP_SQLiteStatement})
        Me.TC_SQLLite.Size = New System.Drawing.Size(912, 545)
        TabControlStyle1.TabButtonStyle = TabButtonStyle1
        Me.TC_SQLLite.Style = TabControlStyle1
        Me.TC_SQLLite.TabIndex = 27
        '
        'TP_SQLiteStatement
        '
        Me.TP_SQLiteStatement.Controls.Add(Me.TxtSQLliteStatement)
        Me.TP_SQLiteStatement.Controls.Add(Me.LblSQLiteStatementHinweis)
        Me.TP_SQLiteStatement.Controls.Add(Me.CmdSQLiteStatement)
        Me.TP_SQLiteStatement.Location = New System.Drawing.Point(1, 22)
        Me.TP_SQLiteStatement.Name = "TP_SQLiteStatement"
        Me.TP_SQLiteStatement.Size = New System.Drawing.Size(910, 522)
        TabControlStyle2.TabButtonStyle = TabButtonStyle2
        Me.TP_SQLiteStatement.Style = TabControlStyle2
        Me.TP_SQLiteStatement.TabIndex = 1
        Me.TP_SQLiteStatement.Text = "SQLite Statement"
        '
        'TxtSQLliteStatement
        '
        Me.TxtSQLliteStatement.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtSQLliteStatement.Location = New System.Drawing.Point(15, 114)
        Me.TxtSQLliteStatement.Multiline = True
        Me.TxtSQLliteStatement.Name = "TxtSQLliteStatement"
        Me.TxtSQLliteStatement.Size = New System.Drawing.Size(880, 387)
        Me.TxtSQLliteStatement.TabIndex = 8
        Me.TxtSQLliteStatement.Tag = "indirekt"
        '
        'LblSQLiteStatementHinweis
        '
        Me.LblSQLiteStatementHinweis.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LblSQLiteStatementHinweis.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.LblSQLiteStatementHinweis.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblSQLiteStatementHinweis.Location = New System.Drawing.Point(14, 4)
        Me.LblSQLiteStatementHinweis.Name = "LblSQLiteStatementHinweis"
        Me.LblSQLiteStatementHinweis.Size = New System.Drawing.Size(881, 81)
        Me.LblSQLiteStatementHinweis.TabIndex = 7
        Me.LblSQLiteStatementHinweis.Text = "Hinweis"
        '
        'CmdSQLiteStatement
        '
        Me.CmdSQLiteStatement.Location = New System.Drawing.Point(11, 88)
        Me.CmdSQLiteStatement.Name = "CmdSQLiteStatement"
        Me.CmdSQLiteStatement.Size = New System.Drawing.Size(123, 20)
        Me.CmdSQLiteStatement.TabIndex = 5
        Me.CmdSQLiteStatement.Text = "SQLBefehl ausführen"
        Me.CmdSQLiteStatement.UseVisualStyleBackColor = True
        '
        'TP_SQLiteTabellen
        '
        Me.TP_SQLiteTabellen.Controls.Add(Me.PanelMitte)
        Me.TP_SQLiteTabellen.Location = New System.Drawing.Point(1, 22)
        Me.TP_SQLiteTabellen.Name = "TP_SQLiteTabellen"
        Me.TP_SQLiteTabellen.Size = New System.Drawing.Size(910, 522)
        TabControlStyle3.TabButtonStyle = TabButtonStyle3
        Me.TP_SQLiteTabellen.Style = TabControlStyle3
        Me.TP_SQLiteTabellen.TabIndex = 0
        Me.TP_SQLiteTabellen.Text = "Tabellen"
        '
        'PanelMitte
        '
        Me.PanelMitte.Controls.Add(Me.SplitContainer1)
        Me.PanelMitte.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMitte.Location = New System.Drawing.Point(0, 0)
        Me.PanelMitte.Name = "PanelMitte"
        Me.PanelMitte.Size = New System.Drawing.Size(910, 522)
        Me.PanelMitte.TabIndex = 41
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.SplitContainer3)
        Me.SplitContainer1.Size = New System.Drawing.Size(910, 522)
        Me.SplitContainer1.SplitterDistance = 227
        Me.SplitContainer1.TabIndex = 0
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Name = "SplitContainer2"
        Me.SplitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.LBoxSQLiteDateien)
        Me.SplitContainer2.Panel1.Controls.Add(Me.CmdSQLiteDBOrdner)
        Me.SplitContainer2.Panel1.Controls.Add(Me.LblSQLiteDBOrdner)
        Me.SplitContainer2.Panel1.Controls.Add(Me.TxtSQLiteDBOrdner)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.LBox_SQLitetabellen)
        Me.SplitContainer2.Size = New System.Drawing.Size(227, 522)
        Me.SplitContainer2.SplitterDistance = 218
        Me.SplitContainer2.TabIndex = 0
        '
        'LBoxSQLiteDateien
        '
        Me.LBoxSQLiteDateien.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LBoxSQLiteDateien.FormattingEnabled = True
        Me.LBoxSQLiteDateien.Location = New System.Drawing.Point(8, 63)
        Me.LBoxSQLiteDateien.Name = "LBoxSQLiteDateien"
        Me.LBoxSQLiteDateien.Size = New System.Drawing.Size(216, 134)
        Me.LBoxSQLiteDateien.TabIndex = 42
        '
        'CmdSQLiteDBOrdner
        '
        Me.CmdSQLiteDBOrdner.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CmdSQLiteDBOrdner.Location = New System.Drawing.Point(200, 26)
        Me.CmdSQLiteDBOrdner.Name = "CmdSQLiteDBOrdner"
        Me.CmdSQLiteDBOrdner.Size = New System.Drawing.Size(24, 20)
        Me.CmdSQLiteDBOrdner.TabIndex = 41
        Me.CmdSQLiteDBOrdner.Text = "..."
        Me.CmdSQLiteDBOrdner.UseVisualStyleBackColor = True
        '
        'LblSQLiteDBOrdner
        '
        Me.LblSQLiteDBOrdner.AutoSize = True
        Me.LblSQLiteDBOrdner.Location = New System.Drawing.Point(6, 10)
        Me.LblSQLiteDBOrdner.Name = "LblSQLiteDBOrdner"
        Me.LblSQLiteDBOrdner.Size = New System.Drawing.Size(90, 13)
        Me.LblSQLiteDBOrdner.TabIndex = 40
        Me.LblSQLiteDBOrdner.Text = "Datenbankordner"
        '
        'TxtSQLiteDBOrdner
        '
        Me.TxtSQLiteDBOrdner.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TxtSQLiteDBOrdner.Location = New System.Drawing.Point(8, 26)
        Me.TxtSQLiteDBOrdner.Name = "TxtSQLiteDBOrdner"
        Me.TxtSQLiteDBOrdner.Size = New System.Drawing.Size(186, 20)
        Me.TxtSQLiteDBOrdner.TabIndex = 39
        '
        'LBox_SQLitetabellen
        '
        Me.LBox_SQLitetabellen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LBox_SQLitetabellen.FormattingEnabled = True
        Me.LBox_SQLitetabellen.Location = New System.Drawing.Point(0, 0)
        Me.LBox_SQLitetabellen.Name = "LBox_SQLitetabellen"
        Me.LBox_SQLitetabellen.Size = New System.Drawing.Size(227, 300)
        Me.LBox_SQLitetabellen.Sorted = True
        Me.LBox_SQLitetabellen.TabIndex = 28
        '
        'SplitContainer3
        '
        Me.SplitContainer3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer3.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer3.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer3.Name = "SplitContainer3"
        Me.SplitContainer3.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer3.Panel1
        '
        Me.SplitContainer3.Panel1.Controls.Add(Me.CmdNoLimit)
        Me.SplitContainer3.Panel1.Controls.Add(Me.CmdLimiter)
        Me.SplitContainer3.Panel1.Controls.Add(Me.lblSQLQuery)
        Me.SplitContainer3.Panel1.Controls.Add(Me.txtSQLQuery)
        Me.SplitContainer3.Panel1.Controls.Add(Me.TxtSQLite_CSVExportOrdner)
        Me.SplitContainer3.Panel1.Controls.Add(Me.CmdVorschau)
        Me.SplitContainer3.Panel1.Controls.Add(Me.LblSQLite_CSVExportOrdner)
        Me.SplitContainer3.Panel1.Controls.Add(Me.CmdExportieren)
        Me.SplitContainer3.Panel1.Controls.Add(Me.LblSQLiteExportLimiter)
        Me.SplitContainer3.Panel1.Controls.Add(Me.CmdcsvOrdnerÖffnen)
        Me.SplitContainer3.Panel1.Controls.Add(Me.TxtSQLiteExportLimiter)
        Me.SplitContainer3.Panel1.Controls.Add(Me.cmdSQLite_CSVExportOrdner)
        '
        'SplitContainer3.Panel2
        '
        Me.SplitContainer3.Panel2.Controls.Add(Me.DGVSQLite)
        Me.SplitContainer3.Size = New System.Drawing.Size(679, 522)
        Me.SplitContainer3.SplitterDistance = 188
        Me.SplitContainer3.TabIndex = 0
        '
        'CmdNoLimit
        '
        Me.CmdNoLimit.Location = New System.Drawing.Point(273, 56)
        Me.CmdNoLimit.Name = "CmdNoLimit"
        Me.CmdNoLimit.Size = New System.Drawing.Size(39, 20)
        Me.CmdNoLimit.TabIndex = 41
        Me.CmdNoLimit.Text = "alle"
        Me.CmdNoLimit.UseVisualStyleBackColor = True
        '
        'CmdLimiter
        '
        Me.CmdLimiter.Image = CType(resources.GetObject("CmdLimiter.Image"), System.Drawing.Image)
        Me.CmdLimiter.Location = New System.Drawing.Point(238, 56)
        Me.CmdLimiter.Name = "CmdLimiter"
        Me.CmdLimiter.Size = New System.Drawing.Size(29, 20)
        Me.CmdLimiter.TabIndex = 40
        Me.CmdLimiter.UseVisualStyleBackColor = True
        '
        'lblSQLQuery
        '
        Me.lblSQLQuery.AutoSize = True
        Me.lblSQLQuery.Location = New System.Drawing.Point(81, 117)
        Me.lblSQLQuery.Name = "lblSQLQuery"
        Me.lblSQLQuery.Size = New System.Drawing.Size(62, 13)
        Me.lblSQLQuery.TabIndex = 38
        Me.lblSQLQuery.Text = "SQL Query:"
        '
        'txtSQLQuery
        '
        Me.txtSQLQuery.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSQLQuery.Location = New System.Drawing.Point(149, 81)
        Me.txtSQLQuery.MinimumSize = New System.Drawing.Size(248, 88)
        Me.txtSQLQuery.Multiline = True
        Me.txtSQLQuery.Name = "txtSQLQuery"
        Me.txtSQLQuery.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtSQLQuery.Size = New System.Drawing.Size(465, 88)
        Me.txtSQLQuery.TabIndex = 39
        Me.txtSQLQuery.Tag = "indirekt"
        '
        'TxtSQLite_CSVExportOrdner
        '
        Me.TxtSQLite_CSVExportOrdner.Location = New System.Drawing.Point(23, 26)
        Me.TxtSQLite_CSVExportOrdner.Name = "TxtSQLite_CSVExportOrdner"
        Me.TxtSQLite_CSVExportOrdner.Size = New System.Drawing.Size(530, 20)
        Me.TxtSQLite_CSVExportOrdner.TabIndex = 31
        Me.TxtSQLite_CSVExportOrdner.Tag = "indirekt"
        '
        'CmdVorschau
        '
        Me.CmdVorschau.Image = CType(resources.GetObject("CmdVorschau.Image"), System.Drawing.Image)
        Me.CmdVorschau.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.CmdVorschau.Location = New System.Drawing.Point(23, 82)
        Me.CmdVorschau.Name = "CmdVorschau"
        Me.CmdVorschau.Size = New System.Drawing.Size(120, 20)
        Me.CmdVorschau.TabIndex = 37
        Me.CmdVorschau.Text = "Vorschau"
        Me.CmdVorschau.UseVisualStyleBackColor = True
        '
        'LblSQLite_CSVExportOrdner
        '
        Me.LblSQLite_CSVExportOrdner.AutoSize = True
        Me.LblSQLite_CSVExportOrdner.Location = New System.Drawing.Point(23, 10)
        Me.LblSQLite_CSVExportOrdner.Name = "LblSQLite_CSVExportOrdner"
        Me.LblSQLite_CSVExportOrdner.Size = New System.Drawing.Size(151, 13)
        Me.LblSQLite_CSVExportOrdner.TabIndex = 30
        Me.LblSQLite_CSVExportOrdner.Text = "Export Ordner für CSV Dateien"
        '
        'CmdExportieren
        '
        Me.CmdExportieren.Location = New System.Drawing.Point(23, 52)
        Me.CmdExportieren.Name = "CmdExportieren"
        Me.CmdExportieren.Size = New System.Drawing.Size(120, 24)
        Me.CmdExportieren.TabIndex = 35
        Me.CmdExportieren.Text = "Tabelle exportieren"
        Me.CmdExportieren.UseVisualStyleBackColor = True
        '
        'LblSQLiteExportLimiter
        '
        Me.LblSQLiteExportLimiter.AutoSize = True
        Me.LblSQLiteExportLimiter.Location = New System.Drawing.Point(157, 59)
        Me.LblSQLiteExportLimiter.Name = "LblSQLiteExportLimiter"
        Me.LblSQLiteExportLimiter.Size = New System.Drawing.Size(28, 13)
        Me.LblSQLiteExportLimiter.TabIndex = 30
        Me.LblSQLiteExportLimiter.Text = "Limit"
        '
        'CmdcsvOrdnerÖffnen
        '
        Me.CmdcsvOrdnerÖffnen.Image = CType(resources.GetObject("CmdcsvOrdnerÖffnen.Image"), System.Drawing.Image)
        Me.CmdcsvOrdnerÖffnen.Location = New System.Drawing.Point(591, 26)
        Me.CmdcsvOrdnerÖffnen.Name = "CmdcsvOrdnerÖffnen"
        Me.CmdcsvOrdnerÖffnen.Size = New System.Drawing.Size(20, 20)
        Me.CmdcsvOrdnerÖffnen.TabIndex = 33
        Me.CmdcsvOrdnerÖffnen.UseVisualStyleBackColor = True
        '
        'TxtSQLiteExportLimiter
        '
        Me.TxtSQLiteExportLimiter.Location = New System.Drawing.Point(191, 55)
        Me.TxtSQLiteExportLimiter.Name = "TxtSQLiteExportLimiter"
        Me.TxtSQLiteExportLimiter.Size = New System.Drawing.Size(41, 20)
        Me.TxtSQLiteExportLimiter.TabIndex = 31
        '
        'cmdSQLite_CSVExportOrdner
        '
        Me.cmdSQLite_CSVExportOrdner.Location = New System.Drawing.Point(559, 26)
        Me.cmdSQLite_CSVExportOrdner.Name = "cmdSQLite_CSVExportOrdner"
        Me.cmdSQLite_CSVExportOrdner.Size = New System.Drawing.Size(26, 20)
        Me.cmdSQLite_CSVExportOrdner.TabIndex = 32
        Me.cmdSQLite_CSVExportOrdner.Text = "..."
        Me.cmdSQLite_CSVExportOrdner.UseVisualStyleBackColor = True
        '
        'PanelUnten
        '
        Me.PanelUnten.BackColor = System.Drawing.Color.SteelBlue
        Me.PanelUnten.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelUnten.Location = New System.Drawing.Point(0, 586)
        Me.PanelUnten.Name = "PanelUnten"
        Me.PanelUnten.Size = New System.Drawing.Size(912, 26)
        Me.PanelUnten.TabIndex = 30
        '
        'FrmEinstReorgSQLite
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(912, 612)
        Me.Controls.Add(Me.TC_SQLLite)
        Me.Controls.Add(Me.PanelUnten)
        Me.Controls.Add(Me.PanelOben)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmEinstReorgSQLite"
        Me.Text = "SQLite Datenbanktabellen"
        Me.PanelOben.ResumeLayout(False)
        Me.PanelOben.PerformLayout()
        CType(Me.DGVSQLite, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TC_SQLLite, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TC_SQLLite.ResumeLayout(False)
        Me.TP_SQLiteStatement.ResumeLayout(False)
        Me.TP_SQLiteStatement.PerformLayout()
        Me.TP_SQLiteTabellen.ResumeLayout(False)
        Me.PanelMitte.ResumeLayout(False)
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.PerformLayout()
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.SplitContainer3.Panel1.ResumeLayout(False)
        Me.SplitContainer3.Panel1.PerformLayout()
        Me.SplitContainer3.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelOben As Panel
    Friend WithEvents lblHeadline As Label
    Friend WithEvents DGVSQLite As PureComponents.EntrySet.Lists.LightGrid
    Friend WithEvents TC_SQLLite As PureComponents.EntrySet.Controls.TabControl
    Friend WithEvents TP_SQLiteTabellen As PureComponents.EntrySet.Controls.TabPage
    Friend WithEvents TP_SQLiteStatement As PureComponents.EntrySet.Controls.TabPage
    Friend WithEvents LBox_SQLitetabellen As ListBox
    Friend WithEvents PanelUnten As Panel
    Friend WithEvents TxtSQLiteExportLimiter As TextBox
    Friend WithEvents TxtSQLite_CSVExportOrdner As TextBox
    Friend WithEvents LblSQLiteExportLimiter As Label
    Friend WithEvents LblSQLite_CSVExportOrdner As Label
    Friend WithEvents cmdSQLite_CSVExportOrdner As Button
    Friend WithEvents CmdcsvOrdnerÖffnen As Button
    Friend WithEvents CmdExportieren As Button
    Friend WithEvents CmdVorschau As Button
    Friend WithEvents CmdSQLiteStatement As Button
    Friend WithEvents PanelMitte As Panel
    Friend WithEvents LblSQLiteDBOrdner As Label
    Friend WithEvents TxtSQLiteDBOrdner As TextBox
    Friend WithEvents TxtSQLliteStatement As TextBox
    Friend WithEvents LblSQLiteStatementHinweis As Label
    Friend WithEvents SplitContainer1 As SplitContainer
    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents CmdSQLiteDBOrdner As Button
    Friend WithEvents SplitContainer3 As SplitContainer
    Friend WithEvents LBoxSQLiteDateien As ListBox
    Friend WithEvents lblSQLQuery As Label
    Friend WithEvents txtSQLQuery As TextBox
    Friend WithEvents CmdLimiter As Button
    Friend WithEvents CmdNoLimit As Button
    Friend WithEvents PanelSQLFreischaltung As Panel
End Class
