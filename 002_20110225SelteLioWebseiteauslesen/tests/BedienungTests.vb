Imports System.Reflection
Imports Einstellungen = _2011_02_25_SelteLio_Webseite_auslesen.My.MySettings

<Collection("Programm")>
Public Class BedienungTests
    Inherits ProgrammTests

    Private Shared Sub Verlassen(ByVal c As Control)
        ' This raises Leave through the protected OnLeave, so TextBox10_Leave runs without any
        ' focus change.
        GetType(Control).GetMethod("OnLeave", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub Zeitraum_ueber_zwei_Monate_zeigt_Tageswerte_und_Summe_der_Anlage()
        ' Pellarex gets 29.88 kWh per day in January and 59.76 in February, which is 1 and 2
        ' kWh/kWp. The Home table must not show up, because RadioButton5 selects Anlage 2.
        p.Tage("1675", New Date(2025, 1, 1), Function(t) 29.88)
        p.Tage("1675", New Date(2025, 2, 1), Function(t) 59.76)
        p.Tage("1596", New Date(2025, 2, 1), Function(t) 1)
        p.Starten()
        p.F.TabControl1.SelectTab(7)
        p.F.RadioButton5.Checked = True
        ' Nur die Datumsteile zählen: 30.1. 15 Uhr bis 2.2. 8 Uhr sind vier Tage.
        p.F.DateTimePicker1.Value = New Date(2025, 1, 30, 15, 0, 0)
        ' The sum is 2 × 29.88 + 2 × 59.76 = 179.28.
        p.F.DateTimePicker2.Value = New Date(2025, 2, 2, 8, 0, 0)
        p.F.Button14.PerformClick()
        Dim punkte = p.F.Chart6.Series(0).Points
        Assert.Equal({1.0, 1.0, 2.0, 2.0}, Enumerable.Range(0, punkte.Count).Select(Function(i) Math.Round(punkte(i).YValues(0), 6)))
        Assert.Equal("Summe: 179.28 kWh", p.F.Label30.Text)
        ' There is no March table, so fehlt becomes True and the label shows the message.
        p.F.DateTimePicker2.Value = New Date(2025, 3, 2)
        p.F.Button14.PerformClick()
        Assert.Equal("Datenfile fehlt", p.F.Label30.Text)
    End Sub

    <Fact>
    Public Sub Intervall_nimmt_nur_positive_Zahlen()
        p.Starten()
        p.F.TextBox10.Text = "25"
        ' 25 is at least 1 and is stored.
        Verlassen(p.F.TextBox10)
        Assert.Equal(25, Einstellungen.Default.AktIntervall)
        p.F.TextBox10.Text = "abc"
        ' "abc" is rejected and the box is refilled with the stored 25.
        Verlassen(p.F.TextBox10)
        Assert.Equal("25", p.F.TextBox10.Text)
        ' Auch was beim Schließen im Feld steht, wird nur als positive Zahl gespeichert.
        p.F.TextBox10.Text = "abc"
        p.F.Close()
        Assert.Equal(25, Einstellungen.Default.AktIntervall)
    End Sub

    ' Heute eingespeist = Zählerstand - Stand am Ablesetag - Tageswerte seit dem Ablesetag; beim Schließen wird der Stand von heute früh gespeichert.
    <Fact>
    Public Sub Logger_gibt_Ertrag_von_heute_und_Schliessen_speichert_den_Stand()
        ' The reading date lies three days before g, and both months get 5 kWh per day.
        Dim ab As Date = g.AddDays(-3)
        p.Tage("1596", ab, Function(t) 5)
        p.Tage("1596", g, Function(t) 5)
        p.Starten("Home")
        p.F.TextBox6.Text = ab.ToString
        p.F.TextBox8.Text = "30000,5"
        p.F.Timer3.Interval = 200
        Assert.True(Programm.Warten(Function() p.F.Label28.Text <> ""))
        Dim zaehler As Double = Val(p.F.Label28.Text)
        ' From ab through yesterday that is four days of 5, so 20 kWh is subtracted along with the
        ' stored 30000.5.
        Assert.Equal((zaehler - 30000.5 - 20).ToString("###0.00"), p.F.Label20.Text.Split(" "c)(0))
        p.F.Close()
        ' The saved reading is 30000.5 + 20.
        Assert.Equal(30020.5, Val(Einstellungen.Default.LogStandHome), 6)
        Assert.Equal(Today.Date.ToString, Einstellungen.Default.LogDatHome)
    End Sub

    <Fact>
    Public Sub Logger_ohne_Antwort_meldet_Fehler()
        p.Starten("Home")
        ' Ein Name mit leerem Teil wird schon auf diesem Rechner abgewiesen: der Ping scheitert ohne Verkehr nach außen.
        Einstellungen.Default.LoggerHome = "logger..aus"
        ' The short interval makes Timer3 fire soon, so the test does not wait for the normal
        ' period.
        p.F.Timer3.Interval = 200
        Assert.True(Programm.Warten(Function() p.F.Label20.Text <> ""))
        Assert.StartsWith("Fehler: keine Verbindung", p.F.Label20.Text)
        ' Ebenso in Pellarex, auch wenn der Logger auf Ping antwortet, aber keine Webseite liefert.
        p.F.RadioButton2.Checked = True
        For Each logger In {"logger..aus", "127.0.0.4"}
            Einstellungen.Default.LoggerPellarex = logger
            ' Clearing Label20 makes Warten wait for a new message from each case.
            p.F.Label20.Text = ""
            p.F.Timer3.Interval = 200
            Assert.True(Programm.Warten(Function() p.F.Label20.Text <> ""), logger)
            Assert.StartsWith("Fehler: keine Verbindung", p.F.Label20.Text)
        Next
    End Sub

    <Fact>
    Public Sub Uebernommene_Zaehlerstaende_werden_beim_Schliessen_gespeichert()
        p.Starten("Pellarex")
        p.F.TabControl1.SelectTab(4)
        p.F.TextBox6.Text = "01.02.2026"
        p.F.TextBox7.Text = "03.04.2026"
        p.F.TextBox8.Text = "1234,5"
        p.F.TextBox9.Text = "6789,5"
        ' Button13 sets loggerstand_changed, and closing then saves all four values.
        p.F.Button13.PerformClick()
        p.F.Close()
        Dim s As Einstellungen = Einstellungen.Default
        Assert.Equal({"01.02.2026", "03.04.2026", "1234,5", "6789,5"}, {s.LogDatHome, s.LogDatPellarex, s.LogStandHome, s.LogStandPellarex})
    End Sub
End Class
