' Drives a WebBrowser control through a chain of pages on a chart server, one step per
' DocumentCompleted event: each step reads the page just loaded, fills a form, clicks, or
' navigates, then stores the next step name in Status so the following page load carries on.
' WebStatus picks the kind of run (daily and monthly tables, a single logger page, or per-minute
' tables), and Status picks the step within it; both are compared as exact strings, so a renamed
' step must match in its assignment and its ElseIf test. The table runs log in with customer
' number 10001, fetch logger id 1596, log out, log in with 10002 and fetch ids 1675 and 1665 in
' that second session, writing each table into the folder given in TextBox3 under a name built
' from the year, month and day boxes. TextBox1 holds the last URL and is reused by later Navigate
' calls, TextBox2 shows progress, and Daten keeps the last downloaded text. Each run ends by
' setting WebStatus to Idle, after which page loads match no branch.
Imports System.Math
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles one step per completed page load. The outer If selects the run by WebStatus and the
    ''' inner ElseIf chain selects the step by Status. At most one branch runs each time, and most
    ''' branches start a new load, which fires this handler again.
    ''' </summary>
    Private Sub WebBrowser1_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        ' A single writer variable shared by every branch that saves a table; each of those
        ' branches opens it, writes and closes it before starting the next navigation, so no file
        ' stays open between events.
        Dim File As StreamWriter
        ' Daily and monthly table run. The next step is reached only through another
        ' DocumentCompleted, so any step that starts no new page load halts the run.
        If WebStatus = "Photon" Then
            If Status = "Loginseite angefordert" Then
                ' Probe for the login field. If the loaded page has no customer-number field, Item
                ' returns Nothing, SetAttribute throws, and the Catch ends the run instead of
                ' filling an absent form.
                Try
                    Dim Kennung As HtmlElement = WebBrowser1.Document.All.Item("userLogin_txtKdNr")
                    Kennung.SetAttribute("value", "10001")
                Catch ex As Exception
                    ' Failure path. The run is abandoned with the UI unlocked, and WebStatus Idle
                    ' makes later loads, including the one a logout click starts, fall through
                    ' every branch.
                    Status = "Abmeldung wird durchgeführt"
                    TextBox2.Text = Status
                    'Ausloggen sicherheitshalber wenn was schieflief
                    Dim LogOut As HtmlElement = WebBrowser1.Document.All.Item("userLogin_btnLogout")
                    ' The logout button may be missing too, so it is clicked only when found;
                    ' otherwise this would throw inside the Catch.
                    If LogOut IsNot Nothing Then LogOut.InvokeMember("click")
                    UseWaitCursor = False
                    Button7.Enabled = True
                    WebStatus = "Idle"
                    Return
                End Try
                ' Login form for customer 10001. The customer field is set again here because the
                ' probe above only served to detect the field.
                Dim txtKdNr As HtmlElement = WebBrowser1.Document.All.Item("userLogin_txtKdNr")
                txtKdNr.SetAttribute("value", "10001")
                Dim txtZugangsCode As HtmlElement = WebBrowser1.Document.All.Item("userLogin_txtZugangsCode")
                txtZugangsCode.SetAttribute("value", "<ZUGANGSCODE_1>")
                Dim btnLogin As HtmlElement = WebBrowser1.Document.All.Item("userLogin_btnLogin")
                ' The click submits the form, and the page that loads after login is handled under
                ' the Status set below.
                btnLogin.InvokeMember("click")
                Status = "Home: Einlogversuch"
                ' This later assignment is the one that takes effect, so the page after login goes
                ' straight to the daily-table request for id 1596.
                Status = "Home: Monatsgrafik"
                TextBox2.Text = Status
            ElseIf Status = "Home: Einlogversuch" Then
                TextBox1.Text = (My.Settings.PhotonServer & "/pages/showStat.aspx?lang=1&kdnr=10001")
                Navigate(TextBox1.Text)
                Status = "Home: Auswertungsseite"
                TextBox2.Text = Status
            ElseIf Status = "Home: Auswertungsseite" Then
                'Monatswahl auswählen
                ' Jahr auswählen
                Dim invokeArgs() As Object = {"ctrTimeline$mnuJahr", TextBox5.Text}
                WebBrowser1.Document.InvokeScript("__doPostBack", invokeArgs)
                Status = "Home: Jahr gewählt"
                TextBox2.Text = Status
            ElseIf Status = "Home: Jahr gewählt" Then
                ' Monat auswählen
                Dim invokeArgs() As Object = {"ctrTimeline$mnuMonat", TextBox4.Text}
                WebBrowser1.Document.InvokeScript("__doPostBack", invokeArgs)
                Status = "Home: Monatsgrafik"
                TextBox2.Text = Status
            ElseIf Status = "Home: Monatsgrafik" Then
                ' Daily values for one month: m and y come from TextBox4 and TextBox5, d=0 and
                ' group=t. With month 2 and year 2011 this requests m=2&y=2011. The marker text in
                ' chartTitle is what the wait step searches for.
                TextBox1.Text = My.Settings.PhotonServer & "/pages/chartdata.aspx?id=1596&d=0&m=" & TextBox4.Text & "&y=" & TextBox5.Text & "&LoggerID=00001596&lang=1&group=t&chartTitle=Zenlalio_Brinoro_Solaranlage_QuameLix;_"
                Navigate(TextBox1.Text)
                Status = "Home: Wertetabelle stop"
                TextBox2.Text = Status
            ElseIf Status = "Home: Wertetabelle stop" Then
                ' The chart page can load while it still holds the placeholder text. Status stays
                ' the same, so the next DocumentCompleted checks again. Only a page containing
                ' "QuameLix", which is part of the chartTitle sent, moves on. If neither text
                ' appears, Status is kept and nothing new is loaded.
                If WebBrowser1.DocumentText.Contains("Chart hier einbinden") Then
                    Status = "Home: Wertetabelle stop"
                ElseIf WebBrowser1.DocumentText.Contains("QuameLix") Then
                    Status = "Home: Wertetabelle"
                    TextBox2.Text = Status
                    ' The table file on the server is named id_year_month_0_t.txt, so 2011 and 2
                    ' give WebCharts/1596_2011_2_0_t.txt.
                    TextBox1.Text = My.Settings.PhotonServer & "/WebCharts/1596_" & TextBox5.Text & "_" & TextBox4.Text & "_0_t.txt"
                    Navigate(TextBox1.Text)
                    ' Status is set after Navigate has started. This works because the matching
                    ' DocumentCompleted arrives as a later event, not inside Navigate.
                    Status = "Home: Datenabruf"
                    TextBox2.Text = Status
                End If
            ElseIf Status = "Home: Datenabruf" Then
                ' Daten takes the outer HTML of the first element of the loaded document. The
                ' saved text is therefore that markup, not the raw server response.
                Daten = WebBrowser1.Document.All(0).OuterHtml
                ' TextBox3 is prefixed with no separator added, so it must end with one:
                ' "D:\Logs\" with 2011 and 2 gives D:\Logs\1596_2011_2_0_t.txt. False means an
                ' existing file is overwritten, not appended to.
                File = My.Computer.FileSystem.OpenTextFileWriter(TextBox3.Text & "1596_" & TextBox5.Text & "_" & TextBox4.Text & "_0_t.txt", False)
                File.Write(Daten)
                File.Close()
                TextBox2.Text = Daten
                ' Loading the status page gives a neutral page whose completion triggers the
                ' monthly-table step. This URL also stays in TextBox1 for later reuse.
                TextBox1.Text = (My.Settings.PhotonServer & "/pages/status.aspx?lang=1")
                Navigate(TextBox1.Text)
                Status = "Home: Monatsgrafik 2"
                TextBox2.Text = Status
            ElseIf Status = "Home: Monatsgrafik 2" Then
                ' Monthly totals for the whole year: m=0 and group=m, with only the year from
                ' TextBox5 varying.
                TextBox1.Text = My.Settings.PhotonServer & "/pages/chartdata.aspx?id=1596&d=0&m=0&y=" & TextBox5.Text & "&LoggerID=00001596&lang=1&group=m&chartTitle=Zenlalio_Brinoro_Solaranlage_QuameLix;_"
                Navigate(TextBox1.Text)
                Status = "Home: Wertetabelle stop 2"
                TextBox2.Text = Status
            ElseIf Status = "Home: Wertetabelle stop 2" Then
                ' Same wait as for the daily table. The chart page is reloaded by nothing here, so
                ' progress depends on a further DocumentCompleted with the marker text.
                If WebBrowser1.DocumentText.Contains("Chart hier einbinden") Then
                    Status = "Home: Wertetabelle stop 2"
                ElseIf WebBrowser1.DocumentText.Contains("QuameLix") Then
                    Status = "Home: Wertetabelle 2"
                    TextBox2.Text = Status
                    ' Monthly file name is id_year_0_0_m.txt, e.g. 1596_2011_0_0_m.txt for 2011.
                    TextBox1.Text = My.Settings.PhotonServer & "/WebCharts/1596_" & TextBox5.Text & "_0_0_m.txt"
                    Navigate(TextBox1.Text)
                    Status = "Home: Datenabruf 2"
                    TextBox2.Text = Status
                End If
            ElseIf Status = "Home: Datenabruf 2" Then
                Daten = WebBrowser1.Document.All(0).OuterHtml
                ' Saved under the same name as on the server, in the TextBox3 folder, overwriting
                ' any earlier copy.
                File = My.Computer.FileSystem.OpenTextFileWriter(TextBox3.Text & "1596_" & TextBox5.Text & "_0_0_m.txt", False)
                File.Write(Daten)
                File.Close()
                TextBox2.Text = Daten
                TextBox1.Text = (My.Settings.PhotonServer & "/pages/status.aspx?lang=1")
                Navigate(TextBox1.Text)
                ' After this status page loads, the next step logs customer 10001 out before the
                ' second login.
                Status = "Home: Abmelden vorbereiten"
                TextBox2.Text = Status
            ElseIf Status = "Home: Abmelden vorbereiten" Then
                Dim LogOut As HtmlElement = WebBrowser1.Document.All.Item("userLogin_btnLogout")
                ' The logout click starts a page load, which the next step uses to reload the
                ' status page.
                LogOut.InvokeMember("click")
                Status = "Home: Abmelden erfolgreich, Loginseite Pellarex laden"
                TextBox2.Text = Status
            ElseIf Status = "Home: Abmelden erfolgreich, Loginseite Pellarex laden" Then
                ' TextBox1 still holds the status page URL set before the logout. Its reload is
                ' expected to show the login form, which the next step fills for customer 10002.
                Navigate(TextBox1.Text)
                Status = "Pellarex: Loginseite angefordert"
                TextBox2.Text = Status
            ElseIf Status = "Pellarex: Loginseite angefordert" Then
                ' Login as customer 10002. Unlike the first login there is no probe here, so a
                ' page without these fields throws from SetAttribute and is not caught.
                Dim txtKdNr As HtmlElement = WebBrowser1.Document.All.Item("userLogin_txtKdNr")
                txtKdNr.SetAttribute("value", "10002")
                Dim txtZugangsCode As HtmlElement = WebBrowser1.Document.All.Item("userLogin_txtZugangsCode")
                txtZugangsCode.SetAttribute("value", "<ZUGANGSCODE_2>")
                Dim btnLogin As HtmlElement = WebBrowser1.Document.All.Item("userLogin_btnLogin")
                btnLogin.InvokeMember("click")
                Status = "Pellarex: Einlogversuch"
                ' The later assignment takes effect, so after login the run goes directly to the
                ' daily-table request for id 1675.
                Status = "Pellarex: Monatsgrafik"
                TextBox2.Text = Status
            ElseIf Status = "Pellarex: Einlogversuch" Then
                TextBox1.Text = (My.Settings.PhotonServer & "/pages/showStat.aspx?lang=1&kdnr=10002")
                Navigate(TextBox1.Text)
                Status = "Pellarex: Auswertungsseite"
                TextBox2.Text = Status
            ElseIf Status = "Pellarex: Auswertungsseite" Then
                'Monatswahl auswählen
                Dim invokeArgs() As Object = {"ctrTimeline$mnuJahr", TextBox5.Text}
                WebBrowser1.Document.InvokeScript("__doPostBack", invokeArgs)
                Status = "Pellarex: Jahr gewählt"
                TextBox2.Text = Status
            ElseIf Status = "Pellarex: Jahr gewählt" Then
                Dim invokeArgs() As Object = {"ctrTimeline$mnuMonat", TextBox4.Text}
                WebBrowser1.Document.InvokeScript("__doPostBack", invokeArgs)
                Status = "Pellarex: Monatsgrafik"
                TextBox2.Text = Status
            ElseIf Status = "Pellarex: Monatsgrafik" Then
                ' Same daily-table request as for id 1596, with id and LoggerID 1675 and a
                ' different chartTitle. The wait step below still looks for "QuameLix" in it.
                TextBox1.Text = My.Settings.PhotonServer & "/pages/chartdata.aspx?id=1675&d=0&m=" & TextBox4.Text & "&y=" & TextBox5.Text & "&LoggerID=00001675&lang=1&group=t&chartTitle=Pellarex_Solaranlage_QuameLix;_"
                Navigate(TextBox1.Text)
                Status = "Pellarex: Wertetabelle stop"
                TextBox2.Text = Status
            ElseIf Status = "Pellarex: Wertetabelle stop" Then
                If WebBrowser1.DocumentText.Contains("Chart hier einbinden") Then
                    Status = "Pellarex: Wertetabelle stop"
                ElseIf WebBrowser1.DocumentText.Contains("QuameLix") Then
                    Status = "Pellarex: Wertetabelle"
                    TextBox2.Text = Status
                    ' Daily file for id 1675, e.g. 1675_2011_2_0_t.txt for month 2 of 2011.
                    TextBox1.Text = My.Settings.PhotonServer & "/WebCharts/1675_" & TextBox5.Text & "_" & TextBox4.Text & "_0_t.txt"
                    Navigate(TextBox1.Text)
                    Status = "Pellarex: Datenabruf"
                    TextBox2.Text = Status
                End If
            ElseIf Status = "Pellarex: Datenabruf" Then
                Daten = WebBrowser1.Document.All(0).OuterHtml
                ' Written to the TextBox3 folder under the server's file name, replacing an older
                ' copy.
                File = My.Computer.FileSystem.OpenTextFileWriter(TextBox3.Text & "1675_" & TextBox5.Text & "_" & TextBox4.Text & "_0_t.txt", False)
                File.Write(Daten)
                File.Close()
                TextBox2.Text = Daten
                TextBox1.Text = My.Settings.PhotonServer & "/pages/status.aspx?lang=1"
                Navigate(TextBox1.Text)
                Status = "Pellarex: Monatsgrafik 2"
                TextBox2.Text = Status
            ElseIf Status = "Pellarex: Monatsgrafik 2" Then
                ' Monthly request for id 1675. The chartTitle still contains the marker the
                ' following wait step looks for.
                TextBox1.Text = My.Settings.PhotonServer & "/pages/chartdata.aspx?id=1675&d=0&m=0&y=" & TextBox5.Text & "&LoggerID=00001675&lang=1&group=m&chartTitle=Pellarex_QuameLix;_"
                Navigate(TextBox1.Text)
                Status = "Pellarex: Wertetabelle stop 2"
                TextBox2.Text = Status
            ElseIf Status = "Pellarex: Wertetabelle stop 2" Then
                If WebBrowser1.DocumentText.Contains("Chart hier einbinden") Then
                    Status = "Pellarex: Wertetabelle stop 2"
                ElseIf WebBrowser1.DocumentText.Contains("QuameLix") Then
                    Status = "Pellarex: Wertetabelle 2"
                    TextBox2.Text = Status
                    ' Monthly file for id 1675, e.g. 1675_2011_0_0_m.txt.
                    TextBox1.Text = My.Settings.PhotonServer & "/WebCharts/1675_" & TextBox5.Text & "_0_0_m.txt"
                    Navigate(TextBox1.Text)
                    Status = "Pellarex: Datenabruf 2"
                    TextBox2.Text = Status
                End If
            ElseIf Status = "Pellarex: Datenabruf 2" Then
                Daten = WebBrowser1.Document.All(0).OuterHtml
                ' Same save pattern as the other tables: overwrite, then show the raw text in
                ' TextBox2 before it is replaced by the status.
                File = My.Computer.FileSystem.OpenTextFileWriter(TextBox3.Text & "1675_" & TextBox5.Text & "_0_0_m.txt", False)
                File.Write(Daten)
                File.Close()
                TextBox2.Text = Daten
                TextBox1.Text = (My.Settings.PhotonServer & "/pages/status.aspx?lang=1")
                Navigate(TextBox1.Text)
                Status = "Pellarex: Abmelden vorbereiten"
                ' The later assignment takes effect, so once the status page loads the run
                ' requests id 1665 in the same session as customer 10002, with no logout in
                ' between.
                Status = "IxreVo: Monatsgrafik"
                TextBox2.Text = Status
            ElseIf Status = "Pellarex: Abmelden vorbereiten" Then
                Dim LogOut As HtmlElement = WebBrowser1.Document.All.Item("userLogin_btnLogout")
                LogOut.InvokeMember("click")
                Status = "Pellarex: Abgemeldet"
                TextBox2.Text = Status
            ElseIf Status = "Pellarex: Abgemeldet" Then
                Navigate(TextBox1.Text)
                Status = "Pellarex: Abmelden erfolgreich, Loginseite IxreVo laden"
                TextBox2.Text = Status
            ElseIf Status = "Pellarex: Abmelden erfolgreich, Loginseite IxreVo laden" Then
                Navigate(TextBox1.Text)
                Status = "IxreVo: Loginseite angefordert"
                TextBox2.Text = Status
            ElseIf Status = "IxreVo: Loginseite angefordert" Then
                Dim txtKdNr As HtmlElement = WebBrowser1.Document.All.Item("userLogin_txtKdNr")
                txtKdNr.SetAttribute("value", "10002")
                Dim txtZugangsCode As HtmlElement = WebBrowser1.Document.All.Item("userLogin_txtZugangsCode")
                txtZugangsCode.SetAttribute("value", "<ZUGANGSCODE_2>")
                Dim btnLogin As HtmlElement = WebBrowser1.Document.All.Item("userLogin_btnLogin")
                btnLogin.InvokeMember("click")
                Status = "IxreVo: Einlogversuch"
                TextBox2.Text = Status
            ElseIf Status = "IxreVo: Einlogversuch" Then
                TextBox1.Text = (My.Settings.PhotonServer & "/pages/showStat.aspx?lang=1&kdnr=10002") 'Unterscheidung zur Anzeige der Seite notwendig
                Navigate(TextBox1.Text)
                Status = "IxreVo: Auswertungsseite"
                TextBox2.Text = Status
            ElseIf Status = "IxreVo: Auswertungsseite" Then
                'Monatswahl auswählen
                Dim invokeArgs() As Object = {"ctrTimeline$mnuJahr", TextBox5.Text}
                WebBrowser1.Document.InvokeScript("__doPostBack", invokeArgs)
                Status = "IxreVo: Jahr gewählt"
                TextBox2.Text = Status
            ElseIf Status = "IxreVo: Jahr gewählt" Then
                Dim invokeArgs() As Object = {"ctrTimeline$mnuMonat", TextBox4.Text}
                WebBrowser1.Document.InvokeScript("__doPostBack", invokeArgs)
                Status = "IxreVo: Monatsgrafik"
                TextBox2.Text = Status
            ElseIf Status = "IxreVo: Monatsgrafik" Then
                ' Daily-table request for id 1665. Its chartTitle also contains "QuameLix", which
                ' the following wait step depends on.
                TextBox1.Text = My.Settings.PhotonServer & "/pages/chartdata.aspx?id=1665&d=0&m=" & TextBox4.Text & "&y=" & TextBox5.Text & "&LoggerID=00001665&lang=1&group=t&chartTitle=TV_Vital_Solaranlage_QuameLix;_"
                Navigate(TextBox1.Text)
                Status = "IxreVo: Wertetabelle stop"
                TextBox2.Text = Status
            ElseIf Status = "IxreVo: Wertetabelle stop" Then

                If WebBrowser1.DocumentText.Contains("Chart hier einbinden") Then
                    Status = "IxreVo: Wertetabelle stop"
                ElseIf WebBrowser1.DocumentText.Contains("QuameLix") Then
                    Status = "IxreVo: Wertetabelle"
                    TextBox2.Text = Status
                    ' Daily file for id 1665, named like the others, e.g. 1665_2011_2_0_t.txt.
                    TextBox1.Text = My.Settings.PhotonServer & "/WebCharts/1665_" & TextBox5.Text & "_" & TextBox4.Text & "_0_t.txt"
                    Navigate(TextBox1.Text)
                    Status = "IxreVo: Datenabruf"
                    TextBox2.Text = Status
                End If
            ElseIf Status = "IxreVo: Datenabruf" Then
                Daten = WebBrowser1.Document.All(0).OuterHtml
                ' Sixth file pattern of the run, written into the TextBox3 folder with overwrite.
                File = My.Computer.FileSystem.OpenTextFileWriter(TextBox3.Text & "1665_" & TextBox5.Text & "_" & TextBox4.Text & "_0_t.txt", False)
                File.Write(Daten)
                File.Close()
                TextBox2.Text = Daten
                TextBox1.Text = My.Settings.PhotonServer & "/pages/status.aspx?lang=1"
                Navigate(TextBox1.Text)
                Status = "IxreVo: Monatsgrafik 2"
                TextBox2.Text = Status
            ElseIf Status = "IxreVo: Monatsgrafik 2" Then
                ' Monthly request for id 1665. Its chartTitle also carries the marker text the
                ' wait step needs.
                TextBox1.Text = My.Settings.PhotonServer & "/pages/chartdata.aspx?id=1665&d=0&m=0&y=" & TextBox5.Text & "&LoggerID=00001665&lang=1&group=m&chartTitle=TV_Vital_QuameLix;_"
                Navigate(TextBox1.Text)
                Status = "IxreVo: Wertetabelle stop 2"
                TextBox2.Text = Status
            ElseIf Status = "IxreVo: Wertetabelle stop 2" Then
                If WebBrowser1.DocumentText.Contains("Chart hier einbinden") Then
                    Status = "IxreVo: Wertetabelle stop 2"
                ElseIf WebBrowser1.DocumentText.Contains("QuameLix") Then
                    Status = "IxreVo: Wertetabelle 2"
                    TextBox2.Text = Status
                    ' Monthly file for id 1665, e.g. 1665_2011_0_0_m.txt.
                    TextBox1.Text = My.Settings.PhotonServer & "/WebCharts/1665_" & TextBox5.Text & "_0_0_m.txt"
                    Navigate(TextBox1.Text)
                    Status = "IxreVo: Datenabruf 2"
                    TextBox2.Text = Status
                End If
            ElseIf Status = "IxreVo: Datenabruf 2" Then
                Daten = WebBrowser1.Document.All(0).OuterHtml
                ' Last table of the run. After this the status page load leads to the final
                ' logout.
                File = My.Computer.FileSystem.OpenTextFileWriter(TextBox3.Text & "1665_" & TextBox5.Text & "_0_0_m.txt", False)
                File.Write(Daten)
                File.Close()
                TextBox2.Text = Daten
                TextBox1.Text = (My.Settings.PhotonServer & "/pages/status.aspx?lang=1")
                Navigate(TextBox1.Text)
                Status = "IxreVo: Abmelden vorbereiten"
                TextBox2.Text = Status
            ElseIf Status = "IxreVo: Abmelden vorbereiten" Then
                Dim LogOut As HtmlElement = WebBrowser1.Document.All.Item("userLogin_btnLogout")
                ' The logout click starts another load, but WebStatus is set to Idle below first,
                ' so that load matches no branch.
                LogOut.InvokeMember("click")
                Status = "IxreVo: Abgemeldet" & Chr(13) & Chr(10) & "Datendownload erfolgreich."
                ' Only this second text is shown; the two-line text assigned just before is
                ' replaced.
                Status = "Datendownload erfolgreich."
                WebStatus = "Idle"
                TextBox2.Text = Status
                ' The chart refresh runs after all six files of this run have been written and
                ' closed.
                Grafikaktualisierung()
                TabControl1.SelectTab(0)
                Button7.Enabled = True
                Label11.Text = Now.ToString
                ' The balloon appears only when Label1 reads exactly "Daten aktuell" at this
                ' point.
                If Label1.Text = "Daten aktuell" Then
                    BalloonAnzeigen()
                End If

            End If
        ElseIf WebStatus = "Logger" Then
            ' Logger run: first load the logger's data menu page, whose host name comes from
            ' My.Settings.LoggerHome.
            If Status = "Logger-Seite angefordert" Then
                TextBox1.Text = ("http://" & My.Settings.LoggerHome & "/cgi-bin/menu.cgi?mode=data")
                Navigate(TextBox1.Text)
                Status = "Loginseite angefordert"
            ElseIf Status = "Loginseite angefordert" Then
                ' Shows the title of the loaded logger page to the user. The MessageBox blocks
                ' until closed, before the run is ended.
                MessageBox.Show(WebBrowser1.Document.Title)
                Status = "Datenseite angefordert"
                ' The logger page loads only once, so the mode ends here.
                WebStatus = "Idle"
            ElseIf Status = "Datenseite angefordert" Then
                MessageBox.Show(WebBrowser1.Document.Title) : Exit Sub
            End If
            #Region "Untermenü Minutenwerte"
        ElseIf WebStatus = "Minutenwerte" Then
            ' Same login-form test as in the Photon mode. A missing field ends the run in Idle,
            ' after a logout click where the page has the button.
            If Status = "Minutenwerte: Loginseite angefordert" Then 'Teilfunktion Photon
                ' Same probe as in the table run: a missing customer field throws and leads to the
                ' Catch.
                Try
                    Dim Kennung As HtmlElement = WebBrowser1.Document.All.Item("userLogin_txtKdNr")
                    Kennung.SetAttribute("value", "10001")
                Catch ex As Exception
                    Status = "Abmeldung wird durchgeführt"
                    TextBox2.Text = Status
                    'Ausloggen sicherheitshalber wenn was schieflief
                    Dim LogOut As HtmlElement = WebBrowser1.Document.All.Item("userLogin_btnLogout")
                    If LogOut IsNot Nothing Then LogOut.InvokeMember("click")
                    UseWaitCursor = False
                    ' Re-enables the same controls as the successful end of this run, so both
                    ' exits leave the form in the same state.
                    Button3.Enabled = True
                    Button7.Enabled = True
                    Button10.Enabled = True
                    Button11.Enabled = True
                    TextBox11.Enabled = True
                    WebStatus = "Idle"
                    Return
                End Try
                'Loginseite Photon aufrufen
                Dim txtKdNr As HtmlElement = WebBrowser1.Document.All.Item("userLogin_txtKdNr")
                ' Login as customer 10001 for the per-minute run.
                txtKdNr.SetAttribute("value", "10001")
                Dim txtZugangsCode As HtmlElement = WebBrowser1.Document.All.Item("userLogin_txtZugangsCode")
                txtZugangsCode.SetAttribute("value", "<ZUGANGSCODE_1>")
                Dim btnLogin As HtmlElement = WebBrowser1.Document.All.Item("userLogin_btnLogin")
                btnLogin.InvokeMember("click")
                ' Unlike the table run, the page after login goes directly to the per-minute
                ' request.
                Status = "Minutenwerte: Home: Minutenwerte"
                TextBox2.Text = Status
            ElseIf Status = "Minutenwerte: Home: Minutenwerte" Then
                ' Per-minute values for one day: d comes from TextBox11, m from TextBox4, y from
                ' TextBox5, and group=min. For day 15 of month 2, 2011 this sends d=15&m=2&y=2011.
                TextBox1.Text = My.Settings.PhotonServer & "/pages/chartdata.aspx?id=1596&d=" & TextBox11.Text & "&m=" & TextBox4.Text & "&y=" & TextBox5.Text & "&LoggerID=00001596&lang=1&group=min&chartTitle=Zenlalio_Brinoro_Solaranlage_QuameLix;_"
                Navigate(TextBox1.Text)
                Status = "Minutenwerte: Home: Wertetabelle stop"
                TextBox2.Text = Status
            ElseIf Status = "Minutenwerte: Home: Wertetabelle stop" Then
                If WebBrowser1.DocumentText.Contains("Chart hier einbinden") Then
                    Status = "Minutenwerte: Home: Wertetabelle stop"
                ElseIf WebBrowser1.DocumentText.Contains("QuameLix") Then
                    Status = "Minutenwerte: Home: Wertetabelle"
                    TextBox2.Text = Status
                    ' Per-minute file name is id_year_month_day_min.txt, e.g.
                    ' 1596_2011_2_15_min.txt.
                    TextBox1.Text = My.Settings.PhotonServer & "/WebCharts/1596_" & TextBox5.Text & "_" & TextBox4.Text & "_" & TextBox11.Text & "_min.txt"
                    Navigate(TextBox1.Text)
                    Status = "Minutenwerte: Home: Datenabruf"
                    TextBox2.Text = Status
                End If
            ElseIf Status = "Minutenwerte: Home: Datenabruf" Then
                Daten = WebBrowser1.Document.All(0).OuterHtml
                ' Saved under the server's name in the TextBox3 folder, with overwrite.
                File = My.Computer.FileSystem.OpenTextFileWriter(TextBox3.Text & "1596_" & TextBox5.Text & "_" & TextBox4.Text & "_" & TextBox11.Text & "_min.txt", False)
                File.Write(Daten)
                File.Close()
                TextBox2.Text = Daten
                TextBox1.Text = (My.Settings.PhotonServer & "/pages/status.aspx?lang=1")
                Navigate(TextBox1.Text)
                ' After the status page loads, customer 10001 is logged out before the second
                ' login.
                Status = "Minutenwerte: Home: Abmelden vorbereiten"
                TextBox2.Text = Status
            ElseIf Status = "Minutenwerte: Home: Abmelden vorbereiten" Then
                Dim LogOut As HtmlElement = WebBrowser1.Document.All.Item("userLogin_btnLogout")
                ' The logout click starts the load that triggers the status page reload in the
                ' next step.
                LogOut.InvokeMember("click")
                Status = "Minutenwerte: Home: Abmelden erfolgreich, Loginseite Pellarex laden"
                TextBox2.Text = Status
            ElseIf Status = "Minutenwerte: Home: Abmelden erfolgreich, Loginseite Pellarex laden" Then
                ' TextBox1 still holds the status page URL from before the logout; its reload is
                ' expected to show the login form.
                Navigate(TextBox1.Text)
                Status = "Minutenwerte: Pellarex: Loginseite angefordert"
                TextBox2.Text = Status
            ElseIf Status = "Minutenwerte: Pellarex: Loginseite angefordert" Then
                ' Login as customer 10002, again with no probe for the form fields.
                Dim txtKdNr As HtmlElement = WebBrowser1.Document.All.Item("userLogin_txtKdNr")
                txtKdNr.SetAttribute("value", "10002")
                Dim txtZugangsCode As HtmlElement = WebBrowser1.Document.All.Item("userLogin_txtZugangsCode")
                txtZugangsCode.SetAttribute("value", "<ZUGANGSCODE_2>")
                Dim btnLogin As HtmlElement = WebBrowser1.Document.All.Item("userLogin_btnLogin")
                btnLogin.InvokeMember("click")
                Status = "Minutenwerte: Pellarex: Minutenwerte"
                TextBox2.Text = Status
            ElseIf Status = "Minutenwerte: Pellarex: Minutenwerte" Then
                ' Per-minute request for id 1675 with the same day, month and year boxes.
                TextBox1.Text = My.Settings.PhotonServer & "/pages/chartdata.aspx?id=1675&d=" & TextBox11.Text & "&m=" & TextBox4.Text & "&y=" & TextBox5.Text & "&LoggerID=00001675&lang=1&group=min&chartTitle=Pellarex_Solaranlage_QuameLix;_"
                Navigate(TextBox1.Text)
                Status = "Minutenwerte: Pellarex: Wertetabelle stop"
                TextBox2.Text = Status
            ElseIf Status = "Minutenwerte: Pellarex: Wertetabelle stop" Then
                If WebBrowser1.DocumentText.Contains("Chart hier einbinden") Then
                    Status = "Minutenwerte: Pellarex: Wertetabelle stop"
                ElseIf WebBrowser1.DocumentText.Contains("QuameLix") Then
                    Status = "Minutenwerte: Pellarex: Wertetabelle"
                    TextBox2.Text = Status
                    ' Per-minute file for id 1675, e.g. 1675_2011_2_15_min.txt.
                    TextBox1.Text = My.Settings.PhotonServer & "/WebCharts/1675_" & TextBox5.Text & "_" & TextBox4.Text & "_" & TextBox11.Text & "_min.txt"
                    Navigate(TextBox1.Text)
                    Status = "Minutenwerte: Pellarex: Datenabruf"
                    TextBox2.Text = Status
                End If
            ElseIf Status = "Minutenwerte: Pellarex: Datenabruf" Then
                Daten = WebBrowser1.Document.All(0).OuterHtml
                ' Written with overwrite into the TextBox3 folder.
                File = My.Computer.FileSystem.OpenTextFileWriter(TextBox3.Text & "1675_" & TextBox5.Text & "_" & TextBox4.Text & "_" & TextBox11.Text & "_min.txt", False)
                File.Write(Daten)
                File.Close()
                TextBox2.Text = Daten
                TextBox1.Text = My.Settings.PhotonServer & "/pages/status.aspx?lang=1"
                Navigate(TextBox1.Text)
                ' The run continues with id 1665 in the same session as customer 10002, with no
                ' logout in between.
                Status = "Minutenwerte: IxreVo: Minutenwerte"
                TextBox2.Text = Status
            ElseIf Status = "Minutenwerte: IxreVo: Minutenwerte" Then
                ' Per-minute request for id 1665. Its chartTitle contains "QuameLix", which the next
                ' step waits for.
                TextBox1.Text = My.Settings.PhotonServer & "/pages/chartdata.aspx?id=1665&d=" & TextBox11.Text & "&m=" & TextBox4.Text & "&y=" & TextBox5.Text & "&LoggerID=00001665&lang=1&group=min&chartTitle=TV_Vital_Solaranlage_QuameLix;_"
                Navigate(TextBox1.Text)
                Status = "Minutenwerte: IxreVo: Wertetabelle stop"
                TextBox2.Text = Status
            ElseIf Status = "Minutenwerte: IxreVo: Wertetabelle stop" Then
                If WebBrowser1.DocumentText.Contains("Chart hier einbinden") Then
                    Status = "Minutenwerte: IxreVo: Wertetabelle stop"
                ElseIf WebBrowser1.DocumentText.Contains("QuameLix") Then
                    Status = "Minutenwerte: V Vital: Wertetabelle"
                    TextBox2.Text = Status
                    ' Per-minute file for id 1665, e.g. 1665_2011_2_15_min.txt.
                    TextBox1.Text = My.Settings.PhotonServer & "/WebCharts/1665_" & TextBox5.Text & "_" & TextBox4.Text & "_" & TextBox11.Text & "_min.txt"
                    Navigate(TextBox1.Text)
                    Status = "Minutenwerte: IxreVo: Datenabruf"
                    TextBox2.Text = Status
                End If
            ElseIf Status = "Minutenwerte: IxreVo: Datenabruf" Then
                Daten = WebBrowser1.Document.All(0).OuterHtml
                ' Third and last per-minute file of the run.
                File = My.Computer.FileSystem.OpenTextFileWriter(TextBox3.Text & "1665_" & TextBox5.Text & "_" & TextBox4.Text & "_" & TextBox11.Text & "_min.txt", False)
                File.Write(Daten)
                File.Close()
                TextBox2.Text = Daten
                TextBox1.Text = My.Settings.PhotonServer & "/pages/status.aspx?lang=1"
                Navigate(TextBox1.Text)
                Status = "Minutenwerte: IxreVo: Abmelden vorbereiten"
                TextBox2.Text = Status
            ElseIf Status = "Minutenwerte: IxreVo: Abmelden vorbereiten" Then
                Dim LogOut As HtmlElement = WebBrowser1.Document.All.Item("userLogin_btnLogout")
                ' The logout click starts a load, and the Status set below lets that load finish
                ' the run.
                LogOut.InvokeMember("click")
                Status = "Minutenwerte: IxreVo: Abgemeldet" & Chr(13) & Chr(10) & "Datendownload erfolgreich."
                ' The later assignment is the one the next ElseIf test matches.
                Status = "Minutenwerte: Datendownload erfolgreich."
            ElseIf Status = "Minutenwerte: Datendownload erfolgreich." Then
                ' Reloads the URL still in TextBox1. WebStatus becomes Idle in the same step, so
                ' the load started here is not handled.
                Navigate(TextBox1.Text)
                Status = "Minutenwerte: Abmelden gesamt erfolgreich."
                WebStatus = "Idle"
                TextBox2.Text = Status
                ' The chart refresh runs after all three per-minute files have been saved.
                Grafikaktualisierung()
                Button3.Enabled = True
                Button7.Enabled = True
                Button10.Enabled = True
                Button11.Enabled = True
                TextBox11.Enabled = True
                ' Records when the run finished, as local time text.
                Label11.Text = Now.ToString
                If Label1.Text = "Daten aktuell" Then
                    BalloonAnzeigen()
                End If
            End If
            #End Region
        End If
    End Sub
End Class
