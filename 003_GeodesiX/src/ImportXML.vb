' Imports XML by converting the parsed document into Json.NET's JSON form and then into an
' ExpandoObject, so the shared importer can traverse it like JSON input.
Imports System.Dynamic
Imports System.Runtime.InteropServices
Imports System.Xml
Imports Newtonsoft.Json

<ComVisible(False)>
Public Class ImportXML
    Inherits Importer

    Private Row As Integer = 2

    Private AddRow As Boolean

    Public Sub New(excel As Object, sheetname As String, tag As String, maxdepth As Integer)
        MyBase.New(excel, sheetname, tag, maxdepth)
    End Sub

    Protected Overrides Function Load(xml As String) As ExpandoObject
        Dim t = JsonConvert.SerializeXNode(XDocument.Parse(xml))
        Return JsonConvert.DeserializeObject(Of ExpandoObject)(t)
    End Function
End Class
