''' <summary>ConvertRTF2HTML, which step 5 uses for INFO fields.</summary>
Public Class RtfTests

    <Fact>
    Public Sub Zwei_RTF_Texte_hintereinander_geben_beide_als_HTML()
        StandInEinrichten()
        ' Two RTF documents back to back must both be converted, in their original order, with no
        ' line feeds and no body tag.
        Dim Html = ConvertRTF2HTML("{\rtf1\ansi Erster\par Absatz}{\rtf1\ansi Zweiter Text}", True)
        Assert.Contains("Erster", Html)
        Assert.Contains("Absatz", Html)
        Assert.Contains("Zweiter Text", Html)
        Assert.True(Html.IndexOf("Erster") < Html.IndexOf("Zweiter"))
        Assert.DoesNotContain(vbLf, Html)
        Assert.DoesNotContain("<body", Html.ToLower)
        Assert.Contains("Arial", Html)
        ' True selects Arial and False selects Times. Empty input gives empty output.
        Assert.Contains("Times", ConvertRTF2HTML("{\rtf1\ansi Text}", False))
        Assert.Equal("", ConvertRTF2HTML("", False))
    End Sub
End Class
