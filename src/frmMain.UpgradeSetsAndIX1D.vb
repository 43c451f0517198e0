' Handles three jobs of the main form: sending a patch file to a device over a serial port,
' creating and editing method set files in an outside editor, and exporting selected VES data
' files to IX1D text files. The patch upload starts in mnuUpgrade_Click, which leaves m_CommPort
' open and shows btnPatch. btnPatch_Click then sends the closing byte and closes that port, so the
' two handlers must run in that order. NewSet records the new file under the LAST section of
' INIFile and passes it to EditSet, which reads the editor path from the SETTING section.
' btnIX1D_Click walks the selected list items, calls ExportVES2IX1D for each one whose extension
' is VES, and logs progress to the frmStatus list.
Imports Microsoft.VisualBasic.Compatibility
Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each member has an explicit code, and the codes are not in declaration order; 9 and 10 have
    ''' no member.
    ''' </summary>
    Public Enum eRes2DMethodID
        ermWA = 1
        ermWB = 4
        ermWG = 5
        ermWS = 7
        ermDD = 3
        ermEDD = 8
        ermPD = 6
        ermPP = 2
        ermGEN = 11
    End Enum

    ' File: frmMain
    ' Purpose: Allow program to be patched over the IPI1 comm port

    Private Sub mnuUpgrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuUpgrade.Click

        Dim HexData As Byte
        ' Holds the file number that FreeFile returns for the open patch file, not a length; every
        ' exit after the open passes it to FileClose.
        Dim PatchLength As Byte
        Dim Buf() As Byte
        Dim j As Integer
        ' Set only when the device answers a block with 13; this ends the upload loop.
        Dim EndOfFile As Boolean = False
        Dim i As Integer
        Dim FileExt As String
        Dim Props As New OpenFileDialog
        Dim FileToOpen As String
        With Props
            .Filter = "Ares patching file (*.ahf)|*.ahf"
            .DefaultExt = "ahf"
            .Title = "Open Patch File..."
            .InitialDirectory = VB6.GetPath
            .FileName = ""
            .ShowDialog()
            FileToOpen = .FileName
            If FileToOpen = "" Then
                Exit Sub
            End If
        End With

        ' Only the extension check and the file open jump to the labels below; after the later On
        ' Error Resume Next, a failing call simply moves on to the next line.
        On Error GoTo File_Error
        Cursor.Current = Cursors.WaitCursor
        ' Takes the text after the last dot and upper-cases it, so patch.AHF passes; a name with
        ' no dot is compared whole.
        FileExt = UCase(Mid(FileToOpen, InStrRev(FileToOpen, ".") + 1))
        If FileExt <> "AHF" Then GoTo Expected_Error
        PatchLength = FreeFile()
        FileOpen(PatchLength, FileToOpen, OpenMode.Binary)

        ' From here a failed port Open raises nothing, so it shows up only through the IsOpen or
        ' ReceiveCData checks that follow.
        On Error Resume Next

        ' Zero means no device port; the check after port selection exits on it.
        COMPort = 0


        If m_CommPort.IsOpen Then m_CommPort.Close()

        ' Auto mode probes ports 1 to 9 in order and keeps the first that answers byte 13 with 14;
        ' every probed port is closed again, and the chosen one is reopened below.
        If _mnuCOM_0.Checked = True Then

            'try and find an IPI1
            For j = 1 To 9

                'set port
                m_CommPort.Open(j, 19200, 8, Rs232.DataParity.Parity_None, Rs232.DataStopBit.StopBit_1, 1024)

                If m_CommPort.IsOpen = True Then

                    'try and handshake
                    ReDim Buf(0)

                    Buf(0) = 13

                    TransmitCData(Buf, m_CommPort)

                    If ReceiveCData(Buf, m_CommPort) = True Then

                        If Buf(0) = 14 Then
                            'good, we are in business
                            COMPort = j
                            m_CommPort.Close()
                            Exit For
                        End If

                    End If

                    m_CommPort.Close()

                End If

            Next j

        Else

            ' Not Auto, so use configured value
            If _mnuCOM_1.Checked = True Then COMPort = 1
            ' Each test overwrites COMPort, so if more than one item were checked the highest port
            ' number would be used.
            If _mnuCOM_2.Checked = True Then COMPort = 2
            If _mnuCOM_3.Checked = True Then COMPort = 3
            If _mnuCOM_4.Checked = True Then COMPort = 4
            If _mnuCOM_5.Checked = True Then COMPort = 5
            If _mnuCOM_6.Checked = True Then COMPort = 6
            If _mnuCOM_7.Checked = True Then COMPort = 7
            If _mnuCOM_8.Checked = True Then COMPort = 8
            If _mnuCOM_9.Checked = True Then COMPort = 9

        End If

        If COMPort = 0 Then
            MsgBox("Device not connected!", MsgBoxStyle.Critical)
            FileClose(PatchLength)
            Exit Sub
        End If

        ' Reopens the chosen port with the same 19200 baud, 8 data bits, no parity, 1 stop bit
        ' settings used while probing.
        m_CommPort.Open(COMPort, 19200, 8, Rs232.DataParity.Parity_None, Rs232.DataStopBit.StopBit_1, 1024)

        ReDim Buf(0)

        'Transmit char value to the device
        Buf(0) = 113

        ' Byte 113 starts the patch session, and the device must reply 114 before any file data is
        ' sent.
        TransmitCData(Buf, m_CommPort)

        If ReceiveCData(Buf, m_CommPort) = False Then

            MsgBox("Port error", MsgBoxStyle.Critical)
            m_CommPort.Close()
            FileClose(PatchLength)
            Exit Sub

        ElseIf Buf(0) <> 114 Then

            MsgBox("Communication error", MsgBoxStyle.Critical)
            m_CommPort.Close()
            FileClose(PatchLength)
            Exit Sub

        End If

        'Reset the prgBar
        i = 0
        ' The progress value counts blocks that the device has accepted with a 10 reply.
        prbPatch.Value = i
        prbPatch.Update()

        pnlPatch.Visible = True
        btnPatch.Visible = True
        ' btnPatch stays disabled until the device reports the end of the upload.
        btnPatch.Enabled = False
        Do

            ' Sends one 256-byte block, one byte per exchange, and each byte must come back
            ' unchanged before the next is sent; e.g. a 300-byte file gives a first block of 256
            ' file bytes and a second block of 44 file bytes followed by 212 bytes of &HFF.
            For j = 0 To 255

                If Not EOF(PatchLength) Then

                    FileGet(PatchLength, HexData)

                Else

                    ' Once the file is exhausted every block is padding, and blocks keep going
                    ' until the device answers 13.
                    HexData = &HFF

                End If

                ' Buf is reset to one byte for each exchange because the previous reply was read
                ' into it.
                ReDim Buf(0)
                Buf(0) = HexData

                TransmitCData(Buf, m_CommPort)

                If ReceiveCData(Buf, m_CommPort) = False Then

                    MsgBox("Port error", MsgBoxStyle.Critical)
                    m_CommPort.Close()
                    FileClose(PatchLength)
                    Exit Sub

                ElseIf Buf(0) <> HexData Then

                    MsgBox("Communication error", MsgBoxStyle.Critical)
                    m_CommPort.Close()
                    FileClose(PatchLength)
                    Exit Sub

                End If

            Next j

            'wait for a handshake
            If ReceiveCData(Buf, m_CommPort) = False Then

                MsgBox("Handshake error", MsgBoxStyle.Critical)
                m_CommPort.Close()
                FileClose(PatchLength)
                Exit Sub

            ElseIf Buf(0) <> 10 And Buf(0) <> 13 Then

                ' Any reply other than 10 (block taken, send more) or 13 (upload finished) aborts,
                ' and the message shows the byte received.
                MsgBox("Handshake error " & Buf(0).ToString, MsgBoxStyle.Critical)
                m_CommPort.Close()
                FileClose(PatchLength)
                Exit Sub

            Else

                If Buf(0) = 10 Then
                    'inc the prgbar
                    i = i + 1
                    prbPatch.Value = i
                    prbPatch.Update()
                End If

                If Buf(0) = 13 Then
                    EndOfFile = True
                End If

            End If

        Loop While EndOfFile = False

        ' On success the port stays open; enabling btnPatch lets its click send the closing byte
        ' and close the port.
        FileClose(PatchLength)
        btnPatch.Enabled = True
        Exit Sub

