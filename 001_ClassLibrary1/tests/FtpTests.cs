/*
 * xUnit tests for the FTP class against a real pyftpdlib server. All tests of FtpTests share one
 * FtpServer through IClassFixture. That fixture picks a free loopback port, starts python3 serving
 * a fresh temp folder as user/pass with write access, and waits until the port accepts
 * connections. On dispose it kills the process and deletes the folder. Each test wraps its library
 * call in Boxed, which closes the message boxes the call shows. It then checks the result against
 * files written or read directly in that folder, bypassing FTP.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using ClassLibrary1;
using Xunit;

// Runs pyftpdlib on a free loopback port with a temp root folder for the test class.
public sealed class FtpServer : IDisposable
{
    public readonly string Root = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
    public readonly string Address;
    readonly Process proc;

    public FtpServer()
    {
        Directory.CreateDirectory(Root);
        // Binding port 0 makes the OS pick a free port, which is read and then released for the
        // server to bind.
        var l = new TcpListener(IPAddress.Loopback, 0); l.Start();
        int port = ((IPEndPoint)l.LocalEndpoint).Port; l.Stop();
        Address = "127.0.0.1:" + port;
        proc = Process.Start(new ProcessStartInfo("/usr/bin/python3",
            $"-m pyftpdlib -i 127.0.0.1 -p {port} -w -d \"{Root}\" -u user -P pass")
            { UseShellExecute = false, RedirectStandardError = true });
        // Stderr is redirected, so it is drained and discarded here to keep the server from
        // blocking on a full pipe.
        proc.ErrorDataReceived += (s, e) => { }; proc.BeginErrorReadLine();
        // Retries a TCP connect every 100 ms; once i reaches 100 (the 101st failure) the filter
        // stops catching and the SocketException fails the fixture.
        for (int i = 0; ; i++)
            try { new TcpClient("127.0.0.1", port).Close(); break; }
            catch (SocketException) when (i < 100) { System.Threading.Thread.Sleep(100); }
    }

    public void Dispose() { proc.Kill(); proc.WaitForExit(); Directory.Delete(Root, true); }
}

public class FtpTests : IClassFixture<FtpServer>
{
    readonly FtpServer srv;
    readonly FTP ftp;
    /// <summary>
    /// Count of forms closed by Boxed's timer; xUnit makes a new instance for each test, so each
    /// test starts at 0.
    /// </summary>
    int closed;

    public FtpTests(FtpServer s) { srv = s; ftp = new FTP(s.Address, "user", "pass"); }

    // The library shows message boxes; a timer on this (the showing) thread closes them.
    T Boxed<T>(Func<T> call)
    {
        // The timer is disposed once call returns, so it only closes forms shown during this call;
        // its ticks run while the call pumps messages, as a modal box does.
        using (var t = new Timer { Interval = 100 })
        {
            t.Tick += (s, e) => { foreach (var f in Application.OpenForms.Cast<Form>().ToArray()) { f.Close(); closed++; } };
            t.Start();
            return call();
        }
    }

    string OnServer(string name) => Path.Combine(srv.Root, name);
    /// <summary>
    /// 3000 bytes counting 0 to 255 and wrapping, so every byte value makes the round trip.
    /// </summary>
    static byte[] Data => Enumerable.Range(0, 3000).Select(i => (byte)i).ToArray();

    [Fact]
    public void Upload_PutsBytesOnServer()
    {
        string local = Path.GetTempFileName();
        File.WriteAllBytes(local, Data);
        Assert.True(Boxed(() => ftp.Upload(local, "up.bin")));
        Assert.Equal(Data, File.ReadAllBytes(OnServer("up.bin")));
        File.Delete(local);
    }

    [Fact]
    public void Upload_MissingLocalFile_FalseAfterErrorBox()
    {
        Assert.False(Boxed(() => ftp.Upload(OnServer("none.txt"), "none.txt")));
        // Exactly one form, the error box, was shown and closed.
        Assert.Equal(1, closed);
    }

    [Fact]
    public void Dir_ListsUploadedFilesByMode()
    {
        string local = Path.GetTempFileName();
        // The folder is made directly in the server root so that the listing also holds a
        // directory.
        Directory.CreateDirectory(OnServer("d/sub"));
        foreach (var n in new[] { "a.txt", "b.dat", "readme" })
            Assert.True(Boxed(() => ftp.Upload(local, "d/" + n)));
        // Dir returns names joined by ';', and ordinal sorting makes the checks independent of
        // listing order. The expected leading ';' is an empty element, which sorts first. As the
        // asserts show, mode 1 gives all entries, mode 2 the names with an extension, and mode 3
        // the extensionless file and the folder.
        Func<int, string> dir = m => string.Join(";", Boxed(() => ftp.Dir("d", m)).Split(';').OrderBy(x => x, StringComparer.Ordinal));
        Assert.Equal(";a.txt;b.dat;readme;sub", dir(1));
        Assert.Equal(";a.txt;b.dat", dir(2));
        Assert.Equal(";readme;sub", dir(3));
        File.Delete(local);
    }

    [Fact]
    public void Download_GetsBytesBack()
    {
        File.WriteAllBytes(OnServer("down.bin"), Data);
        string local = Path.GetTempFileName();
        Assert.True(Boxed(() => ftp.Download("down.bin", local)));
        Assert.Equal(Data, File.ReadAllBytes(local));
        File.Delete(local);
    }

    [Fact]
    public void Del_RemovesFile()
    {
        File.WriteAllText(OnServer("del.txt"), "x");
        Assert.True(Boxed(() => ftp.Del("del.txt")));
        Assert.False(File.Exists(OnServer("del.txt")));
    }

    [Fact]
    public void Del_MissingFile_False() => Assert.False(Boxed(() => ftp.Del("missing.txt")));
}
