' Stand-in for the ERP host program's automation API (namespace BpNT), which is not to be had
' here: the collections it hands out (dataset infos, fields, indices, nested datasets). They have
' Count, a default Item(name) that ignores case and throws for an unknown name, and For Each.
Namespace BpNT

    Public Class AutoCollection(Of T)
        Implements IEnumerable(Of T)

        Private ReadOnly _eintraege As List(Of T)
        Private ReadOnly _name As Func(Of T, String)
        Private ReadOnly _art As String

        Friend Sub New(eintraege As IEnumerable(Of T), name As Func(Of T, String), art As String)
            _eintraege = eintraege.ToList()
            _name = name
            _art = art
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _eintraege.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(name As String) As T
            Get
                For Each e In _eintraege
                    If String.Equals(_name(e), name, StringComparison.OrdinalIgnoreCase) Then Return e
                Next
                Throw New KeyNotFoundException(_art & " '" & name & "' ist nicht vorhanden.")
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return _eintraege.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return _eintraege.GetEnumerator()
        End Function
    End Class

End Namespace