' Reached only from errors raised before On Error Resume Next, that is, while opening the patch
' file.
File_Error:
        Cursor.Current = Cursors.Default
        MsgBox("Unexpected Error!", MsgBoxStyle.Critical)
        Exit Sub

' Reached from the extension check before any file is opened, so there is nothing to close here.
Expected_Error:
        Cursor.Current = Cursors.Default
        MsgBox("File Error!", MsgBoxStyle.Critical)
        Exit Sub

    End Sub

    Private Sub btnPatch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPatch.Click

        ' Disabled at once so a second click cannot send the closing byte again.
        btnPatch.Enabled = False

        Dim buffer(0) As Byte

        'Program patched
        buffer(0) = 113

        ' Sends 113 on the port that mnuUpgrade_Click left open; no reply is read before the port
        ' is closed.
        TransmitCData(buffer, m_CommPort)

        m_CommPort.Close()

        pnlPatch.Visible = False

    End Sub

    Private Sub mnuNewMC3DSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewMC3DSet.Click
        ' m3s is the extension given to the new set file.
        Call NewSet("m3s")
    End Sub

    ''' <summary>
    ''' Asks for a name, records Methods\name.Ext as the last set and opens it in the editing program.
    ''' </summary>
    Private Sub NewSet(ByVal Ext As String)
        ' Purpose: New method
        Dim pFile As String
        ' InputBox also returns an empty string on Cancel, so in both cases the sub exits without
        ' touching the INI file.
        Dim tmp As String = InputBox("Method name:", "Create new method")
        If tmp = "" Then Exit Sub
        ' e.g. the name line1 gives the path <program path>\Methods\line1.m3s.
        pFile = VB6.GetPath & "\Methods\" & tmp & "." & Ext
        ' delete LAST section
        Dim IDs As ArrayList = INIFile.GetKeys("LAST")
        ' GetKeys gives arrays holding the key name first and its value second; every MTH_File
        ' entry is deleted so only the one written next remains.
        For Each i() As String In IDs
            If i(0) = "MTH_File" Then
                INIFile.DeleteKey("LAST", i(0), i(1))
            End If
        Next
        ' create new
        INIFile.WriteKey("LAST", "MTH_File", pFile)
        Call EditSet(pFile)
    End Sub

    ''' <summary>
    ''' Opens a set file in the stored editing program, asking for one when it does not exist.
    ''' </summary>
    Private Sub EditSet(ByVal pFile As String)
        Dim FSO As New Scripting.FileSystemObject
        Dim IDs As ArrayList = INIFile.GetKeys("SETTING")
        Dim sEditor As String
        ' If Edit appears more than once, the value read last is used.
        For Each j() As String In IDs
            If j(0) = "Edit" Then sEditor = j(1)
        Next
        ' With no stored editor, Notepad in the Windows folder is used and saved as the setting.
        If sEditor = "" Then
            sEditor = FSO.GetSpecialFolder(Scripting.SpecialFolderConst.WindowsFolder).Path & "\Notepad.exe"
            INIFile.WriteKey("SETTING", "Edit", sEditor)
        End If
        ' If the stored path does not exist, the editor-choice handler runs instead, and the set
        ' file is not opened in this call.
        If FSO.FileExists(sEditor) = False Then
            mnuSetEditProg_Click(mnuSetEditProg, New System.EventArgs)
        Else
            ' The file path is wrapped in quotes so a path with spaces reaches the editor as one
            ' argument.
            Shell(sEditor & " """ & pFile & """", AppWinStyle.MaximizedFocus)
        End If
    End Sub

    Private Sub btnIX1D_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIx1D.Click
        ' Purpose: Prepare data for Ultrasonix
        Dim sKey As String
        Dim sDir As String
        Dim sTmp As String
        Dim Idx As Short
        ' OK stays disabled until every selected file has been handled.
        frmStatus.DefInstance.btnOk.Enabled = False
        frmStatus.DefInstance.lstInfo.Items.Clear()
        VB6.ShowForm(frmStatus.DefInstance, VB6.FormShowConstants.Modeless, Me)
        ' DoEvents lets the status form paint before the export starts.
        System.Windows.Forms.Application.DoEvents()
        frmStatus.DefInstance.lstInfo.Items.Add("Export into IX1D format:")
        frmStatus.DefInstance.lstInfo.Items.Add("")
        ' Prepare data
        For Idx = 0 To lstFiles2.Items.Count - 1
            If lstFiles2.Items(Idx).Selected = True Then
                ' The item Tag holds the full path of the file.
                sKey = lstFiles2.Items(Idx).Tag
                StatusBar1.Panels(0).Text = "Exporting file: " & Mid(sKey, InStrRev(sKey, "\") + 1)
                ' sDir receives the text after the last backslash, which is the same file name
                ' shown in the status bar.
                sDir = Strings.Right(sKey, Len(sKey) - InStrRev(sKey, "\"))
                frmStatus.DefInstance.lstInfo.Items.Add("" & Chr(9) & "Source file: " & Chr(9) & sDir)
                ' The extension is upper-cased, so .ves and .VES both export.
                sTmp = UCase(Mid(sKey, InStrRev(sKey, ".") + 1))
                Select Case sTmp
                    Case "VES"
                        ExportVES2IX1D(sKey)
                    Case Else
                        frmStatus.DefInstance.lstInfo.Items.Add("" & Chr(9) & "Exporting file:" & Chr(9) & "Export is not suported!")
                        frmStatus.DefInstance.lstInfo.Items.Add("")
                End Select
            End If
        Next Idx
        frmStatus.DefInstance.lstInfo.Items.Add("Done.")
        frmStatus.DefInstance.btnOk.Enabled = True
        ' Keeps pumping messages until the user closes the status form, so this handler does not
        ' return while the form is shown.
        Do
            System.Windows.Forms.Application.DoEvents()
        Loop While frmStatus.DefInstance.Visible = True
        StatusBar1.Panels(0).Text = ""
    End Sub

    ''' <summary>
    ''' Makes one pass over the input per IpIpID value, from 0 up to the last field index of the
    ''' data heading line, and writes one output file per profile and station pair in each pass.
    ''' Returns True after all passes and False on a format error, an unsupported array, or a
    ''' cancelled save dialog.
    ''' </summary>
    Private Function ExportVES2IX1D(ByRef FileName As String) As Boolean
        Dim FullSpacing As Single
        Dim dlgSave As New SaveFileDialog
        Dim YMin As Single
        Dim x1, x2 As Single
        Dim y1, y2 As Single
        Dim Profile, Station As Single
        Dim GenID As Short
        Dim IpIpID As Short
        Dim UpperBound As Short
        Dim PerID As Short
        Dim InputStream As Scripting.TextStream
        Dim OutputStream As Scripting.TextStream
        Dim DlgResult As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.OK
        ' Pass number: 0 writes apparent values only, and each later pass adds one further column.
        IpIpID = 0
        Dim GeneratorName As String
        Dim CurSourceFileName As String
        Dim TmpStr As String
        Dim s() As String
        Dim Header As String
        Dim Tail As String
        ' A copy of the source name, used for reopening and for the error message.
        Dim curFileName As String = FileName
        Cursor.Current = Cursors.WaitCursor
        ' FSys is a form-level field, replaced here and again before each overwrite check.
        FSys = New Scripting.FileSystemObject
        Do
            ' Open data file
            InputStream = FSys.OpenTextFile(curFileName, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
            ' The format-error handler is set only after the input has been opened.
            On Error GoTo EWF_File_Error

            ' Skip IPI1 data
            InputStream.SkipLine()
            ' Read comments
            s = Split(InputStream.ReadLine, Chr(9))
            ' Remove thermistor data
            Header = s(1)
            InputStream.SkipLine()
            InputStream.SkipLine()
            ' Read date
            s = Split(InputStream.ReadLine, Chr(9))
            ' Remove time
            Tail = s(1)
            InputStream.SkipLine()
            ' Read processing name
            s = Split(InputStream.ReadLine, Chr(9))
            GeneratorName = s(1)
            InputStream.SkipLine()
            ' Read data header
            s = Split(InputStream.ReadLine, Chr(9))
            ' UpperBound sets how many passes run; e.g. 12 headings give UpperBound 11, so passes
            ' 0 to 11 run.
            UpperBound = UBound(s)
            InputStream.SkipLine()
            InputStream.SkipLine()
            ' Only WA, WB, WS, DD, PD and PP continue; any other name closes the input and leaves
            ' the function returning False.
            Select Case Trim(GeneratorName)
                Case "WA"
                    GenID = 1
                Case "WB"
                    GenID = 5
                Case "WS"
                    GenID = 2
                Case "DD"
                    GenID = 2
                Case "PD"
                    GenID = 2
                Case "PP"
                    GenID = 3
                Case Else
                    MsgBox("This array is not support by IPI2Win", MsgBoxStyle.OkOnly)
                    InputStream.Close()
                    Exit Function
            End Select
            ' On the IP passes GenID carries a negative sign.
            If IpIpID > 0 Then GenID = -GenID
            PerID = 0
            ' These sentinel values make the first data row always start a new output file.
            Profile = -1000000000.0#
            Station = -1000000000.0#
            OutputStream = Nothing
            Do While InputStream.AtEndOfStream = False
                s = Split(InputStream.ReadLine, Chr(9))
                ' The Val result is narrowed to Single so it compares in the same precision as the
                ' stored Profile and Station.
                If Profile <> CSng(Val(s(0))) Or Station <> CSng(Val(s(1))) Then
                    Profile = Val(s(0))
                    Station = Val(s(1))
                    If Not OutputStream Is Nothing Then
                        OutputStream.WriteLine("0.0 0.0")
                        OutputStream.Close()
                    End If
                    PerID = PerID + 1
                    ' e.g. D:\data\line.ves with PerID 2 gives D:\data\line.ves2.dat on pass 0 and
                    ' D:\data\line.ves2.ip1.dat on pass 1; PerID restarts each pass, so the
                    ' numbers match across passes.
                    CurSourceFileName = Mid(FileName, 1, InStrRev(FileName, ".") - 1) & ".ves" & PerID & IIf(IpIpID = 0, "", ".ip" & IpIpID) & ".dat"
                    ' The default cursor is shown while the overwrite prompt and the save dialog
                    ' may be on screen.
                    Cursor.Current = Cursors.Default
                    FSys = New Scripting.FileSystemObject
                    If FSys.FileExists(CurSourceFileName) = True Then
                        ' Yes overwrites the file; No opens a save dialog in the same folder, with
                        ' the proposed name filled in.
                        If MsgBox("File " & CurSourceFileName & " exist." & Chr(13) & Chr(10) & "Overwrite it?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question) = MsgBoxResult.No Then
                            Err.Clear()
                            With dlgSave
                                .Filter = "IX1D (*.dat)|*.dat"
                                .DefaultExt = "dat"
                                .Title = "Export file as..."
                                .InitialDirectory = Strings.Left(CurSourceFileName, InStrRev(FileName, "\"))
                                .FileName = Strings.Right(CurSourceFileName, Len(CurSourceFileName) - InStrRev(FileName, "\"))
                                DlgResult = .ShowDialog()
                                CurSourceFileName = .FileName
                            End With
                        End If
                    End If
                    ' A cancelled dialog or an empty name closes the input and returns False;
                    ' DlgResult keeps its value for later pairs.
                    If CurSourceFileName = "" Or DlgResult <> System.Windows.Forms.DialogResult.OK Then InputStream.Close() : Exit Function
                    Cursor.Current = Cursors.WaitCursor
                    OutputStream = FSys.OpenTextFile(CurSourceFileName, Scripting.IOMode.ForWriting, True, Scripting.Tristate.TristateFalse)
                    'Write header
                    OutputStream.WriteLine(Header & ", " & Tail)
                    ' The second header line copies the profile and station text exactly as they
                    ' appear in the row.
                    OutputStream.WriteLine("Profile:" & Chr(9) & s(0) & Chr(9) & "Station:" & Chr(9) & s(1))
                    TmpStr = Strings.Right(CurSourceFileName, Len(CurSourceFileName) - InStrRev(CurSourceFileName, "\"))
                    frmStatus.DefInstance.lstInfo.Items.Add("" & Chr(9) & "Exporting file: " & Chr(9) & TmpStr)
                End If
                ' Columns 2 to 5 supply x1, x2, y1 and y2 for the spacing formulas below.
                x1 = Val(s(2))
                x2 = Val(s(3))
                y1 = Val(s(4))
                y2 = Val(s(5))
                YMin = Math.Abs(y1 - y2)

                ' e.g. x1 = 0 and x2 = 30 give a spacing of 15 for WA and 10 for WB; PP with x1 =
                ' 0 and y1 = 5 gives 5.
                Select Case Trim(GeneratorName)
                    Case "WA"
                        FullSpacing = Math.Abs(x1 - x2) / 2
                    Case "WB"
                        FullSpacing = Math.Abs(x1 - x2) / 3
                    Case "WS"
                        FullSpacing = Math.Abs(x1 - x2) / 2
                    Case "DD"
                        FullSpacing = Math.Abs((x1 + x2) / 2 - (y1 + y2) / 2) / 2
                    Case "PD"
                        FullSpacing = Math.Abs(x1 - (y1 + y2) / 2) / 2
                    Case "RPD"
                        FullSpacing = Math.Abs(x2 - (y1 + y2) / 2) / 2
                    Case "PP"
                        FullSpacing = Math.Abs(x1 - y1)
                End Select
                ' WS rows also carry the y gap |y1 - y2| as an extra column before the column 9
                ' value.
                If Trim(GeneratorName) = "WS" Then
                    OutputStream.Write(Trim(Str(FullSpacing)) & Chr(9) & Trim(Str(YMin)) & Chr(9) & s(9))
                Else
                    OutputStream.Write(Trim(Str(FullSpacing)) & Chr(9) & s(9))
                End If
                ' IP passes append column 9 + 2 * IpIpID, e.g. column 11 on pass 1 and column 13
                ' on pass 2.
                If IpIpID > 0 Then OutputStream.Write(Chr(9) & s(9 + 2 * IpIpID))
                OutputStream.WriteLine("")
            Loop
            ' Finishes and closes the last output file of the pass before the input is closed.
            OutputStream.WriteLine("0.0 0.0")
            OutputStream.Close()
            InputStream.Close()
            ' Stops after pass UpperBound; otherwise the next pass reopens the input and reads it
            ' from the start.
            If IpIpID >= UpperBound Then
                Exit Do
            Else
                IpIpID = IpIpID + 1
            End If
        Loop
        frmStatus.DefInstance.lstInfo.Items.Add("")
        Cursor.Current = Cursors.Default
        Return (True)
' Closes whichever streams are open, names the source file in the message, and returns False.
EWF_File_Error:
        If Not OutputStream Is Nothing Then OutputStream.Close()
        InputStream.Close()
        MsgBox("File format error: " & curFileName, MsgBoxStyle.Critical)
        Return (False)
    End Function

End Class
