''' <summary>
''' Closes the form with CheckBox3 ticked and checks that months.js and days_hist.js appear in the
''' test FTP folder, with lines worked out from the month and day tables written beforehand.
''' </summary>
<Collection("Programm")>
Public Class BeendenTests
    Inherits ProgrammTests

    ' Beim Schließen mit Upload: months.js (gestriger Monat bis gestern, dann fünf Vormonate) und days_hist.js (27 Tage) auf dem FTP-Server.
    <Fact>
    Public Sub Schliessen_mit_Upload_legt_beide_Dateien_auf_den_FTP_Server()
        Dim vm As Date = g.AddMonths(-1)
        For Each id In {"1596", "1675", "1665"}
            ' Each plant gets 1 kWh per day through g.Day in the current month and 2 kWh per day
            ' in the previous month. Its month tables hold 100 times the month number this year
            ' and 1000 times last year.
            p.Tage(id, g, Function(t) If(t <= g.Day, 1, 0))
            p.Tage(id, vm, Function(t) 2)
            p.Tabelle(id & "_" & g.Year & "_0_0_m.txt", From mo In Enumerable.Range(1, 12) Select mo & ";" & (100 * mo))
            p.Tabelle(id & "_" & (g.Year - 1) & "_0_0_m.txt", From mo In Enumerable.Range(1, 12) Select mo & ";" & (1000 * mo))
        Next
        ' The folder is emptied so the wait below only sees files from this run.
        For Each d In Directory.GetFiles(StandIns.FtpOrdner)
            File.Delete(d)
        Next
        p.Starten()
        p.F.CheckBox3.Checked = True
        p.F.Close()
        ' The current month's line ends at g.Day with g.Day * 1000. Each earlier month ends on its
        ' last day with its month-table value times 1000.
        Dim months As New List(Of String) From {"mo[mx++]=""" & g.Day & "." & g.Month.ToString("00") & "." & g.Year & "|" & (g.Day * 1000) & """"}
        For j = 1 To 5
            Dim d As Date = g.AddMonths(-j)
            months.Add("mo[mx++]=""" & Date.DaysInMonth(d.Year, d.Month) & "." & d.Month.ToString("00") & "." & d.Year & "|" & (If(d.Year = g.Year, 100, 1000) * d.Month * 1000) & """")
        Next
        ' Counting back 27 days from g, days in g's month give 1000 and earlier days give 2000.
        Dim days = From t In Enumerable.Range(0, 27) Let d = g.AddDays(-t) Select "da[dx++]=""" & d.ToString("dd.MM.yyyy") & "|" & If(d.Month = g.Month, 1000, 2000) & ";0000"""
        ' The test waits until days_hist.js exists before comparing either file.
        Assert.True(Programm.Warten(Function() File.Exists(Path.Combine(StandIns.FtpOrdner, "days_hist.js")), 20))
        Assert.Equal(months, File.ReadAllLines(Path.Combine(StandIns.FtpOrdner, "months.js")))
        Assert.Equal(days, File.ReadAllLines(Path.Combine(StandIns.FtpOrdner, "days_hist.js")))
    End Sub
End Class
