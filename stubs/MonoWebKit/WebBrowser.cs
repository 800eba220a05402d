// mono-webkit engine: a stand-in browser engine for Mono's WebBrowser; loads pages over HTTP, no JavaScript.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using HtmlAgilityPack;
using Mono.WebBrowser;
using Mono.WebBrowser.DOM;

namespace Mono.WebKit
{
#pragma warning disable 67 // events Mono's control subscribes to but this engine never raises
    // Mono.WebBrowser.Manager creates this class when MONO_BROWSER_ENGINE=webkit. Go() and form
    // submits fetch in the background; LoadStarted, LoadCommited and LoadFinished are then raised
    // on the UI thread, always after the call that started the load has returned.
    public class WebBrowser : IWebBrowser, INavigation
    {
        readonly CookieContainer jar = new CookieContainer(); // one for the engine's lifetime
        System.Windows.Forms.Control ui;
        Page doc;
        int seq; // only the newest load is shown

        public bool Load(IntPtr handle, int width, int height)
        {
            ui = System.Windows.Forms.Control.FromHandle(handle);
            if (ui == null) { ui = new System.Windows.Forms.Control(); var h = ui.Handle; }
            return true;
        }

        public void Go(string url) => Start(url, null);
        public void Go(string url, LoadFlags flags) => Go(url);

        internal void Start(string url, byte[] post)
        {
            int my = Interlocked.Increment(ref seq);
            var target = ui;
            ThreadPool.QueueUserWorkItem(_ => {
                var page = Fetch(url, post);
                try { target.BeginInvoke((Action)(() => Show(my, page))); } catch { } // control gone
            });
        }

        void Show(int my, Page page)
        {
            if (my != seq) return;
            var started = new LoadStartedEventArgs(page.Url, "");
            LoadStarted?.Invoke(this, started);
            if (started.Cancel) return;
            doc = page;
            LoadCommited?.Invoke(this, new LoadCommitedEventArgs(page.Url));
            LoadFinished?.Invoke(this, new LoadFinishedEventArgs(page.Url));
        }

        Page Fetch(string url, byte[] post)
        {
            string final = url, type = "", text;
            Encoding enc = new UTF8Encoding(false);
            try
            {
                byte[] data = new byte[0];
                if (!url.StartsWith("about:", StringComparison.OrdinalIgnoreCase))
                {
                    var rq = WebRequest.Create(url);
                    if (rq is HttpWebRequest h) { h.CookieContainer = jar; h.AllowAutoRedirect = true; h.UserAgent = "Mozilla/5.0 (compatible; mono-webkit stand-in)"; }
                    if (post != null)
                    {
                        rq.Method = "POST";
                        rq.ContentType = "application/x-www-form-urlencoded";
                        using (var s = rq.GetRequestStream()) s.Write(post, 0, post.Length);
                    }
                    WebResponse rs;
                    try { rs = rq.GetResponse(); }
                    catch (WebException e) when (e.Response != null) { rs = e.Response; } // error pages are pages too
                    using (rs)
                    using (var ms = new MemoryStream())
                    {
                        rs.GetResponseStream().CopyTo(ms);
                        data = ms.ToArray();
                        final = rs.ResponseUri.AbsoluteUri;
                        type = rs.ContentType ?? "";
                    }
                }
                var m = Regex.Match(type, @"charset=[""']?([\w.:-]+)", RegexOptions.IgnoreCase);
                if (!m.Success)
                    m = Regex.Match(Encoding.ASCII.GetString(data, 0, Math.Min(data.Length, 2048)), @"<meta[^>]+charset=[""']?([\w.:-]+)", RegexOptions.IgnoreCase);
                try { if (m.Success) enc = Encoding.GetEncoding(m.Groups[1].Value); } catch (ArgumentException) { }
                text = new StreamReader(new MemoryStream(data), enc, true).ReadToEnd();
            }
            catch (System.Exception e) { text = e.Message; type = "text/plain"; }
            if (type.StartsWith("text/plain", StringComparison.OrdinalIgnoreCase))
                text = "<html><head></head><body><pre>" + Node.Esc(text, false) + "</pre></body></html>";
            return new Page(this, final, text, enc);
        }

