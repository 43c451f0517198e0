Option Strict Off
Option Explicit On
Friend Class frmDataFilter
	Inherits System.Windows.Forms.Form

	Public Enum eExitCodes
		OK = 1
		Cancel = 2
	End Enum

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	''' <summary>
	''' The OK and Cancel buttons close the dialog with their DialogResult; closing the window gives
	''' Cancel too. The dialog is hidden, not disposed, so the exports can show it again.
	''' </summary>
	Public ReadOnly Property ExitCode() As eExitCodes
		Get
			If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
				ExitCode = eExitCodes.OK
			Else
				ExitCode = eExitCodes.Cancel
			End If
		End Get
	End Property
End Class
