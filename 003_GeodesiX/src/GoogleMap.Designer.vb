<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GoogleMap
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GoogleMap))
        Me.AddressToolStrip = New System.Windows.Forms.ToolStrip()
        Me.btnBack = New System.Windows.Forms.ToolStripButton()
        Me.btnForward = New System.Windows.Forms.ToolStripButton()
        Me.btnRefresh = New System.Windows.Forms.ToolStripButton()
        Me.btnHome = New System.Windows.Forms.ToolStripButton()
        Me.txtAddress = New GeodesiX.ToolStripSpringTextBox()
        Me.btnClose = New System.Windows.Forms.ToolStripButton()
        Me.btnQuadrants = New System.Windows.Forms.ToolStripButton()
        Me.btnViewSource = New System.Windows.Forms.ToolStripButton()
        Me.StatusBar = New System.Windows.Forms.ToolStrip()
        Me.Progress = New System.Windows.Forms.ToolStripProgressBar()
        Me.StatusText = New System.Windows.Forms.ToolStripTextBox()
        Me.AddressToolStrip.SuspendLayout()
        Me.StatusBar.SuspendLayout()
        Me.SuspendLayout()
        '
        'AddressToolStrip
        '
        Me.AddressToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.AddressToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.btnBack, Me.btnForward, Me.btnRefresh, Me.btnHome, Me.txtAddress, Me.btnClose, Me.btnQuadrants, Me.btnViewSource})
        Me.AddressToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.AddressToolStrip.Name = "AddressToolStrip"
        Me.AddressToolStrip.Size = New System.Drawing.Size(619, 25)
        Me.AddressToolStrip.Stretch = True
        Me.AddressToolStrip.TabIndex = 3
        Me.AddressToolStrip.Text = "AddressToolStrip"
        Me.AddressToolStrip.Visible = False
        '
        'btnBack
        '
        Me.btnBack.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnBack.Enabled = False
        Me.btnBack.Image = CType(resources.GetObject("btnBack.Image"), System.Drawing.Image)
        Me.btnBack.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnBack.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(23, 22)
        Me.btnBack.Text = "Back"
        Me.btnBack.ToolTipText = "Go back"
        '
        'btnForward
        '
        Me.btnForward.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnForward.Enabled = False
        Me.btnForward.Image = CType(resources.GetObject("btnForward.Image"), System.Drawing.Image)
        Me.btnForward.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
        Me.btnForward.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnForward.Name = "btnForward"
        Me.btnForward.Size = New System.Drawing.Size(23, 22)
        Me.btnForward.Text = "Forward"
        Me.btnForward.ToolTipText = "Go forward"
        '
        'btnRefresh
        '
        Me.btnRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnRefresh.Enabled = False
        Me.btnRefresh.Image = CType(resources.GetObject("btnRefresh.Image"), System.Drawing.Image)
        Me.btnRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(23, 22)
        Me.btnRefresh.Text = "Reload"
        Me.btnRefresh.ToolTipText = "Reload this page"
        '
        'btnHome
        '
        Me.btnHome.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnHome.Image = My.Resources.Resources.house
        Me.btnHome.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.btnHome.Name = "btnHome"
        Me.btnHome.Size = New System.Drawing.Size(23, 22)
        '
        'txtAddress
        '
        Me.txtAddress.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.txtAddress.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.AllUrl
        Me.txtAddress.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.txtAddress.Name = "txtAddress"
        Me.txtAddress.Size = New System.Drawing.Size(424, 25)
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
        Me.btnClose.ToolTipText = "Close map window"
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
        Me.btnQuadrants.ToolTipText = "Change pane position"
        '
        'btnViewSource
        '
        Me.btnViewSource.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.btnViewSource.Image = My.Resources.Resources.text_document
        Me.btnViewSource.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.btnViewSource.Name = "btnViewSource"
        Me.btnViewSource.Size = New System.Drawing.Size(23, 22)
        Me.btnViewSource.Text = "ToolStripButton1"
        '
        'StatusBar
        '
        Me.StatusBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusBar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.StatusBar.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.Progress, Me.StatusText})
        Me.StatusBar.Location = New System.Drawing.Point(0, 351)
        Me.StatusBar.Name = "StatusBar"
        Me.StatusBar.Size = New System.Drawing.Size(619, 25)
        Me.StatusBar.TabIndex = 5
        Me.StatusBar.Text = "ToolStrip1"
        Me.StatusBar.Visible = False
        '
        'Progress
        '
        Me.Progress.Name = "Progress"
        Me.Progress.Size = New System.Drawing.Size(100, 22)
        Me.Progress.Step = 1
        Me.Progress.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.Progress.Visible = False
        '
        'StatusText
        '
        Me.StatusText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.StatusText.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.StatusText.Name = "StatusText"
        Me.StatusText.Size = New System.Drawing.Size(100, 25)
        Me.StatusText.Visible = False
        '
        'GoogleMap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.StatusBar)
        Me.Controls.Add(Me.AddressToolStrip)
        Me.Name = "GoogleMap"
        Me.Size = New System.Drawing.Size(619, 376)
        Me.AddressToolStrip.ResumeLayout(False)
        Me.AddressToolStrip.PerformLayout()
        Me.StatusBar.ResumeLayout(False)
        Me.StatusBar.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents AddressToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents StatusBar As System.Windows.Forms.ToolStrip
    Friend WithEvents btnBack As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnForward As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnHome As System.Windows.Forms.ToolStripButton
    Friend WithEvents txtAddress As ToolStripSpringTextBox
    Private WithEvents Progress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents StatusText As System.Windows.Forms.ToolStripTextBox
    Private WithEvents btnClose As System.Windows.Forms.ToolStripButton
    Private WithEvents btnQuadrants As System.Windows.Forms.ToolStripButton
    Friend WithEvents btnViewSource As ToolStripButton
End Class
