Option Strict Off
Option Explicit On
Friend Class frmDownload
	Inherits System.Windows.Forms.Form

	' Set by the caller before ShowDialog: the folder that receives the files, and the port (0 = Auto)
	Public DataDir As String
	Public COMPort As Short

	''' <summary>
	''' Serial connection shared by every handler here: opened in Load, used by the download loop,
	''' released in FormClosed.
	''' </summary>
	Private m_CommPort As New Rs232

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	Private Sub frmDownload_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim Header() As Byte
		Dim FileType As Short
		Dim n As Short
		Dim item As System.Windows.Forms.ListViewItem

		If Not Connect(COMPort, m_CommPort) Then
			MsgBox("Device not connected!", MsgBoxStyle.Critical)
			Me.Close()
			Exit Sub
		End If

		' List the survey files of the device; the Tag keeps the file number and the header
		n = 0
		' Device files are numbered from 0, and listing stops at the first number with no header.
		' n grows for every file, even unlisted ones, so the Tag keeps the device's own number.
		Do While GetFileHeader(n, Header, m_CommPort)
			FileType = GetInteger(Header, 101)
			' Only types from eFT_SP to eFT_UD in the enum are listed as survey files.
			If FileType >= eFileType.eFT_SP And FileType <= eFileType.eFT_UD Then
				item = New System.Windows.Forms.ListViewItem(GetString(Header, 0, 101))
				item.SubItems.Add(UCase(GetFileExt(FileType)))
				item.SubItems.Add(CStr(GetLong(Header, 103)))
				item.Tag = New Object() {n, Header}
				lstFiles.Items.Add(item)
			End If
			n = n + 1
		Loop
	End Sub

	Private Sub btnDownload_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnDownload.Click
		Dim item As System.Windows.Forms.ListViewItem
		Dim Header() As Byte
		Dim DataBuff() As Byte
		Dim FileData As System.IO.MemoryStream
		Dim Size As Integer

		' Each checked file is opened on the device and read block by block until its size is reached
		For Each item In lstFiles.CheckedItems
			Header = item.Tag(1)
			Size = GetLong(Header, 103)
			' Three bytes: the command, then the file number as a 2-byte Short.
			ReDim DataBuff(2)
			DataBuff(0) = cmdFileOpenRD
			BitConverter.GetBytes(CShort(item.Tag(0))).CopyTo(DataBuff, 1)
			TransmitData(DataBuff, m_CommPort)
			' A failed reply ends the whole batch. Files saved before it stay on disk and
			' unchecked.
			If Not ReceiveData(DataBuff, m_CommPort) OrElse DataBuff(0) <> cOK Then GoTo CommError
			FileData = New System.IO.MemoryStream
			' Each reply is appended whole, and reading stops once the collected length reaches
			' the size from the header.
			Do While FileData.Length < Size
				ReDim DataBuff(0)
				DataBuff(0) = cmdFileRead
				TransmitData(DataBuff, m_CommPort)
				If Not ReceiveData(DataBuff, m_CommPort) Then GoTo CommError
				FileData.Write(DataBuff, 0, DataBuff.Length)
			Loop
			' The name is cleaned with RemWrongChars. The extension is the lower-cased type
			' column.
			System.IO.File.WriteAllBytes(DataDir & "\" & RemWrongChars(item.Text) & "." & LCase(item.SubItems(1).Text), FileData.ToArray())
			stbStatus1.Panels(0).Text = item.Text & " is downloaded."
			item.Checked = False
		Next item
		Exit Sub
CommError:
		MsgBox("Communication error", MsgBoxStyle.Critical)
	End Sub

	Private Sub btnClose_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnClose.Click
		Me.Close()
	End Sub

	Private Sub frmDownload_FormClosed(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
		' Releases the port however the dialog is closed.
		Disconnect(m_CommPort)
	End Sub
End Class
