// Stands in for Microsoft.Web.WebView2.WinForms.WebView2, the WinForms control that hosts the Edge
// browser engine (Windows only). This one runs no script and draws no page: it keeps the address and
// the history, reports navigations through the same events, records the scripts it is asked to run,
// and paints the address and those scripts as text.
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Windows.Forms;
using Microsoft.Web.WebView2.Core;

namespace Microsoft.Web.WebView2.WinForms
{
    public class WebView2 : Control
    {
        readonly List<Uri> history = new List<Uri>();
        int current = -1;
        readonly List<string> scripts = new List<string>();
        // The error name of the last failed navigation, "" after a success.
        string status = "";

        public WebView2()
        {
            DoubleBuffered = true;
            ResizeRedraw = true;
        }

        public event EventHandler<CoreWebView2NavigationStartingEventArgs> NavigationStarting;
        public event EventHandler<CoreWebView2NavigationCompletedEventArgs> NavigationCompleted;
        public event EventHandler<CoreWebView2SourceChangedEventArgs> SourceChanged;

        // Nothing until EnsureCoreWebView2Async.
        public CoreWebView2 CoreWebView2 { get; private set; }

        public Uri Source { get; private set; } = new Uri("about:blank");

        // Every script the control was asked to run, oldest first.
        public IReadOnlyList<string> Scripts => scripts;

        public bool CanGoBack => current > 0;
        public bool CanGoForward => current < history.Count - 1;

        // There is no engine to start, so CoreWebView2 is set before the (completed) task returns.
        public Task EnsureCoreWebView2Async(CoreWebView2Environment environment = null)
        {
            if (CoreWebView2 == null) CoreWebView2 = new CoreWebView2(this);
            return Task.FromResult(0);
        }

        // The script is recorded and shown; with no engine to run it, its result is JSON null.
        public Task<string> ExecuteScriptAsync(string javaScript)
        {
            scripts.Add(javaScript);
            Invalidate();
            return Task.FromResult("null");
        }

        public void GoBack()
        {
            if (CanGoBack) Load(history[--current]);
        }

        public void GoForward()
        {
            if (CanGoForward) Load(history[++current]);
        }

        public void Reload() => Load(Source);

        // Plays the page's part: what its window.chrome.webview.postMessage(json) would send.
        public void PostWebMessageFromPage(string json) => CoreWebView2.OnWebMessage(json);

        internal void Navigate(Uri uri)
        {
            history.RemoveRange(current + 1, history.Count - current - 1);
            history.Add(uri);
            current++;
            Load(uri);
        }

        // A file that exists loads; nothing else does, as there is no network here.
        void Load(Uri uri)
        {
            NavigationStarting?.Invoke(this, new CoreWebView2NavigationStartingEventArgs(uri.AbsoluteUri));
            Source = uri;
            SourceChanged?.Invoke(this, new CoreWebView2SourceChangedEventArgs());
            CoreWebView2.OnHistoryChanged();
            var title = uri.AbsoluteUri;
            var error = uri.Scheme == Uri.UriSchemeHttp || uri.Scheme == Uri.UriSchemeHttps
                ? CoreWebView2WebErrorStatus.HostNameNotResolved : CoreWebView2WebErrorStatus.Unknown;
            var ok = uri.IsFile && File.Exists(uri.LocalPath);
            if (ok)
            {
                var m = Regex.Match(File.ReadAllText(uri.LocalPath), "<title[^>]*>(.*?)</title>", RegexOptions.IgnoreCase | RegexOptions.Singleline);
                if (m.Success) title = WebUtility.HtmlDecode(m.Groups[1].Value).Trim();
            }
            status = ok ? "" : error.ToString();
            Invalidate();
            CoreWebView2.SetDocumentTitle(title);
            NavigationCompleted?.Invoke(this, new CoreWebView2NavigationCompletedEventArgs(ok, ok ? CoreWebView2WebErrorStatus.Unknown : error));
        }

        // The address (and error, if any) on the first line, then the latest scripts that fit.
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var lines = new List<string> { status == "" ? Source.ToString() : $"{Source}  ({status})" };
            var fit = Math.Max(ClientSize.Height / Font.Height - 1, 0);
            lines.AddRange(scripts.GetRange(Math.Max(scripts.Count - fit, 0), Math.Min(fit, scripts.Count)));
            for (int i = 0; i < lines.Count; i++)
                TextRenderer.DrawText(e.Graphics, lines[i], Font, new System.Drawing.Rectangle(0, i * Font.Height, ClientSize.Width, Font.Height),
                    ForeColor, TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix);
        }
    }
}
