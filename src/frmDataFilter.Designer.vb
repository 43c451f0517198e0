Partial Class frmDataFilter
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
        Me.lblSourceFile = New System.Windows.Forms.Label
        Me.lblSourceFile.Text = "Source file(s):"
        Me.lblSourceFile.Location = New System.Drawing.Point(12, 15)
        Me.lblSourceFile.Size = New System.Drawing.Size(170, 17)
        Me.lblSourceFile.Name = "lblSourceFile"
        Me.cboSourceFile = New System.Windows.Forms.ComboBox
        Me.cboSourceFile.Location = New System.Drawing.Point(190, 12)
        Me.cboSourceFile.Size = New System.Drawing.Size(380, 21)
        Me.cboSourceFile.TabIndex = 0
        Me.cboSourceFile.Name = "cboSourceFile"
        Me.cboSourceFile.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Controls.Add(lblSourceFile)
        Me.Controls.Add(cboSourceFile)
        Me.lblMethod = New System.Windows.Forms.Label
        Me.lblMethod.Text = "Method:"
        Me.lblMethod.Location = New System.Drawing.Point(12, 42)
        Me.lblMethod.Size = New System.Drawing.Size(170, 17)
        Me.lblMethod.Name = "lblMethod"
        Me.cboMethod = New System.Windows.Forms.ComboBox
        Me.cboMethod.Location = New System.Drawing.Point(190, 39)
        Me.cboMethod.Size = New System.Drawing.Size(380, 21)
        Me.cboMethod.TabIndex = 1
        Me.cboMethod.Name = "cboMethod"
        Me.cboMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Controls.Add(lblMethod)
        Me.Controls.Add(cboMethod)
        Me.lblIPWindow = New System.Windows.Forms.Label
        Me.lblIPWindow.Text = "IP window:"
        Me.lblIPWindow.Location = New System.Drawing.Point(12, 69)
        Me.lblIPWindow.Size = New System.Drawing.Size(170, 17)
        Me.lblIPWindow.Name = "lblIPWindow"
        Me.cboIPWindow = New System.Windows.Forms.ComboBox
        Me.cboIPWindow.Location = New System.Drawing.Point(190, 66)
        Me.cboIPWindow.Size = New System.Drawing.Size(380, 21)
        Me.cboIPWindow.TabIndex = 2
        Me.cboIPWindow.Name = "cboIPWindow"
        Me.cboIPWindow.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.Controls.Add(lblIPWindow)
        Me.Controls.Add(cboIPWindow)
        Me.lblDestinationFile = New System.Windows.Forms.Label
        Me.lblDestinationFile.Text = "Destination file:"
        Me.lblDestinationFile.Location = New System.Drawing.Point(12, 96)
        Me.lblDestinationFile.Size = New System.Drawing.Size(170, 17)
        Me.lblDestinationFile.Name = "lblDestinationFile"
        Me.txtDestinationFile = New System.Windows.Forms.TextBox
        Me.txtDestinationFile.Location = New System.Drawing.Point(190, 93)
        Me.txtDestinationFile.Size = New System.Drawing.Size(380, 21)
        Me.txtDestinationFile.TabIndex = 3
        Me.txtDestinationFile.Name = "txtDestinationFile"
        Me.txtDestinationFile.Text = ""
        Me.Controls.Add(lblDestinationFile)
        Me.Controls.Add(txtDestinationFile)
        Me.lblCurrent = New System.Windows.Forms.Label
        Me.lblCurrent.Text = "Minimal current [mA]:"
        Me.lblCurrent.Location = New System.Drawing.Point(12, 123)
        Me.lblCurrent.Size = New System.Drawing.Size(170, 17)
        Me.lblCurrent.Name = "lblCurrent"
        Me.txtCurrent = New System.Windows.Forms.TextBox
        Me.txtCurrent.Location = New System.Drawing.Point(190, 120)
        Me.txtCurrent.Size = New System.Drawing.Size(380, 21)
        Me.txtCurrent.TabIndex = 4
        Me.txtCurrent.Name = "txtCurrent"
        Me.txtCurrent.Text = "0"
        Me.Controls.Add(lblCurrent)
        Me.Controls.Add(txtCurrent)
        Me.lblVoltage = New System.Windows.Forms.Label
        Me.lblVoltage.Text = "Minimal voltage [mV]:"
        Me.lblVoltage.Location = New System.Drawing.Point(12, 150)
        Me.lblVoltage.Size = New System.Drawing.Size(170, 17)
        Me.lblVoltage.Name = "lblVoltage"
        Me.txtVoltage = New System.Windows.Forms.TextBox
        Me.txtVoltage.Location = New System.Drawing.Point(190, 147)
        Me.txtVoltage.Size = New System.Drawing.Size(380, 21)
        Me.txtVoltage.TabIndex = 5
        Me.txtVoltage.Name = "txtVoltage"
        Me.txtVoltage.Text = "0"
        Me.Controls.Add(lblVoltage)
        Me.Controls.Add(txtVoltage)
        Me.lblResistivityMin = New System.Windows.Forms.Label
        Me.lblResistivityMin.Text = "Minimal resistivity [Ohm.m]:"
        Me.lblResistivityMin.Location = New System.Drawing.Point(12, 177)
        Me.lblResistivityMin.Size = New System.Drawing.Size(170, 17)
        Me.lblResistivityMin.Name = "lblResistivityMin"
        Me.txtResistivityMin = New System.Windows.Forms.TextBox
        Me.txtResistivityMin.Location = New System.Drawing.Point(190, 174)
        Me.txtResistivityMin.Size = New System.Drawing.Size(380, 21)
        Me.txtResistivityMin.TabIndex = 6
        Me.txtResistivityMin.Name = "txtResistivityMin"
        Me.txtResistivityMin.Text = "0"
        Me.Controls.Add(lblResistivityMin)
        Me.Controls.Add(txtResistivityMin)
        Me.lblResistivityMax = New System.Windows.Forms.Label
        Me.lblResistivityMax.Text = "Maximal resistivity [Ohm.m]:"
        Me.lblResistivityMax.Location = New System.Drawing.Point(12, 204)
        Me.lblResistivityMax.Size = New System.Drawing.Size(170, 17)
        Me.lblResistivityMax.Name = "lblResistivityMax"
        Me.txtResistivityMax = New System.Windows.Forms.TextBox
        Me.txtResistivityMax.Location = New System.Drawing.Point(190, 201)
        Me.txtResistivityMax.Size = New System.Drawing.Size(380, 21)
        Me.txtResistivityMax.TabIndex = 7
        Me.txtResistivityMax.Name = "txtResistivityMax"
        Me.txtResistivityMax.Text = "99999"
        Me.Controls.Add(lblResistivityMax)
        Me.Controls.Add(txtResistivityMax)
        Me.lblResisitvityError = New System.Windows.Forms.Label
        Me.lblResisitvityError.Text = "Maximal resistivity error [%]:"
        Me.lblResisitvityError.Location = New System.Drawing.Point(12, 231)
        Me.lblResisitvityError.Size = New System.Drawing.Size(170, 17)
        Me.lblResisitvityError.Name = "lblResisitvityError"
        Me.txtResisitvityError = New System.Windows.Forms.TextBox
        Me.txtResisitvityError.Location = New System.Drawing.Point(190, 228)
        Me.txtResisitvityError.Size = New System.Drawing.Size(380, 21)
        Me.txtResisitvityError.TabIndex = 8
        Me.txtResisitvityError.Name = "txtResisitvityError"
        Me.txtResisitvityError.Text = "100"
        Me.Controls.Add(lblResisitvityError)
        Me.Controls.Add(txtResisitvityError)
        Me.lblIPMin = New System.Windows.Forms.Label
        Me.lblIPMin.Text = "Minimal IP:"
        Me.lblIPMin.Location = New System.Drawing.Point(12, 258)
        Me.lblIPMin.Size = New System.Drawing.Size(170, 17)
        Me.lblIPMin.Name = "lblIPMin"
        Me.txtIPMin = New System.Windows.Forms.TextBox
        Me.txtIPMin.Location = New System.Drawing.Point(190, 255)
        Me.txtIPMin.Size = New System.Drawing.Size(380, 21)
        Me.txtIPMin.TabIndex = 9
        Me.txtIPMin.Name = "txtIPMin"
        Me.txtIPMin.Text = "0"
        Me.Controls.Add(lblIPMin)
        Me.Controls.Add(txtIPMin)
        Me.lblIPMax = New System.Windows.Forms.Label
        Me.lblIPMax.Text = "Maximal IP:"
        Me.lblIPMax.Location = New System.Drawing.Point(12, 285)
        Me.lblIPMax.Size = New System.Drawing.Size(170, 17)
        Me.lblIPMax.Name = "lblIPMax"
        Me.txtIPMax = New System.Windows.Forms.TextBox
        Me.txtIPMax.Location = New System.Drawing.Point(190, 282)
        Me.txtIPMax.Size = New System.Drawing.Size(380, 21)
        Me.txtIPMax.TabIndex = 10
        Me.txtIPMax.Name = "txtIPMax"
        Me.txtIPMax.Text = "99999"
        Me.Controls.Add(lblIPMax)
        Me.Controls.Add(txtIPMax)
        Me.lblIPError = New System.Windows.Forms.Label
        Me.lblIPError.Text = "Maximal IP error [%]:"
        Me.lblIPError.Location = New System.Drawing.Point(12, 312)
        Me.lblIPError.Size = New System.Drawing.Size(170, 17)
        Me.lblIPError.Name = "lblIPError"
        Me.txtIPError = New System.Windows.Forms.TextBox
        Me.txtIPError.Location = New System.Drawing.Point(190, 309)
        Me.txtIPError.Size = New System.Drawing.Size(380, 21)
        Me.txtIPError.TabIndex = 11
        Me.txtIPError.Name = "txtIPError"
        Me.txtIPError.Text = "100"
        Me.Controls.Add(lblIPError)
        Me.Controls.Add(txtIPError)
        Me.lblBHDensity = New System.Windows.Forms.Label
        Me.lblBHDensity.Text = "Electrode density:"
        Me.lblBHDensity.Location = New System.Drawing.Point(12, 339)
        Me.lblBHDensity.Size = New System.Drawing.Size(170, 17)
        Me.lblBHDensity.Name = "lblBHDensity"
        Me.txtBHDensity = New System.Windows.Forms.TextBox
        Me.txtBHDensity.Location = New System.Drawing.Point(190, 336)
        Me.txtBHDensity.Size = New System.Drawing.Size(380, 21)
        Me.txtBHDensity.TabIndex = 12
        Me.txtBHDensity.Name = "txtBHDensity"
        Me.txtBHDensity.Text = "6"
        Me.lblBHDensity.Visible = False
        Me.txtBHDensity.Visible = False
        Me.Controls.Add(lblBHDensity)
        Me.Controls.Add(txtBHDensity)
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnOK.Text = "OK"
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(380, 371)
        Me.btnOK.Size = New System.Drawing.Size(89, 30)
        Me.btnOK.Name = "btnOK"
        Me.Controls.Add(btnOK)
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(480, 371)
        Me.btnCancel.Size = New System.Drawing.Size(89, 30)
        Me.btnCancel.Name = "btnCancel"
        Me.Controls.Add(btnCancel)
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Font = New System.Drawing.Font("Arial", CType(8, Single), System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ClientSize = New System.Drawing.Size(582, 413)
        Me.Text = "Data filter"
        Me.Name = "frmDataFilter"
    End Sub
    Private components As System.ComponentModel.IContainer
#End Region
    Public WithEvents lblSourceFile As System.Windows.Forms.Label
    Public WithEvents cboSourceFile As System.Windows.Forms.ComboBox
    Public WithEvents lblMethod As System.Windows.Forms.Label
    Public WithEvents cboMethod As System.Windows.Forms.ComboBox
    Public WithEvents lblIPWindow As System.Windows.Forms.Label
    Public WithEvents cboIPWindow As System.Windows.Forms.ComboBox
    Public WithEvents lblDestinationFile As System.Windows.Forms.Label
    Public WithEvents txtDestinationFile As System.Windows.Forms.TextBox
    Public WithEvents lblCurrent As System.Windows.Forms.Label
    Public WithEvents txtCurrent As System.Windows.Forms.TextBox
    Public WithEvents lblVoltage As System.Windows.Forms.Label
    Public WithEvents txtVoltage As System.Windows.Forms.TextBox
    Public WithEvents lblResistivityMin As System.Windows.Forms.Label
    Public WithEvents txtResistivityMin As System.Windows.Forms.TextBox
    Public WithEvents lblResistivityMax As System.Windows.Forms.Label
    Public WithEvents txtResistivityMax As System.Windows.Forms.TextBox
    Public WithEvents lblResisitvityError As System.Windows.Forms.Label
    Public WithEvents txtResisitvityError As System.Windows.Forms.TextBox
    Public WithEvents lblIPMin As System.Windows.Forms.Label
    Public WithEvents txtIPMin As System.Windows.Forms.TextBox
    Public WithEvents lblIPMax As System.Windows.Forms.Label
    Public WithEvents txtIPMax As System.Windows.Forms.TextBox
    Public WithEvents lblIPError As System.Windows.Forms.Label
    Public WithEvents txtIPError As System.Windows.Forms.TextBox
    Public WithEvents lblBHDensity As System.Windows.Forms.Label
    Public WithEvents txtBHDensity As System.Windows.Forms.TextBox
    Public WithEvents btnOK As System.Windows.Forms.Button
    Public WithEvents btnCancel As System.Windows.Forms.Button
End Class
