// mono-webkit DOM: a stand-in browser engine for Mono's WebBrowser; loads pages over HTTP, no JavaScript. HtmlAgilityPack parses.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using HtmlAgilityPack;
using Mono.WebBrowser.DOM;

namespace Mono.WebKit
{
#pragma warning disable 67 // DOM events are never raised: no scripts, no input
    // A node of the parsed page. Wrappers are made afresh on each access; they are equal when
    // they wrap the same HtmlAgilityPack node, as HtmlElement's == expects.
    public class Node : INode
    {
        internal Page D;
        internal HtmlNode N;
        internal Node(Page d, HtmlNode n) { D = d; N = n; }

        internal static string Attr(HtmlNode n, string name) => HtmlEntity.DeEntitize(n.GetAttributeValue(name.ToLowerInvariant(), ""));
        internal static string Esc(string s, bool quotes) { s = s.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;"); return quotes ? s.Replace("\"", "&quot;") : s; }

        public override bool Equals(object o) => o is Node other && other.N == N;
        public override int GetHashCode() => N?.GetHashCode() ?? 0;
        public IDocument Owner => D;
        public NodeType Type => N.NodeType == HtmlNodeType.Element ? NodeType.Element : N.NodeType == HtmlNodeType.Document ? NodeType.Document
            : N.NodeType == HtmlNodeType.Comment ? NodeType.Comment : NodeType.Text;
        public string LocalName => N.Name;
        /// <summary>
        /// Tree navigation, attributes and node edits give null or do nothing here, and Value reads
        /// null and drops writes; a browser DOM returns the neighbouring nodes and applies the
        /// changes.
        /// </summary>
        public IAttributeCollection Attributes => null;
        public INodeList ChildNodes => null;
        public INode FirstChild => null;
        public INode LastChild => null;
        public INode Next => null;
        public INode Parent => null;
        public INode Previous => null;
        public string Value { get => null; set { } }
        public IntPtr AccessibleObject => IntPtr.Zero;
        public INode InsertBefore(INode newChild, INode refChild) => null;
        public INode ReplaceChild(INode newChild, INode oldChild) => null;
        public INode RemoveChild(INode child) => null;
        public INode AppendChild(INode child) => null;
        public void FireEvent(string name) { }
        public void AttachEventHandler(string name, EventHandler handler) { }
        public void DetachEventHandler(string name, EventHandler handler) { }
        public void AttachEventHandler(string name, Delegate handler) { }
        public void DetachEventHandler(string name, Delegate handler) { }
        public event NodeEventHandler Click, DoubleClick, KeyDown, KeyPress, KeyUp, MouseDown, MouseEnter, MouseLeave, MouseMove, MouseOver, MouseUp, OnFocus, OnBlur;
    }

    public class Element : Node, IElement
    {
        internal Element(Page d, HtmlNode n) : base(d, n) { }

        // As in IE, the html element's All starts with the html element itself.
        public IElementCollection All => Coll.Of(D, N == D.Root ? N.DescendantsAndSelf() : N.Descendants());
        public IElementCollection Children => Coll.Of(D, N.ChildNodes);
        public IElementCollection GetElementsByTagName(string tag) => Coll.Of(D, N.Descendants(tag.ToLowerInvariant()));
        public string GetAttribute(string name) => Attr(N, name); // "" when missing, as Gecko: HtmlElementCollection[id] calls .Equals on it
        public void SetAttribute(string name, string value) => N.SetAttributeValue(name.ToLowerInvariant(), Esc(value ?? "", true));
        public bool HasAttribute(string name) => N.Attributes[name.ToLowerInvariant()] != null;
        public string TagName => N.Name.ToUpperInvariant();
        /// <summary>
        /// Assigning OuterHTML, InnerHTML, InnerText, OuterText, Style or Disabled is ignored here,
        /// whereas a browser DOM rewrites the element.
        /// </summary>
        public string OuterHTML { get => N.OuterHtml; set { } }
        public string InnerHTML { get => N.InnerHtml; set { } }
        public string InnerText { get => HtmlEntity.DeEntitize(N.InnerText); set { } }
        public string OuterText { get => InnerText; set { } }
        public string Style { get => Attr(N, "style"); set { } }
        public int TabIndex { get; set; }
        public bool Disabled { get => HasAttribute("disabled"); set { } }
        /// <summary>
        /// Sizes and offsets are always 0 here because nothing is laid out; a rendering engine
        /// reports measured pixels.
        /// </summary>
        public int ClientWidth => 0;
        public int ClientHeight => 0;
        public int ScrollHeight => 0;
        public int ScrollWidth => 0;
        public int ScrollLeft { get; set; }
        public int ScrollTop { get; set; }
        public int OffsetHeight => 0;
        public int OffsetWidth => 0;
        public int OffsetLeft => 0;
        public int OffsetTop => 0;
        public IElement OffsetParent => null;
        public System.IO.Stream ContentStream => null;
        public IElement AppendChild(IElement child) => null;
        public void Blur() { }
        public void Focus() { }
        public void ScrollIntoView(bool alignWithTop) { }
    }

    public class Page : Node, IDocument
    {
        internal HtmlDocument H = new HtmlDocument();
        internal HtmlNode Root;
        readonly WebBrowser engine;
        readonly string url;

        internal Page(WebBrowser engine, string url, string html, Encoding enc) : base(null, null)
        {
            this.engine = engine; this.url = url; Charset = enc.WebName;
            H.LoadHtml(html);
            Root = H.DocumentNode.Element("html");
            if (Root == null) { H.LoadHtml("<html><head></head><body>" + html + "</body></html>"); Root = H.DocumentNode.Element("html"); }
            D = this; N = H.DocumentNode;
        }

        public string Url => url;
        public string Title { get => HtmlEntity.DeEntitize(H.DocumentNode.Descendants("title").FirstOrDefault()?.InnerText ?? "").Trim(); set { } }
        public IElement DocumentElement => new Element(this, Root);
        public IElement Body => Root.Element("body") is HtmlNode b ? new Element(this, b) : null;
        public IElement GetElementById(string id) => H.GetElementbyId(id) is HtmlNode n ? new Element(this, n) : null;
        public IElementCollection GetElementsByTagName(string tag) => Coll.Of(this, N.Descendants(tag.ToLowerInvariant()));
        public IElementCollection Forms => GetElementsByTagName("form");
        public IElementCollection Images => GetElementsByTagName("img");
        public IElementCollection Links => GetElementsByTagName("a");
        public IElementCollection Anchors => GetElementsByTagName("a");
        public IElementCollection Applets => GetElementsByTagName("applet");

        // HtmlElement.InvokeMember("click") arrives here as "eval ('click()');". Other scripts do nothing.
        public string InvokeScript(string script)
        {
            // Any script containing 'click()' submits the first form whatever element was meant;
            // all other script text is ignored, unlike a browser, which runs it.
            if (script.Contains("'click()'")) engine.Submit(this);
            return null;
        }

        public string Charset { get; set; }
        public string Cookie { get; set; }
        public string ActiveLinkColor { get; set; }
        public string Background { get; set; }
        public string BackColor { get; set; }
        public string ForeColor { get; set; }
        public string LinkColor { get; set; }
        public string VisitedLinkColor { get; set; }
        public string Domain => null;
        public IElement Active => null;
        public IDocumentType DocType => null;
        public IDOMImplementation Implementation => null;
        public IStylesheetList Stylesheets => null;
        public IWindow Window => null;
        public IAttribute CreateAttribute(string name) => null;
        /// <summary>
        /// No element can be created, located or written here: these give null or do nothing, while
        /// a browser document builds, hit-tests or inserts content.
        /// </summary>
        public IElement CreateElement(string tag) => null;
        public IElement GetElement(int x, int y) => null;
        public void Write(string text) { }
        public event EventHandler LoadStopped;
    }

    // Mono's HtmlElementCollection enumerates this; the IElementCollection/INodeList indexers read the same list.
    public class Coll : ArrayList, IElementCollection
    {
        internal static Coll Of(Page d, IEnumerable<HtmlNode> nodes)
        {
            var c = new Coll();
            foreach (var n in nodes) if (n.NodeType == HtmlNodeType.Element) c.Add(new Element(d, n));
            return c;
        }
        IElement IElementCollection.this[int i] { get => (IElement)this[i]; set => this[i] = value; }
        INode INodeList.this[int i] { get => (INode)this[i]; set => this[i] = value; }
    }
}
