Imports PureComponents.EntrySet
Imports System.Text.RegularExpressions

Public NotInheritable Class FrmSplashScreen

    Private Sub SplashScreen_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load

        Me.BackColor = Color.White
        ' Any area painted exactly yellow shows through; the white background stays solid.
        Me.TransparencyKey = Color.Yellow

        Version.Text = GetProgrammversion(False)

        LblCopyright.Text = My.Application.Info.Copyright
        ' Forces the new texts to paint now, before the following setup steps run on the same
        ' thread.
        Refresh()

        mdlVerschlüsselung.CSProgrammName = "BPBackup2SQL"

        mdlVerschlüsselung.CSProgrammLizenz.LizenzMindestDatum = CDate("01.09.2023")

        ' Runs before the timer is enabled; on a help request it closes this form.
        Call StartParameterCheck()

        Protokolldatei_erstellen()

        Starttimer.Enabled = True

        ' prüft auf Programm wird innerhalb der Entwicklungsumgebung ausgeführt

        If IsIde() Then
            Starttimer.Interval = 1
        Else
            ' Outside the development environment the splash stays up about half a second before
            ' the login form appears.
            Starttimer.Interval = 500
        End If


    End Sub

    Private Sub Starttimer_Tick(sender As Object, e As EventArgs) Handles Starttimer.Tick
        ' Disabling the timer first means the tick fires only once, so the login form is shown
        ' only once.
        Me.Starttimer.Enabled = False
        FrmLogin.Show()

    End Sub

    Public Sub New()
        ' Set before InitializeComponent so the key is already in place when the form's controls
        ' are created.
        Licensing.RunTimeLicenseKey = "YOUR-ENTRYSET-LICENSE-KEY"
        InitializeComponent()
    End Sub

    Dim MaustasteGedrückt As Boolean
    Dim LastLocation As Point
    Private Sub PBoxLogo_MouseDown(sender As Object, e As MouseEventArgs) Handles PBoxLogo.MouseDown
        MaustasteGedrückt = True
        LastLocation = e.Location
    End Sub

    Private Sub PBoxLogo_MouseUp(sender As Object, e As MouseEventArgs) Handles PBoxLogo.MouseUp
        MaustasteGedrückt = False
    End Sub

    Private Sub PBoxLogo_MouseMove(sender As Object, e As MouseEventArgs) Handles PBoxLogo.MouseMove
        If MaustasteGedrückt Then
            ' The press point is stored relative to the logo, which moves with the form, so the
            ' grab point stays under the cursor. Example: with the form at (100,100), a press at
            ' (10,10) and a move to (15,12) gives a new location of (105,102).
            Me.Location = New Point(Me.Location.X - LastLocation.X + e.X,
            Me.Location.Y - LastLocation.Y + e.Y)
            Me.Update()
        End If
    End Sub

    Private Sub LblCopyright_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles LblCopyright.MouseDoubleClick
        ' Hides the splash rather than closing it, so the form object stays alive.
        Me.Hide()
    End Sub


    Private Sub StartParameterCheck()
        Dim HilfeAngefordert As Boolean = False

        Dim CommandLinePattern As Regex = New Regex("^/(?<name>\w+)(?:\:(?<value>.+)$|\:$|$)", RegexOptions.Compiled)

        ProgrammStartParameterHashTable.Clear()


        Dim ParameterName, ParameterValue As String
        Dim args As String() = System.Environment.GetCommandLineArgs()


        ' The first element is the executable path, which normally does not start with "/" and so
        ' is skipped.
        For Each arg As String In args


            ParameterValue = ""

            If arg.StartsWith("/") Then

                Dim iPos = arg.IndexOf(":"c)

                If iPos <> -1 Then
                    ' Splits at the first colon, so a value may itself contain colons. Example:
                    ' "/M:SHOPWARE" gives iPos 2, name "M" and value "SHOPWARE"; "/A:" gives an
                    ' empty value.
                    ParameterName = arg.Substring(1, iPos - 1)
                    ParameterValue = arg.Substring(iPos + 1)
                Else
                    ParameterName = arg.Substring(1)
                    ParameterValue = String.Empty
                End If

                ' Lowercasing makes the switches case-insensitive. "/?" stops the scan, so any
                ' later arguments are ignored.
                Dim Kurzbez As String = ParameterName.ToLower()

                Select Case Kurzbez
                    Case "?"
                        HilfeAngefordert = True
                        Exit For

                    Case "m", "mandant"
                        If ParameterValue.Trim = "" Then
                            MessageBox.Show("Beim Parameter 'M:' fehlt die Bezeichnung des Mandanten!")
                        Else
                            ' Both spellings of the switch store the value under the short key
                            ' "m", as a string.
                            ProgrammStartParameterHashTable("m") = ParameterValue
                        End If

                    Case "a", "auswahl"
                        ' Only the exact strings "1" to "4" pass. Anything else, including an
                        ' empty value, leaves "a" unset.
                        If ParameterValue <> "1" And ParameterValue <> "2" And ParameterValue <> "3" And ParameterValue <> "4" Then
                            MessageBox.Show("Der Parameter A gestattet nur Werte mit 1,2,3 oder 4")
                        Else
                            ProgrammStartParameterHashTable("a") = CInt(ParameterValue)
                        End If
                    Case "j", "join"
                            ' Only the presence of "j" matters; any value after the colon is
                            ' ignored. A parameter given twice keeps its last value.
                            ProgrammStartParameterHashTable("j") = 0
                End Select
            End If
        Next

        If HilfeAngefordert Then
            Meldung = "Folgende Parameter sind möglich:" & vbNewLine
            Meldung = Meldung & "M:<MANDANT> - meldet automatisch an den Mandant an." & vbNewLine
            Meldung = Meldung & "A:<ZAHL> lädt die unter Vorlage <ZAHL> gespeicherten Tabellen" & vbNewLine
            Meldung = Meldung & "J JOIN Startet das Zusammenführen der Tabellen" & vbNewLine
            Meldung = Meldung & vbNewLine
            Meldung = Meldung & "Der Aufruf des Programmes sieht dann beispielsweise so aus:" & vbNewLine
            Meldung = Meldung & Chr(34) & Application.ExecutablePath & Chr(34) & " /M:SHOPWARE /A:1" & vbNewLine
            Meldung = Meldung & "oder" & vbNewLine
            Meldung = Meldung & Chr(34) & Application.ExecutablePath & Chr(34) & " /M:SHOPWARE /J" & vbNewLine

            MessageBox.Show(Meldung, "Mögliche Startparameter", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, 0, False)

            If Not IsNothing(BPapp) Then
                ' Objekt löschen in dem BPNext noch registriert ist. 
                BPAPP_ComObject_loeschen()
            End If


            Me.Close()

        End If

        ' These three checks run in order, and once one clears the table the later ones find
        ' nothing. Example: "/M:X" alone is cleared here, and "/J" without M is cleared by the
        ' next check.
        If ProgrammStartParameterHashTable.ContainsKey("m") = True And ProgrammStartParameterHashTable.ContainsKey("a") = False And ProgrammStartParameterHashTable.ContainsKey("j") = False Then
            MessageBox.Show("Der Programmstartparameter 'M' kann nur in Verbindung mit 'A:' oder 'J' verwendet werden.")
            ' --> Clear und weiter
            ProgrammStartParameterHashTable.Clear()
        End If

        If ProgrammStartParameterHashTable.Contains("j") = True And ProgrammStartParameterHashTable.Contains("m") = False Then
            MessageBox.Show("Der Programmstartparameter 'J' benötigt ebenfalls den Parameter M:<MANDANT>")
            ProgrammStartParameterHashTable.Clear()
        End If

        ' After a clear, the switches are dropped and the program goes on without them.
        If ProgrammStartParameterHashTable.Contains("a") = True And ProgrammStartParameterHashTable.Contains("m") = False Then
            MessageBox.Show("Der Programmstartparameter 'A' benötigt ebenfalls den Parameter M:<MANDANT>")
            ProgrammStartParameterHashTable.Clear()
        End If

    End Sub


End Class
