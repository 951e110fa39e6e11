' Stand-in for a JSON library that is not to be had here. The program only declares
' structure fields of these two types and never uses them, so both are empty.
Namespace Chilkat

    ''' <summary>A JSON object (empty stand-in; the program only declares fields of this type).</summary>
    Public Class JsonObject
    End Class

    ''' <summary>A JSON array (empty stand-in; the program only declares fields of this type).</summary>
    Public Class JsonArray
    End Class

End Namespace
