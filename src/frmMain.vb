' Defines the application's main window and its entry point: Main starts a message loop on a new
' instance of the form, and the loop ends when that form closes. Fields hold the window's controls
' and menu items as event-capable references, plus public settings and connection state that other
' code can read. Dispose releases the designer component container before the base form cleans up.
Option Strict Off
Option Explicit On


Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form

	Public WithEvents btnDownload As System.Windows.Forms.Button
	Public WithEvents picButton As System.Windows.Forms.Panel
	Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
	Public WithEvents mnuExit As System.Windows.Forms.MenuItem
	Public WithEvents mnuProjectSep2 As System.Windows.Forms.MenuItem
	Public WithEvents mnuFolderDelete As System.Windows.Forms.MenuItem
	Public WithEvents mnuFolderRename As System.Windows.Forms.MenuItem
	Public WithEvents mnuProjectSep1 As System.Windows.Forms.MenuItem
	Public WithEvents mnuSubFolderNew As System.Windows.Forms.MenuItem
	Public WithEvents mnuFolderNew As System.Windows.Forms.MenuItem
	Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
	Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
	Public WithEvents mnuProject As System.Windows.Forms.MenuItem
	Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
	Friend WithEvents TreFolder2 As System.Windows.Forms.TreeView
	Public WithEvents btnDownloadMethods As System.Windows.Forms.Button
	Public WithEvents btnOpen As System.Windows.Forms.Button
	Public WithEvents btnSurfer As System.Windows.Forms.Button
	Public WithEvents btnIPI2Win As System.Windows.Forms.Button
	Public WithEvents btnRes2DInv As System.Windows.Forms.Button
	Public WithEvents btnDelete As System.Windows.Forms.Button
	Friend WithEvents ColumnHeader5 As System.Windows.Forms.ColumnHeader
	Public WithEvents btnExit As System.Windows.Forms.Button
	Friend WithEvents ColumnHeader6 As System.Windows.Forms.ColumnHeader
	Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
	Friend WithEvents StatusBarPanel2 As System.Windows.Forms.StatusBarPanel
	Friend WithEvents StatusBarPanel3 As System.Windows.Forms.StatusBarPanel
	Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
	Friend WithEvents lstFiles2 As System.Windows.Forms.ListView
	Friend WithEvents Panel1 As System.Windows.Forms.Panel

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	Public nfi As System.Globalization.NumberFormatInfo
	Public INIFile As clsINIFile
	Public COMPort As Short
	Public IsConnect As Boolean


	''' <summary>
	''' The field initializer creates the port object with each form instance, before the
	''' constructor body runs.
	''' </summary>
	Private m_CommPort As New Rs232

	Private FSys As Scripting.FileSystemObject

	''' <summary>
	''' Binds to the ANSI entry point of the Win32 ShellExecute, so string arguments are marshalled
	''' as ANSI; by Win32 convention a return value above 32 means success.
	''' </summary>
	Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA"(ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

	''' <summary>
	''' Windows Forms and COM objects such as the Scripting runtime need a single-threaded apartment
	''' on the UI thread.
	''' </summary>
	<System.STAThread()> _
	Public Shared Sub Main()
		' Blocks until the form closes, so code after this line runs only at shutdown.
		System.Windows.Forms.Application.Run(New frmMain())
	End Sub

	Public Sub New()
		MyBase.New()
	End Sub

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		' When Disposing is False the call comes from finalization, so other managed objects are
		' left alone.
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		' Runs on both paths so the base form always frees its window resources.
		MyBase.Dispose(Disposing)
	End Sub

End Class
