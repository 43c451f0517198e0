' Handles the main form's events: loading settings, filling the folder tree and survey file list,
' enabling toolbar buttons, and sending method sets to the device. Settings are read from and
' written to INIFile under the SETTING and DATA_FOLDERS sections, which every handler here shares.
' UpdateFolderList builds the tree and selects a node. UpdateFileList then lists the survey files
' in the folder stored in that node's Tag, and selecting files enables the buttons that fit their
' types. Menu Click handlers forward to the toolbar handlers, and each Popup handler forwards to
' its own Click handler.
Option Strict Off
Option Explicit On
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Event Handlers"
    ''' <summary>
    ''' Runs the same method-set dialog as the menu item, passing the menu item as sender.
    ''' </summary>
    Private Sub btnDownloadMethods_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnDownloadMethods.Click
        mnuMSetDownload_Click(mnuMSetDownload, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' End stops the whole application at once, so the form's closing events do not run.
    ''' </summary>
    Private Sub btnExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnExit.Click
        End
    End Sub
    Private Sub frmMain_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' Any failing step is skipped and loading goes on. For example, a non-numeric stored port
        ' makes CShort fail, so port keeps the value it already had.
        On Error Resume Next
        Dim port As Short
        Dim i As Short
        Dim ff As Scripting.FileSystemObject
        Dim tmp As System.Collections.ArrayList
        Dim tmp1() As String
        InitializeComponent()
        stbStatus1 = StatusBar1

        INIFile = New clsINIFile
        ' The settings file sits in the application folder and is named after the assembly with an
        ' .xml extension. For example, an assembly named Foo uses "<app folder>\Foo.xml".
        INIFile.Path = VB6.GetPath & "\" & System.Reflection.Assembly.GetExecutingAssembly().GetName().Name & ".xml"

        'create folder if not exist
        ff = New Scripting.FileSystemObject
        ' The Methods folder is read later by mnuMSetDownload_Click and mnuOpenMSet_Click, so it
        ' must exist before either one runs.
        If Not ff.FolderExists(VB6.GetPath & "\Methods") Then
            ff.CreateFolder(VB6.GetPath & "\Methods")
        End If
        If Not ff.FolderExists(VB6.GetPath & "\Data") Then
            ff.CreateFolder(VB6.GetPath & "\Data")
        End If

        ' Port stays 0 when no Communication_port key is stored. If the key appears more than
        ' once, the last value wins.
        port = 0
        tmp = INIFile.GetKeys("SETTING")
        ' Each entry from GetKeys is used as a string array holding the key name at index 0 and
        ' the value at index 1.
        For Each tmp1 In tmp
            If tmp1(0) = "Communication_port" Then port = CShort(tmp1(1))
        Next tmp1
        ' Only the menu item whose index equals the stored port is checked. A port outside 0 to 9
        ' leaves every item unchecked.
        For i = 0 To 9
            mnuComPort.MenuItems(i).Checked = (i = port)
        Next i

        'Short alignment of content in lstFiles2
        lstFiles2.FullRowSelect = True
        ' Multiple selection lets the open and delete handlers act on several files at once.
        lstFiles2.MultiSelect = True

        'Fill list of folder and files
        Call UpdateFolderList()
        ' The file list reads the Tag of the node that UpdateFolderList selected, so the folder
        ' list must be built first.
        Call UpdateFileList()

    End Sub

    ''' <summary>
    ''' Every new tree selection rebuilds the file list for that folder.
    ''' </summary>
    Private Sub TreFolder2_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreFolder2.AfterSelect
        Call UpdateFileList()
    End Sub

    ''' <summary>
    ''' Sets one flag for each measurement type found among the selected rows, then enables each
    ''' button only for the types it accepts. Example: if one VES row and one 2D-MC row are
    ''' selected, every button except btnRes3DInv is enabled.
    ''' </summary>
    Private Sub lstFiles2_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstFiles2.SelectedIndexChanged
        Dim j As Short
        Dim typ As String
        Dim sh2D As Boolean
        Dim sh3D As Boolean
        Dim shBH As Boolean
        Dim shBS As Boolean
        Dim shUD As Boolean
        Dim shSp As Boolean
        Dim shRp As Boolean
        Dim shVes As Boolean

        sh2D = False
        sh3D = False
        shBH = False
        shBS = False
        shUD = False
        shSp = False
        shRp = False
        shVes = False

        For j = 0 To lstFiles2.Items.Count - 1
            If lstFiles2.Items(j).Selected Then
                ' Column 1 holds the display type that UpdateFileList wrote, such as "2D-MC", not
                ' the file extension.
                typ = UCase(lstFiles2.Items(j).SubItems(1).Text)
                If typ = "SP" Then
                    shSp = True
                ElseIf typ = "RP" Then
                    shRp = True
                ElseIf typ = "VES" Then
                    shVes = True
                ElseIf typ = "2D-MC" Then
                    sh2D = True
                ElseIf typ = "3D-MC" Then
                    sh3D = True
                ElseIf typ = "BH-MC" Then
                    shBH = True
                ElseIf typ = "BS-MC" Then
                    shBS = True
                ElseIf typ = "UD-MC" Then
                    shUD = True
                End If
            End If
        Next j

        ' With nothing selected, every flag is False, so all buttons are disabled.
        btnOpen.Enabled = shSp Or shRp Or shVes Or sh2D Or sh3D Or shBH Or shBS Or shUD
        btnSurfer.Enabled = shSp Or shRp Or shVes
        btnIPI2Win.Enabled = shVes
        btnIx1D.Enabled = shVes
        btnRes2DInv.Enabled = sh2D Or shBH Or shBS Or shUD
        btnRes3DInv.Enabled = sh3D
        btnDelete.Enabled = shSp Or shRp Or shVes Or sh2D Or sh3D Or shBH Or shBS Or shUD
    End Sub
