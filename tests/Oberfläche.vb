Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs test code on one long-lived UI thread with a message loop, so that the program's forms
''' (My.Forms default instances live per thread) behave as in the running program. Message boxes
''' that the program's path opens are answered by a timer on that thread; their texts are kept.
''' </summary>
Public Module Oberfläche
    Private Fenster As Control
    Public ReadOnly Meldungen As New List(Of String)
    Public ReadOnly Antworten As New Queue(Of DialogResult)

    Private Sub Starten()
        If Fenster IsNot Nothing Then Return
        Dim Bereit As New ManualResetEvent(False)
        Dim Faden As New Thread(Sub()
                                    Fenster = New Control()
                                    Fenster.CreateControl()
                                    Dim Zeitgeber As New Windows.Forms.Timer With {.Interval = 200}
                                    AddHandler Zeitgeber.Tick, AddressOf MeldungenBeantworten
                                    Zeitgeber.Start()
                                    Bereit.Set()
                                    Application.Run()
                                End Sub)
        Faden.SetApartmentState(ApartmentState.STA)
        Faden.IsBackground = True
        Faden.Start()
        Bereit.WaitOne()
    End Sub

    ''' <summary>Runs the action on the UI thread; what it throws is thrown here.</summary>
    Public Sub Ausführen(Aktion As Action)
        Starten()
        Dim Fehler As Exception = Nothing
        Fenster.Invoke(Sub()
                           Try
                               Aktion()
                           Catch ex As Exception
                               Fehler = ex
                           End Try
                       End Sub)
        If Fehler IsNot Nothing Then Throw New Exception(Fehler.Message, Fehler)
    End Sub

    ''' <summary>Lets the UI thread work for a while (timers, background workers' events).</summary>
    Public Sub Warten(Bedingung As Func(Of Boolean), Optional Sekunden As Integer = 60)
        Dim Ende = Now.AddSeconds(Sekunden)
        Do Until Now > Ende
            Dim Erfüllt As Boolean
            Ausführen(Sub() Erfüllt = Bedingung())
            If Erfüllt Then Return
            Thread.Sleep(100)
        Loop
        Throw New TimeoutException("Bedingung nicht erfüllt")
    End Sub

    ''' <summary>Answers every open message box: with the next queued answer, else its first button.</summary>
    Public Sub MeldungenBeantworten(sender As Object, e As EventArgs)
        For Each Formular As Form In Application.OpenForms.Cast(Of Form).ToList
            If Formular.GetType.Name <> "MessageBoxForm" OrElse Not Formular.Visible Then Continue For
            Dim Feld = Formular.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            SyncLock Meldungen
                Meldungen.Add(CStr(Feld.GetValue(Formular)))
            End SyncLock
            Dim Knöpfe = CType(Formular.GetType.GetField("msgbox_buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Formular), MessageBoxButtons)
            Dim Erster = If(Knöpfe = MessageBoxButtons.YesNo OrElse Knöpfe = MessageBoxButtons.YesNoCancel, DialogResult.Yes, DialogResult.OK)
            Formular.DialogResult = If(Antworten.Count > 0, Antworten.Dequeue, Erster)
        Next
    End Sub

    Public Function AlleMeldungen() As String
        SyncLock Meldungen
            Return String.Join(vbLf, Meldungen)
        End SyncLock
    End Function
End Module
