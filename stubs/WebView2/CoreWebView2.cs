// Stands in for Microsoft.Web.WebView2.Core, the browser engine's object model behind the WebView2
// control (Windows only). The control does the navigating; this side holds the settings, the title
// and the engine's events.
using System;
using System.Threading.Tasks;

namespace Microsoft.Web.WebView2.Core
{
    public class CoreWebView2
    {
        readonly WinForms.WebView2 view;

        internal CoreWebView2(WinForms.WebView2 view)
        {
            this.view = view;
        }

        public event EventHandler<object> HistoryChanged;
        public event EventHandler<object> DocumentTitleChanged;
        public event EventHandler<CoreWebView2WebMessageReceivedEventArgs> WebMessageReceived;

        // A page without a script engine never asks for a new window.
        public event EventHandler<CoreWebView2NewWindowRequestedEventArgs> NewWindowRequested { add { } remove { } }

        public CoreWebView2Settings Settings { get; } = new CoreWebView2Settings();
        public string DocumentTitle { get; private set; } = "";
        public bool CanGoBack => view.CanGoBack;
        public bool CanGoForward => view.CanGoForward;

        // Throws UriFormatException for an address that is not absolute.
        public void Navigate(string uri) => view.Navigate(new Uri(uri));

        // No resource is ever fetched, so there is nothing to filter.
        public void AddWebResourceRequestedFilter(string uri, CoreWebView2WebResourceContext resourceContext) { }

        // There are no developer tools without the engine.
        public void OpenDevToolsWindow() { }

        internal void OnHistoryChanged() => HistoryChanged?.Invoke(this, null);

        internal void SetDocumentTitle(string title)
        {
            if (title == DocumentTitle) return;
            DocumentTitle = title;
            DocumentTitleChanged?.Invoke(this, null);
        }

        internal void OnWebMessage(string json)
        {
            if (Settings.IsWebMessageEnabled)
                WebMessageReceived?.Invoke(this, new CoreWebView2WebMessageReceivedEventArgs(json));
        }
    }

    public class CoreWebView2Settings
    {
        public bool IsWebMessageEnabled { get; set; } = true;
    }

    public class CoreWebView2Environment
    {
        CoreWebView2Environment() { }

        // There is no browser to find and no profile to keep, so the folders and options go unused.
        public static Task<CoreWebView2Environment> CreateAsync(string browserExecutableFolder = null, string userDataFolder = null, CoreWebView2EnvironmentOptions options = null)
            => Task.FromResult(new CoreWebView2Environment());
    }

    public class CoreWebView2EnvironmentOptions
    {
        // The arguments would go to the browser's command line; there is no browser.
        public CoreWebView2EnvironmentOptions(string additionalBrowserArguments = null) { }
    }

    public class CoreWebView2NavigationStartingEventArgs : EventArgs
    {
        internal CoreWebView2NavigationStartingEventArgs(string uri)
        {
            Uri = uri;
        }

        public string Uri { get; }
    }

    public class CoreWebView2NavigationCompletedEventArgs : EventArgs
    {
        internal CoreWebView2NavigationCompletedEventArgs(bool isSuccess, CoreWebView2WebErrorStatus webErrorStatus)
        {
            IsSuccess = isSuccess;
            WebErrorStatus = webErrorStatus;
        }

        public bool IsSuccess { get; }
        public CoreWebView2WebErrorStatus WebErrorStatus { get; }
    }

    public class CoreWebView2SourceChangedEventArgs : EventArgs
    {
    }

    public class CoreWebView2NewWindowRequestedEventArgs : EventArgs
    {
        CoreWebView2NewWindowRequestedEventArgs() { }

        public CoreWebView2Deferral GetDeferral() => new CoreWebView2Deferral();
    }

    // Without a script engine no request waits on the deferral.
    public class CoreWebView2Deferral
    {
        public void Complete() { }
    }

    public class CoreWebView2WebMessageReceivedEventArgs : EventArgs
    {
        internal CoreWebView2WebMessageReceivedEventArgs(string webMessageAsJson)
        {
            WebMessageAsJson = webMessageAsJson;
        }

        public string WebMessageAsJson { get; }
    }

    public enum CoreWebView2WebResourceContext
    {
        All, Document, Stylesheet, Image, Media, Font, Script, XmlHttpRequest, Fetch, Other
    }

    public enum CoreWebView2WebErrorStatus
    {
        Unknown, ServerUnreachable, Timeout, ConnectionAborted, ConnectionReset, Disconnected, CannotConnect, HostNameNotResolved, OperationCanceled
    }
}
