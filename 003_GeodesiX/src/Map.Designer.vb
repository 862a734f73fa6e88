Partial Class Map
    Inherits AddinExpress.XL.ADXExcelTaskPane

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents btnURL As System.Windows.Forms.ToolStripButton
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Map))
        Me.MapToolstrip = New System.Windows.Forms.ToolStrip()
        Me.btnMapType = New System.Windows.Forms.ToolStripDropDownButton()
        Me.btnHybrid = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnMinimal = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnRoadmap = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnSatellite = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnTerrain = New System.Windows.Forms.ToolStripMenuItem()
        Me.btnCopy = New System.Windows.Forms.ToolStripButton()
        Me.btnZoomIn = New System.Windows.Forms.ToolStripButton()
        Me.btnZoomOut = New System.Windows.Forms.ToolStripButton()
        Me.btnURL = New System.Windows.Forms.ToolStripButton()
        Me.btnHelp = New System.Windows.Forms.ToolStripButton()
        Me.sep1 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblFind = New System.Windows.Forms.ToolStripLabel()
        Me.txtFind = New System.Windows.Forms.ToolStripTextBox()
        Me.btnFind = New System.Windows.Forms.ToolStripButton()
        Me.sep2 = New System.Windows.Forms.ToolStripSeparator()
        Me.lblMapSheet = New System.Windows.Forms.ToolStripLabel()
        Me.cmbSheets = New System.Windows.Forms.ToolStripComboBox()
        Me.btnClose = New System.Windows.Forms.ToolStripButton()
        Me.btnRefresh = New System.Windows.Forms.ToolStripButton()
        Me.btnQuadrants = New System.Windows.Forms.ToolStripButton()
        Me.txtZoom = New System.Windows.Forms.ToolStripLabel()
        Me.lblZoom = New System.Windows.Forms.ToolStripLabel()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Progress = New System.Windows.Forms.ProgressBar()
        Me.GoogleMap = New GeodesiX.GoogleMap()
        Me.MapToolstrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MapToolstrip
        '
        Me.MapToolstrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.MapToolstrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnMapType, Me.btnCopy, Me.btnZoomIn, Me.btnZoomOut, Me.btnURL, Me.btnHelp, Me.sep1, Me.lblFind, Me.txtFind, Me.btnFind, Me.sep2, Me.lblMapSheet, Me.cmbSheets, Me.btnClose, Me.btnRefresh, Me.btnQuadrants, Me.txtZoom, Me.lblZoom})
        Me.MapToolstrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow
        Me.MapToolstrip.Location = New System.Drawing.Point(0, 0)
        Me.MapToolstrip.Name = "MapToolstrip"
        Me.MapToolstrip.Size = New System.Drawing.Size(951, 25)
        Me.MapToolstrip.TabIndex = 1
        Me.MapToolstrip.Text = "ToolStrip1"
        '
        'btnMapType
        '
        Me.btnMapType.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnMapType.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnHybrid, Me.btnMinimal, Me.btnRoadmap, Me.btnSatellite, Me.btnTerrain})
        Me.btnMapType.Image = My.Resources.Resources.world16
        Me.btnMapType.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnMapType.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.btnMapType.Name = "btnMapType"
        Me.btnMapType.Size = New System.Drawing.Size(29, 22)
        Me.btnMapType.ToolTipText = "Change map style"
        '
        'btnHybrid
        '
        Me.btnHybrid.Name = "btnHybrid"
        Me.btnHybrid.Size = New System.Drawing.Size(180, 22)
        Me.btnHybrid.Text = "Hybrid"
        '
        'btnMinimal
        '
        Me.btnMinimal.Name = "btnMinimal"
        Me.btnMinimal.Size = New System.Drawing.Size(180, 22)
        Me.btnMinimal.Text = "Minimal"
        '
        'btnRoadmap
        '
        Me.btnRoadmap.Name = "btnRoadmap"
        Me.btnRoadmap.Size = New System.Drawing.Size(180, 22)
        Me.btnRoadmap.Text = "Roadmap"
        '
        'btnSatellite
        '
        Me.btnSatellite.Name = "btnSatellite"
        Me.btnSatellite.Size = New System.Drawing.Size(180, 22)
        Me.btnSatellite.Text = "Satellite"
        '
        'btnTerrain
        '
        Me.btnTerrain.Name = "btnTerrain"
        Me.btnTerrain.Size = New System.Drawing.Size(180, 22)
        Me.btnTerrain.Text = "Terrain"
        '
        'btnCopy
        '
        Me.btnCopy.AutoSize = False
        Me.btnCopy.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnCopy.Image = CType(resources.GetObject("btnCopy.Image"), System.Drawing.Image)
        Me.btnCopy.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnCopy.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.btnCopy.Size = New System.Drawing.Size(23, 22)
        Me.btnCopy.ToolTipText = "Copy map image to the clipboard"
        '
        'btnZoomIn
        '
        Me.btnZoomIn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnZoomIn.Image = CType(resources.GetObject("btnZoomIn.Image"), System.Drawing.Image)
        Me.btnZoomIn.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnZoomIn.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.btnZoomIn.Name = "btnZoomIn"
        Me.btnZoomIn.Size = New System.Drawing.Size(23, 22)
        Me.btnZoomIn.ToolTipText = "Zoom in"
        '
        'btnZoomOut
        '
        Me.btnZoomOut.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnZoomOut.Image = CType(resources.GetObject("btnZoomOut.Image"), System.Drawing.Image)
        Me.btnZoomOut.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnZoomOut.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.btnZoomOut.Name = "btnZoomOut"
        Me.btnZoomOut.Size = New System.Drawing.Size(23, 22)
        Me.btnZoomOut.ToolTipText = "Zoom out"
        '
        'btnURL
        '
        Me.btnURL.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnURL.Image = My.Resources.Resources.Earth16jpg
        Me.btnURL.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnURL.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.btnURL.Name = "btnURL"
        Me.btnURL.Size = New System.Drawing.Size(23, 22)
        Me.btnURL.ToolTipText = "Display the URL bar"
        '
        'btnHelp
        '
        Me.btnHelp.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnHelp.Image = CType(resources.GetObject("btnHelp.Image"), System.Drawing.Image)
        Me.btnHelp.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnHelp.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(23, 22)
        Me.btnHelp.ToolTipText = "Show map help"
        '
        'sep1
        '
        Me.sep1.AutoSize = False
        Me.sep1.Name = "sep1"
        Me.sep1.Size = New System.Drawing.Size(6, 25)
        '
        'lblFind
        '
        Me.lblFind.AutoSize = False
        Me.lblFind.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblFind.Name = "lblFind"
        Me.lblFind.Size = New System.Drawing.Size(30, 22)
        Me.lblFind.Text = "Find"
        '
        'txtFind
        '
        Me.txtFind.AutoSize = False
        Me.txtFind.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtFind.Name = "txtFind"
        Me.txtFind.Size = New System.Drawing.Size(120, 25)
        Me.txtFind.ToolTipText = "Type the name of a place to find"
        '
        'btnFind
        '
        Me.btnFind.AutoSize = False
        Me.btnFind.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnFind.Image = CType(resources.GetObject("btnFind.Image"), System.Drawing.Image)
        Me.btnFind.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnFind.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(23, 22)
        Me.btnFind.ToolTipText = "Find the place"
        '
        'sep2
        '
        Me.sep2.Name = "sep2"
        Me.sep2.Size = New System.Drawing.Size(6, 25)
        '
        'lblMapSheet
        '
        Me.lblMapSheet.AutoSize = False
        Me.lblMapSheet.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblMapSheet.Name = "lblMapSheet"
        Me.lblMapSheet.Size = New System.Drawing.Size(62, 22)
        Me.lblMapSheet.Text = "Map sheet"
        '
        'cmbSheets
        '
        Me.cmbSheets.AutoSize = False
        Me.cmbSheets.Name = "cmbSheets"
        Me.cmbSheets.Size = New System.Drawing.Size(90, 23)
        Me.cmbSheets.Sorted = True
        Me.cmbSheets.ToolTipText = "Select a worksheet to display on the map"
        '
        'btnClose
        '
        Me.btnClose.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btnClose.AutoSize = False
        Me.btnClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnClose.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(23, 22)
        Me.btnClose.Text = "ToolStripButton2"
        Me.btnClose.ToolTipText = "Close this map window"
        '
        'btnRefresh
        '
        Me.btnRefresh.AutoSize = False
        Me.btnRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnRefresh.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(23, 22)
        Me.btnRefresh.ToolTipText = "Refresh the map"
        '
        'btnQuadrants
        '
        Me.btnQuadrants.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.btnQuadrants.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnQuadrants.Image = CType(resources.GetObject("btnQuadrants.Image"), System.Drawing.Image)
        Me.btnQuadrants.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnQuadrants.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.btnQuadrants.Name = "btnQuadrants"
        Me.btnQuadrants.Size = New System.Drawing.Size(23, 22)
        Me.btnQuadrants.Text = "Quadrants"
        Me.btnQuadrants.ToolTipText = "Change the map pane position (left, right, top, bottom)"
        '
        'txtZoom
        '
        Me.txtZoom.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.txtZoom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.txtZoom.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.txtZoom.Name = "txtZoom"
        Me.txtZoom.Size = New System.Drawing.Size(13, 22)
        Me.txtZoom.Text = "0"
        Me.txtZoom.ToolTipText = "Current zoom"
        '
        'lblZoom
        '
        Me.lblZoom.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.lblZoom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.lblZoom.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lblZoom.Name = "lblZoom"
        Me.lblZoom.Size = New System.Drawing.Size(39, 22)
        Me.lblZoom.Text = "Zoom"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "copy.png")
        Me.ImageList1.Images.SetKeyName(1, "refresh.png")
        '
        'Progress
        '
        Me.Progress.ForeColor = System.Drawing.SystemColors.HotTrack
        Me.Progress.Location = New System.Drawing.Point(528, 1)
        Me.Progress.Name = "Progress"
        Me.Progress.Size = New System.Drawing.Size(41, 23)
        Me.Progress.Step = 1
        Me.Progress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.Progress.TabIndex = 0
        Me.Progress.Visible = False
        '
        'GoogleMap
        '
        Me.GoogleMap.AddressBar = False
        Me.GoogleMap.Cursor = System.Windows.Forms.Cursors.Default
        Me.GoogleMap.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GoogleMap.Language = ""
        Me.GoogleMap.Location = New System.Drawing.Point(0, 25)
        Me.GoogleMap.Name = "GoogleMap"
        Me.GoogleMap.RegionBias = ""
        Me.GoogleMap.Size = New System.Drawing.Size(951, 490)
        Me.GoogleMap.TabIndex = 1
        '
        'Map
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.ClientSize = New System.Drawing.Size(951, 515)
        Me.ControlBox = False
        Me.Controls.Add(Me.Progress)
        Me.Controls.Add(Me.GoogleMap)
        Me.Controls.Add(Me.MapToolstrip)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Location = New System.Drawing.Point(0, 0)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Map"
        Me.ShowIcon = False
        Me.Text = "Map"
        Me.MapToolstrip.ResumeLayout(False)
        Me.MapToolstrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private WithEvents MapToolstrip As ToolStrip
    Private WithEvents btnCopy As ToolStripButton
    Private WithEvents btnRefresh As ToolStripButton
    Friend WithEvents sep1 As ToolStripSeparator
    Private WithEvents lblMapSheet As ToolStripLabel
    Private WithEvents cmbSheets As ToolStripComboBox
    Private WithEvents GoogleMap As GoogleMap
    Friend WithEvents ImageList1 As ImageList
    Private WithEvents Progress As ProgressBar
    Private WithEvents lblFind As ToolStripLabel
    Private WithEvents txtFind As ToolStripTextBox
    Private WithEvents btnFind As ToolStripButton
    Private WithEvents sep2 As ToolStripSeparator
    Private WithEvents btnZoomIn As ToolStripButton
    Private WithEvents btnZoomOut As ToolStripButton
    Private WithEvents btnHelp As ToolStripButton
    Private WithEvents btnMapType As ToolStripDropDownButton
    Friend WithEvents btnMinimal As ToolStripMenuItem
    Friend WithEvents btnHybrid As ToolStripMenuItem
    Friend WithEvents btnRoadmap As ToolStripMenuItem
    Friend WithEvents btnSatellite As ToolStripMenuItem
    Friend WithEvents btnTerrain As ToolStripMenuItem
    Private WithEvents btnClose As ToolStripButton
    Private WithEvents btnQuadrants As ToolStripButton
    Friend WithEvents lblZoom As ToolStripLabel
    Friend WithEvents txtZoom As ToolStripLabel
End Class
