Partial Class frmStatus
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
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmStatus))
        Me.components = New System.ComponentModel.Container()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        ToolTip1.Active = True
        Me.lstInfo = New System.Windows.Forms.ListBox
        Me.Picture1 = New System.Windows.Forms.Panel
        Me.btnOk = New System.Windows.Forms.Button
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Text = "ARES"
        Me.ClientSize = New System.Drawing.Size(560, 306)
        Me.Location = New System.Drawing.Point(184, 250)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Font = New System.Drawing.Font("Arial", CType(8, Single), System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ControlBox = True
        Me.Enabled = True
        Me.KeyPreview = False
        Me.Cursor = System.Windows.Forms.Cursors.Default
        Me.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.HelpButton = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.Name = "frmStatus"
        Me.lstInfo.Font = New System.Drawing.Font("Arial", CType(8.25, Single), System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.lstInfo.Size = New System.Drawing.Size(465, 308)
        Me.lstInfo.IntegralHeight = False
        Me.lstInfo.Location = New System.Drawing.Point(0, 0)
        Me.lstInfo.TabIndex = 1
        Me.lstInfo.TabStop = False
        Me.lstInfo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lstInfo.BackColor = System.Drawing.SystemColors.Window
        Me.lstInfo.CausesValidation = True
        Me.lstInfo.Enabled = True
        Me.lstInfo.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lstInfo.Cursor = System.Windows.Forms.Cursors.Default
        Me.lstInfo.SelectionMode = System.Windows.Forms.SelectionMode.One
        Me.lstInfo.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lstInfo.Sorted = False
        Me.lstInfo.Visible = True
        Me.lstInfo.MultiColumn = False
        Me.lstInfo.Name = "lstInfo"
        Me.Picture1.Size = New System.Drawing.Size(93, 305)
        Me.Picture1.Location = New System.Drawing.Point(466, 0)
        Me.Picture1.TabIndex = 2
        Me.Picture1.TabStop = False
        Me.Picture1.Font = New System.Drawing.Font("Arial", CType(8, Single), System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Picture1.Dock = System.Windows.Forms.DockStyle.None
        Me.Picture1.BackColor = System.Drawing.SystemColors.Control
        Me.Picture1.CausesValidation = True
        Me.Picture1.Enabled = True
        Me.Picture1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Picture1.Cursor = System.Windows.Forms.Cursors.Default
        Me.Picture1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.Picture1.Visible = True
        Me.Picture1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Picture1.Name = "Picture1"
        Me.btnOk.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.btnOk.Text = "Ok"
        Me.btnOk.Font = New System.Drawing.Font("Arial", CType(8.25, Single), System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(238, Byte))
        Me.btnOk.Size = New System.Drawing.Size(89, 41)
        Me.btnOk.Location = New System.Drawing.Point(0, 0)
        Me.btnOk.TabIndex = 0
        Me.btnOk.BackColor = System.Drawing.SystemColors.Control
        Me.btnOk.CausesValidation = True
        Me.btnOk.Enabled = True
        Me.btnOk.ForeColor = System.Drawing.SystemColors.ControlText
        Me.btnOk.Cursor = System.Windows.Forms.Cursors.Default
        Me.btnOk.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.btnOk.TabStop = True
        Me.btnOk.Name = "btnOk"
        Me.Controls.Add(lstInfo)
        Me.Controls.Add(Picture1)
        Me.Picture1.Controls.Add(btnOk)
    End Sub
    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
#End Region 
    Public WithEvents lstInfo As System.Windows.Forms.ListBox
    Public WithEvents btnOk As System.Windows.Forms.Button
    Public WithEvents Picture1 As System.Windows.Forms.Panel
End Class
