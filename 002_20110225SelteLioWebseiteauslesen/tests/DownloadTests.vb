''' <summary>
''' Tests that drive Form1 through a Programm instance against the local portal, logger and FTP
''' servers, which are started once for the whole "Programm" collection. Each test starts the form,
''' starts a download run by a click or by Timer4, and polls WebStatus with Programm.Warten until it
''' reads "Idle". It then checks the files in the test's own data folder and the state of the
''' controls. File names are built from yesterday's date g, so the expected names follow the day the
''' tests run.
''' </summary>
<Collection("Programm")>
Public Class DownloadTests
    Inherits ProgrammTests

    ''' <summary>
    ''' Returns bare file names sorted, so the comparison with fixed arrays does not depend on the
    ''' order in which the directory lists them.
    ''' </summary>
    Private Function Dateien() As String()
        Return Directory.GetFiles(p.Daten).Select(Function(d) Path.GetFileName(d)).OrderBy(Function(d) d).ToArray
    End Function

    <Fact>
    Public Sub Aktualisieren_laedt_Tages_und_Monatstabellen_und_zeigt_sie()
        p.Starten()
        p.F.CheckBox4.Checked = True
        p.F.Button7.PerformClick()
        Assert.False(p.F.Button7.Enabled)
        ' A run may take up to 120 seconds, and TextBox2's text becomes the failure message.
        Assert.True(Programm.Warten(Function() p.F.WebStatus = "Idle", 120), p.F.TextBox2.Text)
        ' The month is not zero-padded, so month 3 gives "_3_0_t.txt" for the day table and
        ' "_0_0_m.txt" for the year table.
        Dim ym As String = "_" & g.Year & "_" & g.Month & "_0_t.txt"
        Dim y As String = "_" & g.Year & "_0_0_m.txt"
        ' Exactly six files are expected, two per id. After sorting, the year table comes first
        ' because "0" sorts below any month digit 1 to 12.
        Assert.Equal({"1596" & y, "1596" & ym, "1665" & y, "1665" & ym, "1675" & y, "1675" & ym}, Dateien())
        ' Rows are "day;value", the same form that Programm.Tage writes, so yesterday's day must
        ' have a row.
        Assert.Contains(g.Day & ";", File.ReadAllText(p.Daten & "1596" & ym))
        Assert.True(p.F.Button7.Enabled)
        Assert.NotEqual("", p.F.Label11.Text)
        Assert.Equal("Daten aktuell", p.F.Label1.Text)
        Assert.Equal(0, p.F.TabControl1.SelectedIndex)
        ' Row index Day - 1 is used because the first row is day 1.
        Assert.NotEqual("", p.F.ListView1.Items(g.Day - 1).SubItems(1).Text)
        ' Minimiert starten: nach der Aktualisierung bleibt nur das Symbol im Infobereich.
        Assert.False(p.F.Visible)
    End Sub

    <Fact>
    Public Sub Automatischer_Minutendownload_laedt_drei_Dateien_und_gibt_die_Knoepfe_frei()
        ' Timer4 startet den Lauf von Button3, wenn automatisch aktualisiert wird und (CheckBox2) die Daten aktuell sind.
        p.Tage("1596", g, Function(t) If(t <= g.Day, 5, 0))
        p.Starten()
        p.F.CheckBox1.Checked = True
        p.F.TextBox4.Text = g.Month.ToString
        p.F.TextBox11.Text = g.Day.ToString
        ' A short interval lets the timer fire well within Warten's default 30 seconds.
        p.F.Timer4.Interval = 100
        Assert.True(Programm.Warten(Function() p.F.WebStatus = "Minutenwerte"))
        Assert.False(p.F.Button10.Enabled)
        Assert.True(Programm.Warten(Function() p.F.WebStatus = "Idle" And p.F.Button3.Enabled, 120), p.F.TextBox2.Text)
        Dim d As String = "_" & g.Year & "_" & g.Month & "_" & g.Day & "_min.txt"
        ' The filter keeps the day table preset above out of the comparison.
        Assert.Equal({"1596" & d, "1665" & d, "1675" & d}, Dateien().Where(Function(n) n.EndsWith("_min.txt")))
        Assert.True(p.F.Button7.Enabled And p.F.Button10.Enabled And p.F.Button11.Enabled And p.F.TextBox11.Enabled)
        Assert.True(p.F.Chart5.Series("Home").Points.Count > 0)
    End Sub

    <Fact>
    Public Sub Logger_Seite_zeigt_ihren_Titel_und_endet_in_Idle()
        p.Starten()
        p.F.TabControl1.SelectTab(4)
        p.F.Button12.PerformClick()
        Assert.Equal("Logger", p.F.WebStatus)
        Assert.True(Programm.Warten(Function() p.F.WebStatus = "Idle"))
        ' Exactly one message window was closed by Programm's Schliesser timer.
        Assert.Equal(1, p.Meldungen)
        Assert.Contains("/cgi-bin/menu.cgi", p.F.TextBox1.Text)
    End Sub

    <Fact>
    Public Sub Schon_angemeldet_endet_sofort_ohne_Dateien()
        p.Starten()
        Dim geladen As Integer = 0
        ' Counts finished page loads; each wait below targets the next count.
        AddHandler p.F.WebBrowser1.DocumentCompleted, Sub() geladen += 1
        p.F.WebBrowser1.Navigate(p.F.TextBox1.Text)
        Assert.True(Programm.Warten(Function() geladen = 1))
        p.F.WebBrowser1.Document.All.Item("userLogin_txtKdNr").SetAttribute("value", "10001")
        p.F.WebBrowser1.Document.All.Item("userLogin_txtZugangsCode").SetAttribute("value", "<ZUGANGSCODE_1>")
        p.F.WebBrowser1.Document.All.Item("userLogin_btnLogin").InvokeMember("click")
        Assert.True(Programm.Warten(Function() geladen = 2))
        Assert.NotNull(p.F.WebBrowser1.Document.All.Item("userLogin_btnLogout"))
        p.F.Button7.PerformClick()
        ' The run itself causes two more loads, for four in total, and then stops without writing
        ' files.
        Assert.True(Programm.Warten(Function() geladen = 4))
        Assert.Equal("Idle", p.F.WebStatus)
        Assert.True(p.F.Button7.Enabled)
        Assert.Empty(Dateien())
    End Sub

    <Fact>
    Public Sub Fehlerseite_statt_Anmeldung_beendet_beide_Laeufe_in_Idle()
        p.Starten()
        ' Abmelden ohne geladene Seite und auf einer Seite ohne Abmeldeknopf tut nichts.
        p.F.Button4.PerformClick()
        ' Points at a page the portal does not serve, so no login form appears.
        p.F.TextBox1.Text = "http://127.0.0.1:" & StandIns.PortalPort & "/pages/fehlt.aspx"
        p.F.Button7.PerformClick()
        Assert.True(Programm.Warten(Function() p.F.WebStatus = "Idle" And p.F.Button7.Enabled), p.F.TextBox2.Text)
        p.F.Button4.PerformClick()
        p.F.Button3.PerformClick()
        Assert.True(Programm.Warten(Function() p.F.WebStatus = "Idle" And p.F.Button3.Enabled And p.F.TextBox11.Enabled), p.F.TextBox2.Text)
        Assert.Empty(Dateien())
        ' No message window appeared during either run.
        Assert.Equal(0, p.Meldungen)
    End Sub
End Class
