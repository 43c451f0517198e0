' Converts a tab-separated sounding file into IPI2Win .sdg text files, and routes the
' inversion-export buttons to an exporter chosen by file extension. ExportVES2IPI2Win reads the
' same source file once per pass of its outer loop. Pass 0 writes one value column with a positive
' array code, and each later pass adds one more column and negates the code. Within a pass, a new
' output file starts whenever the X/Y pair in the first two fields changes, and each output file
' ends with a "0.0 0.0" line. The shared FSys object is recreated before files are opened or
' checked.
Option Strict Off
Option Explicit On
Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Returns True only after every pass completes, and returns False on an unsupported array, a
	''' cancelled save or a format error.
	''' </summary>
	Private Function ExportVES2IPI2Win(ByRef FileName As String) As Boolean
        Dim SaveCancel As DialogResult = DialogResult.OK
		Dim CompNo As Short
        Dim ProfileNo As Short = 0
        Dim NoOFComp As Short
		Dim ArrayCode As Short
		Dim Width As Single
		Dim X1, X2 As Single
		Dim Y1, Y2 As Single
		Dim ProfileXOld As Single
		Dim ProfileYOld As Single
        Dim tStream, txtS As Scripting.TextStream
        Dim SaveDialog1 As New SaveFileDialog
		Dim SFileName, SName As String
		Dim LineText As String
		Dim sLine() As String
		Dim SP_stationName As String
		Dim SP_profileName As String
		Dim SP_arrayName As String
		
		Dim FileNameS As String
		FileNameS = FileName
		Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
		FSys = New Scripting.FileSystemObject
        While 1
            txtS = FSys.OpenTextFile(FileNameS, Scripting.IOMode.ForReading)
            ' From here on, any runtime error jumps to Close_File, including a missing field when
            ' a line has too few tab-separated fields.
            On Error GoTo Close_File
            txtS.SkipLine()
            LineText = txtS.ReadLine
            sLine = Split(LineText, vbTab)
            SP_stationName = sLine(1)           'Station
            txtS.SkipLine()
            txtS.SkipLine()
            LineText = txtS.ReadLine
            sLine = Split(LineText, vbTab)
            SP_profileName = sLine(1)           'Profile
            txtS.SkipLine()
            LineText = txtS.ReadLine
            sLine = Split(LineText, vbTab)
            SP_arrayName = sLine(1)   'Array
            txtS.SkipLine()
            LineText = txtS.ReadLine
            sLine = Split(LineText, vbTab)
            ' UBound gives the field count minus one, so a header line with four fields gives 3
            ' and runs passes 0 through 3.
            NoOFComp = UBound(sLine)
            txtS.SkipLine()
            txtS.SkipLine()
            ' An unknown array name closes the input and leaves the function returning False,
            ' after earlier passes may already have written files.
            Select Case Trim(SP_arrayName)
                Case "WA" : ArrayCode = 1
                Case "WB" : ArrayCode = 5
                Case "WS" : ArrayCode = 2
                Case "DD" : ArrayCode = 2
                Case "PD" : ArrayCode = 2
                Case "RPD" : ArrayCode = 2
                Case "PP" : ArrayCode = 3
                Case Else : MsgBox("This array is not support by IPI2Win")
                    txtS.Close()
                    Exit Function
            End Select
            ' On passes after the first, the negated code marks output that carries an extra value
            ' column.
            If ProfileNo > 0 Then
                ArrayCode = -(ArrayCode)
            End If
            CompNo = 0
            ' These sentinels make sure the first data row always opens a new output file.
            ProfileXOld = -1.0E+09
            ProfileYOld = -1.0E+09
            tStream = Nothing
            While txtS.AtEndOfStream <> True
                LineText = txtS.ReadLine
                sLine = Split(LineText, vbTab)
                If (ProfileXOld = CSng(Val(sLine(0)))) = False Or (ProfileYOld = CSng(Val(sLine(1)))) = False Then
                    'Change location
                    ProfileXOld = Val(sLine(0))
                    ProfileYOld = Val(sLine(1))
                    ' Before a new location starts, the previous location's file is ended with its
                    ' terminator line and closed.
                    If (tStream Is Nothing) = False Then
                        tStream.WriteLine("0.0 0.0")
                        tStream.Close()
                    End If
                    CompNo = CompNo + 1
                    ' For example, "C:\d\site.txt" at location 2 gives "C:\d\site.ves2.sdg" on
                    ' pass 0 and "C:\d\site.ves2.ip1.sdg" on pass 1.
                    SFileName = Mid(FileName, 1, InStrRev(FileName, ".") - 1) & ".ves" & CompNo & IIf(ProfileNo = 0, "", ".ip" & ProfileNo) & ".sdg"
                    Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
                    FSys = New Scripting.FileSystemObject
                    If FSys.FileExists(SFileName) = True Then
                        If MsgBox("File " & SFileName & " exist." & vbCrLf & "Overwrite it?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.No Then
                            Err.Clear()
                            With SaveDialog1
                                .Filter = "IPI2Win (*.sdg)|*.sdg"
                                .DefaultExt = "sdg"
                                .Title = "Export file as..."
                                ' The backslash position is taken from FileName but applied to
                                ' SFileName, which works because SFileName keeps FileName's path
                                ' prefix.
                                .InitialDirectory = Strings.Left(SFileName, InStrRev(FileName, "\"))
                                .FileName = Strings.Right(SFileName, Len(SFileName) - InStrRev(FileName, "\"))
                                SaveCancel = .ShowDialog
                                SFileName = .FileName
                            End With
                        End If
                    End If
                    ' Cancelling or clearing the name aborts the whole export, not only this
                    ' location.
                    If SFileName = "" Or SaveCancel <> DialogResult.OK Then
                        txtS.Close()
                        Exit Function
                    End If
                    Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
                    tStream = FSys.OpenTextFile(SFileName, Scripting.IOMode.ForWriting, True)
                    'Export to IPI2Win
                    tStream.WriteLine(SP_stationName & ", " & SP_profileName)   'Header
                    tStream.WriteLine("Profile:" & vbTab & sLine(0) & vbTab & "Station:" & vbTab & sLine(1))    'Profile & Station
                    tStream.WriteLine(Trim(Str(ArrayCode)))  'Array
                    SName = Strings.Right(SFileName, Len(SFileName) - InStrRev(SFileName, "\"))
                    frmStatus.DefInstance.lstInfo.Items.Add(vbTab & "Exporting file: " & vbTab & SName)
                End If
                X1 = Val(sLine(2))
                X2 = Val(sLine(3))
                Y1 = Val(sLine(4))
                Y2 = Val(sLine(5))
                Select Case Trim(SP_arrayName)
                    ' For example, WA with X1=0 and X2=30 gives 15. DD with X1=0, X2=10, Y1=40 and
                    ' Y2=50 gives |5-45|/2 = 20.
                    Case "WA" : Width = Math.Abs(X1 - X2) / 2
                    Case "WB" : Width = Math.Abs(X1 - X2) / 3
                    Case "WS" : Width = Math.Abs(X1 - X2) / 2
                    Case "DD" : Width = Math.Abs((X1 + X2) / 2 - (Y1 + Y2) / 2) / 2
                    Case "PD" : Width = Math.Abs(X1 - (Y1 + Y2) / 2) / 2
                    Case "RPD" : Width = Math.Abs(X2 - (Y1 + Y2) / 2) / 2
                    Case "PP" : Width = Math.Abs(X1 - Y1)
                End Select
                ' Column 9 is always written. Pass n also writes column 9+2n, so pass 1 adds
                ' column 11 and pass 2 adds column 13.
                tStream.Write(Trim(Str(Width)) & vbTab & sLine(9))
                If ProfileNo > 0 Then
                    tStream.Write(vbTab & sLine(9 + 2 * ProfileNo))
                End If
                tStream.WriteLine("")
            End While
            ' If the data section was empty, tStream is still Nothing here, and the resulting
            ' error is handled by Close_File.
            tStream.WriteLine("0.0 0.0")
            tStream.Close()
            txtS.Close()
            ' Stops once the pass number reaches the count taken from the column header line.
            If ProfileNo >= NoOFComp Then
                Exit While
            End If
            ProfileNo = ProfileNo + 1
        End While
		frmStatus.DefInstance.lstInfo.Items.Add("")
		Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default
		ExportVES2IPI2Win = True
		Exit Function
		
		
' Closes whatever streams are open and reports the source file name. The function result stays
' False.
Close_File: 
		If Not tStream Is Nothing Then tStream.Close()
		txtS.Close()
		MsgBox("File format error: " & FileNameS, MsgBoxStyle.Critical)
		Exit Function
	End Function
	
	''' <summary>
	''' Shared by the 2D and 3D buttons. The exporter is chosen by extension alone, not by which
	''' button was pressed.
	''' </summary>
	Private Sub btnRes2DInv_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnRes2DInv.Click, btnRes3DInv.Click
		Dim NoOfItemSelected As Short
		Dim FilesName() As String
		Dim FType, MFFile As String
        Dim i As Short
		NoOfItemSelected = 0
        For i = 0 To lstFiles2.Items.Count - 1
            If lstFiles2.Items.Item(i).Selected Then
                MFFile = lstFiles2.Items.Item(i).Tag
				If NoOfItemSelected = 0 Then
					' The first selected item's uppercase extension, taken after the last dot,
					' sets the type that every later item must match.
					FType = UCase(Mid(MFFile, InStrRev(MFFile, ".") + 1))
				Else
					If FType <> UCase(Mid(MFFile, InStrRev(MFFile, ".") + 1)) Then
						MsgBox("Selected incompatible  only same type survey!", MsgBoxStyle.Exclamation)
						Exit Sub
					End If
				End If
				If NoOfItemSelected = 0 Then
                    ' The array grows by one slot per selected item, so FilesName holds exactly
                    ' the selected items' tags in list order.
                    ReDim FilesName(0)
				Else
					ReDim Preserve FilesName(UBound(FilesName) + 1)
				End If
                FilesName(NoOfItemSelected) = lstFiles2.Items.Item(i).Tag
                NoOfItemSelected = NoOfItemSelected + 1
            End If
        Next i
        If NoOfItemSelected = 0 Then
            MsgBox("Survey file(s) is not selected!", MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        StatusBar1.Panels(0).Text = "Exporting file ..."

		' FType is always set here, because an empty selection has already returned.
		Select Case FType
			Case "UDS" : Call ExportUDToRes2DInv(FilesName)
			Case "2DM" : Call ExportToRes2DInv(FilesName)
			Case "BHS" : Call ExportBHToRes2DInv(FilesName)
			Case "BSS" : Call ExportBSToRes2DInv(FilesName)
			Case "3DM" : Call ExportToRes3DInv(FilesName)
			Case Else : MsgBox("Export for this survey type is not supported!", MsgBoxStyle.Exclamation)
		End Select
		StatusBar1.Panels(0).Text = ""
	End Sub
End Class
