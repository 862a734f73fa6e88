<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Runtime.InteropServices.ComVisible(False)> _
Partial Class UIImportXML
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UIImportXML))
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFileName = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbLevels = New System.Windows.Forms.ComboBox()
        Me.chkApply = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.dgvFormulas = New System.Windows.Forms.DataGridView()
        Me.colName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFormula = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRename = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtTag = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        CType(Me.dgvFormulas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(36, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Import"
        '
        'txtFileName
        '
        Me.txtFileName.Location = New System.Drawing.Point(50, 9)
        Me.txtFileName.Name = "txtFileName"
        Me.txtFileName.Size = New System.Drawing.Size(411, 20)
        Me.txtFileName.TabIndex = 1
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(467, 9)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(60, 22)
        Me.btnBrowse.TabIndex = 2
        Me.btnBrowse.Text = "Browse..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 74)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(38, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Levels"
        '
        'cmbLevels
        '
        Me.cmbLevels.FormattingEnabled = True
        Me.cmbLevels.Items.AddRange(New Object() {"All", "1", "2", "3", "4", "5", "6", "7", "8", "9"})
        Me.cmbLevels.Location = New System.Drawing.Point(50, 71)
        Me.cmbLevels.Name = "cmbLevels"
        Me.cmbLevels.Size = New System.Drawing.Size(56, 21)
        Me.cmbLevels.TabIndex = 4
        Me.cmbLevels.Text = "All"
        '
        'chkApply
        '
        Me.chkApply.AutoSize = True
        Me.chkApply.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.chkApply.Checked = True
        Me.chkApply.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkApply.Location = New System.Drawing.Point(11, 98)
        Me.chkApply.Name = "chkApply"
        Me.chkApply.Size = New System.Drawing.Size(52, 17)
        Me.chkApply.TabIndex = 5
        Me.chkApply.Text = "Apply"
        Me.chkApply.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(69, 99)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(78, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "these formulas:"
        '
        'dgvFormulas
        '
        Me.dgvFormulas.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.dgvFormulas.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvFormulas.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colName, Me.colFormula, Me.colRename})
        Me.dgvFormulas.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.dgvFormulas.Location = New System.Drawing.Point(50, 121)
        Me.dgvFormulas.Name = "dgvFormulas"
        Me.dgvFormulas.RowHeadersWidth = 20
        Me.dgvFormulas.Size = New System.Drawing.Size(477, 201)
        Me.dgvFormulas.TabIndex = 7
        '
        'colName
        '
        Me.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colName.HeaderText = "Name"
        Me.colName.MinimumWidth = 10
        Me.colName.Name = "colName"
        Me.colName.ToolTipText = "The column name in the JSON file"
        Me.colName.Width = 60
        '
        'colFormula
        '
        Me.colFormula.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colFormula.HeaderText = "Formula"
        Me.colFormula.MinimumWidth = 10
        Me.colFormula.Name = "colFormula"
        Me.colFormula.ToolTipText = "The formula to replace the value  marker with '?'"
        Me.colFormula.Width = 69
        '
        'colRename
        '
        Me.colRename.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.colRename.HeaderText = "Rename"
        Me.colRename.MinimumWidth = 10
        Me.colRename.Name = "colRename"
        Me.colRename.ToolTipText = "New name for this column"
        Me.colRename.Width = 72
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(471, 328)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(56, 23)
        Me.btnCancel.TabIndex = 8
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(50, 328)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(56, 23)
        Me.btnOK.TabIndex = 9
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(144, 53)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(212, 13)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "Leave blank to automatically guess the tag."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(144, 35)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(243, 13)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "the tag which cntains rows. For KML, 'PlaceMark'."
        '
        'txtTag
        '
        Me.txtTag.Location = New System.Drawing.Point(50, 40)
        Me.txtTag.Name = "txtTag"
        Me.txtTag.Size = New System.Drawing.Size(88, 20)
        Me.txtTag.TabIndex = 15
        Me.txtTag.Text = "PlaceMark"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(18, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(26, 13)
        Me.Label4.TabIndex = 14
        Me.Label4.Text = "Tag"
        '
        'UIImportXML
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(535, 356)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtTag)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.dgvFormulas)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.chkApply)
        Me.Controls.Add(Me.cmbLevels)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnBrowse)
        Me.Controls.Add(Me.txtFileName)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "UIImportXML"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import XML"
        CType(Me.dgvFormulas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents txtFileName As TextBox
    Friend WithEvents btnBrowse As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents cmbLevels As ComboBox
    Friend WithEvents chkApply As CheckBox
    Friend WithEvents Label3 As Label
    Friend WithEvents dgvFormulas As DataGridView
    Friend WithEvents btnCancel As Button
    Friend WithEvents btnOK As Button
    Friend WithEvents colName As DataGridViewTextBoxColumn
    Friend WithEvents colFormula As DataGridViewTextBoxColumn
    Friend WithEvents colRename As DataGridViewTextBoxColumn
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents txtTag As TextBox
    Friend WithEvents Label4 As Label
End Class