        // HtmlElement.InvokeMember("click") only tells the document "click()", not which element:
        // submit the page's first form with the current value attributes of its named inputs.
        internal void Submit(Page d)
        {
            var form = d.H.DocumentNode.Descendants("form").FirstOrDefault();
            if (form == null) return;
            var inputs = form.Descendants("input").ToList();
            int submits = inputs.Count(i => Type(i) == "submit");
            var fields = new List<string>();
            foreach (var i in inputs)
            {
                string name = Node.Attr(i, "name"), t = Type(i);
                if (name == "" || t == "submit" && submits != 1 || t == "button" || t == "reset" || t == "image" || t == "file"
                    || (t == "checkbox" || t == "radio") && i.Attributes["checked"] == null) continue;
                fields.Add(WebUtility.UrlEncode(name) + "=" + WebUtility.UrlEncode(Node.Attr(i, "value")));
            }
            string query = string.Join("&", fields), action = Node.Attr(form, "action");
            var target = new Uri(new Uri(d.Url), action == "" ? d.Url : action);
            if (Node.Attr(form, "method").Equals("post", StringComparison.OrdinalIgnoreCase))
                Start(target.AbsoluteUri, Encoding.UTF8.GetBytes(query));
            else
                Start(target.GetLeftPart(UriPartial.Path) + "?" + query, null);
        }

        static string Type(HtmlNode i) => Node.Attr(i, "type").ToLowerInvariant();

        public IDocument Document => doc;
        public INavigation Navigation => this;
        public bool Initialized => true;
        public IWindow Window => null;
        /// <summary>
        /// Offline is only stored; Fetch never reads it.
        /// </summary>
        public bool Offline { get; set; }
        public void Shutdown() => Interlocked.Increment(ref seq);
        public void FocusIn(FocusOption focus) { }
        public void FocusOut() { }
        public void Activate() { }
        public void Deactivate() { }
        public void Resize(int width, int height) { }
        /// <summary>
        /// The Render overloads discard their input here, so nothing given as bytes or a string
        /// becomes the document, as it would in a browser engine.
        /// </summary>
        public void Render(byte[] data) { }
        public void Render(string html) { }
        public void Render(string html, string uri, string contentType) { }
        /// <summary>
        /// No script runs here; a browser engine would execute it in the page.
        /// </summary>
        public void ExecuteScript(string script) { }

        // INavigation: no history.
        public bool CanGoBack => false;
        public bool CanGoForward => false;
        public bool Back() => false;
        public bool Forward() => false;
        public void Home() { }
        /// <summary>
        /// Home and both Reload overloads do nothing here, whereas a browser goes to its home page
        /// or fetches the current page again.
        /// </summary>
        public void Reload() { }
        public void Reload(ReloadOption option) { }
        public void Stop() => Interlocked.Increment(ref seq);
        public void Go(int offset) { }
        public void Go(int offset, bool relative) { }
        public int HistoryCount => 0;

        public event NodeEventHandler KeyDown, KeyPress, KeyUp, MouseClick, MouseDoubleClick, MouseDown, MouseEnter, MouseLeave, MouseMove, MouseUp;
        public event EventHandler Focus;
        public event CreateNewWindowEventHandler CreateNewWindow;
        public event AlertEventHandler Alert;
        public event LoadStartedEventHandler LoadStarted;
        public event LoadCommitedEventHandler LoadCommited;
        public event ProgressChangedEventHandler ProgressChanged;
        public event LoadFinishedEventHandler LoadFinished;
        public event StatusChangedEventHandler StatusChanged;
        public event SecurityChangedEventHandler SecurityChanged;
        public event ContextMenuEventHandler ContextMenuShown;
        public event NavigationRequestedEventHandler NavigationRequested;
    }
}
