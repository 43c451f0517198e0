Partial Class frmDownload
#Region "Windows Form Designer generated code "
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lstFiles = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.Picture1 = New System.Windows.Forms.Panel
        Me.btnDownload = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.ColumnHeader1.Text = "File name"
        Me.ColumnHeader1.Width = 250
        Me.ColumnHeader2.Text = "Type"
        Me.ColumnHeader2.Width = 63
        Me.ColumnHeader3.Text = "Size"
        Me.ColumnHeader3.Width = 80
        Me.lstFiles.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.lstFiles.CheckBoxes = True
        Me.lstFiles.FullRowSelect = True
        Me.lstFiles.View = System.Windows.Forms.View.Details
        Me.lstFiles.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lstFiles.TabIndex = 0
        Me.lstFiles.Name = "lstFiles"
        Me.Picture1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Picture1.Size = New System.Drawing.Size(93, 306)
        Me.Picture1.Name = "Picture1"
        Me.btnDownload.Font = New System.Drawing.Font("Arial", CType(8.25, Single), System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnDownload.Text = "Download"
        Me.btnDownload.Size = New System.Drawing.Size(89, 41)
        Me.btnDownload.Location = New System.Drawing.Point(2, 0)
        Me.btnDownload.TabIndex = 1
        Me.btnDownload.Name = "btnDownload"
        Me.btnClose.Font = New System.Drawing.Font("Arial", CType(8.25, Single), System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnClose.Text = "Close"
        Me.btnClose.Size = New System.Drawing.Size(89, 41)
        Me.btnClose.Location = New System.Drawing.Point(2, 41)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Name = "btnClose"
        Me.Picture1.Controls.Add(btnDownload)
        Me.Picture1.Controls.Add(btnClose)
        Me.Controls.Add(lstFiles)
        Me.Controls.Add(Picture1)
        Me.CancelButton = Me.btnClose
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Font = New System.Drawing.Font("Arial", CType(8, Single), System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ClientSize = New System.Drawing.Size(560, 306)
        Me.Text = "Download data"
        Me.Name = "frmDownload"
    End Sub
    Private components As System.ComponentModel.IContainer
#End Region
    Public WithEvents lstFiles As System.Windows.Forms.ListView
    Public WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Public WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Public WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Public WithEvents Picture1 As System.Windows.Forms.Panel
    Public WithEvents btnDownload As System.Windows.Forms.Button
    Public WithEvents btnClose As System.Windows.Forms.Button
End Class
