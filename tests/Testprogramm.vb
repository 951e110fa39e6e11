Imports System.Reflection

''' <summary>
''' The test assembly's entry point. The start-up test starts this program with a command line,
''' since the splash reads the process's own arguments: it runs the splash's parameter check,
''' answers its message boxes and prints what it said and kept.
''' </summary>
Module Testprogramm
    Sub Main()
        Console.OutputEncoding = Text.Encoding.UTF8
        Dim Startbild As New FrmSplashScreen
        Dim Zeitgeber As New Timer With {.Interval = 200}
        AddHandler Zeitgeber.Tick, AddressOf MeldungenBeantworten
        Zeitgeber.Start()
        GetType(FrmSplashScreen).GetMethod("StartParameterCheck", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Startbild, Nothing)
        For Each Text As String In Meldungen
            Console.WriteLine("MELDUNG:" & Text.Replace(vbNewLine, " "))
        Next
        For Each Schlüssel As String In ProgrammStartParameterHashTable.Keys.Cast(Of String).OrderBy(Function(s) s)
            Console.WriteLine("PARAMETER:" & Schlüssel & "=" & ProgrammStartParameterHashTable(Schlüssel).ToString)
        Next
    End Sub
End Module
