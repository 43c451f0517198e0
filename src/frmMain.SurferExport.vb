' Exports the files selected in lstFiles2 into tab-delimited .srf.dat text files for Surfer, and
' sends VES files to an IPI2Win exporter. Each button handler opens the shared status form
' modelessly and walks the selected list items. It picks an exporter by file extension, then keeps
' pumping messages until the status form is hidden. The per-format exporters share one pattern:
' derive the output name, ask before overwriting and optionally pick another name, skip a fixed
' number of source header lines, write a new header row, and copy tab-separated fields row by row
' through FileSystemObject text streams.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Exports each selected item of lstFiles2 to Surfer text, one file at a time, choosing the
    ''' exporter from the file's extension. The handler does not return until the status form is
    ''' hidden, so the status bar keeps the last file name while the user reads the log.
    ''' </summary>
    Private Sub btnSurfer_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSurfer.Click

        Dim I As Short
        Dim FileName As String
        Dim Path As String
        Dim Extension As String

        ' clear error message box
        frmStatus.DefInstance.btnOk.Enabled = False
        ' The log is emptied for this run, and OK is re-enabled only after the loop below has
        ' finished.
        frmStatus.DefInstance.lstInfo.Items.Clear()
        VB6.ShowForm(frmStatus.DefInstance, VB6.FormShowConstants.Modeless, Me)
        ' Lets the status form paint before the export loop, which holds the UI thread until it
        ' finishes.
        System.Windows.Forms.Application.DoEvents()

        frmStatus.DefInstance.lstInfo.Items.Add("Export into IPI2Win format:")
        frmStatus.DefInstance.lstInfo.Items.Add("")

        ' Items are visited by index and only selected ones are exported; each item's Tag holds
        ' the full source path, which is what the exporters receive.
        For I = 0 To lstFiles2.Items.Count - 1
            If lstFiles2.Items.Item(I).Selected = True Then

                ' name of the file with the path
                Path = CStr(lstFiles2.Items.Item(I).Tag)

                ' show selected file
                StatusBar1.Panels.Item(0).Text = "Exporting file: " & Mid(Path, InStrRev(Path, "\") + 1)

                ' name of the file without path
                FileName = VB.Right(Path, Len(Path) - InStrRev(Path, "\"))
                ' The log shows only the name after the last backslash; for C:\data\line1.SP that
                ' is line1.SP.
                frmStatus.DefInstance.lstInfo.Items.Add("" & Chr(9) & "Source file:" & Chr(9) & FileName)

                ' replace current extension with new
                Extension = UCase(Mid(Path, InStrRev(Path, ".") + 1))
                ' The extension is the text after the last dot, uppercased, so line1.sp and
                ' line1.Sp both take the SP branch. A path with no dot gives InStrRev 0, so Mid
                ' returns the whole path, nothing matches and the file is skipped without a log
                ' line. The exporters' results are not checked; cancellations and errors are
                ' reported only inside them.
                If Extension = "SP" Then
                    ExportSP2XYZ(Path)
                ElseIf Extension = "RP" Then
                    ExportRP2XYZ(Path)
                ElseIf Extension = "VES" Then
                    ExportVES2XYZ(Path)
                ElseIf Extension = "2DM" Then
                    Export2DMXYZ(Path)
                End If

            End If
        Next

        frmStatus.DefInstance.lstInfo.Items.Add("Done.")
        frmStatus.DefInstance.btnOk.Enabled = True

        ' Keeps pumping messages until the status form is no longer visible, so the user can read
        ' the log before the handler finishes and clears the status bar.
        Do
            System.Windows.Forms.Application.DoEvents()
        Loop While frmStatus.DefInstance.Visible

        StatusBar1.Panels.Item(0).Text = ""
    End Sub


    ''' <summary>
    ''' Converts a tab-separated SP file into a Surfer .dat file with four columns. Returns True
    ''' after a full copy. Returns False when the user answers No to overwriting and then cancels
    ''' the save dialog, or when an error is caught while writing or reading.
    ''' </summary>
    Private Function ExportSP2XYZ(ByRef FileName As String) As Boolean

        Dim dlgCommonDialog As System.Windows.Forms.SaveFileDialog
        ' Starts as OK so that, when no dialog is shown, the cancel check below passes; only the
        ' save dialog can change it.
        Dim response As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.OK
        Dim OldFileName, NewFileName As String
        Dim fOldFile, fNewFile As Scripting.TextStream
        Dim strTemp As String
        Dim Splitter() As String

        ' rename extension
        OldFileName = FileName
        ' The output sits beside the source with the extension replaced: C:\data\line1.SP becomes
        ' C:\data\line1.srf.dat. Callers pass only paths whose extension matched, so a dot is
        ' present. SP, RP and VES files sharing a base name map to the same output name.
        NewFileName = Mid(FileName, 1, InStrRev(FileName, ".") - 1) & ".srf.dat"

        ' show default cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        FSys = New Scripting.FileSystemObject
        ' Answering Yes keeps the derived name, and the file is overwritten later; answering No
        ' opens a save dialog preset to that name.
        If FSys.FileExists(NewFileName) Then
            If MsgBox("File " & NewFileName & " exist." & vbCrLf & "Overwrite it?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                Err.Clear()
                dlgCommonDialog = New System.Windows.Forms.SaveFileDialog
                dlgCommonDialog.Filter = "Surfer (*.dat)|*.dat"
                dlgCommonDialog.DefaultExt = "dat"
                dlgCommonDialog.Title = "Export file as..."
                ' The backslash position comes from the source path, which shares its folder with
                ' the derived name: for C:\data\line1.SP it is 8, giving the folder C:\data\ and
                ' the file name line1.srf.dat.
                dlgCommonDialog.InitialDirectory = Microsoft.VisualBasic.Left(NewFileName, InStrRev(FileName, "\"))
                dlgCommonDialog.FileName = VB.Right(NewFileName, Len(NewFileName) - InStrRev(FileName, "\"))
                ' perform the modal dialog and set the response to determine whether
                ' ok or cancel was selected
                response = dlgCommonDialog.ShowDialog
                ' The name is taken whether or not the user pressed OK; a cancelled dialog is
                ' caught by the response test below, not by the name.
                NewFileName = dlgCommonDialog.FileName
            End If
        End If

        ' if the response was OK, get the file name and show it
        If NewFileName = "" Or response <> System.Windows.Forms.DialogResult.OK Then
            ' action cancelled - cancel button on form
            ExportSP2XYZ = False
            Exit Function
        End If

        ' show wait cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim aName As String
        ' Logs only the file part of the output path, which differs from the derived one if the
        ' user picked another name in the dialog.
        aName = Microsoft.VisualBasic.Right(NewFileName, Len(NewFileName) - InStrRev(NewFileName, "\"))
        frmStatus.DefInstance.lstInfo.Items.Add("" & Chr(9) & "Exporting file: " & Chr(9) & aName)
        frmStatus.DefInstance.lstInfo.Items.Add("")

        ' show wait cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        FSys = New Scripting.FileSystemObject
        ' The source is opened for reading as ASCII text and must already exist; the output opened
        ' below is created if missing and overwritten if present.
        fOldFile = FSys.OpenTextFile(OldFileName, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
        ' The handler is armed once the source is open, so a failure to open it propagates to the
        ' caller. Errors while opening the output or reading or splitting lines close the
        ' streams and report a format error.
        On Error GoTo ErrorHandler
        fNewFile = FSys.OpenTextFile(NewFileName, Scripting.IOMode.ForWriting, True, Scripting.Tristate.TristateFalse)

        ' Skip line
        fOldFile.SkipLine()
        ' Seven header lines of the SP source are discarded before the data. Reading past the end
        ' of a shorter source raises an error, which the handler reports as a format error.
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()

        ' print columns
        fNewFile.Write("Profile" & Chr(9))
        fNewFile.Write("Station" & Chr(9))
        fNewFile.Write("Voltage" & Chr(9))
        fNewFile.WriteLine("St-dev")

        ' Each data line needs at least four tab-separated fields. Fewer raise an index error that
        ' jumps to the handler, and fields after the fourth are dropped. Values are trimmed of
        ' spaces but not converted, so text passes through unchanged.
        Do While fOldFile.AtEndOfStream = False
            strTemp = fOldFile.ReadLine

            ' Copy row values
            Splitter = Split(strTemp, vbTab)
            fNewFile.Write(VB.Trim(Splitter(0)) & vbTab)
            fNewFile.Write(VB.Trim(Splitter(1)) & vbTab)
            fNewFile.Write(VB.Trim(Splitter(2)) & vbTab)
            fNewFile.WriteLine(VB.Trim(Splitter(3)))
        Loop

        fNewFile.Close()
        fOldFile.Close()

        ' show default cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ExportSP2XYZ = True

        Exit Function

' On a format error the output is closed but not deleted, so rows written before the failing line
' stay in the .srf.dat file.
ErrorHandler:
        ' The source is always open here; the output is when it could be opened.
        If Not fNewFile Is Nothing Then fNewFile.Close()
        fOldFile.Close()
        MsgBox("File format error: " & OldFileName, MsgBoxStyle.Critical)
        ExportSP2XYZ = False

    End Function


    ''' <summary>
    ''' Converts an RP file the same way as ExportSP2XYZ, but with a number of IP columns taken from
    ''' a header line. Declared without As, it returns an Object holding the Boolean result.
    ''' </summary>
    Private Function ExportRP2XYZ(ByRef FileName As String)

        Dim dlgCommonDialog As System.Windows.Forms.SaveFileDialog
        Dim response As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.OK
        Dim OldFileName, NewFileName As String
        Dim fOldFile, fNewFile As Scripting.TextStream
        Dim strTemp As String
        Dim Splitter() As String
        Dim LastCol As Short
        Dim cnt As Short

        ' rename extension
        OldFileName = FileName
        NewFileName = Mid(FileName, 1, InStrRev(FileName, ".") - 1) & ".srf.dat"

        ' show default cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        FSys = New Scripting.FileSystemObject
        If FSys.FileExists(NewFileName) Then
            If MsgBox("File " & NewFileName & " exist." & vbCrLf & "Overwrite it?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                dlgCommonDialog = New System.Windows.Forms.SaveFileDialog
                dlgCommonDialog.Filter = "Surfer (*.dat)|*.dat"
                dlgCommonDialog.DefaultExt = "dat"
                dlgCommonDialog.Title = "Export file as..."
                dlgCommonDialog.InitialDirectory = Microsoft.VisualBasic.Left(NewFileName, InStrRev(FileName, "\"))
                dlgCommonDialog.FileName = VB.Right(NewFileName, Len(NewFileName) - InStrRev(FileName, "\"))
                ' perform the modal dialog and set the response to determine whether
                ' ok or cancel was selected
                response = dlgCommonDialog.ShowDialog
                NewFileName = dlgCommonDialog.FileName
                dlgCommonDialog = Nothing
            End If
        End If

        ' if the response was OK, get the file name and show it
        If NewFileName = "" Or response <> System.Windows.Forms.DialogResult.OK Then
            ' action cancelled - cancel button on form
            ExportRP2XYZ = False
            Exit Function
        End If

        ' show wait cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim aName As String
        aName = Microsoft.VisualBasic.Right(NewFileName, Len(NewFileName) - InStrRev(NewFileName, "\"))
        frmStatus.DefInstance.lstInfo.Items.Add("" & Chr(9) & "Exporting file: " & Chr(9) & aName)
        frmStatus.DefInstance.lstInfo.Items.Add("")

        ' show wait cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        FSys = New Scripting.FileSystemObject
        fOldFile = FSys.OpenTextFile(OldFileName, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
        On Error GoTo ErrorHandler
        fNewFile = FSys.OpenTextFile(NewFileName, Scripting.IOMode.ForWriting, True, Scripting.Tristate.TristateFalse)

        ' Skip line
        fOldFile.SkipLine()
        ' Nine lines are skipped, and then the tenth is read as the header that sets the IP column
        ' count.
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()

        ' read header to define IP number
        Splitter = Split(fOldFile.ReadLine, vbTab)
        ' LastCol is the header's field count minus one: a header line with four tab-separated
        ' fields gives UBound 3 and so three IP pairs.
        LastCol = UBound(Splitter)

        ' Two more lines lie between that header and the first data row.
        fOldFile.SkipLine()
        fOldFile.SkipLine()

        'print columns
        fNewFile.Write("Profile" & Chr(9))
        ' The header has seven fixed columns, followed by a value column and a deviation column
        ' for each IP.
        fNewFile.Write("Station" & Chr(9))
        fNewFile.Write("Current" & Chr(9))
        fNewFile.Write("Voltage" & Chr(9))
        fNewFile.Write("SP" & Chr(9))
        fNewFile.Write("AppRes" & Chr(9))
        fNewFile.Write("St-dev")
        ' With LastCol 3 this appends IP1, IP1-dev, IP2, IP2-dev, IP3, IP3-dev. A header with a
        ' single field gives LastCol 0 and no IP columns.
        For cnt = 1 To LastCol
            fNewFile.Write(vbTab & "IP" & CStr(cnt) & vbTab & "IP" & CStr(cnt) & "-dev")
        Next cnt
        fNewFile.WriteLine("")

        Do While fOldFile.AtEndOfStream = False
            strTemp = fOldFile.ReadLine
            ' Copy row values
            Splitter = Split(strTemp, vbTab)
            ' Every field except the last is copied, each followed by a tab: a line split into
            ' five fields has UBound 4, so fields 0 to 3 are written. A line with one field writes
            ' only the line break, and every other written row ends with a tab.
            For cnt = 0 To UBound(Splitter) - 1
                fNewFile.Write(VB.Trim(Splitter(cnt)) & vbTab)
            Next cnt
            fNewFile.WriteLine("")
        Loop

        fNewFile.Close()
        fOldFile.Close()

        ' show default cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ExportRP2XYZ = True

        Exit Function

ErrorHandler:
        If Not fNewFile Is Nothing Then fNewFile.Close()
        fOldFile.Close()
        MsgBox("File format error: " & OldFileName, MsgBoxStyle.Critical)
        ExportRP2XYZ = False

    End Function

    ''' <summary>
    ''' Converts a VES file with the same steps as ExportRP2XYZ, but it skips eight lines before the
    ''' header and writes eleven fixed columns, including C1, C2, P1 and P2. Declared without As, it
    ''' also returns an Object holding the Boolean result.
    ''' </summary>
    Private Function ExportVES2XYZ(ByRef FileName As String)

        Dim dlgCommonDialog As System.Windows.Forms.SaveFileDialog
        Dim response As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.OK
        Dim OldFileName, NewFileName As String
        Dim fOldFile, fNewFile As Scripting.TextStream
        Dim strTemp As String
        Dim Splitter() As String
        Dim LastCol As Short
        Dim cnt As Short

        ' rename extension
        OldFileName = FileName
        NewFileName = Mid(FileName, 1, InStrRev(FileName, ".") - 1) & ".srf.dat"

        ' show default cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        FSys = New Scripting.FileSystemObject
        If FSys.FileExists(NewFileName) Then
            If MsgBox("File " & NewFileName & " exist." & vbCrLf & "Overwrite it?", MsgBoxStyle.Question + MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                dlgCommonDialog = New System.Windows.Forms.SaveFileDialog
                dlgCommonDialog.Filter = "Surfer (*.dat)|*.dat"
                dlgCommonDialog.DefaultExt = "dat"
                dlgCommonDialog.Title = "Export file as..."
                dlgCommonDialog.InitialDirectory = Microsoft.VisualBasic.Left(NewFileName, InStrRev(FileName, "\"))
                dlgCommonDialog.FileName = VB.Right(NewFileName, Len(NewFileName) - InStrRev(FileName, "\"))
                ' perform the modal dialog and set the response to determine whether
                ' ok or cancel was selected
                response = dlgCommonDialog.ShowDialog
                NewFileName = dlgCommonDialog.FileName
                dlgCommonDialog = Nothing
            End If
        End If

        ' if the response was OK, get the file name and show it
        If NewFileName = "" Or response <> System.Windows.Forms.DialogResult.OK Then
            ' action cancelled - cancel button on form
            ExportVES2XYZ = False
            Exit Function
        End If

        ' show wait cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim aName As String
        aName = Microsoft.VisualBasic.Right(NewFileName, Len(NewFileName) - InStrRev(NewFileName, "\"))
        frmStatus.DefInstance.lstInfo.Items.Add("" & Chr(9) & "Exporting file: " & Chr(9) & aName)
        frmStatus.DefInstance.lstInfo.Items.Add("")

        ' show wait cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        FSys = New Scripting.FileSystemObject
        fOldFile = FSys.OpenTextFile(OldFileName, Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
        On Error GoTo ErrorHandler
        fNewFile = FSys.OpenTextFile(NewFileName, Scripting.IOMode.ForWriting, True, Scripting.Tristate.TristateFalse)

        ' Skip line
        fOldFile.SkipLine()
        ' Eight lines are skipped here, one fewer than in the RP export, before the header line is
        ' read.
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()
        fOldFile.SkipLine()

        ' read header to define IP number
        Splitter = Split(fOldFile.ReadLine, vbTab)
        ' As in the RP export, LastCol counts the header fields after the first and sets how many
        ' IP pairs the header row gets.
        LastCol = UBound(Splitter)

        fOldFile.SkipLine()
        fOldFile.SkipLine()

        'print columns
        fNewFile.Write("Profile" & Chr(9))
        fNewFile.Write("Station" & Chr(9))
        fNewFile.Write("C1" & Chr(9))
        fNewFile.Write("C2" & Chr(9))
        fNewFile.Write("P1" & Chr(9))
        fNewFile.Write("P2" & Chr(9))
        fNewFile.Write("Current" & Chr(9))
        fNewFile.Write("Voltage" & Chr(9))
        fNewFile.Write("SP" & Chr(9))
        fNewFile.Write("AppRes" & Chr(9))
        fNewFile.Write("St-dev")
        For cnt = 1 To LastCol
            fNewFile.Write(vbTab & "IP" & CStr(cnt) & vbTab & "IP" & CStr(cnt) & "-dev")
        Next cnt
        fNewFile.WriteLine("")

        Do While fOldFile.AtEndOfStream = False
            strTemp = fOldFile.ReadLine
            ' Copy row values
            Splitter = Split(strTemp, vbTab)
            ' Unlike the RP loop, this copies every field including the last: a line split into
            ' five fields writes all five, each followed by a tab, so the row ends with a tab
            ' before the line break.
            For cnt = 0 To UBound(Splitter)
                fNewFile.Write(VB.Trim(Splitter(cnt)) & vbTab)
            Next cnt
            fNewFile.WriteLine("")
        Loop

        fNewFile.Close()
        fOldFile.Close()

        ' show default cursor
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ExportVES2XYZ = True

        Exit Function

ErrorHandler:
        If Not fNewFile Is Nothing Then fNewFile.Close()
        fOldFile.Close()
        MsgBox("File format error: " & OldFileName, MsgBoxStyle.Critical)
        ExportVES2XYZ = False

    End Function

    ''' <summary>
    ''' Only logs that this format has no Surfer export; it writes no file and returns no value, and
    ''' the caller ignores the result.
    ''' </summary>
    Private Function Export2DMXYZ(ByRef FileName As String)

        frmStatus.DefInstance.lstInfo.Items.Add("" & Chr(9) & "Exporting file:" & Chr(9) & "Export is not suported!")
        frmStatus.DefInstance.lstInfo.Items.Add("")

    End Function

    ''' <summary>
    ''' Follows the same flow as btnSurfer_Click, but passes only VES files on, to
    ''' ExportVES2IPI2Win; every other selected file gets a not-supported line in the log.
    ''' </summary>
    Private Sub btnIPI2Win_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnIPI2Win.Click

        Dim I As Short
        Dim FileName As String
        Dim Path As String
        Dim Extension As String

        ' clear error message box
        frmStatus.DefInstance.btnOk.Enabled = False
        frmStatus.DefInstance.lstInfo.Items.Clear()
        VB6.ShowForm(frmStatus.DefInstance, VB6.FormShowConstants.Modeless, Me)
        System.Windows.Forms.Application.DoEvents()

        frmStatus.DefInstance.lstInfo.Items.Add("Export into IPI2Win format:")
        frmStatus.DefInstance.lstInfo.Items.Add("")

        For I = 0 To lstFiles2.Items.Count - 1
            If lstFiles2.Items.Item(I).Selected = True Then

                ' name of the file with the path
                Path = CStr(lstFiles2.Items.Item(I).Tag)

                ' show selected file
                StatusBar1.Panels.Item(0).Text = "Exporting file: " & Mid(Path, InStrRev(Path, "\") + 1)

                ' name of the file without path
                FileName = VB.Right(Path, Len(Path) - InStrRev(Path, "\"))
                frmStatus.DefInstance.lstInfo.Items.Add("" & Chr(9) & "Source file: " & Chr(9) & FileName)

                ' replace current extension with new
                Extension = UCase(Mid(Path, InStrRev(Path, ".") + 1))
                ' The extension is matched case-insensitively as in the Surfer handler, so a path
                ' with no dot falls into the not-supported branch here instead of being skipped
                ' silently.
                If Extension = "VES" Then
                    ExportVES2IPI2Win(Path)
                Else
                    frmStatus.DefInstance.lstInfo.Items.Add("" & Chr(9) & "Exporting file:" & Chr(9) & "Export is not suported!")
                    frmStatus.DefInstance.lstInfo.Items.Add("")
                End If

            End If
        Next

        frmStatus.DefInstance.lstInfo.Items.Add("Done.")
        frmStatus.DefInstance.btnOk.Enabled = True

        Do
            System.Windows.Forms.Application.DoEvents()
        Loop While frmStatus.DefInstance.Visible

        StatusBar1.Panels.Item(0).Text = ""
    End Sub

End Class
