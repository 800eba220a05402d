/*
 * Uploads a temp file to the FTP server named on the command line, then lists, downloads it back
 * to a second file and deletes it, printing each result, and finally removes both local files. A
 * timer closes open forms every 300 ms so that the library's message boxes don't wait for a click.
 */
using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ClassLibrary1;

// Usage: mono FtpExample.exe SERVER USER PASSWORD   (SERVER like 127.0.0.1:2121)
static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        if (args.Length != 3) { Console.WriteLine("usage: FtpExample.exe SERVER USER PASSWORD"); return 2; }

        // The library shows message boxes (Dir always, errors too); close them from this thread.
        var closer = new Timer { Interval = 300 };
        // ToArray copies OpenForms first, since closing a form removes it from that list.
        closer.Tick += (s, e) => { foreach (Form f in Application.OpenForms.Cast<Form>().ToArray()) f.Close(); };
        closer.Start();

        var ftp = new FTP(args[0], args[1], args[2]);
        string local = Path.GetTempFileName(), back = local + ".back";
        File.WriteAllText(local, "Hello FTP");

        Console.WriteLine("Upload:   " + ftp.Upload(local, "example.txt"));
        Console.WriteLine("Dir:      " + ftp.Dir("", 2));
        bool got = ftp.Download("example.txt", back);
        Console.WriteLine("Download: " + got + (got ? " \"" + File.ReadAllText(back) + "\"" : ""));
        Console.WriteLine("Del:      " + ftp.Del("example.txt"));

        File.Delete(local); File.Delete(back);
        return 0;
    }
}
