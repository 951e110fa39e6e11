' Stand-in for a Windows Forms control library that is not to be had here.
' LightGrid is the SQLite browser's result grid: a header line with HeaderText above a
' DataGridView that shows the DataSource, and below it an optional total line (row count)
' and an optional status line (StatusRowText).
Namespace PureComponents.EntrySet.Lists

    ''' <summary>A grid that shows a data source (e.g. a DataTable) under a header line.</summary>
    Public Class LightGrid
        Inherits Panel
        Implements ISupportInitialize

        Private ReadOnly _header As New Label()
        Private ReadOnly _grid As New DataGridView()
        Private ReadOnly _totalRow As New Label()
        Private ReadOnly _statusRow As New Label()

        Private _dataSource As Object
        Private _autoBinding As Boolean = True
        Private _allowDataItem As Boolean
        Private _showTotalRow As Boolean = True
        Private _showStatusRow As Boolean = True
        Private _style As LightGridStyle

        Public Sub New()
            _header.Dock = DockStyle.Top
            _header.Height = 21
            _header.TextAlign = ContentAlignment.MiddleLeft
            _header.BackColor = SystemColors.ControlDark
            _header.ForeColor = Color.White
            _header.Font = New Font(Font, FontStyle.Bold)

            _grid.Dock = DockStyle.Fill
            _grid.SelectionMode = DataGridViewSelectionMode.CellSelect
            _grid.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize

            For Each line As Label In {_totalRow, _statusRow}
                line.Dock = DockStyle.Bottom
                line.Height = 20
                line.TextAlign = ContentAlignment.MiddleLeft
                line.BorderStyle = BorderStyle.FixedSingle
            Next

            ' The control added last is docked first: status line at the very bottom, the total
            ' line above it, the header at the top, and the grid fills the rest.
            Controls.Add(_grid)
            Controls.Add(_header)
            Controls.Add(_totalRow)
            Controls.Add(_statusRow)

            AddHandler _grid.RowsAdded, Sub(s, e) UpdateTotalRow()
            AddHandler _grid.RowsRemoved, Sub(s, e) UpdateTotalRow()
            AddHandler _grid.DataBindingComplete, Sub(s, e) UpdateTotalRow()
            UpdateTotalRow()
        End Sub

        ''' <summary>What the grid shows, e.g. a DataTable.</summary>
        Public Property DataSource As Object
            Get
                Return _dataSource
            End Get
            Set(value As Object)
                _dataSource = value
                Rebind()
            End Set
        End Property

        ''' <summary>True: the columns are made from the data source's columns.</summary>
        Public Property AutoBinding As Boolean
            Get
                Return _autoBinding
            End Get
            Set(value As Boolean)
                If value = _autoBinding Then Return
                _autoBinding = value
                Rebind()
            End Set
        End Property

        ''' <summary>The text of the header line above the rows.</summary>
        Public Property HeaderText As String
            Get
                Return _header.Text
            End Get
            Set(value As String)
                _header.Text = value
            End Set
        End Property

        ''' <summary>Whether cells can be edited.</summary>
        Public Property AllowEditing As Boolean
            Get
                Return Not _grid.ReadOnly
            End Get
            Set(value As Boolean)
                _grid.ReadOnly = Not value
            End Set
        End Property

        ''' <summary>Whether rows can be deleted.</summary>
        Public Property AllowDeleting As Boolean
            Get
                Return _grid.AllowUserToDeleteRows
            End Get
            Set(value As Boolean)
                _grid.AllowUserToDeleteRows = value
            End Set
        End Property

        ''' <summary>Whether the empty row for inserting a new record is shown.</summary>
        Public Property ShowInsertRow As Boolean
            Get
                Return _grid.AllowUserToAddRows
            End Get
            Set(value As Boolean)
                _grid.AllowUserToAddRows = value
                UpdateTotalRow()
            End Set
        End Property

        ''' <summary>True: a click selects the whole data item (row); False: single cells.</summary>
        Public Property AllowDataItem As Boolean
            Get
                Return _allowDataItem
            End Get
            Set(value As Boolean)
                _allowDataItem = value
                _grid.SelectionMode = If(value, DataGridViewSelectionMode.FullRowSelect, DataGridViewSelectionMode.CellSelect)
            End Set
        End Property

        ''' <summary>Whether the total line (number of rows) is shown below the rows.</summary>
        Public Property ShowTotalRow As Boolean
            Get
                Return _showTotalRow
            End Get
            Set(value As Boolean)
                _showTotalRow = value
                _totalRow.Visible = value
            End Set
        End Property

        ''' <summary>Whether the status line with StatusRowText is shown at the bottom.</summary>
        Public Property ShowStatusRow As Boolean
            Get
                Return _showStatusRow
            End Get
            Set(value As Boolean)
                _showStatusRow = value
                _statusRow.Visible = value
            End Set
        End Property

        ''' <summary>The text of the status line.</summary>
        Public Property StatusRowText As String
            Get
                Return _statusRow.Text
            End Get
            Set(value As String)
                _statusRow.Text = value
            End Set
        End Property

        ''' <summary>The grid's look; the header line takes its height from GridHeaderStyle.</summary>
        Public Property Style As LightGridStyle
            Get
                Return _style
            End Get
            Set(value As LightGridStyle)
                _style = value
                If value IsNot Nothing AndAlso value.GridHeaderStyle IsNot Nothing AndAlso value.GridHeaderStyle.Height > 0 Then
                    _header.Height = value.GridHeaderStyle.Height
                End If
            End Set
        End Property

        Public Property Localization As LightGridLocalization

        Public Property ImageResources As LightGridImageResources

        Private Sub Rebind()
            _grid.DataSource = Nothing
            _grid.Columns.Clear()
            _grid.AutoGenerateColumns = _autoBinding
            If _autoBinding Then
                _grid.DataSource = _dataSource
            End If
            UpdateTotalRow()
        End Sub

        Private Sub UpdateTotalRow()
            Dim count As Integer = _grid.Rows.Count
            If _grid.AllowUserToAddRows AndAlso count > 0 Then count -= 1
            _totalRow.Text = "Anzahl: " & count.ToString()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            CType(_grid, ISupportInitialize).BeginInit()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            CType(_grid, ISupportInitialize).EndInit()
        End Sub

    End Class

End Namespace
