// Stand-in for a browser engine of Mono's WinForms WebBrowser. Mono's own engine needs libgluezilla and xulrunner,
// which no package serves here; Mono.WebBrowser.Manager loads this one instead, by the assembly name mono-webkit and
// the class Mono.WebKit.WebBrowser, when MONO_BROWSER_ENGINE=webkit. A plain stand-in: no rendering, no script, no
// DOM. Navigation.Go(url) fetches the page (following redirects) and raises LoadStarted, LoadCommited and
// LoadFinished with the final address, so that WebBrowser's Navigating, Navigated and DocumentCompleted fire, its
// Url is that address and its DocumentText the page's text. Everything else is inert.
using System;
using System.IO;
using System.Net;
using Mono.WebBrowser;
using Mono.WebBrowser.DOM;

namespace Mono.WebKit
{
    public class WebBrowser : IWebBrowser, INavigation
    {
        Page page;

        public bool Load(IntPtr handle, int width, int height) => true;

        /// <summary>
        /// Fetches the page synchronously on the caller's thread and raises LoadStarted,
        /// LoadCommited and LoadFinished before returning, whereas a browser engine loads in the
        /// background and raises them as the load goes on.
        /// </summary>
        public void Go(string url)
        {
            LoadStarted?.Invoke(this, new LoadStartedEventArgs(url, ""));
            page = new Page(url, "");
            try { Read(WebRequest.Create(url).GetResponse()); }
            catch (WebException ex) when (ex.Response != null) { Read(ex.Response); } // the server's error page
            catch { } // nothing fetched (about:blank, no server): an empty page
            LoadCommited?.Invoke(this, new LoadCommitedEventArgs(page.Url));
            LoadFinished?.Invoke(this, new LoadFinishedEventArgs(page.Url));
        }

        void Read(WebResponse response)
        {
            using (response)
            using (var reader = new StreamReader(response.GetResponseStream()))
                page = new Page(response.ResponseUri.AbsoluteUri, reader.ReadToEnd());
        }

        public IDocument Document => page;
        public INavigation Navigation => this;

        public bool Initialized => false;
        public bool Offline { get; set; }
        public IWindow Window => null;
        public void Activate() { }
        public void Deactivate() { }
        public void ExecuteScript(string script) { }
        public void FocusIn(FocusOption focus) { }
        public void FocusOut() { }
        public void Render(byte[] data) { }
        public void Render(string html) { }
        public void Render(string html, string uri, string contentType) { }
        public void Resize(int width, int height) { }
        public void Shutdown() { }
        public event AlertEventHandler Alert;
        public event ContextMenuEventHandler ContextMenuShown;
        public event CreateNewWindowEventHandler CreateNewWindow;
        public event EventHandler Focus;
        public event NodeEventHandler KeyDown, KeyPress, KeyUp, MouseClick, MouseDoubleClick, MouseDown, MouseEnter, MouseLeave, MouseMove, MouseUp;
        public event LoadStartedEventHandler LoadStarted;
        public event LoadCommitedEventHandler LoadCommited;
        public event LoadFinishedEventHandler LoadFinished;
        public event NavigationRequestedEventHandler NavigationRequested;
        public event ProgressChangedEventHandler ProgressChanged;
        public event SecurityChangedEventHandler SecurityChanged;
        public event StatusChangedEventHandler StatusChanged;

        public bool Back() => false;
        public bool Forward() => false;
        public void Go(int index) { }
        public void Go(int index, bool relative) { }
        /// <summary>
        /// This overload ignores its address and flags and raises no events, so only Go(string)
        /// navigates, whereas a browser engine loads the address with the flags applied.
        /// </summary>
        public void Go(string url, LoadFlags flags) { }
        public void Home() { }
        /// <summary>
        /// Reload neither fetches the page again nor raises any events, where a browser engine
        /// reloads the current page.
        /// </summary>
        public void Reload() { }
        public void Reload(ReloadOption option) { }
        public void Stop() { }
        public bool CanGoBack => false;
        public bool CanGoForward => false;
        public int HistoryCount => 0;
    }