#End Region
#Region "Helper functions"
    ''' <summary>
    ''' Builds a two-level tree. Each DATA_FOLDERS entry becomes a root node, with the key as its
    ''' text and the path in its Tag. Each immediate subfolder becomes a child node that holds its
    ''' full path in its Tag.
    ''' </summary>
    Private Sub UpdateFolderList()
        Dim i As Short
        Dim li As Short
        Dim FList As System.Collections.ArrayList
        Dim fS As Scripting.FileSystemObject
        Dim oFolder As Scripting.Folder
        Dim oFolders As Scripting.Folders
        Dim oSubFolder As Scripting.Folder
        Dim xx As String

        Dim DataFolder As System.Windows.Forms.TreeNode
        Dim SubFolder As System.Windows.Forms.TreeNode
        Dim f As System.Windows.Forms.FolderBrowserDialog
        Dim nf As Integer

        'Initialise file system
        fS = New Scripting.FileSystemObject

        'Empty list
        TreFolder2.Nodes.Clear()

        'Fill project list with directories under DATA_FOLDER in method file
READ_FOLDER:
        ' If no data folder is stored, the user picks one. It is saved and created, and the list
        ' is read again. If the user cancels, FList stays empty and the tree stays empty.
        FList = INIFile.GetKeys("DATA_FOLDERS")
        If FList.Count = 0 Then
            f = New System.Windows.Forms.FolderBrowserDialog
            f.Description = "Select path to store downloaded data"
            If f.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                INIFile.WriteKey("DATA_FOLDERS", "Measured data", f.SelectedPath)
                System.IO.Directory.CreateDirectory(f.SelectedPath)
                GoTo READ_FOLDER
            End If
        End If
        ' nf counts only the roots actually added, so Nodes(nf) points at the node just added even
        ' when earlier entries were skipped.
        nf = 0
        For i = 0 To FList.Count - 1

            xx = FList.Item(i)(1)
            If fS.FolderExists(xx) Then
                DataFolder = New System.Windows.Forms.TreeNode(FList.Item(i)(0))
                TreFolder2.Nodes.Add(DataFolder)
                ' Tag keeps the full path, which the file list and the folder menu handlers use.
                TreFolder2.Nodes(nf).Tag = xx

                oFolder = fS.GetFolder(xx)
                oFolders = oFolder.SubFolders()
                For Each oSubFolder In oFolders
                    SubFolder = New System.Windows.Forms.TreeNode(oSubFolder.Name)
                    TreFolder2.Nodes(nf).Nodes.Add(SubFolder)
                    TreFolder2.Nodes(nf).LastNode.Tag = oSubFolder.Path
                Next oSubFolder
                nf = nf + 1
            Else
                ' Entries whose folder no longer exists are removed from the settings, and li
                ' counts them. After the loop, i equals FList.Count, so i - 1 - li is the index of
                ' the last root added, and its last subfolder becomes the selection. Example: with
                ' three entries, one of them missing, the index is 3 - 1 - 1 = 1.
                Call INIFile.DeleteKey("DATA_FOLDERS", FList.Item(i)(0), FList.Item(i)(1))
                li = li + 1
            End If
        Next i

        'Select current project
        If i - 1 - li >= 0 Then TreFolder2.SelectedNode() = TreFolder2.Nodes(i - 1 - li).LastNode
        fS = Nothing
    End Sub
    ''' <summary>
    ''' Rebuilds the list view from the folder in the selected node's Tag. It keeps only the eight
    ''' survey extensions and fills the columns from each file's header, then enables the buttons if
    ''' any file was listed.
    ''' </summary>
    Private Sub UpdateFileList()
        Dim lin, Body As String
        Dim k As Short
        Dim i As Integer
        Dim fF As Scripting.File
        Dim Files As Scripting.Files
        Dim FSys As Scripting.FileSystemObject
        Dim oFolder As Scripting.Folder
        Dim InF As Scripting.TextStream
        Dim item As System.Windows.Forms.ListViewItem
        Dim typ As String
        Dim nam As String
        Dim isSurveyFile As Boolean
        Dim hasFiles As Boolean = False

        ' Empty listview and fill with data from selected Project
        lstFiles2.Items.Clear()

        ' Initialise file system
        FSys = New Scripting.FileSystemObject
        If Not TreFolder2.SelectedNode Is Nothing Then
            ' The Tag holds the folder path set by UpdateFolderList.
            oFolder = FSys.GetFolder(TreFolder2.SelectedNode.Tag)
            Files = oFolder.Files
            For Each fF In Files
                ' The type is the text after the last dot, in upper case. Example: "line1.2dm"
                ' gives "2DM". A name without a dot gives k = 0, so the whole name is taken.
                k = InStrRev(fF.Name, ".")
                typ = UCase(Trim(Mid(fF.Name, k + 1)))
                isSurveyFile = (typ = "SP") Or (typ = "RP") Or (typ = "VES")
                isSurveyFile = isSurveyFile Or (typ = "2DM") Or (typ = "3DM") Or (typ = "BHS") Or (typ = "BSS") Or (typ = "UDS")
                If isSurveyFile Then
                    k = InStrRev(fF.Name, "\")
                    nam = Mid(fF.Name, k + 1)
                    k = InStrRev(nam, ".")
                    ' Strips the extension from the display name: "line1.2dm" becomes "line1".
                    nam = Microsoft.VisualBasic.Left(nam, k - 1)
                    item = New System.Windows.Forms.ListViewItem(nam)
                    lstFiles2.Items.Add(item)
                    i = lstFiles2.Items.Count - 1
                    ' Five placeholder subitems are created so that SubItems(1) to SubItems(5)
                    ' exist before they are assigned. A header field the file lacks keeps its
                    ' placeholder digit.
                    lstFiles2.Items.Item(i).SubItems.Add("1")
                    lstFiles2.Items.Item(i).SubItems.Add("2")
                    lstFiles2.Items.Item(i).SubItems.Add("3")
                    lstFiles2.Items.Item(i).SubItems.Add("4")
                    lstFiles2.Items.Item(i).SubItems.Add("5")
                    ' The full path in Tag is what the open and delete handlers act on.
                    lstFiles2.Items.Item(i).Tag = fF.Path

                    'Type of measurements
                    Select Case UCase(typ)
                        Case "SP"
                            lstFiles2.Items.Item(i).SubItems(1).Text = "SP"
                        Case "RP"
                            lstFiles2.Items.Item(i).SubItems(1).Text = "RP"
                        Case "VES"
                            lstFiles2.Items.Item(i).SubItems(1).Text = "VES"
                        Case "2DM"
                            lstFiles2.Items.Item(i).SubItems(1).Text = "2D-MC"
                        Case "3DM"
                            lstFiles2.Items.Item(i).SubItems(1).Text = "3D-MC"
                        Case "BHS"
                            lstFiles2.Items.Item(i).SubItems(1).Text = "BH-MC"
                        Case "BSS"
                            lstFiles2.Items.Item(i).SubItems(1).Text = "BS-MC"
                        Case "UDS"
                            lstFiles2.Items.Item(i).SubItems(1).Text = "UD-MC"
                    End Select

                    'Read header and set into columns
                    InF = fF.OpenAsTextStream(Scripting.IOMode.ForReading, Scripting.Tristate.TristateFalse)
                    ' Header lines have the form "KEY:<tab>value", and the key is matched without
                    ' regard to case. Example: "Locality:<tab>North field" puts "North field" in
                    ' column 2. A line whose tab is missing or comes first is ignored.
                    Do Until InF.AtEndOfStream()
                        lin = Trim(InF.ReadLine)
                        k = InStr(lin, vbTab)
                        If k > 1 Then
                            Body = Mid(lin, k + 1)
                            Select Case UCase(Trim(Microsoft.VisualBasic.Left(lin, k - 1)))
                                Case "LOCALITY:" : lstFiles2.Items.Item(i).SubItems(2).Text = Body
                                Case "OPERATOR:" : lstFiles2.Items.Item(i).SubItems(3).Text = Body
                                Case "DATE:" : lstFiles2.Items.Item(i).SubItems(4).Text = Body
                                Case "NOTE:" : lstFiles2.Items.Item(i).SubItems(5).Text = Body
                            End Select
                        ElseIf Len(lin) = 0 Then
                            ' The first blank line ends the header, so the data that follows is
                            ' never read.
                            Exit Do
                        End If
                    Loop
                    InF.Close()
                End If
            Next
            FSys = Nothing
        End If

        ' Right after a rebuild, every button is enabled if any file is listed, whatever its type.
        ' Per-type rules apply only once the selection changes.
        hasFiles = (lstFiles2.Items.Count > 0)
        btnOpen.Enabled = hasFiles
        btnSurfer.Enabled = hasFiles
        btnIPI2Win.Enabled = hasFiles
        btnIx1D.Enabled = hasFiles
        btnRes2DInv.Enabled = hasFiles
        btnRes3DInv.Enabled = hasFiles
        btnDelete.Enabled = hasFiles
    End Sub
#End Region
#Region "Handles mnuData"
    ''' <summary>
    ''' Each menu item forwards to its toolbar handler, passing the button as sender. Each Popup
    ''' handler in these regions forwards to the matching Click handler.
    ''' </summary>
    Public Sub mnuDataDelete_Click(sender As Object, e As System.EventArgs) Handles mnuDataDelete.Click
        Call btnDelete_Click(btnDelete, New System.EventArgs())
    End Sub
    Public Sub mnuDataDelete_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDataDelete.Popup
        mnuDataDelete_Click(sender, e)
    End Sub
    Public Sub mnuDataDownload_Click(sender As Object, e As System.EventArgs) Handles mnuDataDownload.Click
        Call btnDownload_Click(btnDownload, New System.EventArgs())
    End Sub
    Public Sub mnuDataDownload_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDataDownload.Popup
        mnuDataDownload_Click(sender, e)
    End Sub
    Public Sub mnuDataView_Click(sender As Object, e As System.EventArgs) Handles mnuDataView.Click
        Call btnOpen_Click(btnOpen, New System.EventArgs())
    End Sub
    Public Sub mnuDataView_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDataView.Popup
        mnuDataView_Click(sender, e)
    End Sub
#End Region
#Region "Handles mnuExport"
    Public Sub mnuExportIPI2Win_Click(sender As Object, e As System.EventArgs) Handles mnuExportIPI2Win.Click
        Call btnIPI2Win_Click(btnIPI2Win, New System.EventArgs())
    End Sub
    Public Sub mnuExportIPI2Win_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportIPI2Win.Popup
        mnuExportIPI2Win_Click(sender, e)
    End Sub
    Public Sub mnuExportRes2DInv_Click(sender As Object, e As System.EventArgs) Handles mnuExportRes2DInv.Click
        Call btnRes2DInv_Click(btnRes2DInv, New System.EventArgs())
    End Sub
    Public Sub mnuExportRes2DInv_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportRes2DInv.Popup
        mnuExportRes2DInv_Click(sender, e)
    End Sub
    Public Sub mnuExportSurfer_Click(sender As Object, e As System.EventArgs) Handles mnuExportSurfer.Click
        Call btnSurfer_Click(btnSurfer, New System.EventArgs())
    End Sub
    Public Sub mnuExportSurfer_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportSurfer.Popup
        mnuExportSurfer_Click(sender, e)
    End Sub
#End Region
#Region "Handles mnuFolder"
    ''' <summary>
    ''' Deletes the selected folder through FileSystemObject, which also removes its contents. The
    ''' tree is rebuilt afterwards even if the user answers No.
    ''' </summary>
    Public Sub mnuFolderDelete_Click(sender As Object, e As System.EventArgs) Handles mnuFolderDelete.Click
        ' Delete selected folder
        FSys = New Scripting.FileSystemObject
        If FSys.FolderExists(TreFolder2.SelectedNode.Tag) Then
            If MsgBox("Delete folder " & TreFolder2.SelectedNode.Tag & "?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                FSys.DeleteFolder(TreFolder2.SelectedNode.Tag)
                StatusBar1.Panels(0).Text = TreFolder2.SelectedNode.Text & " is deleted."
                ' Only root nodes have DATA_FOLDERS entries, and an entry is removed by its name
                ' and path pair.
                If TreFolder2.SelectedNode.Parent Is Nothing Then
                    'It is a first level folder
                    INIFile.DeleteKey("DATA_FOLDERS", TreFolder2.SelectedNode.Text, TreFolder2.SelectedNode.Tag)
                End If
                ' The node is removed at once, then rebuilt from disk by UpdateFolderList.
                TreFolder2.Nodes.Remove(TreFolder2.SelectedNode)
            End If
        End If
        UpdateFolderList()
    End Sub
    Public Sub mnuFolderDelete_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFolderDelete.Popup
        mnuFolderDelete_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Adds a data folder chosen by the user. The settings key is the last path segment. Example:
    ''' "D:\Survey\Site A" is stored under the key "Site A".
    ''' </summary>
    Public Sub mnuFolderNew_Click(sender As Object, e As System.EventArgs) Handles mnuFolderNew.Click
        Dim f As New FolderBrowserDialog
        Dim d As String
        Dim valg As DialogResult
        Dim s1 As String

        f.ShowNewFolderButton() = True
        f.RootFolder = Environment.SpecialFolder.MyComputer
        valg = f.ShowDialog()
        d = f.SelectedPath
        ' Both a non-empty path and OK are required, so a cancelled dialog writes nothing.
        If (d <> "") And (valg = Windows.Forms.DialogResult.OK) Then
            s1 = Mid(d, InStrRev(d, "\") + 1)
            INIFile.WriteKey("DATA_FOLDERS", s1, d)
            Call UpdateFolderList()
        End If
    End Sub
    Public Sub mnuFolderNew_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFolderNew.Popup
        mnuFolderNew_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Any error, such as a name that is already taken, jumps to ErrHandler, and the method ends
    ''' with nothing else changed.
    ''' </summary>
    Public Sub mnuFolderRename_Click(sender As Object, e As System.EventArgs) Handles mnuFolderRename.Click
        ' Rename a folder
        On Error GoTo ErrHandler
        Dim FldObj As Scripting.Folder
        Dim s1 As String
        s1 = Trim(InputBox("New name:", "Rename folder or project ...", ""))
        If s1 <> "" Then
            FSys = New Scripting.FileSystemObject
            If FSys.FolderExists(TreFolder2.SelectedNode.Tag) Then
                FldObj = FSys.GetFolder(TreFolder2.SelectedNode.Tag)
                ' Setting Name renames the folder on disk.
                FldObj.Name() = s1
                ' A root's settings entry is replaced with the new name and path. Subfolders are
                ' only renamed on disk, and the rebuild picks up the new name.
                If TreFolder2.SelectedNode.Parent Is Nothing Then
                    'It is a first level folder
                    INIFile.DeleteKey("DATA_FOLDERS", TreFolder2.SelectedNode.Text, TreFolder2.SelectedNode.Tag)
                    INIFile.WriteKey("DATA_FOLDERS", FldObj.Name, FldObj.Path)
                End If
                UpdateFolderList()
            End If
        End If
        Exit Sub
ErrHandler:
    End Sub
    Public Sub mnuFolderRename_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFolderRename.Popup
        mnuFolderRename_Click(sender, e)
    End Sub
#End Region
#Region "Handles mnuExit"
    Public Sub mnuExit_Click(sender As Object, e As System.EventArgs) Handles mnuExit.Click
        Call btnExit_Click(btnExit, New System.EventArgs())
    End Sub
    Public Sub mnuExit_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Popup
        mnuExit_Click(sender, e)
    End Sub
#End Region
#Region "Handles mnuComPort"
    ''' <summary>
    ''' Handles all ten port menu items with one method.
    ''' </summary>
    Public Sub mnuCOM_Click(sender As Object, e As System.EventArgs) Handles _mnuCOM_0.Click, _mnuCOM_1.Click, _mnuCOM_2.Click, _mnuCOM_3.Click, _mnuCOM_4.Click, _mnuCOM_5.Click, _mnuCOM_6.Click, _mnuCOM_7.Click, _mnuCOM_8.Click, _mnuCOM_9.Click
        Dim i As Short
        Dim tmp1() As String
        ' Only the clicked item is checked. Its index is the port, 0 for Auto, and replaces the
        ' stored one.
        For i = 0 To 9
            mnuComPort.MenuItems(i).Checked = (mnuComPort.MenuItems(i) Is sender)
        Next i
        ' Every stored Communication_port entry is deleted before the new one is written, so only
        ' one remains for the load and download code to read.
        For Each tmp1 In INIFile.GetKeys("SETTING")
            If tmp1(0) = "Communication_port" Then
                INIFile.DeleteKey("SETTING", tmp1(0), tmp1(1))
            End If
        Next
        ' Index is the item's position in its parent menu, which is the same number the Load loop
        ' compares against.
        INIFile.WriteKey("SETTING", "Communication_port", CStr(CType(sender, MenuItem).Index))
    End Sub
    Public Sub mnuCOM_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _mnuCOM_0.Popup, _mnuCOM_1.Popup, _mnuCOM_2.Popup, _mnuCOM_3.Popup, _mnuCOM_4.Popup, _mnuCOM_5.Popup, _mnuCOM_6.Popup, _mnuCOM_7.Popup, _mnuCOM_8.Popup, _mnuCOM_9.Popup
        mnuCOM_Click(sender, e)
    End Sub
#End Region
#Region "Handles mnuHelp"
    ''' <summary>
    ''' The "open" verb lets Windows open the manual with the program associated with its file type,
    ''' using the application folder as the working directory.
    ''' </summary>
    Public Sub mnuHelp_Click(sender As Object, e As System.EventArgs) Handles mnuHelp.Click
        ShellExecute(Me.Handle.ToInt32, "open", VB6.GetPath() & "\Manual_en.pdf", vbNullString, VB6.GetPath(), 0)
    End Sub
    Public Sub mnuHelp_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHelp.Popup
        mnuHelp_Click(sender, e)
    End Sub
#End Region
#Region "Handles mnuMethod"
    ''' <summary>
    ''' Connects to the device and lists the sets already on it, checked, followed by the sets in
    ''' the Methods folder that are not on it, unchecked. After OK, it deletes the device sets the
    ''' user unchecked and sends the local sets the user checked. It always disconnects, and any bad
    ''' reply stops the work with an error message.
    ''' </summary>
    Public Sub mnuMSetDownload_Click(sender As Object, e As System.EventArgs) Handles mnuMSetDownload.Click
        'Install checked sets of the Methods folder in ARES, uninstall unchecked ones
        Dim tmp As System.Collections.ArrayList
        Dim tmp1() As String
        Dim Port As Short
        Dim DataBuff() As Byte
        Dim Header() As Byte
        Dim SetData() As Byte
        Dim DeviceNo As New System.Collections.ArrayList
        Dim i, j, n As Integer
        Dim nam As String
        Dim fF As Scripting.File
        Dim frmSets As New System.Windows.Forms.Form
        Dim lstSets As New System.Windows.Forms.CheckedListBox
        Dim btnOK As New System.Windows.Forms.Button

        ' Set Communication_port from INI file
        tmp = INIFile.GetKeys("SETTING")
        For Each tmp1 In tmp
            ' Port is 0 when no setting is stored.
            If tmp1(0) = "Communication_port" Then Port = CShort(tmp1(1))
        Next tmp1
        ' If the connection fails, the dialog is never shown and no disconnect is needed.
        If Not Connect(Port, m_CommPort) Then
            MsgBox("Device not connected!", MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' Sets in ARES are listed checked, with their number in its memory
        n = 0
        ' Reads device file headers by number from 0 until GetFileHeader returns False, keeping
        ' only the three set types. DeviceNo maps each list position to its device file number.
        ' Example: device files 0 (data), 1 and 2 (sets) give list items 0 and 1 with DeviceNo {1,
        ' 2}.
        Do While GetFileHeader(n, Header, m_CommPort)
            j = GetInteger(Header, 101)
            If j = eFileType.eFT_VSS Or j = eFileType.eFT_MCS Or j = eFileType.eFT_M3S Then
                ' The item text is the header name plus the type's extension, the same form as a
                ' file name in Methods, so the Contains check below can match it.
                lstSets.Items.Add(GetString(Header, 0, 101) & "." & GetFileExt(j), True)
                DeviceNo.Add(n)
            End If
            n = n + 1
        Loop
        ' Sets of the Methods folder that are not in ARES follow unchecked
        FSys = New Scripting.FileSystemObject
        For Each fF In FSys.GetFolder(VB6.GetPath & "\Methods").Files
            Select Case LCase(Mid(fF.Name, InStrRev(fF.Name, ".") + 1))
                Case "vss", "mcs", "m3s"
                    ' The match is an exact string comparison, so a local file is shown only if no
                    ' device set has the same text.
                    If Not lstSets.Items.Contains(fF.Name) Then lstSets.Items.Add(fF.Name, False)
            End Select
        Next

        ' The selection dialog is built in code, and its OK button closes it with DialogResult.OK.
        lstSets.Dock = DockStyle.Fill
        lstSets.CheckOnClick = True
        btnOK.Text = "OK"
        btnOK.Dock = DockStyle.Bottom
        btnOK.DialogResult = Windows.Forms.DialogResult.OK
        frmSets.Text = "Install / Uninstall set"
        frmSets.Controls.Add(lstSets)
        frmSets.Controls.Add(btnOK)
        frmSets.AcceptButton = btnOK
        ' If the dialog is cancelled, the device is left unchanged and only the disconnect runs.
        If frmSets.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' Uninstall from the highest number down, so the numbers still to come stay valid
            For i = DeviceNo.Count - 1 To 0 Step -1
                ' The first DeviceNo.Count items are the device sets, in the same order as
                ' DeviceNo, so index i gives the file number to delete.
                If Not lstSets.GetItemChecked(i) Then
                    ReDim DataBuff(2)
                    DataBuff(0) = cmdFileDelete
                    ' The delete packet is 3 bytes: the command, then the device file number as 2
                    ' bytes in BitConverter's byte order.
                    BitConverter.GetBytes(CShort(DeviceNo(i))).CopyTo(DataBuff, 1)
                    TransmitData(DataBuff, m_CommPort)
                    ' Each command waits for a reply whose first byte must be cOK. A missing or
                    ' different reply jumps to CommError and leaves the remaining sets
                    ' unprocessed.
                    If Not ReceiveData(DataBuff, m_CommPort) OrElse DataBuff(0) <> cOK Then GoTo CommError
                End If
            Next i
            ' Install the newly checked sets: file header, then the data in blocks of 255 bytes
            For i = DeviceNo.Count To lstSets.Items.Count - 1
                If lstSets.GetItemChecked(i) Then
                    nam = lstSets.Items(i)
                    SetData = System.IO.File.ReadAllBytes(VB6.GetPath & "\Methods\" & nam)
                    j = InStrRev(nam, ".")
                    ' Tries each type value from eFT_VSS to eFT_M3S and builds the header for the
                    ' one whose extension matches the file name.
                    For n = eFileType.eFT_VSS To eFileType.eFT_M3S
                        If GetFileExt(n) = LCase(Mid(nam, j + 1)) Then Header = MakeFileHeader(Microsoft.VisualBasic.Left(nam, j - 1), n, SetData.Length)
                    Next n
                    ' ReDim with upper bound cFileHeaderLength gives one byte for the command plus
                    ' the header bytes.
                    ReDim DataBuff(cFileHeaderLength)
                    DataBuff(0) = cmdFileNew
                    Header.CopyTo(DataBuff, 1)
                    TransmitData(DataBuff, m_CommPort)
                    If Not ReceiveData(DataBuff, m_CommPort) OrElse DataBuff(0) <> cOK Then GoTo CommError
                    ' Sends the data in blocks of at most 255 bytes. Example: 600 bytes are sent
                    ' as 255, 255 and then Math.Min(255, 90) = 90. That last buffer has 91 bytes,
                    ' and UBound 90 bytes of data are copied after the command byte.
                    For j = 0 To SetData.Length - 1 Step 255
                        ReDim DataBuff(Math.Min(255, SetData.Length - j))
                        DataBuff(0) = cmdFileWrite
                        Array.Copy(SetData, j, DataBuff, 1, UBound(DataBuff))
                        TransmitData(DataBuff, m_CommPort)
                        If Not ReceiveData(DataBuff, m_CommPort) OrElse DataBuff(0) <> cOK Then GoTo CommError
                    Next j
                End If
            Next i
        End If
        Disconnect(m_CommPort)
        Exit Sub
' Every communication failure lands here, and the port is still disconnected.
CommError:
        MsgBox("Communication error", MsgBoxStyle.Critical)
        Disconnect(m_CommPort)
    End Sub
    Public Sub mnuMSetDownload_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMSetDownload.Popup
        mnuMSetDownload_Click(sender, e)
    End Sub
    ''' <summary>
    ''' NewSet receives the extension of the set type to create.
    ''' </summary>
    Public Sub mnuNewVESSet_Click(sender As Object, e As System.EventArgs) Handles mnuNewVESSet.Click
        Call NewSet("vss")
    End Sub
    Public Sub mnuNewVESSet_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewVESSet.Popup
        mnuNewVESSet_Click(sender, e)
    End Sub
    Public Sub mnuNewMCSet_Click(sender As Object, e As System.EventArgs) Handles mnuNewMCSet.Click
        Call NewSet("mcs")
    End Sub
    Public Sub mnuNewMCSet_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewMCSet.Popup
        mnuNewMCSet_Click(sender, e)
    End Sub
    ''' <summary>
    ''' The filter limits the choice to the three set extensions that the device handler also
    ''' recognises.
    ''' </summary>
    Public Sub mnuOpenMSet_Click(sender As Object, e As System.EventArgs) Handles mnuOpenMSet.Click
        'Choose a set of the Methods folder and open it in the editing program
        Dim f As New OpenFileDialog
        f.Filter = "Method sets (*.vss;*.mcs;*.m3s)|*.vss;*.mcs;*.m3s"
        f.Title = "Select set for edit..."
        f.InitialDirectory = VB6.GetPath & "\Methods"
        If f.ShowDialog() = Windows.Forms.DialogResult.OK Then Call EditSet(f.FileName)
    End Sub
    Public Sub mnuOpenMSet_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenMSet.Popup
        mnuOpenMSet_Click(sender, e)
    End Sub
#End Region
#Region "Handles mnuSubFolder"
    ''' <summary>
    ''' Walks the selection up to its root, so the new project is always created directly under a
    ''' data folder, even when a subfolder was selected. The selection moves to that root as a side
    ''' effect.
    ''' </summary>
    Public Sub mnuSubFolderNew_Click(sender As Object, e As System.EventArgs) Handles mnuSubFolderNew.Click
        'Create new project
        Dim l As String
        l = Trim(InputBox("Project name:", "Create new project...", ""))
        If (l <> "") Then
            FSys = New Scripting.FileSystemObject
            'Find main folder and create new project in
            Do Until TreFolder2.SelectedNode.Parent Is Nothing
                TreFolder2.SelectedNode = TreFolder2.SelectedNode.Parent
            Loop
            FSys.CreateFolder(TreFolder2.SelectedNode.Tag & "\" & l)
            Call UpdateFolderList()
        End If
    End Sub
    Public Sub mnuSubFolderNew_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSubFolderNew.Popup
        mnuSubFolderNew_Click(sender, e)
    End Sub
#End Region
#Region "Handles toolbar"
    ''' <summary>
    ''' Opens the download dialog with the selected folder as the target and the stored port. The
    ''' file list is refreshed after the modal dialog closes so the new files appear.
    ''' </summary>
    Private Sub btnDownload_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnDownload.Click
        Dim tmp As System.Collections.ArrayList
        Dim frmDownload1 As frmDownload
        Dim tmp1() As String

        ' Show download measurement dialog to download data from ARES to selected project
        frmDownload1 = New frmDownload
        ' DataDir comes from the selected node's Tag, so a node must be selected.
        frmDownload1.DataDir = TreFolder2.SelectedNode.Tag

        ' Set Communication_port from INI file
        tmp = INIFile.GetKeys("SETTING")
        For Each tmp1 In tmp
            If tmp1(0) = "Communication_port" Then frmDownload1.COMPort = CShort(tmp1(1))
        Next tmp1
        frmDownload1.ShowDialog()
        Call UpdateFileList()

    End Sub
    ''' <summary>
    ''' Deletes the file at each selected row's Tag path, then rebuilds the list.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnDelete.Click
        Dim k As Short

        ' Delete selected survey files
        If MsgBox("Delete selected files?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
            For k = 0 To lstFiles2.Items.Count - 1
                If lstFiles2.Items(k).Selected Then Kill(lstFiles2.Items(k).Tag)
            Next
            StatusBar1.Panels(0).Text = "Selected files are deleted."
            Call UpdateFileList()
        End If
    End Sub

    Public Sub mnuSetEditProg_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSetEditProg.Popup
        mnuSetEditProg_Click(sender, e)
    End Sub
    ''' <summary>
    ''' Lets the user choose the program used to open survey files. The stored path seeds the
    ''' dialog. Example: "C:\Tools\ed.exe" gives the initial folder "C:\Tools\" and the file name
    ''' "ed.exe". When nothing is stored, both are empty.
    ''' </summary>
    Public Sub mnuSetEditProg_Click(sender As Object, e As System.EventArgs) Handles mnuSetEditProg.Click
        'Purpose: Ask user for name and direktory of progamm for reading and editing
        Dim tmp1() As String
        Dim tmp2 As System.Collections.ArrayList
        Dim tmp3 As System.Collections.ArrayList
        Dim m_response As System.Windows.Forms.DialogResult = Windows.Forms.DialogResult.OK
        Dim m_Filename As String
        Dim m_objFileDialog As New System.Windows.Forms.OpenFileDialog
        On Error GoTo ErrHandler
        tmp3 = INIFile.GetKeys("SETTING")
        For Each tmp1 In tmp3
            If tmp1(0) = "Edit" Then m_Filename = tmp1(1)
        Next

        With m_objFileDialog
            .Filter = "Executable file (*.exe)|*.exe"
            .DefaultExt = "exe"
            .Title = "Select program for edit of data..."
            .InitialDirectory = Microsoft.VisualBasic.Left(m_Filename, InStrRev(m_Filename, "\"))
            .FileName = Microsoft.VisualBasic.Right(m_Filename, Len(m_Filename) - InStrRev(m_Filename, "\"))
            m_response = .ShowDialog
            m_Filename = .FileName
        End With

        ' Old Edit entries are deleted before the new path is written, so one value remains.
        If (m_Filename <> "") And (m_response = DialogResult.OK) Then
            tmp2 = INIFile.GetKeys("SETTING")
            For Each tmp1 In tmp3
                If tmp1(0) = "Edit" Then
                    INIFile.DeleteKey("SETTING", tmp1(0), tmp1(1))
                End If
            Next

            INIFile.WriteKey("SETTING", "Edit", m_Filename)
        End If
        Exit Sub
ErrHandler:
    End Sub
    ''' <summary>
    ''' Launches the editing program once for each selected file, rereading the setting each time.
    ''' With no setting, Notepad.exe in the Windows folder is stored as the default.
    ''' </summary>
    Private Sub btnOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOpen.Click
        Dim k As Short
        Dim FSys As Scripting.FileSystemObject
        Dim EdPrg As String
        Dim tmp3 As System.Collections.ArrayList
        Dim tmp1() As String

        'open program for reading file, transfer from old program of ARES PS3
        FSys = New Scripting.FileSystemObject

        For k = 0 To lstFiles2.Items.Count - 1
            If lstFiles2.Items(k).Selected Then
                EdPrg = ""
                tmp3 = INIFile.GetKeys("SETTING")
                For Each tmp1 In tmp3
                    If tmp1(0) = "Edit" Then EdPrg = tmp1(1)
                Next

                If EdPrg = "" Then
                    'Save notepad as editing program if it does not exist
                    EdPrg = FSys.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder).Path & "\Notepad.exe"
                    INIFile.WriteKey("SETTING", "Edit", EdPrg)
                End If

                If Not FSys.FileExists(EdPrg) Then
                    ' If the stored program does not exist, the user is asked to choose one and
                    ' this file is not opened. The next selected file uses the new choice.
                    mnuSetEditProg_Click(mnuSetEditProg, New System.EventArgs()) 'Forces user to set the program name
                Else
                    ' The file path is quoted so that paths containing spaces reach the program as
                    ' one argument.
                    Shell(EdPrg & " """ & lstFiles2.Items(k).Tag & """", AppWinStyle.MaximizedFocus)
                End If
            End If
        Next
        FSys = Nothing
    End Sub
#End Region
End Class
