' Loads one month of daily yields for three plants (Home, Intego, TV Vital) and shows them in two
' tables and two charts. Tagesgrafik and Tagesvergleich each call Datenwerte_Monat_EinlesenAusFile
' themselves, then check DatenfileFehlt before reading the shared Ertragswerte arrays. TextBox4
' holds the month and TextBox5 the year. Each daily yield is divided by its plant's kwp to give a
' specific yield. Tagesgrafik compares that specific yield with the expectation from erwart_* and
' verteil. Tagesvergleich plots Home's specific yield divided by each other plant's. Entries in kw
' whose year and month match the shown month have their table cells shaded.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Daily yields in kWh indexed by day number, so index 0 is not read here. Both table loops
    ''' read up to index 32, so each array needs at least 33 elements.
    ''' </summary>
    Public Ertragswerte_H() As Double
    Public Ertragswerte_I1() As Double
    Public Ertragswerte_I2() As Double

    ''' <summary>
    ''' Checked right after Datenwerte_Monat_EinlesenAusFile; when True, both views show only the
    ''' month title plus "Datenfile fehlt" and return.
    ''' </summary>
    Public DatenfileFehlt As Boolean
    ''' <summary>
    ''' Filled by Tagesgrafik: slots 0–2 hold the month totals of Home, Intego and TV Vital, and
    ''' slots 3–5 hold each plant's value at yesterday's day number.
    ''' </summary>
    Public NotifyWerte(5) As Double
    ''' <summary>
    ''' Monthly share of the yearly yield in percent, January first; the twelve values add up to
    ''' exactly 100.
    ''' </summary>
    Public verteil() As Double = {2.5, 4.5, 8, 11, 13, 13.5, 13.5, 12, 9.5, 6.5, 3.5, 2.5}
    ''' <summary>
    ''' Yearly expected yield per kWp. For June it gives 950 × 13.5 / 100 = 128.25 per kWp for the
    ''' month.
    ''' </summary>
    Public erwart_h As Double = 950
    Public erwart_i1 As Double = 950
    Public erwart_i2 As Double = 950
    ''' <summary>
    ''' Entries 1 to kwAZ are read, so index 0 is unused. Each entry carries year j, month m, day t
    ''' and plant code a ("H", "I" or "T").
    ''' </summary>
    Public kw() As Korrekturwerte
    Public kwAZ As Integer
    ''' <summary>
    ''' Set by Tagesgrafik to Home's total for the loaded month, including the value at index 32.
    ''' </summary>
    Public Monatssumme_H As Double

    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Chart1 As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents Chart2 As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents ListView2 As System.Windows.Forms.ListView

    ''' <summary>
    ''' Builds ListView1 with one row per day, then a "Summe" row and a "Monat" row, then fills
    ''' Chart1 with each plant's daily specific yield. It also stores the month totals in
    ''' NotifyWerte and Monatssumme_H.
    ''' </summary>
    Private Sub Tagesgrafik()
        Dim s As String
        Dim I As Integer  'Tag des Monats
        Dim I2 As Integer
        Dim spez_H As Double
        Dim spez_I1 As Double
        Dim spez_I2 As Double

        Dim rel_H As Double
        Dim rel_I1 As Double
        Dim rel_I2 As Double
        Dim Sum_H As Double
        Dim Sum_I1 As Double
        Dim Sum_I2 As Double
        Dim SumTagHoT As Double
        Dim SumTagInT As Double
        Dim SumTagTvT As Double

        Dim RowItem As String()


        ' Reset before the read so a True left by an earlier month does not block this one.
        DatenfileFehlt = False
        Datenwerte_Monat_EinlesenAusFile()

        If DatenfileFehlt = True Then
            Chart1.Titles.Clear()
            Chart1.Series.Clear()
            Chart1.Titles.Add(TextBox4.Text + "/" + TextBox5.Text)
            Chart1.Titles.Add("Datenfile fehlt")
            Exit Sub
        End If

        Sum_H = 0
        Sum_I1 = 0
        Sum_I2 = 0
        rel_H = 0
        rel_I1 = 0
        rel_I2 = 0
        SumTagHoT = 0
        SumTagInT = 0
        SumTagTvT = 0
        ListView1.Items.Clear()
        ListView1.View = System.Windows.Forms.View.Details
        ListView1.LabelEdit = False
        ListView1.AllowColumnReorder = True
        ListView1.FullRowSelect = True
        ListView1.GridLines = True
        ListView1.Sorting = System.Windows.Forms.SortOrder.None
        ' 33 slots: rows 0–30 are days 1–31, row 31 is "Summe" and row 32 is "Monat".
        Dim items(32) As ListViewItem
        ' Begin the manipulation of the ListView control.
        ListView1.BeginUpdate()
        ListView1.Columns(0).Text = "Tag"
        ListView1.Columns(1).Text = "Ho"
        ListView1.Columns(2).Text = "In"
        ListView1.Columns(3).Text = "TV"
        ListView1.Columns(4).Text = "nHo"
        ListView1.Columns(5).Text = "nIn"
        ListView1.Columns(6).Text = "nTV"
        ListView1.Columns(7).Text = "% Ho"
        ListView1.Columns(8).Text = "% In"
        ListView1.Columns(9).Text = "% TV"

        ListView1.Columns(0).Width = 45
        ListView1.Columns(1).Width = 40
        ListView1.Columns(2).Width = 40
        ListView1.Columns(3).Width = 40
        ListView1.Columns(4).Width = 40
        ListView1.Columns(5).Width = 40
        ListView1.Columns(6).Width = 40
        ListView1.Columns(7).Width = 40
        ListView1.Columns(8).Width = 40
        ListView1.Columns(9).Width = 40

        ListView1.Columns(0).TextAlign = HorizontalAlignment.Right
        ListView1.Columns(1).TextAlign = HorizontalAlignment.Right
        ListView1.Columns(2).TextAlign = HorizontalAlignment.Right
        ListView1.Columns(3).TextAlign = HorizontalAlignment.Right
        ListView1.Columns(4).TextAlign = HorizontalAlignment.Right
        ListView1.Columns(5).TextAlign = HorizontalAlignment.Right
        ListView1.Columns(6).TextAlign = HorizontalAlignment.Right
        ListView1.Columns(7).TextAlign = HorizontalAlignment.Right
        ListView1.Columns(8).TextAlign = HorizontalAlignment.Right
        ListView1.Columns(9).TextAlign = HorizontalAlignment.Right


        For I = 0 To 31
            I2 = I + 1
            If I2 < 10 Then
                s = "  " + I2.ToString
            Else
                s = I2.ToString
            End If
            ' Dividing by each plant's kWp (kwp) gives the specific yield in kWh/(kWp*d) shown on
            ' the chart axis. Example: 56.35 / 11.27 = 5.0.
            spez_H = Ertragswerte_H(I2) / kwp(0)
            spez_I1 = Ertragswerte_I1(I2) / kwp(1)
            spez_I2 = Ertragswerte_I2(I2) / kwp(2)
            Sum_H += Ertragswerte_H(I2)
            Sum_I1 += Ertragswerte_I1(I2)
            Sum_I2 += Ertragswerte_I2(I2)

            ' A day counts as producing only above 0.05 kWh. These counts feed the "Monat" row.
            If Ertragswerte_H(I2) > 0.05 Then SumTagHoT += 1
            If Ertragswerte_I1(I2) > 0.05 Then SumTagInT += 1
            If Ertragswerte_I2(I2) > 0.05 Then SumTagTvT += 1

            ' Expected daily yield per kWp = yearly expectation × month share in percent (verteil,
            ' indexed by month − 1) ÷ days in month. TextBox4 holds the month and TextBox5 the
            ' year. Example: erwart_h 1000, verteil 9, 30 days gives 3.0 per day; spez_H 3.6 then
            ' gives 120 %.
            rel_H = spez_H / (erwart_h * verteil(Val(TextBox4.Text) - 1) / 100 / System.DateTime.DaysInMonth(Val(TextBox5.Text), Val(TextBox4.Text))) * 100
            rel_I1 = spez_I1 / (erwart_i1 * verteil(Val(TextBox4.Text) - 1) / 100 / System.DateTime.DaysInMonth(Val(TextBox5.Text), Val(TextBox4.Text))) * 100
            rel_I2 = spez_I2 / (erwart_i2 * verteil(Val(TextBox4.Text) - 1) / 100 / System.DateTime.DaysInMonth(Val(TextBox5.Text), Val(TextBox4.Text))) * 100

            ' With the "####" and "###" formats a value of 0 prints as an empty string, so days
            ' without yield show blank cells.
            RowItem = New String() {s, Stri_wag(Ertragswerte_H(I2)), Format(Ertragswerte_I1(I2), "####"), Format(Ertragswerte_I2(I2), "####"),
                                                                Stri_wag(spez_H), Stri_wag(spez_I1), Stri_wag(spez_I2), rel_H.ToString("###"), rel_I1.ToString("###"),
                                                                rel_I2.ToString("###")}


            items(I) = New ListViewItem(RowItem)


        Next I


        ' The month totals give the specific yield for the whole month. This total includes index
        ' 32.
        spez_H = Sum_H / kwp(0)
        spez_I1 = Sum_I1 / kwp(1)
        spez_I2 = Sum_I2 / kwp(2)

        ' No division by days here, because the month's full share is the expectation. Example:
        ' June, erwart_h 950, spez_H 141.1 gives 141.1 / 128.25 × 100 ≈ 110 %.
        rel_H = spez_H / (erwart_h * verteil(Val(TextBox4.Text) - 1) / 100) * 100
        rel_I1 = spez_I1 / (erwart_i1 * verteil(Val(TextBox4.Text) - 1) / 100) * 100
        rel_I2 = spez_I2 / (erwart_i2 * verteil(Val(TextBox4.Text) - 1) / 100) * 100


        RowItem = New String() {"Summe", Format(Sum_H, "####"), Format(Sum_I1, "####"), Format(Sum_I2, "####"),
                                                                Stri_wag(spez_H), Stri_wag(spez_I1), Stri_wag(spez_I2), rel_H.ToString("###"), rel_I1.ToString("###"), rel_I2.ToString("###")}
        ' Replaces the row the loop put in slot 31, so "Summe" comes directly after day 31.
        items(31) = New ListViewItem(RowItem)
        Monatssumme_H = Sum_H

        ' Adds the percentage of non-producing days to the month percentage. Example: 30 days with
        ' 27 producing gives (30 − 27) / 30 × 100 = 10, so 95 % becomes 105 %.
        rel_H = (DateTime.DaysInMonth(Val(TextBox5.Text), Val(TextBox4.Text)) - SumTagHoT) / DateTime.DaysInMonth(Val(TextBox5.Text), Val(TextBox4.Text)) * 100 + rel_H
        rel_I1 = (DateTime.DaysInMonth(Val(TextBox5.Text), Val(TextBox4.Text)) - SumTagInT) / DateTime.DaysInMonth(Val(TextBox5.Text), Val(TextBox4.Text)) * 100 + rel_I1
        rel_I2 = (DateTime.DaysInMonth(Val(TextBox5.Text), Val(TextBox4.Text)) - SumTagTvT) / DateTime.DaysInMonth(Val(TextBox5.Text), Val(TextBox4.Text)) * 100 + rel_I2


        RowItem = New String() {"Monat", "", "", "", "", "", "", rel_H.ToString("###"), rel_I1.ToString("###"), rel_I2.ToString("###")}
        items(32) = New ListViewItem(RowItem)


        ListView1.Items.AddRange(items)


        ' UseItemStyleForSubItems must be False for a sub-item's own BackColor to show. The Summe
        ' row is then switched back to whole-row gray.
        For I = 0 To 32

            ListView1.Items(I).UseItemStyleForSubItems = False

        Next I

        ListView1.Items(31).UseItemStyleForSubItems = True
        ListView1.Items(31).BackColor = Color.Gray


        ' For each kw entry of the shown year and month with a nonzero day t, shades the plant's
        ' yield cell in row t − 1. Plant "H" maps to column 1, "I" to 2 and "T" to 3.
        For I = 1 To kwAZ
            If Val(TextBox5.Text) = kw(I).j And Val(TextBox4.Text) = kw(I).m Then
                If kw(I).t <> 0 Then

                    Select Case kw(I).a
                        Case "H"
                            ListView1.Items(kw(I).t - 1).SubItems(1).BackColor = Color.Gainsboro
                        Case "I"
                            ListView1.Items(kw(I).t - 1).SubItems(2).BackColor = Color.Gainsboro
                        Case "T"
                            ListView1.Items(kw(I).t - 1).SubItems(3).BackColor = Color.Gainsboro
                    End Select

                End If
            End If
        Next I
        ListView1.EndUpdate()


        ' Sum_* include index 32, so these totals match the Summe row.
        NotifyWerte(0) = Sum_H
        NotifyWerte(1) = Sum_I1
        NotifyWerte(2) = Sum_I2
        ' The arrays are indexed by day number, so this reads the day number of yesterday from
        ' the month that was loaded, not from the current month.
        NotifyWerte(3) = Ertragswerte_H(Today.AddDays(-1).Day)
        NotifyWerte(4) = Ertragswerte_I1(Today.AddDays(-1).Day)
        NotifyWerte(5) = Ertragswerte_I2(Today.AddDays(-1).Day)

        ' diagramm befüllen
        Chart1.Series.Clear()
        Chart1.Series.Add("Intego")
        Chart1.Series.Add("TV Vital")
        Chart1.Series.Add("Home")

        Chart1.ChartAreas(0).AxisX.Title = "Tage im Monat"
        Chart1.ChartAreas(0).AxisY.Title = "spezifischer Ertrag in kWh/(kWp*d)"

        For I = 1 To 31
            Chart1.Series("Home").Points.AddY(Ertragswerte_H(I) / kwp(0))
            Chart1.Series("Intego").Points.AddY(Ertragswerte_I1(I) / kwp(1))
            Chart1.Series("TV Vital").Points.AddY(Ertragswerte_I2(I) / kwp(2))
        Next I

        ' NaN puts both Y-axis limits back on automatic scaling.
        Chart1.ChartAreas(0).AxisY.Maximum = [Double].NaN
        Chart1.ChartAreas(0).AxisY.Minimum = [Double].NaN

        Chart1.Titles.Clear()
        Chart1.Titles.Add(TextBox4.Text + "/" + TextBox5.Text)
        Chart1.Titles(0).Font = New System.Drawing.Font("Arial", 16)

        ' Only Home shows value labels. The other two series have a label format set but display
        ' no labels.
        Chart1.Series("Home").IsValueShownAsLabel = True
        Chart1.Series("Home").LabelFormat = "#0.0"
        Chart1.Series("Intego").LabelFormat = "#0.0"
        Chart1.Series("TV Vital").LabelFormat = "#0.0"

        ' Recomputes the automatic axis ranges from the new points before the redraw.
        Chart1.ResetAutoValues()
        Chart1.Invalidate()


    End Sub
    ''' <summary>
    ''' Passes TextBox1's text to Navigate, enables Button7 and switches to the sixth tab (index 5).
    ''' </summary>
    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Navigate(TextBox1.Text)
        Button7.Enabled = True
        TabControl1.SelectTab(5)
    End Sub
    ''' <summary>
    ''' Builds ListView2 with daily yields, specific yields and Home's ratio to each other plant,
    ''' then a "Summe" row. It then plots those ratios in Chart2 against Home's daily yield.
    ''' </summary>
    Private Sub Tagesvergleich()

        ' Indexed by day number 1–32. Index 0 is later used for the whole month's specific yield.
        Dim G(35), G1(35), G2(35) As Double       ' Verlaeufe der Ertraege in kWh je Kollektorflaeche
        Dim rel1(35), rel2(35) As Double
        Dim SummeAktHo, SummeAktIn, SummeAktTv As Double ' Summe der Akt. Ertraege
        Dim s As String
        Dim I As Integer  'Tag des Monats
        Dim I2 As Integer
        Dim RowItem As String()
        Dim SummeRelI As Double   ' relativer Ertrag zwischen Home und zweiter Anlage
        Dim SummeRelT As Double ' relativer Ertrag zwischen Home und dritter Anlage

        DatenfileFehlt = False
        Datenwerte_Monat_EinlesenAusFile()

        If DatenfileFehlt = True Then
            Chart2.Titles.Clear()
            Chart2.Series.Clear()
            Chart2.Titles.Add(TextBox4.Text + "/" + TextBox5.Text)
            Chart2.Titles.Add("Datenfile fehlt")
            Exit Sub
        End If


        Dim items(31) As ListViewItem
        ' Begin the manipulation of the ListView control.
        ListView2.Items.Clear()
        ListView2.View = System.Windows.Forms.View.Details
        ListView2.LabelEdit = False
        ListView2.AllowColumnReorder = True
        ListView2.FullRowSelect = True
        ListView2.GridLines = True
        ListView2.Sorting = System.Windows.Forms.SortOrder.None
        ListView2.BeginUpdate()


        ListView2.Columns(0).Text = "Tag"
        ListView2.Columns(1).Text = "Ho"
        ListView2.Columns(2).Text = "In"
        ListView2.Columns(3).Text = "TV"
        ListView2.Columns(4).Text = "nHo"
        ListView2.Columns(5).Text = "nIn"
        ListView2.Columns(6).Text = "nTV"
        ListView2.Columns(7).Text = "n(H/I)"
        ListView2.Columns(8).Text = "n(H/T)"

        ListView2.Columns(0).Width = 45
        ListView2.Columns(1).Width = 40
        ListView2.Columns(2).Width = 40
        ListView2.Columns(3).Width = 40
        ListView2.Columns(4).Width = 40
        ListView2.Columns(5).Width = 40
        ListView2.Columns(6).Width = 40
        ListView2.Columns(7).Width = 40
        ListView2.Columns(8).Width = 45

        ListView2.Columns(0).TextAlign = HorizontalAlignment.Right
        ListView2.Columns(1).TextAlign = HorizontalAlignment.Right
        ListView2.Columns(2).TextAlign = HorizontalAlignment.Right
        ListView2.Columns(3).TextAlign = HorizontalAlignment.Right
        ListView2.Columns(4).TextAlign = HorizontalAlignment.Right
        ListView2.Columns(5).TextAlign = HorizontalAlignment.Right
        ListView2.Columns(6).TextAlign = HorizontalAlignment.Right
        ListView2.Columns(7).TextAlign = HorizontalAlignment.Right
        ListView2.Columns(8).TextAlign = HorizontalAlignment.Right


        SummeAktHo = 0
        SummeAktIn = 0
        SummeAktTv = 0
        For I = 0 To 31
            I2 = I + 1
            If I2 < 10 Then
                s = "  " + I2.ToString
            Else
                s = I2.ToString
            End If
            G(I2) = Ertragswerte_H(I2) / kwp(0)
            G1(I2) = Ertragswerte_I1(I2) / kwp(1)
            G2(I2) = Ertragswerte_I2(I2) / kwp(2)
            SummeAktHo += Ertragswerte_H(I2)
            SummeAktIn += Ertragswerte_I1(I2)
            SummeAktTv += Ertragswerte_I2(I2)

            ' A zero divisor yields a ratio of 0 instead of infinity or NaN. Example: Home 5.0 and
            ' Intego 4.0 kWh/kWp give 1.25.
            If G1(I2) <> 0 Then
                rel1(I2) = G(I2) / G1(I2)
            Else
                rel1(I2) = 0
            End If
            If G2(I2) <> 0 Then
                rel2(I2) = G(I2) / G2(I2)
            Else
                rel2(I2) = 0
            End If

            RowItem = New String() {s, Format(Ertragswerte_H(I2), "####"), Format(Ertragswerte_I1(I2), "####"), Format(Ertragswerte_I2(I2), "####"),
                                    Stri_wag(G(I2)), Stri_wag(G1(I2)), Stri_wag(G2(I2)), Stri_wag(rel1(I2)), Stri_wag(rel2(I2))}


            items(I) = New ListViewItem(RowItem)


        Next I

        ' The month ratio is computed from totals rather than from an average of daily ratios, so
        ' high-yield days weigh more.
        G(0) = SummeAktHo / kwp(0)
        G1(0) = SummeAktIn / kwp(1)
        G2(0) = SummeAktTv / kwp(2)
        If G1(0) <> 0 Then
            SummeRelI = G(0) / G1(0)
        Else
            SummeRelI = 0
        End If
        If G2(0) <> 0 Then
            SummeRelT = G(0) / G2(0)
        Else
            SummeRelT = 0
        End If

        RowItem = New String() {"Summe", Format(SummeAktHo, "####"), Format(SummeAktIn, "####"), Format(SummeAktTv, "####"),
                                Stri_wag(G(0)), Stri_wag(G1(0)), Stri_wag(G2(0)), Stri_wag(SummeRelI), Stri_wag(SummeRelT)}
        ' Overwrites the day-32 row from the loop. Day 32 still counts in the totals above.
        items(31) = New ListViewItem(RowItem)
        ' The gray set here is set again after AddRange, since sub-item styling is reset in the
        ' loop below.
        items(31).BackColor = Color.Gray
        ' Listview Item erzeugen
        ListView2.Items.AddRange(items)


        ' Listview Item formatieren
        For t = 0 To 31

            ListView2.Items(t).UseItemStyleForSubItems = False

        Next t

        ListView2.Items(31).UseItemStyleForSubItems = True
        ListView2.Items(31).BackColor = Color.Gray

        ' Same shading rule as in Tagesgrafik, applied to ListView2.
        For I = 1 To kwAZ
            If Val(TextBox5.Text) = kw(I).j And Val(TextBox4.Text) = kw(I).m Then
                If kw(I).t <> 0 Then

                    Select Case kw(I).a
                        Case "H"
                            ListView2.Items(kw(I).t - 1).SubItems(1).BackColor = Color.Gainsboro
                        Case "I"
                            ListView2.Items(kw(I).t - 1).SubItems(2).BackColor = Color.Gainsboro
                        Case "T"
                            ListView2.Items(kw(I).t - 1).SubItems(3).BackColor = Color.Gainsboro
                    End Select

                End If
            End If
        Next I


        ListView2.EndUpdate()

        ' diagramm befüllen
        Chart2.Series.Clear()
        Chart2.Series.Add("Home/Intego")
        Chart2.ChartAreas(0).AxisX.Title = "Anlagenertrag Home am Tag in kWh"
        Chart2.ChartAreas(0).AxisY.Title = "relativer Ertrag"
        ' Fixed at 0.7–1.3. Ratios outside that range, including the zeros from days without
        ' yield, fall outside the visible axis.
        Chart2.ChartAreas(0).AxisY.Minimum = 0.7
        Chart2.ChartAreas(0).AxisY.Maximum = 1.3
        Chart2.Series("Home/Intego").ChartType = DataVisualization.Charting.SeriesChartType.Point

        Chart2.Series.Add("Home/TV Vital")
        Chart2.Series("Home/TV Vital").ChartType = DataVisualization.Charting.SeriesChartType.Point

        For I = 1 To 31
            ' X is Home's raw daily kWh, not its specific yield, and Y is the ratio computed in
            ' the loop.
            Chart2.Series("Home/Intego").Points.AddXY(Ertragswerte_H(I), rel1(I))
            Chart2.Series("Home/TV Vital").Points.AddXY(Ertragswerte_H(I), rel2(I))
        Next I
        Chart2.Titles.Clear()
        Chart2.Titles.Add(TextBox4.Text + "/" + TextBox5.Text)
        Chart2.Titles(0).Font = New System.Drawing.Font("Arial", 16)

        ' Forces both point series to redraw with the new data.
        Chart2.Series("Home/Intego").Points.Invalidate()
        Chart2.Series("Home/TV Vital").Points.Invalidate()

    End Sub

End Class
