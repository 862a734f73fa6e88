' Lets the user pick an XML or KML file, choose a level depth and a tag, and edit a grid of
' per-field formulas and renames, then passes these to ImportXML to write into Excel. The
' constructor restores every choice from My.MySettings, and the OK path writes them back. The grid
' travels to and from settings as a JSON list of Formula. Browsing for a file starts the import at
' once, and the OK path closes the form however it ends.
Imports Utilities.Msgs_
Imports Utilities.ErrorHandling_
Imports Utilities.GeodesixException_
Imports Newtonsoft.Json
Imports System.IO
Public Class UIImportXML
    Private _Filename As String

    Sub New(excelapp As Object)
        InitializeComponent()
        _Excel = excelapp
        ' Going through the Filename property also puts the path in txtFileName.
        Filename = My.MySettings.Default.ImportXMLFile
        cmbLevels.SelectedItem = My.MySettings.Default.XMLLevels
        ' A stored level string that matches no combo item leaves no selection, so the first item
        ' is chosen instead.
        If cmbLevels.SelectedIndex < 0 Then cmbLevels.SelectedIndex = 0
        txtTag.Text = My.MySettings.Default.XMLTag
        LoadFormulas(My.MySettings.Default.Formulas)
    End Sub
    Private Sub btnBrowse_Click(sender As Object, e As EventArgs) Handles btnBrowse.Click
        Try

            Dim OpenFileDialog = New OpenFileDialog
            OpenFileDialog.CheckFileExists = True
            OpenFileDialog.CheckPathExists = True
            OpenFileDialog.DefaultExt = "XML"
            OpenFileDialog.Filter = "XML files (*.xml;*.kml)|*.xml;*.kml|All files (*.*)|*.*"
            OpenFileDialog.InitialDirectory = My.MySettings.Default.ImportXMLFile
            OpenFileDialog.Multiselect = False
            If OpenFileDialog.ShowDialog <> DialogResult.OK Then
                Exit Sub
            End If
            Filename = OpenFileDialog.FileName
            OpenFileDialog = Nothing
            ' After a file is chosen the import runs straight away, with no separate OK click.
            btnOK_Click(sender, e)
        Catch ex As Exception
            ShowBox($"Error creating open file dialog: {ex.Message}", "", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim wr As ExcelWriter = Nothing
        ' step_ records the current stage, so the general error message can say where the failure
        ' happened.
        Dim step_ = ""
        Try
            step_ = "saving defaults"
            ' A level item that is not a number fails TryParse and becomes Int32.MaxValue, which
            ' is then stored as that number's text.
            My.MySettings.Default.ImportXMLFile = Filename : Dim xmlLevels As Integer = 0
            If Int32.TryParse(cmbLevels.SelectedItem.ToString(), xmlLevels) = False Then
                xmlLevels = Int32.MaxValue
            End If
            My.MySettings.Default.XMLLevels = xmlLevels.ToString()
            My.MySettings.Default.XMLTag = txtTag.Text
            step_ = "reading XML file"
            Dim filecontent As String = File.ReadAllText(Filename)
            step_ = "creating XML Importer"
            Dim importXML As New ImportXML(Excel, Path.GetFileNameWithoutExtension(Filename), My.MySettings.Default.XMLTag, xmlLevels)
            step_ = "loading formulas"
            ' Formulas reach the importer only when chkApply is ticked, but they are saved either
            ' way once Transform returns.
            If Me.chkApply.Checked Then
                For Each formula In Formulas
                    importXML.SetFormula(formula)
                Next
            End If
            step_ = "transforming"
            importXML.Transform(filecontent)
            step_ = "saving formulas"
            ' Saving comes after Transform, so if reading or transforming throws, the grid edits
            ' are not persisted.
            SaveFormulas()
        Catch ex As GeodesixException
            ShowBox(ex.Message, "Something needs fixing", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            HandleError($"Error {step_}", ex)
        Finally
            If wr IsNot Nothing Then wr.Close()
            ' The form closes in every outcome, including after an error message.
            Me.Close()
        End Try
    End Sub

    Private ReadOnly Property Excel As Object
    Private Property Filename As String
        Set(ByVal value As String)
            _Filename = value
            txtFileName.Text = value
        End Set
        Get
            Return _Filename
        End Get
    End Property
    ''' <summary>
    ''' This is rebuilt from the grid each time it is read, so it reflects any edits made so far.
    ''' </summary>
    Private ReadOnly Property Formulas As List(Of Formula)
        Get
            Dim fs As New List(Of Formula)
            For i As Integer = 0 To dgvFormulas.Rows.Count - 1
                ' A cell never edited holds Nothing, which reads as empty. The grid's blank
                ' new-entry row has no name and is skipped.
                Try
                    Dim name As String = Convert.ToString(dgvFormulas.Rows(i).Cells("colName").Value)
                    Dim formulaText As String = Convert.ToString(dgvFormulas.Rows(i).Cells("colFormula").Value)
                    Dim rename As String = Convert.ToString(dgvFormulas.Rows(i).Cells("colRename").Value)
                    ' A row is kept only when it has a name and at least one of a formula or a
                    ' rename.
                    If String.IsNullOrEmpty(name) = False AndAlso (String.IsNullOrEmpty(formulaText) = False OrElse String.IsNullOrEmpty(rename) = False) Then
                        fs.Add(New Formula(name, formulaText, rename))
                    End If
                Catch ex As Exception
                    ' do nothing
                End Try
            Next
            Return fs
        End Get
    End Property
    Private Sub LoadFormulas(json As String)
        Dim fs As List(Of Formula) = Nothing
        Try
            ' Invalid JSON is swallowed here, and it leaves fs as Nothing, just as a null result
            ' would, so the defaults below are used.
            fs = JsonConvert.DeserializeObject(Of List(Of Formula))(json)
        Catch ex As Exception
            ' do nothing
        End Try
        If fs Is Nothing Then
            fs = New List(Of Formula)
            fs.Add(New Formula("lat", "", "latitude"))
            fs.Add(New Formula("lng", "", "longitude"))
            fs.Add(New Formula("latitudeE7", "?/1e7", "latitude"))
            fs.Add(New Formula("longitudeE7", "?/1e7", "longitude"))
            ' ? is where the field's value goes. For example, 86400000 gives
            ' 86400000/86400000+25569 = 25570. The E7 rows divide by 1e7, and lat and lng are only
            ' renamed.
            fs.Add(New Formula("timestampMs", "?/86400000+25569", "timestamp"))
        End If
        dgvFormulas.Rows.Clear()
        For Each formula In fs
            ' Cloning the row template gives each row the grid's row settings, and CreateCells
            ' fills the cells in column order: name, formula, rename.
            Dim row As DataGridViewRow = dgvFormulas.RowTemplate.Clone()
            row.CreateCells(dgvFormulas, formula.Name, formula.Formula, formula.Rename)
            dgvFormulas.Rows.Add(row)
        Next
    End Sub
    Private Sub SaveFormulas()
        ' The filter repeats the rule already applied in Formulas, so only rows with a name and a
        ' formula or rename are serialized.
        My.MySettings.Default.Formulas = JsonConvert.SerializeObject(Formulas.Where(Function(f) String.IsNullOrEmpty(f.Name) = False AndAlso (String.IsNullOrEmpty(f.Formula) = False OrElse String.IsNullOrEmpty(f.Rename) = False)))
        My.MySettings.Default.Save()
    End Sub
End Class
