' Ties the window's lifecycle, timers, tray icon and saved settings to the yield views of several
' solar plants. Loading copies My.Settings into the controls, selects yesterday's month, reads
' correction values and draws every view through Grafikaktualisierung. Closing writes the controls
' back to My.Settings, saves them, and can then write two .js history files and upload them by
' FTP. Timer1 and Timer2 press the download button Button7 while the status label is not "Daten
' aktuell", and Timer3 polls the selected site's live logger counter through Istwert. Shared
' fields such as Zaehlerheute_h carry Timer3's counter into the values stored on closing.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms.DataVisualization.Charting

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Redraws all views for the month in TextBox4/TextBox5. It then reloads the settings, so
    ''' CheckBox1 is reset to the last saved auto-update value. If start-minimized is set, the form
    ''' is hidden and only the tray icon stays visible.
    ''' </summary>
    Private Sub Grafikaktualisierung()
        Tagesgrafik()
        Tagesvergleich()
        Monatsgrafik()
        Monatsvergleich()
        MinutenwerteAnzeigen()

        AktualisierungPrüfen()

        My.Settings.Reload()
        CheckBox1.Checked = My.Settings.Aktualisierung
        If CheckBox4.Checked Then
            NotifyIcon1.Visible = False
            Me.Visible = False
            NotifyIcon1.Visible = True
            Me.Hide()
        End If
    End Sub

    Private Sub Hilfe_Button(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        MessageBox.Show("Das Tool visualisiert Solarertragsdaten der drei Anlagen Pellarex, Sportheim Nord und Zenlalio privat (Home)." & vbCrLf & vbCrLf _
        & "'Aktualisieren' lädt Daten des aktuell eingestellten Monats für drei Anlagen neu." & vbCrLf & vbCrLf _
        & "'Startseite' und 'Abmelden' wird nur in Fällen unvollständiger Abmeldung benötigt." & vbCrLf & vbCrLf _
        & "'Tagesgrafik' zeigt absolute und spezifische Erträge für aktuellen Monat. Die Werte in der Zeile 'Monat' sind dabei Hochrechnungen in % auf den Gesamtmonat, wenn ab dem morgigen Tag Sollwerte erzielt werden." & vbCrLf & vbCrLf _
        & "'Tagesvergleich' zeigt Verhältnis der spezifischen Anlagenerträge sortiert nach Tagen unterschiedlicher Ertragssträrke." & vbCrLf & vbCrLf _
        & "'Monatsgrafik' und 'Monatsertrag' funktionieren analog. Rot markierte Monatswerte zeigen Abweichungen zu dem aus der Summe der Tageswerte berechneten Monatswert. Grau hinterlegte Zellen zeigen manuell korrigierte Werte (dort sind auch oft zusätzlich Abweichungen zu finden). Die Werte in der Zeile 'Jahr' bei 'Monatsgrafik' sind Hochrechnungen in % auf das Gesamtjahr, wenn ab dem morgigen Tag Sollwerte erzielt werden. In der Zeile mit ""roll."" werden rollierend die Jahressummen vom Vormonat des eingestellten Monats bis 12 Monate zurück angegeben." & vbCrLf & vbCrLf _
        & " Ho: Home   In: Pellarex   TV: Sportheim Nord  (alle Werte in kWh pro Tag oder Monat) " & vbCrLf & vbCrLf _
        & " nHo, nIn, nTV: spezifische (normierte) Ertragswerte in kWh/kWp" & vbCrLf & vbCrLf _
        & " % Ho, % In, % TV: Ertragswerte in Prozent des erwarteten Tageswerts (aus Monatsverteilung, alle Tage im Monat haben gleichen Erwartungswert, Anlage hat 950 kWh/kWp)" & vbCrLf & vbCrLf _
        & " n(H/I), n(H/T): Quotient der Ertragswerte von Home und Pellarex oder Home und Sportheim Nord." & vbCrLf & vbCrLf _
        & " Minutenwerte: Erlaubt Detailanzeige eines Einzeltages. Beim ersten Laden Aktualisieren drücken, Anzeige dauert etwas." & vbCrLf & vbCrLf _
        & "Daten aktuell: Wenn die Daten von Zenlalio Home vom Vortag geladen sind, wird der Stand als aktuell betrachtet. Dies sollte bis ca. 9 Uhr Folgetag möglich sein. Trotzdem können natürlich einzelne alte Monate fehlen, dies wird dann in der Monatsansicht angezeigt." & vbCrLf & vbCrLf _
        & "Der Gebrauch des Korrekturwerte.txt Files, das im Verzeichnis des *.exe liegen muss, ist im File selbst beschrieben. Hellgrau hinterlegte Tabellenwerte markieren jeweils Einträge, die durch das Korrekturfile überschrieben wurden. Falls im Laufenden Monat Tageskorrekturen vorgenommen wurden, aber keine Monatskorrektur, wird der Monatswert auf die Summe der korrigierten Tageswerte angepasst, ohne als grau hinterlegt gekennzeichnet zu sein. Am Monatsende muss der Monatswert dann manuell korrigiert werden." _
        & vbCrLf & vbCrLf & "Während eines Datendownloads sollte man kein Datum ändern, könnte zum Abspeichern in falschen Files führen")
    End Sub

    ''' <summary>
    ''' On each tick, Button7 is pressed only when auto-update is on and the status label does not
    ''' read "Daten aktuell". Otherwise the tick does nothing.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If Label1.Text <> "Daten aktuell" And CheckBox1.Checked = True Then
            Button7.PerformClick()
        Else
        End If
    End Sub

    ''' <summary>
    ''' Turning auto-update on presses Button7 at once, but only when the button is enabled and the
    ''' status label is neither empty nor "Daten aktuell". The timer is started in either case.
    ''' Turning auto-update off only stops the timer.
    ''' </summary>
    Private Sub CheckBox1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            If Button7.Enabled And Label1.Text <> "Daten aktuell" And Label1.Text <> "" Then
                Button7.PerformClick()
            Else
            End If
            Timer1.Start()
        Else
            Timer1.Stop()
        End If
    End Sub

    ''' <summary>
    ''' Shows a three-second tray balloon that reports a successful update.
    ''' </summary>
    Private Sub BalloonAnzeigen()
        With NotifyIcon1
            .BalloonTipIcon = ToolTipIcon.Info
            .BalloonTipText = "Daten wurden erfolgreich aktualisiert"
            .BalloonTipTitle = "PV Anlagenvergleich"
            .ShowBalloonTip(3000)
        End With
    End Sub

    Private Sub NotifyAnzeigen()
        With NotifyIcon1
            .Visible = True
        End With
    End Sub

    ''' <summary>
    ''' Click target of the "Beenden" tray menu item that Form1_Load adds. It ends the whole
    ''' application, not only this form.
    ''' </summary>
    Private Sub ContextExit(ByVal sender As Object, ByVal e As EventArgs)
        Application.Exit()
    End Sub

    ''' <summary>
    ''' The order of steps matters here. The settings go into the controls first, then the month is
    ''' chosen, and the correction values are read before the first redraw.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Anlage = 1
        RadioButton4.Checked = True
        My.Settings.Reload()
        TextBox1.Text = My.Settings.PhotonServer & "/pages/status.aspx?lang=1"
        TextBox3.Text = My.Settings.Speicherort
        TextBox6.Text = My.Settings.LogDatHome
        TextBox7.Text = My.Settings.LogDatPellarex
        TextBox8.Text = My.Settings.LogStandHome
        TextBox9.Text = My.Settings.LogStandPellarex
        TextBox10.Text = My.Settings.AktIntervall.ToString
        CheckBox2.Checked = My.Settings.MinAktNurBeiVollstDaten
        CheckBox1.Checked = My.Settings.Aktualisierung
        CheckBox3.Checked = My.Settings.UploadHomeNachSonnenertrag
        CheckBox4.Checked = My.Settings.MinimiertStarten

        ' A Standort value other than the three listed leaves all three radio buttons unchecked.
        Select Case My.Settings.Standort
            Case "Home"
                RadioButton1.Checked = True
            Case "Pellarex"
                RadioButton2.Checked = True
            Case "unbekannt"
                RadioButton3.Checked = True
        End Select
        If Not System.IO.Directory.Exists(TextBox3.Text) Then
            MessageBox.Show("Es existiert kein Verzeichnis " & TextBox3.Text & ", bitte anlegen.")
            TextBox3.Text = "c:\temp\"
            Me.Close()
        End If
        Me.Text = "PV Anlagenvergleich Version 1.19"
        Me.WindowState = FormWindowState.Maximized
        ' Yesterday's month and year are shown, so on 1 March the view opens on February.
        TextBox4.Text = (Today.AddDays(-1).Month).ToString
        TextBox5.Text = (Today.AddDays(-1).Year).ToString

        DatenkorrekturwerteEinlesen()
        Grafikaktualisierung()
        NotifyAnzeigen()
        ' The tray context menu gets a "Beenden" entry that is wired to ContextExit.
        Dim MenuItem As New ToolStripMenuItem("Beenden")
        ContextMenuStrip1.Items.Add(MenuItem)
        AddHandler MenuItem.Click, AddressOf ContextExit

        arguments = System.Environment.GetCommandLineArgs
        ' The minute view opens on the day before yesterday, and only when that day still lies in
        ' the current month. For example, on the 5th it shows day 3, and on the 1st or 2nd nothing
        ' is loaded.
        If Today.Day > 2 Then
            TextBox11.Text = (Today.Day - 2).ToString
            MinutenwerteAnzeigen()
        End If

        Timer2.Start()
        Timer3.Start()
        Timer4.Start()

        Me.Hide()


    End Sub

    ''' <summary>
    ''' Setting TopMost to True and then back to False brings the restored window to the front
    ''' without keeping it above other windows.
    ''' </summary>
    Private Sub NotifyIcon1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.Click
        Me.TopMost = True
        Me.WindowState = FormWindowState.Maximized
        Me.Visible = True
        Me.Focus()
        Me.TopMost = False
    End Sub

    ''' <summary>
    ''' Returns the live counter of the site chosen by RadioButton1 or RadioButton2, read from the
    ''' logger's data page. IWE tells the caller whether the returned 0.0 is an error.
    ''' </summary>
    Private Function Istwert(ByRef IWE As Boolean) As Double
        Dim inhalt As String
        Dim erfolg As Boolean
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        Dim client As New System.Net.WebClient()
        IWE = False ' Ist alles OK, kein Fehler
        client.Credentials = New System.Net.NetworkCredential("root", "root")
        ' A failed ping, download or a page without the markers is reported through IWE.
        Try
            If RadioButton1.Checked = True Then
                Try
                    erfolg = My.Computer.Network.Ping(My.Settings.LoggerHome)
                Catch ex As Exception
                End Try
                If erfolg = True Then
                    inhalt = client.DownloadString("http://" & My.Settings.LoggerHome & "/cgi-bin/menu.cgi?mode=data")
                Else
                    IWE = True ' Ein Fehler ist aufgetreten
                    Return (0.0)

                End If

            ElseIf RadioButton2.Checked = True Then
                erfolg = My.Computer.Network.Ping(My.Settings.LoggerPellarex)
                If erfolg = True Then
                    inhalt = client.DownloadString("http://" & My.Settings.LoggerPellarex & "/cgi-bin/menu.cgi?mode=data")
                Else
                    IWE = True ' Ein Fehler ist aufgetreten
                    Return (0.0)

                End If
            Else
                IWE = True
                Return (0.0)
            End If

            ' The search finds "Feed", then the next "value", then the "=" after it, then the
            ' following "read". The number is taken from two characters after "=" up to four
            ' characters before "read". For example, with "=" at 100 and "read" at 110, characters
            ' 102 to 107 are read. A missing marker makes IndexOf return -1, and the next call or
            ' the Substring then throws into the Catch.
            i3 = inhalt.IndexOf("Feed")
            i3 = inhalt.IndexOf("value", i3)
            i1 = inhalt.IndexOf("=", i3)
            i2 = inhalt.IndexOf("read", i1)

            Return (Val(inhalt.Substring(i1 + 2, i2 - i1 - 4)))
        Catch ex As Exception
            IWE = True
            Return (0.0)
        End Try

    End Function

    ''' <summary>
    ''' Only reports the Cancel flag of the event. Since e.Cancel is left unchanged, the new window
    ''' opens as usual.
    ''' </summary>
    Private Sub WebBrowser1_NewWindow(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles WebBrowser1.NewWindow

        Dim sb As New System.Text.StringBuilder
        sb.AppendFormat("{0} = {1}", "Cancel", e.Cancel)
        sb.AppendLine()

        MessageBox.Show(sb.ToString(), "NewWindow Event")
    End Sub


    ''' <summary>
    ''' The Static flag means that only the first tick acts, so this works as a one-shot start-up
    ''' refresh. Unlike Timer1, it also needs WebStatus to be "Idle".
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Static ersterTick As Boolean = True
        If ersterTick Then
            ersterTick = False
            If Label1.Text <> "Daten aktuell" And WebStatus = "Idle" And CheckBox1.Checked = True Then
                Button7.PerformClick()
            Else
            End If
        End If
    End Sub


    ''' <summary>
    ''' If the logger stand was not edited by hand, the counter computed by Timer3 is stored for the
    ''' current Standort with today's date. Otherwise the four logger text boxes are stored exactly
    ''' as typed.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        My.Settings.Aktualisierung = CheckBox1.Checked
        My.Settings.Speicherort = TextBox3.Text
        If loggerstand_changed = False Then
            Select Case My.Settings.Standort
                Case "Home"

                    My.Settings.LogStandHome = Zaehlerheute_h.ToString
                    My.Settings.LogDatHome = Today.Date.ToString

                Case "Pellarex"

                    My.Settings.LogStandPellarex = Zaehlerheute_I1.ToString
                    My.Settings.LogDatPellarex = Today.Date.ToString

            End Select
        Else
            My.Settings.LogDatHome = TextBox6.Text
            My.Settings.LogDatPellarex = TextBox7.Text
            My.Settings.LogStandHome = TextBox8.Text
            My.Settings.LogStandPellarex = TextBox9.Text
        End If
        ' Stored by the same rule as on leaving the box: only a positive number is kept.
        TextBox10_Leave(TextBox10, EventArgs.Empty)
        My.Settings.MinAktNurBeiVollstDaten = CheckBox2.Checked
        My.Settings.UploadHomeNachSonnenertrag = CheckBox3.Checked
        My.Settings.MinimiertStarten = CheckBox4.Checked

        ' The settings are saved before the upload, so an upload that fails or hangs does not lose
        ' them.
        My.Settings.Save()
        UploadSonnenertrag()
    End Sub

    ''' <summary>
    ''' Writes months.js (the current month plus the five months before it) and days_hist.js (the
    ''' last 27 days) to the storage folder, overwriting both, and uploads each one. It changes
    ''' TextBox4/TextBox5 and reruns Tagesgrafik, so the month that is shown changes as a side
    ''' effect.
    ''' </summary>
    Private Sub UploadSonnenertrag()
        Dim Inhalt As String = ""
        Dim Monatswert As Integer
        Dim Daten(35) As Double
        Dim fileWriter As System.IO.StreamWriter
        Dim i As Integer

        If CheckBox3.Checked Then
            TextBox4.Text = Aktualisierungsstand_H.Month.ToString
            TextBox5.Text = Aktualisierungsstand_H.Year.ToString
            Tagesgrafik()
            ' The month's Home total (Tagesgrafik's sum row) is written as an integer of kWh times
            ' 1000, e.g. 412.345 becomes 412345.
            Monatswert = CInt(Monatssumme_H * 1000)
            Inhalt = "mo[mx++]=""" & Aktualisierungsstand_H.Day & "." & Aktualisierungsstand_H.Month.ToString("00") & "." & Aktualisierungsstand_H.Year & "|"
            Inhalt &= Monatswert.ToString
            Inhalt &= """" & vbCrLf
            ' Each earlier month is dated on its last day, counted back from yesterday. For
            ' example, with yesterday on 14 April 2011, j=1 gives "31.03.2011". Months in the same
            ' year as TextBox5, which holds the update-stand year, read ErtragswerteM_H, and older
            ' months read VorjahrErtragswerteM_H.
            For j As Integer = 1 To 5
                Inhalt &= "mo[mx++]=""" & System.DateTime.DaysInMonth(Today.AddDays(-1).AddMonths(-j).Year, Today.AddDays(-1).AddMonths(-j).Month) & "." & Today.AddDays(-1).AddMonths(-j).Month.ToString("00") & "." & Today.AddDays(-1).AddMonths(-j).Year & "|"
                If Today.AddDays(-1).AddMonths(-j).Year = Val(TextBox5.Text) Then
                    Inhalt &= (ErtragswerteM_H(Today.AddDays(-1).AddMonths(-j).Month) * 1000).ToString
                Else
                    Inhalt &= (VorjahrErtragswerteM_H(Today.AddDays(-1).AddMonths(-j).Month) * 1000).ToString
                End If
                Inhalt &= """" & vbCrLf
            Next j

            fileWriter = My.Computer.FileSystem.OpenTextFileWriter(TextBox3.Text & "months.js", False, System.Text.Encoding.ASCII)
            fileWriter.Write(Inhalt)
            fileWriter.Close()

            Inhalt = ""

            ' The current month's daily values are copied into Daten before Tagesgrafik runs again
            ' for the previous month, because the shared Ertragswerte_H array is read afresh once
            ' that run has finished.
            For i = 1 To 35
                Daten(i) = Ertragswerte_H(i)
            Next i

            TextBox4.Text = Aktualisierungsstand_H.AddMonths(-1).Month.ToString
            TextBox5.Text = Aktualisierungsstand_H.AddMonths(-1).Year.ToString
            Tagesgrafik()
            TextBox4.Text = Aktualisierungsstand_H.Month.ToString
            ' Days in the update-stand month come from Daten, and earlier days come from the
            ' previous month's Ertragswerte_H. For example, with a stand of 10 March, t=0 to 9
            ' uses March days 10 to 1, and t=10 to 26 uses February days.
            For t As Integer = 0 To 26
                Inhalt &= "da[dx++]=""" & Aktualisierungsstand_H.AddDays(-t).Day.ToString("00") & "." & Aktualisierungsstand_H.AddDays(-t).Month.ToString("00") & "." & Aktualisierungsstand_H.AddDays(-t).Year & "|"
                If Aktualisierungsstand_H.AddDays(-t).Month = Val(TextBox4.Text) Then
                    Inhalt &= (Daten(Aktualisierungsstand_H.AddDays(-t).Day) * 1000).ToString
                Else
                    Inhalt &= (Ertragswerte_H(Aktualisierungsstand_H.AddDays(-t).Day) * 1000).ToString
                End If
                Inhalt &= ";0000""" & vbCrLf
            Next t
            fileWriter = My.Computer.FileSystem.OpenTextFileWriter(TextBox3.Text & "days_hist.js", False, System.Text.Encoding.ASCII)
            fileWriter.Write(Inhalt)
            fileWriter.Close()
            ' Each upload has a 5000 ms connection timeout and shows progress UI. A failure is
            ' only reported in a message box, and the second file is still tried.
            Try
                My.Computer.Network.UploadFile(TextBox3.Text & "months.js", "ftp://" & My.Settings.FtpServer & "/months.js", "<ftp-user>", "<ftp-password>", True, 5000)
            Catch ex As Exception
                MessageBox.Show("Exception: " & ex.Message)
            End Try
            Try
                My.Computer.Network.UploadFile(TextBox3.Text & "days_hist.js", "ftp://" & My.Settings.FtpServer & "/days_hist.js", "<ftp-user>", "<ftp-password>", True, 5000)
            Catch ex As Exception
                MessageBox.Show("Exception: " & ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' A trailing backslash is added because file paths are built by plain concatenation, such as
    ''' TextBox3.Text &amp; "months.js".
    ''' </summary>
    Private Sub TextBox3_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox3.Leave
        If TextBox3.Text.Length > 0 AndAlso TextBox3.Text.Chars(TextBox3.Text.Length - 1) <> "\" Then
            TextBox3.Text = TextBox3.Text & "\"
        Else
        End If
    End Sub

    ''' <summary>
    ''' Each site button clears the other two and records its Standort. The choice is written to
    ''' disk only by My.Settings.Save when the form closes.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton1.CheckedChanged
        If RadioButton1.Checked = True Then
            RadioButton2.Checked = False
            RadioButton3.Checked = False
            My.Settings.Standort = "Home"
        End If

    End Sub

    Private Sub RadioButton2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If RadioButton2.Checked = True Then
            RadioButton1.Checked = False
            RadioButton3.Checked = False
            My.Settings.Standort = "Pellarex"
        End If

    End Sub

    Private Sub RadioButton3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton3.CheckedChanged
        If RadioButton3.Checked = True Then
            RadioButton1.Checked = False
            RadioButton2.Checked = False
            My.Settings.Standort = "unbekannt"
        End If
    End Sub


    ''' <summary>
    ''' Polls the live counter. Today's yield is the counter minus the stored logger stand and minus
    ''' EinpSeitAblesung(). Replace turns "1234,5" into "1234.5", because Val reads only a dot as
    ''' the decimal sign.
    ''' </summary>
    Private Sub Timer3_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer3.Tick

        Dim neuErtr As Double
        Static ersterTick As Boolean = True
        Static AktuErtr As Double = 0

        If ersterTick Then
            ' The interval setting is given in seconds, so it is multiplied by 1000 for the
            ' timer's milliseconds.
            Timer3.Interval = My.Settings.AktIntervall * 1000
        End If

        If RadioButton1.Checked Then
            aktl_Wert = Istwert(IstWertError)
            neuErtr = aktl_Wert - Val(TextBox8.Text.Replace(",", ".")) - EinpSeitAblesung()
            AktuTime = Now
            If IstWertError Then
                Label20.Text = "Fehler: keine Verbindung zum Photon Logger (Standort " & My.Settings.Standort & ")"
            Else
                Label20.Text = neuErtr.ToString("###0.00") & "    (Aktualisiert: " & Now.ToString & ", Standort " & My.Settings.Standort & ")"
                Label25.Text = (neuErtr / kwp(0)).ToString("#0.00")
                ' AktuErtr = 0 means there is no earlier sample yet. A new sample is only taken
                ' once at least one minute has passed.
                If (AktuErtr = 0) Or (((AktuTime - OldTime).TotalMinutes >= 1)) Then
                    If AktuErtr <> 0 Then
                        ' The yield difference is turned into an hourly rate scaled by 1000. For
                        ' example, 0.05 gained over 120 s gives 50 / 120 * 3600 = 1500.
                        Label23.Text = (((neuErtr - AktuErtr) * 1000) / (AktuTime - OldTime).TotalSeconds * 3600).ToString("###0")
                    Else
                    End If
                    AktuErtr = neuErtr
                    OldTime = AktuTime
                Else
                End If
                Label28.Text = aktl_Wert.ToString("#####.##")
                ' Zaehlerheute_h works out to the stored stand plus EinpSeitAblesung().
                ' Form1_FormClosing saves it as the new LogStandHome.
                Zaehlerheute_h = aktl_Wert - neuErtr


            End If

        ElseIf RadioButton2.Checked Then
            aktl_Wert = Istwert(IstWertError)
            neuErtr = aktl_Wert - Val(TextBox9.Text.Replace(",", ".")) - EinpSeitAblesung()
            AktuTime = Now
            If IstWertError Then
                Label20.Text = "Fehler: keine Verbindung zum Photon Logger (Standort " & My.Settings.Standort & ")"
            Else
                Label20.Text = neuErtr.ToString("###0.00") & "    (Aktualisiert: " & Now.ToString & ", Standort " & My.Settings.Standort & ")"
                Label25.Text = (neuErtr / kwp(1)).ToString("#0.00")
                If (AktuErtr = 0) Or (((AktuTime - OldTime).TotalMinutes >= 1)) Then
                    If AktuErtr <> 0 Then Label23.Text = (((neuErtr - AktuErtr) * 1000) / (AktuTime - OldTime).TotalSeconds * 3600).ToString("####")
                    AktuErtr = neuErtr
                    OldTime = AktuTime
                Else
                End If
                Label28.Text = aktl_Wert.ToString("#####.##")
                ' This is the counterpart for the second site. Form1_FormClosing saves it as
                ' LogStandPellarex.
                Zaehlerheute_I1 = aktl_Wert - neuErtr
            End If

        ElseIf RadioButton3.Checked Then
            Label20.Text = "unbekannt"
        Else
        End If


    End Sub

End Class
