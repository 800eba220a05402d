Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ' Eine Zeile aus Korrekturwerte.txt: Jahr, Monat, Tag (0 = Monatswert), Anlage "H"/"I"/"T" und der korrigierte Wert.
    Public Structure Korrekturwerte
        ''' <summary>
        ''' Each instance holds one correction line; kw(1) to kw(kwAZ) are filled from
        ''' Korrekturwerte.txt by DatenkorrekturwerteEinlesen.
        ''' </summary>
        Public j As Integer
        Public m As Integer
        Public t As Integer
        Public a As String
        ''' <summary>
        ''' Val reads digits only up to the first character it cannot parse and always takes "." as
        ''' the decimal point, so "22.54" gives 22.54 but "22,54" gives 22.
        ''' </summary>
        Public w As Double
    End Structure

    Public Daten As String
    Public Anlage As Integer
    Public arguments() As String
    ''' <summary>
    ''' Button13 sets this to True; on closing, the reading dates and meter readings are then saved.
    ''' </summary>
    Public loggerstand_changed As Boolean
    Public Zaehlerheute_h As Double
    Public Zaehlerheute_I1 As Double
    Public aktl_Wert As Double
    Public IstWertError As Boolean
    Public AktuTime As Date
    Public OldTime As Date
    Public Aktualisierungsstand_H As Date
    ''' <summary>
    ''' These arrays start with indices 0-12, but Datenwerte_Jahr_EinlesenAusFile replaces them with
    ''' the 36-element arrays from Tabellenwerte. Indices 1-12 are months, and Monatsvergleich adds
    ''' the year total into index 0.
    ''' </summary>
    Public ErtragswerteM_H(12) As Double
    Public ErtragswerteM_I1(12) As Double
    Public ErtragswerteM_I2(12) As Double
    Public VorjahrErtragswerteM_H(12) As Double
    Public VorjahrErtragswerteM_I1(12) As Double
    Public VorjahrErtragswerteM_I2(12) As Double
    ' Monatswerte, die durch Korrekturwerte.txt gesetzt (grau) oder von der Summe ihrer Tageswerte abweichen (rot); Index (Anlage 0-2, Monat).
    Private MonatKorrigiert(2, 12) As Boolean
    Private MonatAbweichend(2, 12) As Boolean
    ' Die drei Anlagen Home, Pellarex, TV Vital: Id der Tabellen, Kürzel in Korrekturwerte.txt, kWp.
    Private ReadOnly ids() As String = {"1596", "1675", "1665"}
    Private ReadOnly kuerzel() As String = {"H", "I", "T"}
    Private ReadOnly kwp() As Double = {11.27, 29.88, 84.04}

    Private Sub DatenkorrekturwerteEinlesen()
        ' The list is rebuilt on every call: kwAZ goes back to 0, kw(0) stays an unused slot, and
        ' entries live at 1..kwAZ, which is why every loop over kw runs For I = 1 To kwAZ. Without
        ' the file, no corrections apply.
        Dim datei As String = Path.Combine(Application.StartupPath, "Korrekturwerte.txt")
        Dim f() As String
        kwAZ = 0
        ReDim kw(0)
        If Not File.Exists(datei) Then Exit Sub
        For Each zeile As String In File.ReadAllLines(datei)
            f = zeile.Split(";"c)
            ' Only lines with exactly five ";" fields and a numeric first field count, so comment
            ' lines such as "# Kommentar" are skipped. For example, "2025;3;0;I;777" becomes
            ' j=2025, m=3, t=0, a="I", w=777.
            If f.Length = 5 AndAlso IsNumeric(f(0)) Then
                kwAZ += 1
                ' ReDim Preserve grows the array by one slot for each accepted line and keeps the
                ' entries already read.
                ReDim Preserve kw(kwAZ)
                kw(kwAZ).j = CInt(Val(f(0)))
                kw(kwAZ).m = CInt(Val(f(1)))
                kw(kwAZ).t = CInt(Val(f(2)))
                ' Trim lets " H" match the short names in kuerzel.
                kw(kwAZ).a = f(3).Trim
                kw(kwAZ).w = Val(f(4))
            End If
        Next
    End Sub

    ' Die key;value-Zeilen einer gespeicherten Tabelle (das Markup des Browsers wird übergangen); Nothing, wenn die Datei fehlt.
    Private Function Tabellenzeilen(ByVal datei As String) As List(Of String())
        ' Nothing, rather than an empty list, is how callers tell a missing file from a table
        ' without rows.
        If Not File.Exists(datei) Then Return Nothing
        Dim zeilen As New List(Of String())
        ' Every tag becomes a line feed, and the text is then split on CR and LF, so tags and line
        ' breaks both separate rows. Text such as "<td>5;11.27</td>" becomes a row of its own,
        ' while the empty pieces have no ";" and drop out.
        For Each zeile As String In Regex.Replace(File.ReadAllText(datei), "<[^>]*>", vbLf).Split(New Char() {ControlChars.Cr, ControlChars.Lf})
            ' A row is kept only with exactly one ";". Outer whitespace is trimmed before the
            ' stored split, so f(0) is the key and f(1) the value.
            If zeile.Split(";"c).Length = 2 Then zeilen.Add(zeile.Trim.Split(";"c))
        Next
        Return zeilen
    End Function

    ' Tages- (monat > 0) oder Monatstabelle (monat = 0) einer Anlage, Index = Tag oder Monat, mit den Korrekturwerten der Anlage.
    Private Function Tabellenwerte(ByVal id As String, ByVal a As String, ByVal jahr As Integer, ByVal monat As Integer, ByRef fehlt As Boolean) As Double()
        ' Indices 0-35 cover days 1-31 and months 1-12. Slots no row fills stay 0, so a missing
        ' table reads as all zeros.
        Dim werte(35) As Double
        ' TextBox3 is used as a plain prefix and must end with a path separator. For example, id
        ' 1596, year 2025 and month 0 give "1596_2025_0_0_m.txt", while month 3 gives
        ' "1596_2025_3_0_t.txt".
        Dim zeilen As List(Of String()) = Tabellenzeilen(TextBox3.Text & id & "_" & jahr & "_" & monat & "_0_" & If(monat = 0, "m", "t") & ".txt")
        If zeilen Is Nothing Then
            ' fehlt is only ever set to True here, never reset, so callers clear it first and one
            ' flag can collect several calls. Because of this early return, corrections are not
            ' applied when the table file is missing.
            fehlt = True
            Return werte
        End If
        For Each f As String() In zeilen
            ' Keys that are not numbers in 1-35, such as header rows, are ignored.
            If IsNumeric(f(0)) AndAlso Val(f(0)) >= 1 AndAlso Val(f(0)) <= 35 Then werte(CInt(f(0))) = Val(f(1))
        Next
        For I = 1 To kwAZ
            ' A month table (monat = 0) takes only month corrections (t = 0), stored at index m. A
            ' day table takes only the day corrections of that month, stored at index t.
            ' Corrections overwrite the table value, and a later line for the same slot wins.
            ' Example: "2025;3;0;I;777" sets index 3 of the Pellarex 2025 month table to 777.
            If kw(I).j = jahr And kw(I).a = a And ((monat = 0 And kw(I).t = 0) Or (monat > 0 And kw(I).m = monat And kw(I).t <> 0)) Then
                werte(If(monat = 0, kw(I).m, kw(I).t)) = kw(I).w
            End If
        Next
        Return werte
    End Function

    Private Sub Datenwerte_Monat_EinlesenAusFile()
        ' All three calls share DatenfileFehlt, so one missing day table marks the whole view. The
        ' flag is not cleared here.
        Ertragswerte_H = Tabellenwerte(ids(0), kuerzel(0), CInt(Val(TextBox5.Text)), CInt(Val(TextBox4.Text)), DatenfileFehlt)
        Ertragswerte_I1 = Tabellenwerte(ids(1), kuerzel(1), CInt(Val(TextBox5.Text)), CInt(Val(TextBox4.Text)), DatenfileFehlt)
        Ertragswerte_I2 = Tabellenwerte(ids(2), kuerzel(2), CInt(Val(TextBox5.Text)), CInt(Val(TextBox4.Text)), DatenfileFehlt)
    End Sub

    ' Monatstabellen des Jahres TextBox5 und des Vorjahres; Monatskorrekturen und die Abweichung zur Summe der Tageswerte werden vermerkt.
    Private Sub Datenwerte_Jahr_EinlesenAusFile()
        ' Val gives 0 for non-numeric text, so such a year reads files for year 0.
        Dim jahr As Integer = CInt(Val(TextBox5.Text))
        Dim werte(2)() As Double
        Dim tage() As Double
        Dim ohneTabelle, tagKorrektur As Boolean
        Dim vorjahrFehlt As Boolean
        For k = 0 To 2
            ' Only the current year's month tables set DatenfileFehlt. Missing day tables and
            ' previous-year tables never trigger "Datenfile fehlt".
            werte(k) = Tabellenwerte(ids(k), kuerzel(k), jahr, 0, DatenfileFehlt)
            For mo = 1 To 12
                ohneTabelle = False
                ' ohneTabelle is reset for each month, so a missing day table only suppresses that
                ' month's red marking.
                tage = Tabellenwerte(ids(k), kuerzel(k), jahr, mo, ohneTabelle)
                MonatKorrigiert(k, mo) = False
                tagKorrektur = False
                ' Any t = 0 line for this year, month and plant marks the month grey. Any other
                ' matching line counts as a day correction.
                For I = 1 To kwAZ
                    If kw(I).j = jahr And kw(I).m = mo And kw(I).a = kuerzel(k) Then
                        If kw(I).t = 0 Then MonatKorrigiert(k, mo) = True Else tagKorrektur = True
                    End If
                Next
                ' Im laufenden Monat gilt bei Tageskorrekturen ohne Monatskorrektur die Summe der korrigierten Tage.
                If tagKorrektur And Not MonatKorrigiert(k, mo) And jahr = Today.AddDays(-1).Year And mo = Today.AddDays(-1).Month Then
                    ' Example: yesterday lies in March 2025, and Home has day corrections for
                    ' March but no month line, so the March month value becomes the sum of the
                    ' corrected day table. Today.AddDays(-1) makes the previous month count as
                    ' current on the 1st.
                    werte(k)(mo) = tage.Sum
                End If
                MonatAbweichend(k, mo) = Not ohneTabelle AndAlso Math.Abs(werte(k)(mo) - tage.Sum) > 0.005
            Next
        Next
        ' Tabellenwerte builds new arrays on every call, so index 0 starts at 0 unless a
        ' correction names month 0. Monatsvergleich's running year total therefore does not pile
        ' up across calls.
        ErtragswerteM_H = werte(0)
        ErtragswerteM_I1 = werte(1)
        ErtragswerteM_I2 = werte(2)
        ' Missing previous-year tables just give zeros, because vorjahrFehlt is never read.
        VorjahrErtragswerteM_H = Tabellenwerte(ids(0), kuerzel(0), jahr - 1, 0, vorjahrFehlt)
        VorjahrErtragswerteM_I1 = Tabellenwerte(ids(1), kuerzel(1), jahr - 1, 0, vorjahrFehlt)
        VorjahrErtragswerteM_I2 = Tabellenwerte(ids(2), kuerzel(2), jahr - 1, 0, vorjahrFehlt)
    End Sub

    Private Function Stri_wag(ByVal wert As Double) As String
        ' Always two decimals, e.g. 1.5 becomes "1.50". The decimal separator follows the current
        ' culture.
        Return wert.ToString("0.00")
    End Function

    ' Spalten wie ListView1/ListView2: Name, Breite 40 (erste 45), rechtsbündig.
    Private Sub Spalten(ByVal lv As ListView, ByVal namen() As String)
        ' The columns must already exist, because they are reached by index, so namen may not have
        ' more entries than the ListView has columns. Existing rows are removed, and the caller
        ' adds fresh ones.
        lv.Items.Clear()
        lv.View = System.Windows.Forms.View.Details
        lv.FullRowSelect = True
        lv.GridLines = True
        For I = 0 To namen.Length - 1
            lv.Columns(I).Text = namen(I)
            lv.Columns(I).Width = If(I = 0, 45, 40)
            lv.Columns(I).TextAlign = HorizontalAlignment.Right
        Next
    End Sub

    ' Grau: per Korrekturwerte.txt gesetzte Monatswerte, rot: Abweichung zur Summe der Tageswerte.
    Private Sub MonateMarkieren(ByVal lv As ListView)
        For mo = 1 To 12
            ' Without UseItemStyleForSubItems = False, the sub-item colours would be ignored. Rows
            ' 0-11 are months 1-12 and sub-items 1-3 are the three plants, so the list needs at
            ' least 12 rows.
            lv.Items(mo - 1).UseItemStyleForSubItems = False
            For k = 0 To 2
                If MonatKorrigiert(k, mo) Then lv.Items(mo - 1).SubItems(k + 1).BackColor = Color.Gainsboro
                If MonatAbweichend(k, mo) Then lv.Items(mo - 1).SubItems(k + 1).ForeColor = Color.Red
            Next
        Next
    End Sub

    Private Function Fehlermeldung(ByVal c As DataVisualization.Charting.Chart, ByVal titel As String) As Boolean
        ' The second title "Datenfile fehlt" replaces the chart content. Callers exit on True, so
        ' their ListView keeps whatever it showed before.
        If DatenfileFehlt Then
            c.Titles.Clear()
            c.Series.Clear()
            c.Titles.Add(titel)
            c.Titles.Add("Datenfile fehlt")
        End If
        Return DatenfileFehlt
    End Function

    Private Sub Monatsgrafik()
        Dim erw() As Double = {erwart_h, erwart_i1, erwart_i2}
        Dim n, summe(2), roll(2), rest(2), basis() As Double
        Dim zeile As New List(Of String)
        Dim werte(2)() As Double
        Dim vorjahr(2)() As Double

        ' Reset here, because Tabellenwerte only ever sets the flag.
        DatenfileFehlt = False
        Datenwerte_Jahr_EinlesenAusFile()
        If Fehlermeldung(Chart3, TextBox5.Text) Then Exit Sub
        ' werte(k) and vorjahr(k) refer to the arrays just loaded, with k as the plant index.
        werte = {ErtragswerteM_H, ErtragswerteM_I1, ErtragswerteM_I2}
        vorjahr = {VorjahrErtragswerteM_H, VorjahrErtragswerteM_I1, VorjahrErtragswerteM_I2}

        ListView3.BeginUpdate()
        Spalten(ListView3, {"Monat", "Ho", "In", "TV", "nHo", "nIn", "nTV", "% Ho", "% In", "% TV"})
        For mo = 1 To 12
            zeile.Clear()
            zeile.Add(mo.ToString)
            For k = 0 To 2
                ' The "####" format rounds to whole kWh and shows 0 as an empty cell, e.g. 123.6
                ' becomes "124".
                zeile.Add(Format(werte(k)(mo), "####"))
                summe(k) += werte(k)(mo)
                ' Monate ohne Ertrag gehen mit ihrem Sollanteil in die Hochrechnung "Jahr" ein.
                If werte(k)(mo) <= 0.05 Then rest(k) += verteil(mo - 1)
            Next
            ' rest(k) now holds the summed monthly shares of the months with no yield. Only the
            ' "Jahr" row uses it.
            For k = 0 To 2
                zeile.Add(Stri_wag(werte(k)(mo) / kwp(k)))
            Next
            For k = 0 To 2
                ' This is the percentage of the month's expected specific yield, with verteil
                ' giving the month's percentage share of the year value erw. Example: erw 950 and
                ' share 10 expect 95 kWh/kWp, so 76 kWh/kWp shows "80".
                zeile.Add((werte(k)(mo) / kwp(k) / (erw(k) * verteil(mo - 1) / 100) * 100).ToString("###"))
            Next
            ListView3.Items.Add(New ListViewItem(zeile.ToArray))
        Next
        ' Rollierend: die 12 Monate vor dem eingestellten Monat, bei Bedarf aus dem Vorjahr.
        For mm = CInt(Val(TextBox4.Text)) - 12 To CInt(Val(TextBox4.Text)) - 1
            ' Example: TextBox4 = 3 makes mm run from -9 to 2, so it takes previous-year months
            ' 3-12 and this year's January and February. TextBox4 = 1 takes all twelve months from
            ' the previous year.
            For k = 0 To 2
                roll(k) += If(mm >= 1, werte(k)(mm), vorjahr(k)(mm + 12))
            Next
        Next
        ' The Summe and roll. rows show kWh, specific yield and percentage. The Jahr row shows
        ' only a percentage: Summe's percentage plus rest. Example: 60 % reached plus zero-yield
        ' months with shares 3 and 2 gives 65.
        For Each r In {"Summe", "Jahr", "roll."}
            zeile.Clear()
            zeile.Add(r)
            basis = If(r = "roll.", roll, summe)
            For k = 0 To 2
                zeile.Add(If(r = "Jahr", "", Format(basis(k), "####")))
            Next
            For k = 0 To 2
                zeile.Add(If(r = "Jahr", "", Stri_wag(basis(k) / kwp(k))))
            Next
            For k = 0 To 2
                ' n is the percentage of the full-year expectation erw(k), based on either the
                ' year sum or the rolling sum.
                n = basis(k) / kwp(k) / erw(k) * 100
                zeile.Add(If(r = "Jahr", n + rest(k), n).ToString("###"))
            Next
            ListView3.Items.Add(New ListViewItem(zeile.ToArray))
        Next
        ' Item 12 is the Summe row, right after the month rows 0-11.
        ListView3.Items(12).BackColor = Color.Gray
        MonateMarkieren(ListView3)
        ListView3.EndUpdate()

        Chart3.Series.Clear()
        ' The order of adding the series decides the legend and drawing order, not the plant order
        ' k.
        Chart3.Series.Add("Intego")
        Chart3.Series.Add("TV Vital")
        Chart3.Series.Add("Home")
        Chart3.ChartAreas(0).AxisX.Title = "Monate"
        Chart3.ChartAreas(0).AxisY.Title = "spezifischer Ertrag in kWh/(kWp*Monat)"
        ' The chart uses the same arrays as the table, so corrections and the current-month day
        ' sum appear here too.
        For mo = 1 To 12
            Chart3.Series("Home").Points.AddY(ErtragswerteM_H(mo) / kwp(0))
            Chart3.Series("Intego").Points.AddY(ErtragswerteM_I1(mo) / kwp(1))
            Chart3.Series("TV Vital").Points.AddY(ErtragswerteM_I2(mo) / kwp(2))
        Next
        Chart3.Titles.Clear()
        Chart3.Titles.Add(TextBox5.Text)
        ' Without ResetAutoValues, the axes could keep ranges from the previous year.
        Chart3.ResetAutoValues()
        Chart3.Invalidate()
    End Sub

    Private Sub Monatsvergleich()
        Dim G(12), G1(12), G2(12), rel1(12), rel2(12) As Double
        Dim s As String

        DatenfileFehlt = False
        ' The reload also gives fresh arrays whose index 0 is then used as the year total below.
        Datenwerte_Jahr_EinlesenAusFile()
        If Fehlermeldung(Chart4, TextBox5.Text) Then Exit Sub

        ListView4.BeginUpdate()
        Spalten(ListView4, {"Monat", "Ho", "In", "TV", "nHo", "nIn", "nTV", "n(H/I)", "n(H/T)"})
        ' Index 0 hält die Jahressumme, 1-12 die Monate.
        For mo = 1 To 12
            ' Example: months 10, 20, … 120 give a year total of 780 in index 0.
            ErtragswerteM_H(0) += ErtragswerteM_H(mo)
            ErtragswerteM_I1(0) += ErtragswerteM_I1(mo)
            ErtragswerteM_I2(0) += ErtragswerteM_I2(mo)
        Next
        For mo = 0 To 12
            G(mo) = ErtragswerteM_H(mo) / kwp(0)
            G1(mo) = ErtragswerteM_I1(mo) / kwp(1)
            G2(mo) = ErtragswerteM_I2(mo) / kwp(2)
            ' This is Home's specific yield relative to the other plant's. It is 0 instead of
            ' Infinity or NaN when the other plant has no yield.
            rel1(mo) = If(G1(mo) <> 0, G(mo) / G1(mo), 0)
            rel2(mo) = If(G2(mo) <> 0, G(mo) / G2(mo), 0)
        Next
        ' Zeilen 1-12 die Monate, Zeile 13 die Summe aus Index 0.
        For mo = 1 To 13
            ' mo 1-12 map to the months, and mo 13 maps to index 0, the sum.
            Dim i As Integer = mo Mod 13
            s = If(i = 0, "Summe", i.ToString)
            ListView4.Items.Add(New ListViewItem(New String() {s, Format(ErtragswerteM_H(i), "####"), Format(ErtragswerteM_I1(i), "####"), Format(ErtragswerteM_I2(i), "####"),
                                Stri_wag(G(i)), Stri_wag(G1(i)), Stri_wag(G2(i)), Stri_wag(rel1(i)), Stri_wag(rel2(i))}))
        Next
        ' Item 12 is the Summe row.
        ListView4.Items(12).BackColor = Color.Gray
        MonateMarkieren(ListView4)
        ListView4.EndUpdate()

        Chart4.Series.Clear()
        Chart4.Series.Add("Home/Intego")
        Chart4.Series.Add("Home/TV Vital")
        Chart4.ChartAreas(0).AxisX.Title = "Anlagenertrag Home im Monat in kWh"
        Chart4.ChartAreas(0).AxisY.Title = "relativer Ertrag"
        ' The axis is fixed to 0.7-1.3, so ratios outside that range, including the 0 of months
        ' without data, are not visible.
        Chart4.ChartAreas(0).AxisY.Minimum = 0.7
        Chart4.ChartAreas(0).AxisY.Maximum = 1.3
        Chart4.Series("Home/Intego").ChartType = DataVisualization.Charting.SeriesChartType.Point
        Chart4.Series("Home/TV Vital").ChartType = DataVisualization.Charting.SeriesChartType.Point
        For mo = 1 To 12
            ' X is Home's monthly kWh and Y is the ratio, one point per month.
            Chart4.Series("Home/Intego").Points.AddXY(ErtragswerteM_H(mo), rel1(mo))
            Chart4.Series("Home/TV Vital").Points.AddXY(ErtragswerteM_H(mo), rel2(mo))
        Next
        Chart4.Titles.Clear()
        Chart4.Titles.Add(TextBox5.Text)
    End Sub

    Private Sub MinutenwerteAnzeigen()
        Dim namen() As String = {"Home", "Intego", "TV Vital"}
        Dim zeilen(2) As List(Of String())
        ' The day comes from TextBox11, the month from TextBox4 and the year from TextBox5, and
        ' the same three values build the file names "id_year_month_day_min.txt".
        Dim titel As String = TextBox11.Text & "." & TextBox4.Text & "." & TextBox5.Text

        DatenfileFehlt = False
        For k = 0 To 2
            zeilen(k) = Tabellenzeilen(TextBox3.Text & ids(k) & "_" & TextBox5.Text & "_" & TextBox4.Text & "_" & TextBox11.Text & "_min.txt")
            ' If any one of the three minute tables is missing, the chart shows only the error
            ' message.
            If zeilen(k) Is Nothing Then DatenfileFehlt = True
        Next
        If Fehlermeldung(Chart5, titel) Then Exit Sub

        Chart5.Series.Clear()
        Chart5.ChartAreas(0).AxisX.Title = "Uhrzeit in h"
        Chart5.ChartAreas(0).AxisY.Title = "Leistung in W/kWp"
        For k = 0 To 2
            Chart5.Series.Add(namen(k))
            Chart5.Series(namen(k)).ChartType = DataVisualization.Charting.SeriesChartType.Line
            For Each f As String() In zeilen(k)
                ' "hh:mm" becomes hours: "12:30" gives 12 + 30/60 = 12.5. Dividing watts by kWp
                ' gives W/kWp, e.g. 1127 / 11.27 = 100. Rows without ":" are skipped.
                If f(0).Contains(":") Then Chart5.Series(namen(k)).Points.AddXY(Val(f(0).Split(":"c)(0)) + Val(f(0).Split(":"c)(1)) / 60, Val(f(1)) / kwp(k))
            Next
        Next
        Chart5.Titles.Clear()
        Chart5.Titles.Add(titel)
        Chart5.ResetAutoValues()
        Chart5.Invalidate()
    End Sub

    ' Letzter Tag mit Home-Wert in der Tagestabelle des Monats von gestern; aktuell, wenn das gestern ist.
    Private Sub AktualisierungPrüfen()
        Dim gestern As Date = Today.AddDays(-1)
        ' The literal False is passed for the ByRef flag, so a missing table simply yields zeros
        ' here.
        Dim werte() As Double = Tabellenwerte(ids(0), kuerzel(0), gestern.Year, gestern.Month, False)
        ' The start value is the last day of the previous month, so a month without any Home value
        ' always reads "nicht aktuell".
        Aktualisierungsstand_H = New Date(gestern.Year, gestern.Month, 1).AddDays(-1)
        For d = 1 To Date.DaysInMonth(gestern.Year, gestern.Month)
            ' The latest day with a positive value wins, even after gaps. Example: yesterday is
            ' the 15th and values exist for the 1st-14th, so the stand is the 14th and the data
            ' are "nicht aktuell".
            If werte(d) > 0 Then Aktualisierungsstand_H = New Date(gestern.Year, gestern.Month, d)
        Next
        Label1.Text = If(Aktualisierungsstand_H >= gestern, "Daten aktuell", "Daten nicht aktuell")
    End Sub

    ' Tageserträge einer Anlage vom Datum von bis Datum bis (beide einschließlich); fehlt wird True, wenn eine Tagestabelle fehlt.
    Private Function Tagesertraege(ByVal id As String, ByVal a As String, ByVal von As Date, ByVal bis As Date, ByRef fehlt As Boolean) As List(Of Double)
        ' Von after bis gives an empty list, and time parts are dropped through .Date. Values come
        ' oldest first, one per day.
        Dim werte As New List(Of Double)
        Dim monat() As Double = Nothing
        Dim d As Date = von.Date
        Do While d <= bis.Date
            ' The day table is read only at the start and on each 1st, so each month is loaded
            ' once. A missing month gives zeros for its days and sets fehlt. Example: 30.1. to
            ' 2.2. gives four values from two tables.
            If monat Is Nothing Or d.Day = 1 Then monat = Tabellenwerte(id, a, d.Year, d.Month, fehlt)
            werte.Add(monat(d.Day))
            d = d.AddDays(1)
        Loop
        Return werte
    End Function

    ' Seit dem Ablesedatum des Standorts bis gestern eingespeister Ertrag (der Zählerstand gilt ab Beginn des Ablesetags).
    Private Function EinpSeitAblesung() As Double
        ' RadioButton1 selects Home (TextBox6, ids(0)); otherwise Pellarex is used (TextBox7,
        ' ids(1)).
        Dim datum As String = If(RadioButton1.Checked, TextBox6.Text, TextBox7.Text)
        If Not IsDate(datum) Then Return 0
        ' The sum runs from the reading day through yesterday, both included. An invalid date
        ' gives 0.
        Return Tagesertraege(If(RadioButton1.Checked, ids(0), ids(1)), If(RadioButton1.Checked, kuerzel(0), kuerzel(1)), CDate(datum), Today.AddDays(-1), False).Sum
    End Function

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        ' The WebStatus "Idle" check keeps a second download from starting while one is running.
        ' The paging buttons and TextBox11 are disabled so the day cannot change during it.
        If WebStatus = "Idle" Then
            WebStatus = "Minutenwerte"
            Navigate(TextBox1.Text)
            Status = "Minutenwerte: Loginseite angefordert"
            TextBox2.Text = Status
            Button3.Enabled = False
            Button7.Enabled = False
            Button10.Enabled = False
            Button11.Enabled = False
            TextBox11.Enabled = False
        End If
    End Sub

    Private Sub Button10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10.Click
        ' Val reads the day. There is no range check, so "1" becomes "0".
        TextBox11.Text = (Val(TextBox11.Text) - 1).ToString
        MinutenwerteAnzeigen()
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        TextBox11.Text = (Val(TextBox11.Text) + 1).ToString
        MinutenwerteAnzeigen()
    End Sub

    Private Sub TextBox11_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox11.KeyDown
        ' Enter and Leave both redraw, so pressing Enter and then leaving the box loads the files
        ' twice.
        If e.KeyCode = Keys.Enter Then MinutenwerteAnzeigen()
    End Sub

    Private Sub TextBox11_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox11.Leave
        MinutenwerteAnzeigen()
    End Sub

    Private Sub Timer4_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer4.Tick
        ' Button3_Click statt PerformClick: der Knopf liegt auf einer Seite, die meist nicht sichtbar ist.
        If WebStatus = "Idle" And CheckBox1.Checked And (Not CheckBox2.Checked Or Label1.Text = "Daten aktuell") Then
            ' With CheckBox2 ticked, downloads only start while Label1, set by
            ' AktualisierungPrüfen, shows "Daten aktuell".
            Button3_Click(Button3, EventArgs.Empty)
        End If
    End Sub

    Private Sub CheckBox2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox2.CheckedChanged
        ' The setting is updated at once on every change.
        My.Settings.MinAktNurBeiVollstDaten = CheckBox2.Checked
    End Sub

    Private Sub TextBox10_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox10.Leave
        ' Only numbers of 1 or more are stored, and CInt rounds, e.g. "2.5" gives 2. Anything else
        ' puts the stored value back into the box.
        If IsNumeric(TextBox10.Text) AndAlso Val(TextBox10.Text) >= 1 Then
            My.Settings.AktIntervall = CInt(Val(TextBox10.Text))
        Else
            TextBox10.Text = My.Settings.AktIntervall.ToString
        End If
    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        ' This uses the same idle check as Button3_Click, but sets WebStatus "Logger".
        If WebStatus = "Idle" Then
            WebStatus = "Logger"
            Navigate(TextBox1.Text)
            Status = "Logger-Seite angefordert"
            TextBox2.Text = Status
        End If
    End Sub

    Private Sub Button13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button13.Click
        loggerstand_changed = True
    End Sub

    Private Sub RadioButton4_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton4.CheckedChanged
        ' Anlage runs 1-3, and Button14 maps it to index Anlage - 1.
        If RadioButton4.Checked Then Anlage = 1
    End Sub

    Private Sub RadioButton5_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton5.CheckedChanged
        If RadioButton5.Checked Then Anlage = 2
    End Sub

    Private Sub RadioButton6_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton6.CheckedChanged
        If RadioButton6.Checked Then Anlage = 3
    End Sub

    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        Dim namen() As String = {"Home", "Pellarex", "TV Vital"}
        Dim fehlt As Boolean = False
        ' One of RadioButton4-6 must have set Anlage, since index Anlage - 1 has to lie within
        ' 0-2.
        Dim werte As List(Of Double) = Tagesertraege(ids(Anlage - 1), kuerzel(Anlage - 1), DateTimePicker1.Value.Date, DateTimePicker2.Value.Date, fehlt)

        Chart6.Series.Clear()
        Chart6.Titles.Clear()
        Chart6.Titles.Add(namen(Anlage - 1) & " " & DateTimePicker1.Value.ToShortDateString & " - " & DateTimePicker2.Value.ToShortDateString)
        Chart6.ChartAreas(0).AxisX.Title = "Tage"
        Chart6.ChartAreas(0).AxisY.Title = "spezifischer Ertrag in kWh/(kWp*d)"
        Chart6.Series.Add(namen(Anlage - 1))
        For Each w As Double In werte
            ' There is one point per day in date order. Example: 29.88 kWh for Pellarex gives 1.0.
            Chart6.Series(0).Points.AddY(w / kwp(Anlage - 1))
        Next
        ' The sum is in kWh, not specific yield. Any missing month table replaces it with the
        ' message.
        Label30.Text = If(fehlt, "Datenfile fehlt", "Summe: " & Stri_wag(werte.Sum) & " kWh")
        Chart6.Invalidate()
    End Sub

End Class
