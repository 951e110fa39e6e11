' Stand-in for the ERP host program's automation API (namespace BpNT), which is not to be had
' here: the description of a table (name, fields, nested tables) and the way to open it.
Namespace BpNT

    Public Interface IAutoFieldInfo
        ReadOnly Property Name As String
        ReadOnly Property FieldType As BpNT.FieldType
        ReadOnly Property Size As Integer
        ReadOnly Property Info As String
    End Interface

    Friend Class AutoFieldInfo
        Implements IAutoFieldInfo

        Private ReadOnly _def As FeldDef

        Friend Sub New(def As FeldDef)
            _def = def
        End Sub

        Public ReadOnly Property Name As String Implements IAutoFieldInfo.Name
            Get
                Return _def.Name
            End Get
        End Property

        Public ReadOnly Property FieldType As BpNT.FieldType Implements IAutoFieldInfo.FieldType
            Get
                Return _def.Typ
            End Get
        End Property

        Public ReadOnly Property Size As Integer Implements IAutoFieldInfo.Size
            Get
                Return _def.Groesse
            End Get
        End Property

        Public ReadOnly Property Info As String Implements IAutoFieldInfo.Info
            Get
                Return _def.Info
            End Get
        End Property
    End Class

    Public Class AutoDataSetInfo
        Private ReadOnly _def As TabellenDef
        Private ReadOnly _mandant As MandantDaten
        Private ReadOnly _oberste As Boolean

        Friend Sub New(def As TabellenDef, mandant As MandantDaten, oberste As Boolean)
            _def = def
            _mandant = mandant
            _oberste = oberste
            Fields = New AutoCollection(Of IAutoFieldInfo)(def.Felder.Select(Function(f) CType(New AutoFieldInfo(f), IAutoFieldInfo)), Function(f) f.Name, "Feld")
            NestedDataSets = New AutoCollection(Of AutoDataSetInfo)(def.Unter.Select(Function(u) New AutoDataSetInfo(u, mandant, False)), Function(i) i.Name, "Tabelle")
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _def.Name
            End Get
        End Property

        Public ReadOnly Property Fields As AutoCollection(Of IAutoFieldInfo)

        Public ReadOnly Property NestedDataSets As AutoCollection(Of AutoDataSetInfo)

        ''' <summary>Opens the table on its records, positioned on the first one.</summary>
        Public Function CreateDataSet() As AutoDataSet
            If Not _oberste Then Throw New InvalidOperationException("Die verschachtelte Tabelle " & _def.Name & " kann nur über den Datensatz ihrer übergeordneten Tabelle geöffnet werden.")
            Return New AutoDataSet(_def, _def.Datensaetze, _mandant)
        End Function
    End Class

End Namespace
