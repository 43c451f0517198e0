Partial Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMain))
        Me.picButton = New System.Windows.Forms.Panel
        Me.btnIx1D = New System.Windows.Forms.Button
        Me.btnRes3DInv = New System.Windows.Forms.Button
        Me.btnExit = New System.Windows.Forms.Button
        Me.btnDelete = New System.Windows.Forms.Button
        Me.btnRes2DInv = New System.Windows.Forms.Button
        Me.btnIPI2Win = New System.Windows.Forms.Button
        Me.btnSurfer = New System.Windows.Forms.Button
        Me.btnOpen = New System.Windows.Forms.Button
        Me.btnDownloadMethods = New System.Windows.Forms.Button
        Me.btnDownload = New System.Windows.Forms.Button
        Me.lstFiles2 = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader6 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader5 = New System.Windows.Forms.ColumnHeader
        Me.TreFolder2 = New System.Windows.Forms.TreeView
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel2 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel3 = New System.Windows.Forms.StatusBarPanel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.pnlPatch = New System.Windows.Forms.Panel
        Me.btnPatch = New System.Windows.Forms.Button
        Me.lblPatch = New System.Windows.Forms.Label
        Me.prbPatch = New System.Windows.Forms.ProgressBar
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.mnuProject = New System.Windows.Forms.MenuItem
        Me.mnuFolderNew = New System.Windows.Forms.MenuItem
        Me.mnuSubFolderNew = New System.Windows.Forms.MenuItem
        Me.mnuProjectSep1 = New System.Windows.Forms.MenuItem
        Me.mnuFolderRename = New System.Windows.Forms.MenuItem
        Me.mnuFolderDelete = New System.Windows.Forms.MenuItem
        Me.mnuProjectSep2 = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuMethod = New System.Windows.Forms.MenuItem
        Me.mnuMSetDownload = New System.Windows.Forms.MenuItem
        Me.mnuMethodSep1 = New System.Windows.Forms.MenuItem
        Me.mnuNewVESSet = New System.Windows.Forms.MenuItem
        Me.mnuNewMCSet = New System.Windows.Forms.MenuItem
        Me.mnuNewMC3DSet = New System.Windows.Forms.MenuItem
        Me.mnuOpenMSet = New System.Windows.Forms.MenuItem
        Me.mnuData = New System.Windows.Forms.MenuItem
        Me.mnuDataDownload = New System.Windows.Forms.MenuItem
        Me.mnuDataSep1 = New System.Windows.Forms.MenuItem
        Me.mnuDataView = New System.Windows.Forms.MenuItem
        Me.mnuDataExport = New System.Windows.Forms.MenuItem
        Me.mnuExportSurfer = New System.Windows.Forms.MenuItem
        Me.mnuExportIPI2Win = New System.Windows.Forms.MenuItem
        Me.mnuExportRes2DInv = New System.Windows.Forms.MenuItem
        Me.mnuDataDelete = New System.Windows.Forms.MenuItem
        Me.mnuOptions = New System.Windows.Forms.MenuItem
        Me.mnuComPort = New System.Windows.Forms.MenuItem
        Me._mnuCOM_0 = New System.Windows.Forms.MenuItem
        Me._mnuCOM_1 = New System.Windows.Forms.MenuItem
        Me._mnuCOM_2 = New System.Windows.Forms.MenuItem
        Me._mnuCOM_3 = New System.Windows.Forms.MenuItem
        Me._mnuCOM_4 = New System.Windows.Forms.MenuItem
        Me._mnuCOM_5 = New System.Windows.Forms.MenuItem
        Me._mnuCOM_6 = New System.Windows.Forms.MenuItem
        Me._mnuCOM_7 = New System.Windows.Forms.MenuItem
        Me._mnuCOM_8 = New System.Windows.Forms.MenuItem
        Me._mnuCOM_9 = New System.Windows.Forms.MenuItem
        Me.mnuSetEditProg = New System.Windows.Forms.MenuItem
        Me.mnuUpgrade = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.picButton.SuspendLayout()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.pnlPatch.SuspendLayout()
        Me.SuspendLayout()
        '
        'picButton
        '
        Me.picButton.BackColor = System.Drawing.SystemColors.Control
        Me.picButton.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.picButton.Controls.Add(Me.btnIx1D)
        Me.picButton.Controls.Add(Me.btnRes3DInv)
        Me.picButton.Controls.Add(Me.btnExit)
        Me.picButton.Controls.Add(Me.btnDelete)
        Me.picButton.Controls.Add(Me.btnRes2DInv)
        Me.picButton.Controls.Add(Me.btnIPI2Win)
        Me.picButton.Controls.Add(Me.btnSurfer)
        Me.picButton.Controls.Add(Me.btnOpen)
        Me.picButton.Controls.Add(Me.btnDownloadMethods)
        Me.picButton.Controls.Add(Me.btnDownload)
        Me.picButton.Cursor = System.Windows.Forms.Cursors.Default
        Me.picButton.Dock = System.Windows.Forms.DockStyle.Right
        Me.picButton.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.picButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.picButton.Location = New System.Drawing.Point(700, 0)
        Me.picButton.Name = "picButton"
        Me.picButton.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.picButton.Size = New System.Drawing.Size(92, 480)
        Me.picButton.TabIndex = 10
        Me.picButton.TabStop = True
        '
        'btnIx1D
        '
        Me.btnIx1D.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnIx1D.Location = New System.Drawing.Point(0, 225)
        Me.btnIx1D.Name = "btnIx1D"
        Me.btnIx1D.Size = New System.Drawing.Size(89, 45)
        Me.btnIx1D.TabIndex = 7
        Me.btnIx1D.Text = "Export to IX1D"
        '
        'btnRes3DInv
        '
        Me.btnRes3DInv.BackColor = System.Drawing.SystemColors.Control
        Me.btnRes3DInv.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnRes3DInv.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnRes3DInv.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnRes3DInv.Location = New System.Drawing.Point(0, 315)
        Me.btnRes3DInv.Name = "btnRes3DInv"
        Me.btnRes3DInv.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnRes3DInv.Size = New System.Drawing.Size(89, 45)
        Me.btnRes3DInv.TabIndex = 9
        Me.btnRes3DInv.Text = "Export to Res3DInv"
        '
        'btnExit
        '
        Me.btnExit.BackColor = System.Drawing.SystemColors.Control
        Me.btnExit.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnExit.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnExit.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnExit.Location = New System.Drawing.Point(0, 405)
        Me.btnExit.Name = "btnExit"
        Me.btnExit.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnExit.Size = New System.Drawing.Size(89, 45)
        Me.btnExit.TabIndex = 11
        Me.btnExit.Text = "Exit"
        '
        'btnDelete
        '
        Me.btnDelete.BackColor = System.Drawing.SystemColors.Control
        Me.btnDelete.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnDelete.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnDelete.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnDelete.Location = New System.Drawing.Point(0, 360)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnDelete.Size = New System.Drawing.Size(89, 45)
        Me.btnDelete.TabIndex = 10
        Me.btnDelete.Text = "Delete"
        '
        'btnRes2DInv
        '
        Me.btnRes2DInv.BackColor = System.Drawing.SystemColors.Control
        Me.btnRes2DInv.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnRes2DInv.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnRes2DInv.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnRes2DInv.Location = New System.Drawing.Point(0, 270)
        Me.btnRes2DInv.Name = "btnRes2DInv"
        Me.btnRes2DInv.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnRes2DInv.Size = New System.Drawing.Size(89, 45)
        Me.btnRes2DInv.TabIndex = 8
        Me.btnRes2DInv.Text = "Export to Res2DInv"
        '
        'btnIPI2Win
        '
        Me.btnIPI2Win.BackColor = System.Drawing.SystemColors.Control
        Me.btnIPI2Win.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnIPI2Win.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnIPI2Win.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnIPI2Win.Location = New System.Drawing.Point(0, 180)
        Me.btnIPI2Win.Name = "btnIPI2Win"
        Me.btnIPI2Win.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnIPI2Win.Size = New System.Drawing.Size(89, 45)
        Me.btnIPI2Win.TabIndex = 6
        Me.btnIPI2Win.Text = "Export to IPI2Win"
        '
        'btnSurfer
        '
        Me.btnSurfer.BackColor = System.Drawing.SystemColors.Control
        Me.btnSurfer.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnSurfer.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnSurfer.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnSurfer.Location = New System.Drawing.Point(0, 135)
        Me.btnSurfer.Name = "btnSurfer"
        Me.btnSurfer.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnSurfer.Size = New System.Drawing.Size(89, 45)
        Me.btnSurfer.TabIndex = 5
        Me.btnSurfer.Text = "Export to Surfer"
        '
        'btnOpen
        '
        Me.btnOpen.BackColor = System.Drawing.SystemColors.Control
        Me.btnOpen.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnOpen.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnOpen.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOpen.Location = New System.Drawing.Point(0, 90)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnOpen.Size = New System.Drawing.Size(89, 45)
        Me.btnOpen.TabIndex = 4
        Me.btnOpen.Text = "View"
        '
        'btnDownloadMethods
        '
        Me.btnDownloadMethods.BackColor = System.Drawing.SystemColors.Control
        Me.btnDownloadMethods.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnDownloadMethods.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnDownloadMethods.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnDownloadMethods.Location = New System.Drawing.Point(0, 45)
        Me.btnDownloadMethods.Name = "btnDownloadMethods"
        Me.btnDownloadMethods.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnDownloadMethods.Size = New System.Drawing.Size(89, 45)
        Me.btnDownloadMethods.TabIndex = 3
        Me.btnDownloadMethods.Text = "Upload Methods"
        '
        'btnDownload
        '
        Me.btnDownload.BackColor = System.Drawing.SystemColors.Control
        Me.btnDownload.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnDownload.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnDownload.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnDownload.Location = New System.Drawing.Point(0, 0)
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnDownload.Size = New System.Drawing.Size(89, 45)
        Me.btnDownload.TabIndex = 2
        Me.btnDownload.Text = "Download Data"
        '
        'lstFiles2
        '
        Me.lstFiles2.AllowColumnReorder = True
        Me.lstFiles2.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4, Me.ColumnHeader6, Me.ColumnHeader5})
        Me.lstFiles2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstFiles2.HideSelection = False
        Me.lstFiles2.Location = New System.Drawing.Point(152, 0)
        Me.lstFiles2.Name = "lstFiles2"
        Me.lstFiles2.Size = New System.Drawing.Size(548, 480)
        Me.lstFiles2.TabIndex = 1
        Me.lstFiles2.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "File name"
        Me.ColumnHeader1.Width = 177
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Type"
        Me.ColumnHeader2.Width = 63
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Locality"
        Me.ColumnHeader3.Width = 85
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Operator"
        Me.ColumnHeader4.Width = 86
        '
        'ColumnHeader6
        '
        Me.ColumnHeader6.Text = "Date"
        Me.ColumnHeader6.Width = 77
        '
        'ColumnHeader5
        '
        Me.ColumnHeader5.Text = "Note"
        Me.ColumnHeader5.Width = 200
        '
        'TreFolder2
        '
        Me.TreFolder2.Dock = System.Windows.Forms.DockStyle.Left
        Me.TreFolder2.HideSelection = False
        Me.TreFolder2.ImageList = Me.ImageList1
        Me.TreFolder2.Indent = 19
        Me.TreFolder2.Location = New System.Drawing.Point(0, 0)
        Me.TreFolder2.Name = "TreFolder2"
        Me.TreFolder2.Nodes.AddRange(New System.Windows.Forms.TreeNode() {New System.Windows.Forms.TreeNode("Sample Node", New System.Windows.Forms.TreeNode() {New System.Windows.Forms.TreeNode("Sample Node")})})
        Me.TreFolder2.SelectedImageIndex = 1
        Me.TreFolder2.Size = New System.Drawing.Size(152, 480)
        Me.TreFolder2.TabIndex = 0
        Me.TreFolder2.Tag = ""
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'StatusBar1
        '
        Me.StatusBar1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusBar1.Location = New System.Drawing.Point(0, 480)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1, Me.StatusBarPanel2, Me.StatusBarPanel3})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(792, 17)
        Me.StatusBar1.SizingGrip = False
        Me.StatusBar1.TabIndex = 9
        Me.StatusBar1.TabStop = True
        Me.StatusBar1.Text = "StatusBar1"
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.StatusBarPanel1.MinWidth = 97
        Me.StatusBarPanel1.Width = 598
        '
        'StatusBarPanel2
        '
        Me.StatusBarPanel2.MinWidth = 97
        Me.StatusBarPanel2.Width = 97
        '
        'StatusBarPanel3
        '
        Me.StatusBarPanel3.MinWidth = 97
        Me.StatusBarPanel3.Width = 97
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.pnlPatch)
        Me.Panel1.Controls.Add(Me.Splitter1)
        Me.Panel1.Controls.Add(Me.lstFiles2)
        Me.Panel1.Controls.Add(Me.picButton)
        Me.Panel1.Controls.Add(Me.TreFolder2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(792, 480)
        Me.Panel1.TabIndex = 11
        '
        'pnlPatch
        '
        Me.pnlPatch.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlPatch.Controls.Add(Me.btnPatch)
        Me.pnlPatch.Controls.Add(Me.lblPatch)
        Me.pnlPatch.Controls.Add(Me.prbPatch)
        Me.pnlPatch.Location = New System.Drawing.Point(208, 144)
        Me.pnlPatch.Name = "pnlPatch"
        Me.pnlPatch.Size = New System.Drawing.Size(312, 152)
        Me.pnlPatch.TabIndex = 12
        Me.pnlPatch.Visible = False
        '
        'btnPatch
        '
        Me.btnPatch.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnPatch.Location = New System.Drawing.Point(104, 104)
        Me.btnPatch.Name = "btnPatch"
        Me.btnPatch.Size = New System.Drawing.Size(104, 32)
        Me.btnPatch.TabIndex = 2
        Me.btnPatch.Text = "Finish"
        Me.btnPatch.Visible = False
        '
        'lblPatch
        '
        Me.lblPatch.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lblPatch.Location = New System.Drawing.Point(48, 16)
        Me.lblPatch.Name = "lblPatch"
        Me.lblPatch.Size = New System.Drawing.Size(216, 24)
        Me.lblPatch.TabIndex = 1
        Me.lblPatch.Text = "ARES Patch uploading..."
        Me.lblPatch.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'prbPatch
        '
        Me.prbPatch.Location = New System.Drawing.Point(24, 56)
        Me.prbPatch.Maximum = 500
        Me.prbPatch.Name = "prbPatch"
        Me.prbPatch.Size = New System.Drawing.Size(264, 32)
        Me.prbPatch.Step = 1
        Me.prbPatch.TabIndex = 0
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(152, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 480)
        Me.Splitter1.TabIndex = 11
        Me.Splitter1.TabStop = False
        '
        'mnuProject
        '
        Me.mnuProject.Index = 0
        Me.mnuProject.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFolderNew, Me.mnuSubFolderNew, Me.mnuProjectSep1, Me.mnuFolderRename, Me.mnuFolderDelete, Me.mnuProjectSep2, Me.mnuExit})
        Me.mnuProject.Text = "&Project"
        '
        'mnuFolderNew
        '
        Me.mnuFolderNew.Index = 0
        Me.mnuFolderNew.Shortcut = System.Windows.Forms.Shortcut.CtrlG
        Me.mnuFolderNew.Text = "New &Group"
        '
        'mnuSubFolderNew
        '
        Me.mnuSubFolderNew.Index = 1
        Me.mnuSubFolderNew.Shortcut = System.Windows.Forms.Shortcut.CtrlP
        Me.mnuSubFolderNew.Text = "New &Project"
        '
        'mnuProjectSep1
        '
        Me.mnuProjectSep1.Index = 2
        Me.mnuProjectSep1.Text = "-"
        '
        'mnuFolderRename
        '
        Me.mnuFolderRename.Index = 3
        Me.mnuFolderRename.Text = "&Rename"
        '
        'mnuFolderDelete
        '
        Me.mnuFolderDelete.Index = 4
        Me.mnuFolderDelete.Text = "&Delete"
        '
        'mnuProjectSep2
        '
        Me.mnuProjectSep2.Index = 5
        Me.mnuProjectSep2.Text = "-"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 6
        Me.mnuExit.Text = "&Exit"
        '
        'mnuMethod
        '
        Me.mnuMethod.Index = 1
        Me.mnuMethod.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMSetDownload, Me.mnuMethodSep1, Me.mnuNewVESSet, Me.mnuNewMCSet, Me.mnuNewMC3DSet, Me.mnuOpenMSet})
        Me.mnuMethod.Text = "&Sets"
        '
        'mnuMSetDownload
        '
        Me.mnuMSetDownload.Index = 0
        Me.mnuMSetDownload.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.mnuMSetDownload.Text = "&Install / Uninstall set"
        '
        'mnuMethodSep1
        '
        Me.mnuMethodSep1.Index = 1
        Me.mnuMethodSep1.Text = "-"
        '
        'mnuNewVESSet
        '
        Me.mnuNewVESSet.Index = 2
        Me.mnuNewVESSet.Text = "New &VES-set"
        '
        'mnuNewMCSet
        '
        Me.mnuNewMCSet.Index = 3
        Me.mnuNewMCSet.Text = "New &MC-set"
        '
        'mnuNewMC3DSet
        '
        Me.mnuNewMC3DSet.Index = 4
        Me.mnuNewMC3DSet.Text = "New M&C3D-set"
        '
        'mnuOpenMSet
        '
        Me.mnuOpenMSet.Index = 5
        Me.mnuOpenMSet.Text = "&Edit set"
        '
        'mnuData
        '
        Me.mnuData.Index = 2
        Me.mnuData.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuDataDownload, Me.mnuDataSep1, Me.mnuDataView, Me.mnuDataExport, Me.mnuDataDelete})
        Me.mnuData.Text = "&Data"
        '
        'mnuDataDownload
        '
        Me.mnuDataDownload.Index = 0
        Me.mnuDataDownload.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        Me.mnuDataDownload.Text = "&Download"
        '
        'mnuDataSep1
        '
        Me.mnuDataSep1.Index = 1
        Me.mnuDataSep1.Text = "-"
        '
        'mnuDataView
        '
        Me.mnuDataView.Index = 2
        Me.mnuDataView.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mnuDataView.Text = "&Open"
        '
        'mnuDataExport
        '
        Me.mnuDataExport.Index = 3
        Me.mnuDataExport.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuExportSurfer, Me.mnuExportIPI2Win, Me.mnuExportRes2DInv})
        Me.mnuDataExport.Text = "&Export"
        '
        'mnuExportSurfer
        '
        Me.mnuExportSurfer.Index = 0
        Me.mnuExportSurfer.Text = "&Surfer"
        '
        'mnuExportIPI2Win
        '
        Me.mnuExportIPI2Win.Index = 1
        Me.mnuExportIPI2Win.Text = "&IPI2Win"
        '
        'mnuExportRes2DInv
        '
        Me.mnuExportRes2DInv.Index = 2
        Me.mnuExportRes2DInv.Text = "&Res2DInv / Res3DInv"
        '
        'mnuDataDelete
        '
        Me.mnuDataDelete.Index = 4
        Me.mnuDataDelete.Shortcut = System.Windows.Forms.Shortcut.Del
        Me.mnuDataDelete.Text = "&Delete"
        '
        'mnuOptions
        '
        Me.mnuOptions.Index = 3
        Me.mnuOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuComPort, Me.mnuSetEditProg, Me.mnuUpgrade})
        Me.mnuOptions.Text = "&Options"
        '
        'mnuComPort
        '
        Me.mnuComPort.Index = 0
        Me.mnuComPort.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me._mnuCOM_0, Me._mnuCOM_1, Me._mnuCOM_2, Me._mnuCOM_3, Me._mnuCOM_4, Me._mnuCOM_5, Me._mnuCOM_6, Me._mnuCOM_7, Me._mnuCOM_8, Me._mnuCOM_9})
        Me.mnuComPort.Text = "&Connection port"
        '
        '_mnuCOM_0
        '
        Me._mnuCOM_0.Checked = True
        Me._mnuCOM_0.Index = 0
        Me._mnuCOM_0.Text = "&Auto"
        '
        '_mnuCOM_1
        '
        Me._mnuCOM_1.Index = 1
        Me._mnuCOM_1.Text = "COM &1"
        '
        '_mnuCOM_2
        '
        Me._mnuCOM_2.Index = 2
        Me._mnuCOM_2.Text = "COM &2"
        '
        '_mnuCOM_3
        '
        Me._mnuCOM_3.Index = 3
        Me._mnuCOM_3.Text = "COM &3"
        '
        '_mnuCOM_4
        '
        Me._mnuCOM_4.Index = 4
        Me._mnuCOM_4.Text = "COM &4"
        '
        '_mnuCOM_5
        '
        Me._mnuCOM_5.Index = 5
        Me._mnuCOM_5.Text = "COM &5"
        '
        '_mnuCOM_6
        '
        Me._mnuCOM_6.Index = 6
        Me._mnuCOM_6.Text = "COM &6"
        '
        '_mnuCOM_7
        '
        Me._mnuCOM_7.Index = 7
        Me._mnuCOM_7.Text = "COM &7"
        '
        '_mnuCOM_8
        '
        Me._mnuCOM_8.Index = 8
        Me._mnuCOM_8.Text = "COM &8"
        '
        '_mnuCOM_9
        '
        Me._mnuCOM_9.Index = 9
        Me._mnuCOM_9.Text = "COM &9"
        '
        'mnuSetEditProg
        '
        Me.mnuSetEditProg.Index = 1
        Me.mnuSetEditProg.Text = "Set &editing program"
        '
        'mnuUpgrade
        '
        Me.mnuUpgrade.Index = 2
        Me.mnuUpgrade.Text = "Upgrade ARES"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 4
        Me.mnuHelp.Text = "&Help"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 5
        Me.MenuItem1.Text = ""
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuProject, Me.mnuMethod, Me.mnuData, Me.mnuOptions, Me.mnuHelp, Me.MenuItem1})
        '
        'frmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(792, 497)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.StatusBar1)
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Location = New System.Drawing.Point(11, 57)
        Me.Menu = Me.MainMenu1
        Me.MinimumSize = New System.Drawing.Size(740, 459)
        Me.Name = "frmMain"
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Text = "ARES v5.9"
        Me.picButton.ResumeLayout(False)
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.pnlPatch.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
#End Region
End Class