    /// <summary>The page fetched: its address and its text; it is its own document element. The rest is inert.</summary>
    class Page : IDocument, IElement
    {
        public Page(string url, string text) { Url = url; OuterHTML = text; }

        public string Url { get; }
        /// <summary>
        /// OuterHTML holds the response text exactly as fetched, not a serialization of a parsed
        /// document, and InnerHTML and InnerText are plain stored values unrelated to it, whereas
        /// in a browser all of them come from the document tree.
        /// </summary>
        public string OuterHTML { get; set; }
        public IElement DocumentElement => this;

        public IAttribute CreateAttribute(string name) => null;
        public IElement CreateElement(string tagName) => null;
        public IElement GetElement(int x, int y) => null;
        public IElement GetElementById(string id) => null;
        public IElementCollection GetElementsByTagName(string id) => null;
        public string InvokeScript(string script) => null;
        public void Write(string text) { }
        public IElement Active => null;
        public string ActiveLinkColor { get; set; }
        public IElementCollection Anchors => null;
        public IElementCollection Applets => null;
        public string BackColor { get; set; }
        public string Background { get; set; }
        public IElement Body => null;
        public string Charset { get; set; }
        public string Cookie { get; set; }
        public IDocumentType DocType => null;
        public string Domain => null;
        public string ForeColor { get; set; }
        public IElementCollection Forms => null;
        public IElementCollection Images => null;
        public IDOMImplementation Implementation => null;
        public string LinkColor { get; set; }
        public IElementCollection Links => null;
        public IStylesheetList Stylesheets => null;
        public string Title { get; set; }
        public string VisitedLinkColor { get; set; }
        public IWindow Window => null;
        public event EventHandler LoadStopped;

        public IElement AppendChild(IElement child) => null;
        public void Blur() { }
        public void Focus() { }
        public string GetAttribute(string name) => null;
        public bool HasAttribute(string name) => false;
        public void ScrollIntoView(bool alignWithTop) { }
        public void SetAttribute(string name, string value) { }
        public IElementCollection All => null;
        public IElementCollection Children => null;
        public int ClientHeight => 0;
        public int ClientWidth => 0;
        public Stream ContentStream => null;
        public bool Disabled { get; set; }
        public string InnerHTML { get; set; }
        public string InnerText { get; set; }
        public int OffsetHeight => 0;
        public int OffsetLeft => 0;
        public IElement OffsetParent => null;
        public int OffsetTop => 0;
        public int OffsetWidth => 0;
        public string OuterText { get; set; }
        public int ScrollHeight => 0;
        public int ScrollLeft { get; set; }
        public int ScrollTop { get; set; }
        public int ScrollWidth => 0;
        public string Style { get; set; }
        public int TabIndex { get; set; }
        public string TagName => null;

        public INode AppendChild(INode child) => null;
        public void AttachEventHandler(string eventName, Delegate handler) { }
        public void AttachEventHandler(string eventName, EventHandler handler) { }
        public void DetachEventHandler(string eventName, Delegate handler) { }
        public void DetachEventHandler(string eventName, EventHandler handler) { }
        public void FireEvent(string eventName) { }
        public INode InsertBefore(INode newChild, INode refChild) => null;
        public INode RemoveChild(INode child) => null;
        public INode ReplaceChild(INode newChild, INode oldChild) => null;
        public IntPtr AccessibleObject => IntPtr.Zero;
        public IAttributeCollection Attributes => null;
        public INodeList ChildNodes => null;
        public INode FirstChild => null;
        public INode LastChild => null;
        public string LocalName => null;
        public INode Next => null;
        public IDocument Owner => null;
        public INode Parent => null;
        public INode Previous => null;
        public NodeType Type => default(NodeType);
        public string Value { get; set; }
        public event NodeEventHandler Click, DoubleClick, KeyDown, KeyPress, KeyUp, MouseDown, MouseEnter, MouseLeave, MouseMove, MouseOver, MouseUp, OnBlur, OnFocus;
    }
}
