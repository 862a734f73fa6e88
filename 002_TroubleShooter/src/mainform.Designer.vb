<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mainform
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
    Me.components = New System.ComponentModel.Container()
    Me.txtAdministrator = New System.Windows.Forms.RichTextBox()
    Me.txtUserID = New System.Windows.Forms.RichTextBox()
    Me.txtGeodesiXPath = New System.Windows.Forms.RichTextBox()
    Me.txtGeodesiXVersion = New System.Windows.Forms.RichTextBox()
    Me.txtXLPath = New System.Windows.Forms.RichTextBox()
    Me.txtArchitecture = New System.Windows.Forms.RichTextBox()
    Me.txtWinVersion = New System.Windows.Forms.RichTextBox()
    Me.Label7 = New System.Windows.Forms.Label()
    Me.Label6 = New System.Windows.Forms.Label()
    Me.Label5 = New System.Windows.Forms.Label()
    Me.Label4 = New System.Windows.Forms.Label()
    Me.Label3 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.txtXlVersion = New System.Windows.Forms.RichTextBox()
    Me.Label8 = New System.Windows.Forms.Label()
    Me.tbcMain = New System.Windows.Forms.TabControl()
    Me.tbpSummary = New System.Windows.Forms.TabPage()
    Me.Label26 = New System.Windows.Forms.Label()
    Me.Label9 = New System.Windows.Forms.Label()
    Me.txtMessages = New System.Windows.Forms.RichTextBox()
    Me.tbpEnvironment = New System.Windows.Forms.TabPage()
    Me.txtOfficeCulture = New System.Windows.Forms.RichTextBox()
    Me.Label31 = New System.Windows.Forms.Label()
    Me.txtWindowsCulture = New System.Windows.Forms.RichTextBox()
    Me.Label30 = New System.Windows.Forms.Label()
    Me.txtMyDocuments = New System.Windows.Forms.RichTextBox()
    Me.Label25 = New System.Windows.Forms.Label()
    Me.tbpNetwork = New System.Windows.Forms.TabPage()
    Me.TxtHostIP = New System.Windows.Forms.RichTextBox()
    Me.txtHost = New System.Windows.Forms.RichTextBox()
    Me.Label14 = New System.Windows.Forms.Label()
    Me.Label15 = New System.Windows.Forms.Label()
    Me.Label13 = New System.Windows.Forms.Label()
    Me.txtDNS = New System.Windows.Forms.RichTextBox()
    Me.txtProxyPort = New System.Windows.Forms.RichTextBox()
    Me.txtProxy = New System.Windows.Forms.RichTextBox()
    Me.Label11 = New System.Windows.Forms.Label()
    Me.Label12 = New System.Windows.Forms.Label()
    Me.Label10 = New System.Windows.Forms.Label()
    Me.txtIpAddress = New System.Windows.Forms.RichTextBox()
    Me.tbpGeocoder = New System.Windows.Forms.TabPage()
    Me.txtTimer = New System.Windows.Forms.RichTextBox()
    Me.Label21 = New System.Windows.Forms.Label()
    Me.txtGeocoderAddress = New System.Windows.Forms.RichTextBox()
    Me.txtGeocoderLongitude = New System.Windows.Forms.RichTextBox()
    Me.txtGeocoderLatitude = New System.Windows.Forms.RichTextBox()
    Me.txtGeocoderStatus = New System.Windows.Forms.RichTextBox()
    Me.txtGeocoderPlace = New System.Windows.Forms.RichTextBox()
    Me.Label16 = New System.Windows.Forms.Label()
    Me.Label17 = New System.Windows.Forms.Label()
    Me.Label18 = New System.Windows.Forms.Label()
    Me.Label19 = New System.Windows.Forms.Label()
    Me.Label20 = New System.Windows.Forms.Label()
    Me.tbpAddin = New System.Windows.Forms.TabPage()
    Me.txtAddinStatus = New System.Windows.Forms.RichTextBox()
    Me.Label22 = New System.Windows.Forms.Label()
    Me.tbpActiveInstall = New System.Windows.Forms.TabPage()
    Me.Label23 = New System.Windows.Forms.Label()
    Me.txtActiveInstallStatus = New System.Windows.Forms.RichTextBox()
    Me.tbpExcel = New System.Windows.Forms.TabPage()
    Me.Label24 = New System.Windows.Forms.Label()
    Me.txtExcelStatus = New System.Windows.Forms.RichTextBox()
    Me.tbpLogs = New System.Windows.Forms.TabPage()
    Me.rtbNLog = New System.Windows.Forms.RichTextBox()
    Me.Label29 = New System.Windows.Forms.Label()
    Me.rtbADXLoader = New System.Windows.Forms.RichTextBox()
    Me.Label28 = New System.Windows.Forms.Label()
    Me.rtbADXRegistrator = New System.Windows.Forms.RichTextBox()
    Me.Label27 = New System.Windows.Forms.Label()
    Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
    Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.QuitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.RunToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.ReportToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.ViewToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.SaveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.SendToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
    Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
    Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
    Me.StatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
    Me.StatusProgress = New System.Windows.Forms.ToolStripProgressBar()
    Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
    Me.tbcMain.SuspendLayout()
    Me.tbpSummary.SuspendLayout()
    Me.tbpEnvironment.SuspendLayout()
    Me.tbpNetwork.SuspendLayout()
    Me.tbpGeocoder.SuspendLayout()
    Me.tbpAddin.SuspendLayout()
    Me.tbpActiveInstall.SuspendLayout()
    Me.tbpExcel.SuspendLayout()
    Me.tbpLogs.SuspendLayout()
    Me.MenuStrip1.SuspendLayout()
    Me.StatusStrip1.SuspendLayout()
    Me.SuspendLayout()
    '
    'txtAdministrator
    '
    Me.txtAdministrator.Location = New System.Drawing.Point(98, 192)
    Me.txtAdministrator.Name = "txtAdministrator"
    Me.txtAdministrator.ReadOnly = True
    Me.txtAdministrator.Size = New System.Drawing.Size(75, 20)
    Me.txtAdministrator.TabIndex = 20
    Me.txtAdministrator.Tag = "Administrator"
    Me.txtAdministrator.Text = ""
    '
    'txtUserID
    '
    Me.txtUserID.Location = New System.Drawing.Point(98, 166)
    Me.txtUserID.Name = "txtUserID"
    Me.txtUserID.ReadOnly = True
    Me.txtUserID.Size = New System.Drawing.Size(161, 20)
    Me.txtUserID.TabIndex = 19
    Me.txtUserID.Tag = "User ID"
    Me.txtUserID.Text = ""
    '
    'txtGeodesiXPath
    '
    Me.txtGeodesiXPath.Location = New System.Drawing.Point(98, 140)
    Me.txtGeodesiXPath.Name = "txtGeodesiXPath"
    Me.txtGeodesiXPath.ReadOnly = True
    Me.txtGeodesiXPath.Size = New System.Drawing.Size(392, 20)
    Me.txtGeodesiXPath.TabIndex = 18
    Me.txtGeodesiXPath.Tag = "GeodesiX path"
    Me.txtGeodesiXPath.Text = ""
    '
    'txtGeodesiXVersion
    '
    Me.txtGeodesiXVersion.Location = New System.Drawing.Point(98, 270)
    Me.txtGeodesiXVersion.Name = "txtGeodesiXVersion"
    Me.txtGeodesiXVersion.ReadOnly = True
    Me.txtGeodesiXVersion.Size = New System.Drawing.Size(675, 178)
    Me.txtGeodesiXVersion.TabIndex = 17
    Me.txtGeodesiXVersion.Tag = "Active DLLs"
    Me.txtGeodesiXVersion.Text = ""
    '
    'txtXLPath
    '
    Me.txtXLPath.Location = New System.Drawing.Point(98, 88)
    Me.txtXLPath.Name = "txtXLPath"
    Me.txtXLPath.ReadOnly = True
    Me.txtXLPath.Size = New System.Drawing.Size(392, 20)
    Me.txtXLPath.TabIndex = 16
    Me.txtXLPath.Tag = "Excel path"
    Me.txtXLPath.Text = ""
    '
    'txtArchitecture
    '
    Me.txtArchitecture.Location = New System.Drawing.Point(98, 36)
    Me.txtArchitecture.Name = "txtArchitecture"
    Me.txtArchitecture.ReadOnly = True
    Me.txtArchitecture.Size = New System.Drawing.Size(161, 20)
    Me.txtArchitecture.TabIndex = 15
    Me.txtArchitecture.Tag = "Architecture"
    Me.txtArchitecture.Text = ""
    '
    'txtWinVersion
    '
    Me.txtWinVersion.Location = New System.Drawing.Point(98, 10)
    Me.txtWinVersion.Name = "txtWinVersion"
    Me.txtWinVersion.ReadOnly = True
    Me.txtWinVersion.Size = New System.Drawing.Size(392, 20)
    Me.txtWinVersion.TabIndex = 14
    Me.txtWinVersion.Tag = "Windows version"
    Me.txtWinVersion.Text = ""
    '
    'Label7
    '
    Me.Label7.AutoSize = True
    Me.Label7.Location = New System.Drawing.Point(35, 91)
    Me.Label7.Name = "Label7"
    Me.Label7.Size = New System.Drawing.Size(57, 13)
    Me.Label7.TabIndex = 12
    Me.Label7.Text = "Excel path"
    '
    'Label6
    '
    Me.Label6.AutoSize = True
    Me.Label6.Location = New System.Drawing.Point(63, 169)
    Me.Label6.Name = "Label6"
    Me.Label6.Size = New System.Drawing.Size(29, 13)
    Me.Label6.TabIndex = 10
    Me.Label6.Text = "User"
    '
    'Label5
    '
    Me.Label5.AutoSize = True
    Me.Label5.Location = New System.Drawing.Point(25, 195)
    Me.Label5.Name = "Label5"
    Me.Label5.Size = New System.Drawing.Size(67, 13)
    Me.Label5.TabIndex = 8
    Me.Label5.Text = "Administrator"
    '
    'Label4
    '
    Me.Label4.AutoSize = True
    Me.Label4.Location = New System.Drawing.Point(27, 270)
    Me.Label4.Name = "Label4"
    Me.Label4.Size = New System.Drawing.Size(65, 13)
    Me.Label4.TabIndex = 6
    Me.Label4.Text = "Active DLLs"
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Location = New System.Drawing.Point(15, 143)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(77, 13)
    Me.Label3.TabIndex = 4
    Me.Label3.Text = "GeodesiX path"
    '
    'Label2
    '
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(28, 39)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(64, 13)
    Me.Label2.TabIndex = 2
    Me.Label2.Text = "Architecture"
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(6, 13)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(88, 13)
    Me.Label1.TabIndex = 0
    Me.Label1.Text = "Windows version"
    '
    'txtXlVersion
    '
    Me.txtXlVersion.Location = New System.Drawing.Point(98, 114)
    Me.txtXlVersion.Name = "txtXlVersion"
    Me.txtXlVersion.ReadOnly = True
    Me.txtXlVersion.Size = New System.Drawing.Size(75, 20)
    Me.txtXlVersion.TabIndex = 22
    Me.txtXlVersion.Tag = "Excel version"
    Me.txtXlVersion.Text = ""
    '
    'Label8
    '
    Me.Label8.AutoSize = True
    Me.Label8.Location = New System.Drawing.Point(22, 117)
    Me.Label8.Name = "Label8"
    Me.Label8.Size = New System.Drawing.Size(70, 13)
    Me.Label8.TabIndex = 21
    Me.Label8.Text = "Excel version"
    '
    'tbcMain
    '
    Me.tbcMain.Controls.Add(Me.tbpSummary)
    Me.tbcMain.Controls.Add(Me.tbpEnvironment)
    Me.tbcMain.Controls.Add(Me.tbpNetwork)
    Me.tbcMain.Controls.Add(Me.tbpGeocoder)
    Me.tbcMain.Controls.Add(Me.tbpAddin)
    Me.tbcMain.Controls.Add(Me.tbpActiveInstall)
    Me.tbcMain.Controls.Add(Me.tbpExcel)
    Me.tbcMain.Controls.Add(Me.tbpLogs)
    Me.tbcMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.tbcMain.Location = New System.Drawing.Point(0, 24)
    Me.tbcMain.Name = "tbcMain"
    Me.tbcMain.SelectedIndex = 0
    Me.tbcMain.Size = New System.Drawing.Size(789, 495)
    Me.tbcMain.TabIndex = 2
    '
    'tbpSummary
    '
    Me.tbpSummary.Controls.Add(Me.Label26)
    Me.tbpSummary.Controls.Add(Me.Label9)
    Me.tbpSummary.Controls.Add(Me.txtMessages)
    Me.tbpSummary.Location = New System.Drawing.Point(4, 22)
    Me.tbpSummary.Name = "tbpSummary"
    Me.tbpSummary.Padding = New System.Windows.Forms.Padding(3)
    Me.tbpSummary.Size = New System.Drawing.Size(781, 469)
    Me.tbpSummary.TabIndex = 1
    Me.tbpSummary.Text = "Summary"
    Me.tbpSummary.UseVisualStyleBackColor = True
    '
    'Label26
    '
    Me.Label26.AutoSize = True
    Me.Label26.Location = New System.Drawing.Point(25, 28)
    Me.Label26.Name = "Label26"
    Me.Label26.Size = New System.Drawing.Size(37, 13)
    Me.Label26.TabIndex = 2
    Me.Label26.Text = "results"
    '
    'Label9
    '
    Me.Label9.AutoSize = True
    Me.Label9.Location = New System.Drawing.Point(7, 13)
    Me.Label9.Name = "Label9"
    Me.Label9.Size = New System.Drawing.Size(57, 13)
    Me.Label9.TabIndex = 1
    Me.Label9.Text = "Diagnostic"
    '
    'txtMessages
    '
    Me.txtMessages.Location = New System.Drawing.Point(68, 10)
    Me.txtMessages.Name = "txtMessages"
    Me.txtMessages.ReadOnly = True
    Me.txtMessages.Size = New System.Drawing.Size(707, 438)
    Me.txtMessages.TabIndex = 0
    Me.txtMessages.Tag = "Errors"
    Me.txtMessages.Text = ""
    '
    'tbpEnvironment
    '
    Me.tbpEnvironment.Controls.Add(Me.txtOfficeCulture)
    Me.tbpEnvironment.Controls.Add(Me.Label31)
    Me.tbpEnvironment.Controls.Add(Me.txtWindowsCulture)
    Me.tbpEnvironment.Controls.Add(Me.Label30)
    Me.tbpEnvironment.Controls.Add(Me.txtMyDocuments)
    Me.tbpEnvironment.Controls.Add(Me.Label25)
    Me.tbpEnvironment.Controls.Add(Me.txtXlVersion)
    Me.tbpEnvironment.Controls.Add(Me.txtWinVersion)
    Me.tbpEnvironment.Controls.Add(Me.Label8)
    Me.tbpEnvironment.Controls.Add(Me.Label1)
    Me.tbpEnvironment.Controls.Add(Me.txtXLPath)
    Me.tbpEnvironment.Controls.Add(Me.Label2)
    Me.tbpEnvironment.Controls.Add(Me.txtAdministrator)
    Me.tbpEnvironment.Controls.Add(Me.Label3)
    Me.tbpEnvironment.Controls.Add(Me.txtUserID)
    Me.tbpEnvironment.Controls.Add(Me.Label4)
    Me.tbpEnvironment.Controls.Add(Me.txtGeodesiXPath)
    Me.tbpEnvironment.Controls.Add(Me.Label5)
    Me.tbpEnvironment.Controls.Add(Me.txtGeodesiXVersion)
    Me.tbpEnvironment.Controls.Add(Me.Label6)
    Me.tbpEnvironment.Controls.Add(Me.txtArchitecture)
    Me.tbpEnvironment.Controls.Add(Me.Label7)
    Me.tbpEnvironment.Location = New System.Drawing.Point(4, 22)
    Me.tbpEnvironment.Name = "tbpEnvironment"
    Me.tbpEnvironment.Padding = New System.Windows.Forms.Padding(3)
    Me.tbpEnvironment.Size = New System.Drawing.Size(781, 469)
    Me.tbpEnvironment.TabIndex = 0
    Me.tbpEnvironment.Tag = "Environment"
    Me.tbpEnvironment.Text = "Environment"
    Me.tbpEnvironment.UseVisualStyleBackColor = True
    '
    'txtOfficeCulture
    '
    Me.txtOfficeCulture.Location = New System.Drawing.Point(98, 244)
    Me.txtOfficeCulture.Name = "txtOfficeCulture"
    Me.txtOfficeCulture.ReadOnly = True
    Me.txtOfficeCulture.Size = New System.Drawing.Size(392, 20)
    Me.txtOfficeCulture.TabIndex = 28
    Me.txtOfficeCulture.Tag = "Office Culture"
    Me.txtOfficeCulture.Text = ""
    '
    'Label31
    '
    Me.Label31.AutoSize = True
    Me.Label31.Location = New System.Drawing.Point(21, 247)
    Me.Label31.Name = "Label31"
    Me.Label31.Size = New System.Drawing.Size(71, 13)
    Me.Label31.TabIndex = 27
    Me.Label31.Text = "Office Culture"
    '
    'txtWindowsCulture
    '
    Me.txtWindowsCulture.Location = New System.Drawing.Point(98, 218)
    Me.txtWindowsCulture.Name = "txtWindowsCulture"
    Me.txtWindowsCulture.ReadOnly = True
    Me.txtWindowsCulture.Size = New System.Drawing.Size(392, 20)
    Me.txtWindowsCulture.TabIndex = 26
    Me.txtWindowsCulture.Tag = "Windows Culture"
    Me.txtWindowsCulture.Text = ""
    '
    'Label30
    '
    Me.Label30.AutoSize = True
    Me.Label30.Location = New System.Drawing.Point(5, 221)
    Me.Label30.Name = "Label30"
    Me.Label30.Size = New System.Drawing.Size(87, 13)
    Me.Label30.TabIndex = 25
    Me.Label30.Text = "Windows Culture"
    '
    'txtMyDocuments
    '
    Me.txtMyDocuments.Location = New System.Drawing.Point(98, 62)
    Me.txtMyDocuments.Name = "txtMyDocuments"
    Me.txtMyDocuments.ReadOnly = True
    Me.txtMyDocuments.Size = New System.Drawing.Size(392, 20)
    Me.txtMyDocuments.TabIndex = 24
    Me.txtMyDocuments.Tag = "My Documents"
    Me.txtMyDocuments.Text = ""
    '
    'Label25
    '
    Me.Label25.AutoSize = True
    Me.Label25.Location = New System.Drawing.Point(16, 65)
    Me.Label25.Name = "Label25"
    Me.Label25.Size = New System.Drawing.Size(78, 13)
    Me.Label25.TabIndex = 23
    Me.Label25.Text = "My Documents"
    '
    'tbpNetwork
    '
    Me.tbpNetwork.Controls.Add(Me.TxtHostIP)
    Me.tbpNetwork.Controls.Add(Me.txtHost)
    Me.tbpNetwork.Controls.Add(Me.Label14)
    Me.tbpNetwork.Controls.Add(Me.Label15)
    Me.tbpNetwork.Controls.Add(Me.Label13)
    Me.tbpNetwork.Controls.Add(Me.txtDNS)
    Me.tbpNetwork.Controls.Add(Me.txtProxyPort)
    Me.tbpNetwork.Controls.Add(Me.txtProxy)
    Me.tbpNetwork.Controls.Add(Me.Label11)
    Me.tbpNetwork.Controls.Add(Me.Label12)
    Me.tbpNetwork.Controls.Add(Me.Label10)
    Me.tbpNetwork.Controls.Add(Me.txtIpAddress)
    Me.tbpNetwork.Location = New System.Drawing.Point(4, 22)
    Me.tbpNetwork.Name = "tbpNetwork"
    Me.tbpNetwork.Size = New System.Drawing.Size(781, 469)
    Me.tbpNetwork.TabIndex = 2
    Me.tbpNetwork.Text = "Network"
    Me.tbpNetwork.UseVisualStyleBackColor = True
    '
    'TxtHostIP
    '
    Me.TxtHostIP.Location = New System.Drawing.Point(94, 261)
    Me.TxtHostIP.Name = "TxtHostIP"
    Me.TxtHostIP.ReadOnly = True
    Me.TxtHostIP.Size = New System.Drawing.Size(253, 113)
    Me.TxtHostIP.TabIndex = 28
    Me.TxtHostIP.Tag = "DNS test host resolves to"
    Me.TxtHostIP.Text = ""
    '
    'txtHost
    '
    Me.txtHost.Location = New System.Drawing.Point(94, 235)
    Me.txtHost.Name = "txtHost"
    Me.txtHost.ReadOnly = True
    Me.txtHost.Size = New System.Drawing.Size(253, 20)
    Me.txtHost.TabIndex = 27
    Me.txtHost.Tag = "DNS test host name"
    Me.txtHost.Text = ""
    '
    'Label14
    '
    Me.Label14.AutoSize = True
    Me.Label14.Location = New System.Drawing.Point(59, 238)
    Me.Label14.Name = "Label14"
    Me.Label14.Size = New System.Drawing.Size(29, 13)
    Me.Label14.TabIndex = 25
    Me.Label14.Text = "Host"
    Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'Label15
    '
    Me.Label15.AutoSize = True
    Me.Label15.Location = New System.Drawing.Point(30, 264)
    Me.Label15.Name = "Label15"
    Me.Label15.Size = New System.Drawing.Size(58, 13)
    Me.Label15.TabIndex = 26
    Me.Label15.Text = "resolves to"
    Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'Label13
    '
    Me.Label13.AutoSize = True
    Me.Label13.Location = New System.Drawing.Point(15, 80)
    Me.Label13.Name = "Label13"
    Me.Label13.Size = New System.Drawing.Size(73, 13)
    Me.Label13.TabIndex = 23
    Me.Label13.Text = "DNS server(s)"
    '
    'txtDNS
    '
    Me.txtDNS.Location = New System.Drawing.Point(94, 77)
    Me.txtDNS.Name = "txtDNS"
    Me.txtDNS.ReadOnly = True
    Me.txtDNS.Size = New System.Drawing.Size(253, 61)
    Me.txtDNS.TabIndex = 24
    Me.txtDNS.Tag = "DNS servers"
    Me.txtDNS.Text = ""
    '
    'txtProxyPort
    '
    Me.txtProxyPort.Location = New System.Drawing.Point(94, 189)
    Me.txtProxyPort.Name = "txtProxyPort"
    Me.txtProxyPort.ReadOnly = True
    Me.txtProxyPort.Size = New System.Drawing.Size(120, 20)
    Me.txtProxyPort.TabIndex = 22
    Me.txtProxyPort.Tag = "Proxy port"
    Me.txtProxyPort.Text = ""
    '
    'txtProxy
    '
    Me.txtProxy.Location = New System.Drawing.Point(94, 163)
    Me.txtProxy.Name = "txtProxy"
    Me.txtProxy.ReadOnly = True
    Me.txtProxy.Size = New System.Drawing.Size(253, 20)
    Me.txtProxy.TabIndex = 21
    Me.txtProxy.Tag = "Proxy server"
    Me.txtProxy.Text = ""
    '
    'Label11
    '
    Me.Label11.AutoSize = True
    Me.Label11.Location = New System.Drawing.Point(21, 166)
    Me.Label11.Name = "Label11"
    Me.Label11.Size = New System.Drawing.Size(67, 13)
    Me.Label11.TabIndex = 18
    Me.Label11.Text = "Proxy Server"
    Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'Label12
    '
    Me.Label12.AutoSize = True
    Me.Label12.Location = New System.Drawing.Point(62, 192)
    Me.Label12.Name = "Label12"
    Me.Label12.Size = New System.Drawing.Size(26, 13)
    Me.Label12.TabIndex = 20
    Me.Label12.Text = "Port"
    Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
    '
    'Label10
    '
    Me.Label10.AutoSize = True
    Me.Label10.Location = New System.Drawing.Point(14, 13)
    Me.Label10.Name = "Label10"
    Me.Label10.Size = New System.Drawing.Size(74, 13)
    Me.Label10.TabIndex = 16
    Me.Label10.Text = "IP address(es)"
    '
    'txtIpAddress
    '
    Me.txtIpAddress.Location = New System.Drawing.Point(94, 10)
    Me.txtIpAddress.Name = "txtIpAddress"
    Me.txtIpAddress.ReadOnly = True
    Me.txtIpAddress.Size = New System.Drawing.Size(253, 61)
    Me.txtIpAddress.TabIndex = 17
    Me.txtIpAddress.Tag = "IP Addresses"
    Me.txtIpAddress.Text = ""
    '
    'tbpGeocoder
    '
    Me.tbpGeocoder.Controls.Add(Me.txtTimer)
    Me.tbpGeocoder.Controls.Add(Me.Label21)
    Me.tbpGeocoder.Controls.Add(Me.txtGeocoderAddress)
    Me.tbpGeocoder.Controls.Add(Me.txtGeocoderLongitude)
    Me.tbpGeocoder.Controls.Add(Me.txtGeocoderLatitude)
    Me.tbpGeocoder.Controls.Add(Me.txtGeocoderStatus)
    Me.tbpGeocoder.Controls.Add(Me.txtGeocoderPlace)
    Me.tbpGeocoder.Controls.Add(Me.Label16)
    Me.tbpGeocoder.Controls.Add(Me.Label17)
    Me.tbpGeocoder.Controls.Add(Me.Label18)
    Me.tbpGeocoder.Controls.Add(Me.Label19)
    Me.tbpGeocoder.Controls.Add(Me.Label20)
    Me.tbpGeocoder.Location = New System.Drawing.Point(4, 22)
    Me.tbpGeocoder.Name = "tbpGeocoder"
    Me.tbpGeocoder.Size = New System.Drawing.Size(781, 469)
    Me.tbpGeocoder.TabIndex = 3
    Me.tbpGeocoder.Text = "Geocoder"
    Me.tbpGeocoder.UseVisualStyleBackColor = True
    '
    'txtTimer
    '
    Me.txtTimer.Location = New System.Drawing.Point(75, 280)
    Me.txtTimer.Name = "txtTimer"
    Me.txtTimer.ReadOnly = True
    Me.txtTimer.Size = New System.Drawing.Size(452, 20)
    Me.txtTimer.TabIndex = 29
    Me.txtTimer.Tag = "Timer info"
    Me.txtTimer.Text = ""
    '
    'Label21
    '
    Me.Label21.AutoSize = True
    Me.Label21.Location = New System.Drawing.Point(16, 283)
    Me.Label21.Name = "Label21"
    Me.Label21.Size = New System.Drawing.Size(53, 13)
    Me.Label21.TabIndex = 28
    Me.Label21.Text = "Timer info"
    '
    'txtGeocoderAddress
    '
    Me.txtGeocoderAddress.Location = New System.Drawing.Point(75, 88)
    Me.txtGeocoderAddress.Name = "txtGeocoderAddress"
    Me.txtGeocoderAddress.ReadOnly = True
    Me.txtGeocoderAddress.Size = New System.Drawing.Size(249, 59)
    Me.txtGeocoderAddress.TabIndex = 27
    Me.txtGeocoderAddress.Tag = "Formatted address"
    Me.txtGeocoderAddress.Text = ""
    '
    'txtGeocoderLongitude
    '
    Me.txtGeocoderLongitude.Location = New System.Drawing.Point(75, 62)
    Me.txtGeocoderLongitude.Name = "txtGeocoderLongitude"
    Me.txtGeocoderLongitude.ReadOnly = True
    Me.txtGeocoderLongitude.Size = New System.Drawing.Size(98, 20)
    Me.txtGeocoderLongitude.TabIndex = 26
    Me.txtGeocoderLongitude.Tag = "Longitude"
    Me.txtGeocoderLongitude.Text = ""
    '
    'txtGeocoderLatitude
    '
    Me.txtGeocoderLatitude.Location = New System.Drawing.Point(75, 36)
    Me.txtGeocoderLatitude.Name = "txtGeocoderLatitude"
    Me.txtGeocoderLatitude.ReadOnly = True
    Me.txtGeocoderLatitude.Size = New System.Drawing.Size(98, 20)
    Me.txtGeocoderLatitude.TabIndex = 25
    Me.txtGeocoderLatitude.Tag = "Latitude"
    Me.txtGeocoderLatitude.Text = ""
    '
    'txtGeocoderStatus
    '
    Me.txtGeocoderStatus.Location = New System.Drawing.Point(75, 153)
    Me.txtGeocoderStatus.Name = "txtGeocoderStatus"
    Me.txtGeocoderStatus.ReadOnly = True
    Me.txtGeocoderStatus.Size = New System.Drawing.Size(452, 121)
    Me.txtGeocoderStatus.TabIndex = 24
    Me.txtGeocoderStatus.Tag = "Status"
    Me.txtGeocoderStatus.Text = ""
    '
    'txtGeocoderPlace
    '
    Me.txtGeocoderPlace.Location = New System.Drawing.Point(75, 10)
    Me.txtGeocoderPlace.Name = "txtGeocoderPlace"
    Me.txtGeocoderPlace.ReadOnly = True
    Me.txtGeocoderPlace.Size = New System.Drawing.Size(249, 20)
    Me.txtGeocoderPlace.TabIndex = 23
    Me.txtGeocoderPlace.Tag = "Place"
    Me.txtGeocoderPlace.Text = ""
    '
    'Label16
    '
    Me.Label16.AutoSize = True
    Me.Label16.Location = New System.Drawing.Point(24, 91)
    Me.Label16.Name = "Label16"
    Me.Label16.Size = New System.Drawing.Size(45, 13)
    Me.Label16.TabIndex = 9
    Me.Label16.Text = "Address"
    '
    'Label17
    '
    Me.Label17.AutoSize = True
    Me.Label17.Location = New System.Drawing.Point(15, 65)
    Me.Label17.Name = "Label17"
    Me.Label17.Size = New System.Drawing.Size(54, 13)
    Me.Label17.TabIndex = 8
    Me.Label17.Text = "Longitude"
    '
    'Label18
    '
    Me.Label18.AutoSize = True
    Me.Label18.Location = New System.Drawing.Point(24, 39)
    Me.Label18.Name = "Label18"
    Me.Label18.Size = New System.Drawing.Size(45, 13)
    Me.Label18.TabIndex = 7
    Me.Label18.Text = "Latitude"
    '
    'Label19
    '
    Me.Label19.AutoSize = True
    Me.Label19.Location = New System.Drawing.Point(32, 156)
    Me.Label19.Name = "Label19"
    Me.Label19.Size = New System.Drawing.Size(37, 13)
    Me.Label19.TabIndex = 6
    Me.Label19.Text = "Status"
    '
    'Label20
    '
    Me.Label20.AutoSize = True
    Me.Label20.Location = New System.Drawing.Point(35, 13)
    Me.Label20.Name = "Label20"
    Me.Label20.Size = New System.Drawing.Size(34, 13)
    Me.Label20.TabIndex = 5
    Me.Label20.Text = "Place"
    '
    'tbpAddin
    '
    Me.tbpAddin.Controls.Add(Me.txtAddinStatus)
    Me.tbpAddin.Controls.Add(Me.Label22)
    Me.tbpAddin.Location = New System.Drawing.Point(4, 22)
    Me.tbpAddin.Name = "tbpAddin"
    Me.tbpAddin.Size = New System.Drawing.Size(781, 469)
    Me.tbpAddin.TabIndex = 4
    Me.tbpAddin.Text = "Addin"
    Me.tbpAddin.UseVisualStyleBackColor = True
    '
    'txtAddinStatus
    '
    Me.txtAddinStatus.Location = New System.Drawing.Point(60, 10)
    Me.txtAddinStatus.Name = "txtAddinStatus"
    Me.txtAddinStatus.ReadOnly = True
    Me.txtAddinStatus.Size = New System.Drawing.Size(713, 438)
    Me.txtAddinStatus.TabIndex = 26
    Me.txtAddinStatus.Tag = "Addin status"
    Me.txtAddinStatus.Text = ""
    '
    'Label22
    '
    Me.Label22.AutoSize = True
    Me.Label22.Location = New System.Drawing.Point(9, 13)
    Me.Label22.Name = "Label22"
    Me.Label22.Size = New System.Drawing.Size(45, 13)
    Me.Label22.TabIndex = 25
    Me.Label22.Text = "Registry"
    '
    'tbpActiveInstall
    '
    Me.tbpActiveInstall.Controls.Add(Me.Label23)
    Me.tbpActiveInstall.Controls.Add(Me.txtActiveInstallStatus)
    Me.tbpActiveInstall.Location = New System.Drawing.Point(4, 22)
    Me.tbpActiveInstall.Name = "tbpActiveInstall"
    Me.tbpActiveInstall.Size = New System.Drawing.Size(781, 469)
    Me.tbpActiveInstall.TabIndex = 5
    Me.tbpActiveInstall.Text = "Active Install"
    Me.tbpActiveInstall.UseVisualStyleBackColor = True
    '
    'Label23
    '
    Me.Label23.AutoSize = True
    Me.Label23.Location = New System.Drawing.Point(5, 13)
    Me.Label23.Name = "Label23"
    Me.Label23.Size = New System.Drawing.Size(55, 13)
    Me.Label23.TabIndex = 3
    Me.Label23.Text = "Messages"
    '
    'txtActiveInstallStatus
    '
    Me.txtActiveInstallStatus.Location = New System.Drawing.Point(66, 10)
    Me.txtActiveInstallStatus.Name = "txtActiveInstallStatus"
    Me.txtActiveInstallStatus.ReadOnly = True
    Me.txtActiveInstallStatus.Size = New System.Drawing.Size(707, 438)
    Me.txtActiveInstallStatus.TabIndex = 2
    Me.txtActiveInstallStatus.Tag = "Active Install status"
    Me.txtActiveInstallStatus.Text = ""
    '
    'tbpExcel
    '
    Me.tbpExcel.Controls.Add(Me.Label24)
    Me.tbpExcel.Controls.Add(Me.txtExcelStatus)
    Me.tbpExcel.Location = New System.Drawing.Point(4, 22)
    Me.tbpExcel.Name = "tbpExcel"
    Me.tbpExcel.Size = New System.Drawing.Size(781, 469)
    Me.tbpExcel.TabIndex = 6
    Me.tbpExcel.Text = "Excel"
    Me.tbpExcel.UseVisualStyleBackColor = True
    '
    'Label24
    '
    Me.Label24.AutoSize = True
    Me.Label24.Location = New System.Drawing.Point(8, 13)
    Me.Label24.Name = "Label24"
    Me.Label24.Size = New System.Drawing.Size(55, 13)
    Me.Label24.TabIndex = 5
    Me.Label24.Text = "Messages"
    '
    'txtExcelStatus
    '
    Me.txtExcelStatus.Location = New System.Drawing.Point(69, 10)
    Me.txtExcelStatus.Name = "txtExcelStatus"
    Me.txtExcelStatus.ReadOnly = True
    Me.txtExcelStatus.Size = New System.Drawing.Size(704, 438)
    Me.txtExcelStatus.TabIndex = 4
    Me.txtExcelStatus.Tag = "Excel status"
    Me.txtExcelStatus.Text = ""
    '
    'tbpLogs
    '
    Me.tbpLogs.Controls.Add(Me.rtbNLog)
    Me.tbpLogs.Controls.Add(Me.Label29)
    Me.tbpLogs.Controls.Add(Me.rtbADXLoader)
    Me.tbpLogs.Controls.Add(Me.Label28)
    Me.tbpLogs.Controls.Add(Me.rtbADXRegistrator)
    Me.tbpLogs.Controls.Add(Me.Label27)
    Me.tbpLogs.Location = New System.Drawing.Point(4, 22)
    Me.tbpLogs.Name = "tbpLogs"
    Me.tbpLogs.Size = New System.Drawing.Size(781, 469)
    Me.tbpLogs.TabIndex = 7
    Me.tbpLogs.Text = "Logs"
    Me.tbpLogs.UseVisualStyleBackColor = True
    '
    'rtbNLog
    '
    Me.rtbNLog.Location = New System.Drawing.Point(94, 258)
    Me.rtbNLog.Name = "rtbNLog"
    Me.rtbNLog.ReadOnly = True
    Me.rtbNLog.Size = New System.Drawing.Size(665, 104)
    Me.rtbNLog.TabIndex = 32
    Me.rtbNLog.Tag = "GeodesiX.log"
    Me.rtbNLog.Text = ""
    '
    'Label29
    '
    Me.Label29.AutoSize = True
    Me.Label29.Location = New System.Drawing.Point(55, 261)
    Me.Label29.Name = "Label29"
    Me.Label29.Size = New System.Drawing.Size(33, 13)
    Me.Label29.TabIndex = 31
    Me.Label29.Text = "NLog"
    '
    'rtbADXLoader
    '
    Me.rtbADXLoader.Location = New System.Drawing.Point(94, 138)
    Me.rtbADXLoader.Name = "rtbADXLoader"
    Me.rtbADXLoader.ReadOnly = True
    Me.rtbADXLoader.Size = New System.Drawing.Size(665, 104)
    Me.rtbADXLoader.TabIndex = 30
    Me.rtbADXLoader.Tag = "ADXLoader.log"
    Me.rtbADXLoader.Text = ""
    '
    'Label28
    '
    Me.Label28.AutoSize = True
    Me.Label28.Location = New System.Drawing.Point(26, 141)
    Me.Label28.Name = "Label28"
    Me.Label28.Size = New System.Drawing.Size(62, 13)
    Me.Label28.TabIndex = 29
    Me.Label28.Text = "ADXLoader"
    '
    'rtbADXRegistrator
    '
    Me.rtbADXRegistrator.Location = New System.Drawing.Point(94, 10)
    Me.rtbADXRegistrator.Name = "rtbADXRegistrator"
    Me.rtbADXRegistrator.ReadOnly = True
    Me.rtbADXRegistrator.Size = New System.Drawing.Size(665, 104)
    Me.rtbADXRegistrator.TabIndex = 28
    Me.rtbADXRegistrator.Tag = "ADXRegistrator.log"
    Me.rtbADXRegistrator.Text = ""
    '
    'Label27
    '
    Me.Label27.AutoSize = True
    Me.Label27.Location = New System.Drawing.Point(8, 13)
    Me.Label27.Name = "Label27"
    Me.Label27.Size = New System.Drawing.Size(80, 13)
    Me.Label27.TabIndex = 27
    Me.Label27.Text = "ADXRegistrator"
    '
    'MenuStrip1
    '
    Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.RunToolStripMenuItem, Me.ReportToolStripMenuItem})
    Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
    Me.MenuStrip1.Name = "MenuStrip1"
    Me.MenuStrip1.Size = New System.Drawing.Size(789, 24)
    Me.MenuStrip1.TabIndex = 3
    Me.MenuStrip1.Text = "MenuStrip1"
    '
    'FileToolStripMenuItem
    '
    Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.QuitToolStripMenuItem})
    Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
    Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
    Me.FileToolStripMenuItem.Text = "&File"
    '
    'QuitToolStripMenuItem
    '
    Me.QuitToolStripMenuItem.Name = "QuitToolStripMenuItem"
    Me.QuitToolStripMenuItem.Size = New System.Drawing.Size(97, 22)
    Me.QuitToolStripMenuItem.Text = "&Quit"
    '
    'RunToolStripMenuItem
    '
    Me.RunToolStripMenuItem.Name = "RunToolStripMenuItem"
    Me.RunToolStripMenuItem.Size = New System.Drawing.Size(72, 20)
    Me.RunToolStripMenuItem.Text = "&Run again"
    '
    'ReportToolStripMenuItem
    '
    Me.ReportToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ViewToolStripMenuItem, Me.SaveToolStripMenuItem, Me.SendToolStripMenuItem})
    Me.ReportToolStripMenuItem.Name = "ReportToolStripMenuItem"
    Me.ReportToolStripMenuItem.Size = New System.Drawing.Size(54, 20)
    Me.ReportToolStripMenuItem.Text = "&Report"
    '
    'ViewToolStripMenuItem
    '
    Me.ViewToolStripMenuItem.Name = "ViewToolStripMenuItem"
    Me.ViewToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
    Me.ViewToolStripMenuItem.Text = "&View"
    '
    'SaveToolStripMenuItem
    '
    Me.SaveToolStripMenuItem.Name = "SaveToolStripMenuItem"
    Me.SaveToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
    Me.SaveToolStripMenuItem.Text = "&Save"
    '
    'SendToolStripMenuItem
    '
    Me.SendToolStripMenuItem.Name = "SendToolStripMenuItem"
    Me.SendToolStripMenuItem.Size = New System.Drawing.Size(148, 22)
    Me.SendToolStripMenuItem.Text = "Send by &Email"
    '
    'StatusStrip1
    '
    Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.StatusLabel, Me.StatusProgress})
    Me.StatusStrip1.Location = New System.Drawing.Point(0, 497)
    Me.StatusStrip1.Name = "StatusStrip1"
    Me.StatusStrip1.Size = New System.Drawing.Size(789, 22)
    Me.StatusStrip1.TabIndex = 4
    Me.StatusStrip1.Text = "StatusStrip1"
    '
    'ToolStripStatusLabel1
    '
    Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
    Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
    '
    'StatusLabel
    '
    Me.StatusLabel.Name = "StatusLabel"
    Me.StatusLabel.Size = New System.Drawing.Size(0, 17)
    Me.StatusLabel.Visible = False
    '
    'StatusProgress
    '
    Me.StatusProgress.Name = "StatusProgress"
    Me.StatusProgress.Size = New System.Drawing.Size(100, 16)
    Me.StatusProgress.Style = System.Windows.Forms.ProgressBarStyle.Marquee
    Me.StatusProgress.Visible = False
    '
    'Timer1
    '
    Me.Timer1.Enabled = True
    Me.Timer1.Interval = 500
    '
    'mainform
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(789, 519)
    Me.Controls.Add(Me.StatusStrip1)
    Me.Controls.Add(Me.tbcMain)
    Me.Controls.Add(Me.MenuStrip1)
    Me.MainMenuStrip = Me.MenuStrip1
    Me.Name = "mainform"
    Me.Text = "GeodesiX Troubleshooter"
    Me.tbcMain.ResumeLayout(False)
    Me.tbpSummary.ResumeLayout(False)
    Me.tbpSummary.PerformLayout()
    Me.tbpEnvironment.ResumeLayout(False)
    Me.tbpEnvironment.PerformLayout()
    Me.tbpNetwork.ResumeLayout(False)
    Me.tbpNetwork.PerformLayout()
    Me.tbpGeocoder.ResumeLayout(False)
    Me.tbpGeocoder.PerformLayout()
    Me.tbpAddin.ResumeLayout(False)
    Me.tbpAddin.PerformLayout()
    Me.tbpActiveInstall.ResumeLayout(False)
    Me.tbpActiveInstall.PerformLayout()
    Me.tbpExcel.ResumeLayout(False)
    Me.tbpExcel.PerformLayout()
    Me.tbpLogs.ResumeLayout(False)
    Me.tbpLogs.PerformLayout()
    Me.MenuStrip1.ResumeLayout(False)
    Me.MenuStrip1.PerformLayout()
    Me.StatusStrip1.ResumeLayout(False)
    Me.StatusStrip1.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Friend WithEvents Label6 As System.Windows.Forms.Label
  Friend WithEvents Label5 As System.Windows.Forms.Label
  Friend WithEvents Label4 As System.Windows.Forms.Label
  Friend WithEvents Label3 As System.Windows.Forms.Label
  Friend WithEvents Label2 As System.Windows.Forms.Label
  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents Label7 As System.Windows.Forms.Label
  Friend WithEvents txtWinVersion As System.Windows.Forms.RichTextBox
  Friend WithEvents txtAdministrator As System.Windows.Forms.RichTextBox
  Friend WithEvents txtUserID As System.Windows.Forms.RichTextBox
  Friend WithEvents txtGeodesiXPath As System.Windows.Forms.RichTextBox
  Friend WithEvents txtGeodesiXVersion As System.Windows.Forms.RichTextBox
  Friend WithEvents txtXLPath As System.Windows.Forms.RichTextBox
  Friend WithEvents txtArchitecture As System.Windows.Forms.RichTextBox
  Friend WithEvents txtXlVersion As System.Windows.Forms.RichTextBox
  Friend WithEvents Label8 As System.Windows.Forms.Label
  Friend WithEvents tbcMain As System.Windows.Forms.TabControl
  Friend WithEvents tbpEnvironment As System.Windows.Forms.TabPage
  Friend WithEvents tbpSummary As System.Windows.Forms.TabPage
  Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
  Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents QuitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents RunToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents ReportToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents SendToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents SaveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
  Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents Label9 As System.Windows.Forms.Label
  Friend WithEvents txtMessages As System.Windows.Forms.RichTextBox
  Friend WithEvents tbpNetwork As System.Windows.Forms.TabPage
  Friend WithEvents Label10 As System.Windows.Forms.Label
  Friend WithEvents txtIpAddress As System.Windows.Forms.RichTextBox
  Friend WithEvents txtProxyPort As System.Windows.Forms.RichTextBox
  Friend WithEvents txtProxy As System.Windows.Forms.RichTextBox
  Friend WithEvents Label11 As System.Windows.Forms.Label
  Friend WithEvents Label12 As System.Windows.Forms.Label
  Friend WithEvents Label13 As System.Windows.Forms.Label
  Friend WithEvents txtDNS As System.Windows.Forms.RichTextBox
  Friend WithEvents TxtHostIP As System.Windows.Forms.RichTextBox
  Friend WithEvents txtHost As System.Windows.Forms.RichTextBox
  Friend WithEvents Label14 As System.Windows.Forms.Label
  Friend WithEvents Label15 As System.Windows.Forms.Label
  Friend WithEvents tbpGeocoder As System.Windows.Forms.TabPage
  Friend WithEvents txtGeocoderAddress As System.Windows.Forms.RichTextBox
  Friend WithEvents txtGeocoderLongitude As System.Windows.Forms.RichTextBox
  Friend WithEvents txtGeocoderLatitude As System.Windows.Forms.RichTextBox
  Friend WithEvents txtGeocoderStatus As System.Windows.Forms.RichTextBox
  Friend WithEvents txtGeocoderPlace As System.Windows.Forms.RichTextBox
  Friend WithEvents Label16 As System.Windows.Forms.Label
  Friend WithEvents Label17 As System.Windows.Forms.Label
  Friend WithEvents Label18 As System.Windows.Forms.Label
  Friend WithEvents Label19 As System.Windows.Forms.Label
  Friend WithEvents Label20 As System.Windows.Forms.Label
  Friend WithEvents txtTimer As System.Windows.Forms.RichTextBox
  Friend WithEvents Label21 As System.Windows.Forms.Label
  Friend WithEvents tbpAddin As System.Windows.Forms.TabPage
  Friend WithEvents txtAddinStatus As System.Windows.Forms.RichTextBox
  Friend WithEvents Label22 As System.Windows.Forms.Label
  Friend WithEvents tbpActiveInstall As System.Windows.Forms.TabPage
  Friend WithEvents Label23 As System.Windows.Forms.Label
  Friend WithEvents txtActiveInstallStatus As System.Windows.Forms.RichTextBox
  Friend WithEvents tbpExcel As System.Windows.Forms.TabPage
  Friend WithEvents Label24 As System.Windows.Forms.Label
  Friend WithEvents txtExcelStatus As System.Windows.Forms.RichTextBox
  Friend WithEvents txtMyDocuments As System.Windows.Forms.RichTextBox
  Friend WithEvents Label25 As System.Windows.Forms.Label
  Friend WithEvents StatusLabel As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents StatusProgress As System.Windows.Forms.ToolStripProgressBar
  Friend WithEvents Timer1 As System.Windows.Forms.Timer
  Friend WithEvents ViewToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents Label26 As System.Windows.Forms.Label
  Friend WithEvents tbpLogs As System.Windows.Forms.TabPage
  Friend WithEvents rtbNLog As System.Windows.Forms.RichTextBox
  Friend WithEvents Label29 As System.Windows.Forms.Label
  Friend WithEvents rtbADXLoader As System.Windows.Forms.RichTextBox
  Friend WithEvents Label28 As System.Windows.Forms.Label
  Friend WithEvents rtbADXRegistrator As System.Windows.Forms.RichTextBox
  Friend WithEvents Label27 As System.Windows.Forms.Label
  Friend WithEvents txtOfficeCulture As System.Windows.Forms.RichTextBox
  Friend WithEvents Label31 As System.Windows.Forms.Label
  Friend WithEvents txtWindowsCulture As System.Windows.Forms.RichTextBox
  Friend WithEvents Label30 As System.Windows.Forms.Label

End Class
