Imports System.Drawing

<Collection("Programm")>
Public Class AnsichtenTests
    Inherits ProgrammTests

    ' Tage 1 bis gestern: Home 11.27 kWh (1 kWh/kWp), Pellarex 2 kWh/kWp, TV Vital 0.5 kWh/kWp.
    Private Sub Monatstabellen()
        ' Days after g.Day are 0, so the form treats them as days without yield.
        p.Tage("1596", g, Function(t) If(t <= g.Day, 11.27, 0))
        p.Tage("1675", g, Function(t) If(t <= g.Day, 59.76, 0))
        p.Tage("1665", g, Function(t) If(t <= g.Day, 42.02, 0))
    End Sub

    <Fact>
    Public Sub Tagestabellen_fuellen_Tagesgrafik_und_Tagesvergleich_und_Korrektur_ist_grau()
        Monatstabellen()
        ' "# Kommentar" has one field and is skipped. The second line is a day correction (t = 1)
        ' for Home that doubles day 1 to 22.54.
        File.WriteAllText(Programm.Korrekturdatei, "# Kommentar" & vbLf & g.Year & ";" & g.Month & ";1;H;22.54" & vbLf)
        p.Starten()
        Dim lv1 = p.F.ListView1
        Assert.Equal("22.54", lv1.Items(0).SubItems(1).Text)
        Assert.Equal(Color.Gainsboro, lv1.Items(0).SubItems(1).BackColor)
        ' Sub-item 4 is Home's specific value: 22.54 / 11.27 = 2.00.
        Assert.Equal("2.00", lv1.Items(0).SubItems(4).Text)
        Assert.NotEqual(Color.Gainsboro, lv1.Items(1).SubItems(1).BackColor)
        ' The expected value is g.Day days of 11.27 plus the extra 11.27 from the corrected day 1.
        Dim summe As Double = 11.27 * (g.Day + 1)
        Assert.Equal("Summe", lv1.Items(31).Text)
        Assert.Equal(Format(summe, "####"), lv1.Items(31).SubItems(1).Text)
        ' Monat: Prozent der Summe plus der Anteil der Tage ohne Ertrag.
        Dim tage As Integer = Date.DaysInMonth(g.Year, g.Month)
        ' rel follows the percentage formula of the form, using the month's verteil share.
        Dim rel As Double = summe / 11.27 / (950 * p.F.verteil(g.Month - 1) / 100) * 100
        Assert.Equal("Monat", lv1.Items(32).Text)
        ' Days g.Day+1 through the end of the month have no yield, so their share (tage - g.Day) /
        ' tage * 100 is added.
        Assert.Equal(((tage - g.Day) / tage * 100 + rel).ToString("###"), lv1.Items(32).SubItems(7).Text)
        ' Tagesvergleich: Home/Pellarex 1:2 und Home/TV Vital 2:1, am korrigierten Tag doppelt so viel.
        Assert.Equal("0.50", p.F.ListView2.Items(1).SubItems(7).Text)
        ' Day 2 gives Home 1 against TV Vital 0.5, which is 2.00. Day 1 is corrected to 2 against
        ' Pellarex 2, which is 1.00.
        Assert.Equal("2.00", p.F.ListView2.Items(1).SubItems(8).Text)
        Assert.Equal("1.00", p.F.ListView2.Items(0).SubItems(7).Text)
        Assert.Equal(Color.Gainsboro, p.F.ListView2.Items(0).SubItems(1).BackColor)
    End Sub

    <Fact>
    Public Sub Monatstabellen_zeigen_rot_grau_und_rollierende_Summe()
        Dim j As Integer = g.Year
        Dim m As Integer = g.Month
        For Each id In {"1596", "1675", "1665"}
            ' The current year's months hold 10 times the month number and the previous year's
            ' hold 100 times, which makes the sums easy to predict.
            p.Tabelle(id & "_" & j & "_0_0_m.txt", From mo In Enumerable.Range(1, 12) Select mo & ";" & (10 * mo))
            p.Tabelle(id & "_" & (j - 1) & "_0_0_m.txt", From mo In Enumerable.Range(1, 12) Select mo & ";" & (100 * mo))
        Next
        ' Die Tagestabelle eines anderen Monats ergibt nicht dessen Monatswert: rot.
        Dim mr As Integer = If(m = 1, 2, 1)
        ' Day 1 carries 10*mr+5 against the month value 10*mr, a gap of 5, so Home turns red.
        ' Pellarex has no day table for mr, so it stays black. mr and mk always differ from the
        ' current month m.
        p.Tage("1596", New Date(j, mr, 1), Function(t) If(t = 1, 10 * mr + 5, 0))
        Dim mk As Integer = If(m = 3, 4, 3)
        ' A month correction (t = 0) for "I" replaces 10*mk with 777 and greys the cell.
        File.WriteAllText(Programm.Korrekturdatei, j & ";" & mk & ";0;I;777" & vbLf)
        p.Starten()
        Dim lv3 = p.F.ListView3
        Assert.Equal(Color.Red, lv3.Items(mr - 1).SubItems(1).ForeColor)
        Assert.NotEqual(Color.Red, lv3.Items(mr - 1).SubItems(2).ForeColor)
        Assert.Equal("777", lv3.Items(mk - 1).SubItems(2).Text)
        Assert.Equal(Color.Gainsboro, lv3.Items(mk - 1).SubItems(2).BackColor)
        ' The Pellarex Summe is 780 minus the replaced 10*mk plus 777. The -30*mk and +30*mk
        ' cancel out.
        Assert.Equal(Format(780 - 10 * mk + 777 - 30 * mk + 30 * mk, "####"), lv3.Items(12).SubItems(2).Text)
        ' roll.: die 12 Monate vor dem eingestellten Monat, die frühen aus dem Vorjahr.
        Dim roll As Double = 0
        ' This mirrors Monatsgrafik's rolling loop with the test's table values.
        For mm = m - 12 To m - 1
            roll += If(mm >= 1, 10 * mm, 100 * (mm + 12))
        Next
        Assert.Equal("roll.", lv3.Items(14).Text)
        Assert.Equal(Format(roll, "####"), lv3.Items(14).SubItems(1).Text)
        Assert.Equal("Jahr", lv3.Items(13).Text)
        ' Monatsertrag: Quotienten der spezifischen Monatserträge.
        Assert.Equal(((10 / 11.27) / (10 / 29.88)).ToString("0.00"), p.F.ListView4.Items(0).SubItems(7).Text)
        ' Row 12 is the Summe, taken from index 0: 10 * (1 + … + 12) = 780.
        Assert.Equal("Summe", p.F.ListView4.Items(12).Text)
        Assert.Equal(Format(780, "####"), p.F.ListView4.Items(12).SubItems(1).Text)
    End Sub

    <Fact>
    Public Sub Fehlende_Tagestabelle_meldet_Datenfile_fehlt()
        ' No tables are written first, so each chart's second title is the message. Chart3 gets it
        ' from Fehlermeldung.
        p.Starten()
        Assert.Equal("Datenfile fehlt", p.F.Chart1.Titles(1).Text)
        Assert.Equal("Datenfile fehlt", p.F.Chart2.Titles(1).Text)
        Assert.Equal("Datenfile fehlt", p.F.Chart3.Titles(1).Text)
    End Sub

    <Fact>
    Public Sub Fehlender_Speicherort_meldet_und_schliesst()
        ' Unter Mono gibt Close im Load das Formular frei, bevor Show es zeigt: Show endet mit dieser Ausnahme.
        Assert.Throws(Of ObjectDisposedException)(Sub() p.Starten(speicherort:=Path.Combine(p.Daten, "fehlt") & "/"))
        ' The form is disposed and exactly one message has been counted.
        Assert.True(p.F.IsDisposed)
        Assert.Equal(1, p.Meldungen)
    End Sub

    <Fact>
    Public Sub Daten_aktuell_nur_mit_dem_Home_Wert_von_gestern()
        ' The last Home value falls before g, so the stand is g - 1. AktualisierungPrüfen then
        ' compares it with yesterday.
        p.Tage("1596", g, Function(t) If(t < g.Day, 5, 0))
        p.Starten()
        Assert.Equal("Daten nicht aktuell", p.F.Label1.Text)
        p.Dispose()
        ' Now g itself has a value, so Aktualisierungsstand_H becomes g.
        p.Tage("1596", g, Function(t) If(t <= g.Day, 5, 0))
        p.Starten()
        Assert.Equal("Daten aktuell", p.F.Label1.Text)
        Assert.Equal(g, p.F.Aktualisierungsstand_H)
    End Sub

    <Fact>
    Public Sub Minutenwerte_zeigen_drei_Reihen_und_blaettern()
        Dim tag As String = g.Year & "_" & g.Month & "_"
        For Each id In {"1596", "1675", "1665"}
            ' At 12:30 the x value is 12.5, and both 1127 / 11.27 and 2988 / 29.88 give 100 W/kWp.
            p.Tabelle(id & "_" & tag & "2_min.txt", {"08:00;0", "12:30;" & If(id = "1596", "1127", "2988")})
        Next
        p.Starten()
        p.F.TextBox4.Text = g.Month.ToString
        p.F.TextBox11.Text = "1"
        p.F.TabControl1.SelectTab(6)
        ' Button11 moves the day from 1 to 2, whose tables exist. Button10 goes back to 1, which
        ' has no tables, so the message appears.
        p.F.Button11.PerformClick()
        Assert.Equal("2", p.F.TextBox11.Text)
        Assert.Equal(3, p.F.Chart5.Series.Count)
        Assert.Equal(12.5, p.F.Chart5.Series("Home").Points(1).XValue)
        Assert.Equal(100, p.F.Chart5.Series("Home").Points(1).YValues(0), 6)
        Assert.Equal(100, p.F.Chart5.Series("Intego").Points(1).YValues(0), 6)
        p.F.Button10.PerformClick()
        Assert.Equal("1", p.F.TextBox11.Text)
        Assert.Equal("Datenfile fehlt", p.F.Chart5.Titles(1).Text)
    End Sub
End Class
