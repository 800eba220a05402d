Imports System.Diagnostics
Imports System.Net.Sockets
Imports System.Windows.Forms
Imports Einstellungen = _2011_02_25_SelteLio_Webseite_auslesen.My.MySettings

' Die Stand-ins aus stubs/ (Portal, Logger) und ein FTP-Server laufen auf Loopback, solange die Tests laufen.
Public Class StandIns
    Implements IDisposable

    ''' <summary>
    ''' These are set in the constructor and read by Programm.Starten to point the settings at the
    ''' servers.
    ''' </summary>
    Public Shared PortalPort, FtpPort As Integer
    Public Shared ReadOnly FtpOrdner As String = Programm.NeuerOrdner()
    Public Const Logger As String = "127.0.0.3"
    Private ReadOnly prozesse As New List(Of Process)

    Public Sub New()
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        ' Climbs parent folders until one contains stubs. The trailing "/" is trimmed so that
        ' GetDirectoryName goes up a level instead of only dropping the slash.
        Do Until Directory.Exists(Path.Combine(root, "stubs"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        PortalPort = FreierPort()
        FtpPort = FreierPort()
        Starten(Path.Combine(root, "stubs/portal.py") & " --port " & PortalPort, PortalPort, "127.0.0.1")
        ' The logger gets its own loopback address so it can use port 80, because Programm.Starten
        ' passes LoggerHome and LoggerPellarex only this address, with no port.
        Starten(Path.Combine(root, "stubs/logger.py") & " --host " & Logger & " --port 80", 80, Logger)
        Starten("-m pyftpdlib -i 127.0.0.1 -p " & FtpPort & " -w -d " & FtpOrdner & " -u <ftp-user> -P <ftp-password>", FtpPort, "127.0.0.1")
    End Sub

    Private Sub Starten(ByVal args As String, ByVal port As Integer, ByVal host As String)
        ' Standard error is redirected and read asynchronously, so a full pipe cannot block the
        ' child process.
        prozesse.Add(Process.Start(New ProcessStartInfo("/usr/bin/python3", args) With {.UseShellExecute = False, .RedirectStandardError = True}))
        prozesse.Last.BeginErrorReadLine()
        ' Polls until a TCP connection succeeds, for at most 10 seconds.
        Programm.Warten(Function()
                            Try
                                Using c As New TcpClient(host, port)
                                End Using
                                Return True
                            Catch
                                Return False
                            End Try
                        End Function, 10)
    End Sub

    Private Shared Function FreierPort() As Integer
        ' Binding to port 0 lets the OS choose a free port, which is read back before the listener
        ' is released.
        Dim l As New TcpListener(Net.IPAddress.Loopback, 0)
        l.Start()
        FreierPort = CType(l.LocalEndpoint, Net.IPEndPoint).Port
        l.Stop()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Kills each server process when the collection fixture is disposed.
        For Each p In prozesse
            p.Kill()
        Next
    End Sub
End Class

' Grundlage der Testklassen: ein Programm je Test, danach geschlossen.
Public MustInherit Class ProgrammTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit builds a new test class instance for every test, so each test gets a fresh Programm
    ''' and data folder.
    ''' </summary>
    Protected ReadOnly p As New Programm
    Protected ReadOnly g As Date = Programm.Gestern

    Public Sub Dispose() Implements IDisposable.Dispose
        p.Dispose()
    End Sub
End Class

''' <summary>
''' StandIns is created once for all classes in this collection and disposed after them, and xUnit
''' runs tests in one collection one after another.
''' </summary>
<CollectionDefinition("Programm")>
Public Class ProgrammSammlung
    Implements ICollectionFixture(Of StandIns)
End Class

' Startet Form1 wie das Programm, mit Einstellungen, die nur auf diesen Rechner zeigen, und schließt Meldungsfenster.
Public Class Programm
    Implements IDisposable

    ''' <summary>
    ''' Ends in "/" because callers append file names directly, as in Daten &amp; name.
    ''' </summary>
    Public Daten As String = NeuerOrdner() & "/"
    Public F As Form1
    Public Meldungen As Integer
    ''' <summary>
    ''' A WithEvents Windows Forms timer ticks only while messages are pumped, for example inside
    ''' Warten.
    ''' </summary>
    Private WithEvents Schliesser As New Timer With {.Interval = 100}
    Public Shared ReadOnly Gestern As Date = Today.AddDays(-1)

    Public Shared Function NeuerOrdner() As String
        NeuerOrdner = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(NeuerOrdner)
    End Function

    ''' <summary>
    ''' Default settings are written and saved before Form1 is built. A Nothing speicherort falls
    ''' back to Daten.
    ''' </summary>
    Public Sub Starten(Optional ByVal standort As String = "unbekannt", Optional ByVal speicherort As String = Nothing)
        Dim s As Einstellungen = Einstellungen.Default
        s.Speicherort = If(speicherort, Daten)
        s.Standort = standort
        s.LoggerHome = StandIns.Logger
        s.LoggerPellarex = StandIns.Logger
        s.PhotonServer = "http://127.0.0.1:" & StandIns.PortalPort
        s.FtpServer = "127.0.0.1:" & StandIns.FtpPort
        s.Aktualisierung = False
        s.UploadHomeNachSonnenertrag = False
        s.MinimiertStarten = False
        s.Save()
        Schliesser.Start()
        F = New Form1
        F.Show()
        Application.DoEvents()
    End Sub

    Private Sub Schliesser_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Schliesser.Tick
        ' ToList takes a snapshot, because closing a form changes OpenForms during the loop.
        For Each fenster As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not TypeOf fenster Is Form1 Then
                fenster.Close()
                Meldungen += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Pumps messages every 20 ms so that form events and timers run on this thread, and returns
    ''' False when the time runs out instead of throwing.
    ''' </summary>
    Public Shared Function Warten(ByVal bedingung As Func(Of Boolean), Optional ByVal sekunden As Integer = 30) As Boolean
        Dim ende As Date = Now.AddSeconds(sekunden)
        Do Until bedingung()
            If Now > ende Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    ' Speichert eine Tabelle so, wie die Download-Schritte sie ablegen: den Text im Markup des Browsers.
    Public Sub Tabelle(ByVal name As String, ByVal zeilen As IEnumerable(Of String))
        File.WriteAllText(Daten & name, "<html><head></head><body><pre>" & String.Join(vbLf, zeilen) & vbLf & "</pre></body></html>")
    End Sub

    ' Tagestabelle: Tag d hat den Wert wert(d); 0 heißt keine Zeile.
    Public Sub Tage(ByVal id As String, ByVal d As Date, ByVal wert As Func(Of Integer, Double))
        ' For example, wert(t) = If(t <= 14, 5, 0) writes the rows "1;5.000" to "14;5.000".
        ' Invariant culture keeps "." as the decimal separator.
        Tabelle(id & "_" & d.Year & "_" & d.Month & "_0_t.txt", From t In Enumerable.Range(1, Date.DaysInMonth(d.Year, d.Month)) Where wert(t) > 0 Select t & ";" & wert(t).ToString("0.000", Globalization.CultureInfo.InvariantCulture))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If F IsNot Nothing AndAlso Not F.IsDisposed Then F.Close()
        ' Close gibt unter Mono nicht jedes Formular frei; sonst entfernt erst der Finalizer das Symbol im Infobereich, beim Beenden.
        If F IsNot Nothing Then
            F.NotifyIcon1.Dispose()
            F.Dispose()
        End If
        Schliesser.Stop()
        ' Removes Korrekturwerte.txt beside the executable so it does not carry over into the next
        ' test.
        If File.Exists(Korrekturdatei) Then File.Delete(Korrekturdatei)
    End Sub

    Public Shared ReadOnly Property Korrekturdatei As String
        Get
            Return Path.Combine(Application.StartupPath, "Korrekturwerte.txt")
        End Get
    End Property
End Class
