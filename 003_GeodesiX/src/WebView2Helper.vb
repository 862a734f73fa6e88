Imports System.IO
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports Newtonsoft.Json

Public Class WebView2Helper
    Private _Browser As WebView2
    ''' <summary>
    ''' This is Nothing until environment creation completes, so callers cannot rely on it right
    ''' after New returns.
    ''' </summary>
    Public ReadOnly Property Browser As WebView2
        Get
            Return Me._Browser
        End Get
    End Property

    ''' <summary>
    ''' Must run on a thread with a synchronization context, because
    ''' FromCurrentSynchronizationContext throws otherwise. The control is then created on that
    ''' thread.
    ''' </summary>
    Public Sub New()
        ' Browser profile data is kept under the user's local application data folder.
        Dim userFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "WindowsFormsWebView2")

        'environment options
        Dim enviroOpts As New CoreWebView2EnvironmentOptions("--incognito ")

        'Configure the WebView2 environment
        Dim env_ As Task(Of CoreWebView2Environment) = CoreWebView2Environment.CreateAsync(Nothing, userFolder, enviroOpts)

        ' Create whichever scheduler is needed based on the synchronization context of the calling thread
        Dim mainScheduler As TaskScheduler = TaskScheduler.FromCurrentSynchronizationContext()
        'When environment and scheduler are ready, create the WebView2 instance
        env_.ContinueWith(Sub(t)
                              ' Without an environment there is no browser; the error is logged.
                              If t.IsFaulted Then
                                  Utilities.CustomLog.Logger.Error("Creating the browser environment failed {0}", t.Exception.InnerException)
                                  Return
                              End If
                              Dim env As CoreWebView2Environment = env_.Result
                              _Browser = New WebView2
                              _Browser.EnsureCoreWebView2Async(env).ContinueWith(Sub(c) Utilities.CustomLog.Logger.Error("Initialising the browser failed {0}", c.Exception.InnerException), TaskContinuationOptions.OnlyOnFaulted)
                          End Sub, mainScheduler)
    End Sub


End Class
