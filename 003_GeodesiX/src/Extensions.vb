' Adds a WebView2 extension that builds a call to a named JavaScript function and runs it,
' returning the script's result as a JSON string.
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports Newtonsoft.Json

Module Extensions
    <Runtime.CompilerServices.Extension()>
    Public Async Function ExecuteScriptFunctionAsync(webView2 As WebView2, functionName As String, ParamArray parameters As Object()) As Task(Of String)
        Dim script As String = functionName & "("
        ' Each argument is JSON-serialized, so name "f" with 1 and "a" yields the script f(1,
        ' "a");
        For i As Integer = 0 To parameters.Length - 1
            script &= JsonConvert.SerializeObject(parameters(i))
            If i < parameters.Length - 1 Then
                script &= ", "
            End If
        Next
        script &= ");"
        Return Await webView2.ExecuteScriptAsync(script)
    End Function
End Module
