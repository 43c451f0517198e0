' Exports a set of tab-separated grid survey files into one resistivity data file. The inputs are
' read three times. The first pass fills the filter dialog with the measurement methods, the IP
' windows and a description of each file. The second pass counts the rows that pass the chosen
' filters. The third pass writes those rows. The count goes into the header before any data, so
' the counting and writing passes must apply identical filters. Electrode numbers are turned into
' grid positions, and five zero lines end the output.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' FileNames is processed in index order; the first file alone supplies the title, the grid
	''' number and the default output name.
	''' </summary>
	Private Function ExportToRes3DInv(ByRef FileNames() As String)
		Dim i, jj As Short
		Dim iwin As Integer
		Dim TotPnt As Integer
		Dim Dialog As frmDataFilter
		Dim infile, outfile As Scripting.TextStream
		dialog = New frmDataFilter
		Dim MeasureCode, tmp As String
		Dim vals() As String
		Dim x, y, z As Single
		Dim DoItem As Boolean
		Dim Current, Voltage, RMin, RMax, RError As Single
		Dim IPMin, IPMax, IPError, ip As Single
		' Holds up to ten IP window widths taken from the first file; iwin counts the leading
		' nonzero ones.
		Dim IPWindow(9) As Single
		' x and y keep the X-Dim and Y-Dim of the last file read in the first pass, and those
		' values later fix col and row.
		Dim x0, y0, dx, dy, Win, row, col As Single

		On Error GoTo errhandler
		
		FSys = New Scripting.FileSystemObjectClass
		Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		dialog.cboSourceFile.Items.Clear()
		dialog.cboMethod.Items.Clear()
		For i = 0 To 9
			IPWindow(i) = 0
		Next i
		iwin = 0
		TotPnt = 0
		For JJ = 0 To UBound(FileNames)
			infile = FSys.OpenTextFile(FileNames(JJ), Scripting.IOMode.ForReading, False)
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			vals = Split(infile.ReadLine, vbTab)
			x0 = Val(vals(1))
			vals = Split(infile.ReadLine, vbTab)
			y0 = Val(vals(1))
			infile.SkipLine()
			vals = Split(infile.ReadLine, vbTab)
			x = Val(vals(1))
			vals = Split(infile.ReadLine, vbTab)
			y = Val(vals(1))
			vals = Split(infile.ReadLine, vbTab)
			dx = Val(vals(1))
			vals = Split(infile.ReadLine, vbTab)
			dy = Val(vals(1))
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			vals = Split(infile.ReadLine, vbTab)
			If JJ = LBound(FileNames) Then
				For I = 1 To UBound(vals)
					IPWindow(I - 1) = Val(vals(I))
					' A zero width ends the list, so any values after it are ignored.
					If IPWindow(I - 1) = 0 Then
						Exit For
					End If
					iwin = iwin + 1
				Next
			Else
				'Check if IPWindow has the same
				For I = 1 To iwin
					' A missing or differing width in a later file sets iwin to 0, which disables
					' IP export. Because later files then loop zero times, IP export stays off.
					' OrElse keeps vals(I) from being read past its end.
					If I > UBound(vals) OrElse IPWindow(I - 1) <> CSng(Val(vals(I))) Then
						iwin = 0
					End If
				Next
			End If
			MeasureCode = Trim(infile.ReadLine)
			If MeasureCode <> "" Then GoTo errhandler
			infile.SkipLine()
			Do Until infile.AtEndOfStream
				vals = Split(infile.ReadLine, vbTab)
				' A line with fewer than ten fields ends the reading of that file.
				If UBound(vals) < 9 Then Exit Do
				TotPnt = TotPnt + 1
				
				'Check if MeasureType is already listed in the dialog
				DoItem = True
				For i = 1 To dialog.cboMethod.Items.Count
					' Field 4 holds the method code, trimmed and upper-cased so that "wa " and
					' "WA" are listed once.
					If VB6.GetItemString(dialog.cboMethod, i - 1) = UCase(Trim(vals(4))) Then
						DoItem = False
						Exit For
					End If
				Next i
				If DoItem Then dialog.cboMethod.Items.Add(UCase(Trim(vals(4))))
			Loop 
			infile.Close()
			dialog.cboSourceFile.Items.Add(FSys.GetBaseName(FileNames(JJ)) & "  (Start=" & x0 & "m, X-Dim=" & x & "m, Y-Dim=" & y & "m, X-Dist=" & dx & "m, Y-Dist=" & dy & "m)")
			dialog.cboSourceFile.SelectedIndex = 0
		Next JJ
		dialog.cboMethod.SelectedIndex = 0
		
		' The default output is the first input's path with its last extension replaced, e.g.
		' "survey.txt" becomes "survey.dat".
		dialog.txtDestinationFile.Text = Mid(FileNames(LBound(FileNames)), 1, InStrRev(FileNames(LBound(FileNames)), ".") - 1) & ".dat"
		For I = 0 To dialog.cboMethod.Items.Count - 1
			' The ID is looked up from the raw code before the next line replaces the item text
			' with a display name, so these lines cannot be swapped. An ID of 0 aborts the export.
			VB6.SetItemData(dialog.cboMethod, I, GetRes2DInvMethodID(VB6.GetItemString(dialog.cboMethod, I)))
			VB6.SetItemString(dialog.cboMethod, I, GetMethodName(VB6.GetItemString(dialog.cboMethod, I)))
			If VB6.GetItemData(dialog.cboMethod, I) = 0 Then GoTo errhandler
		Next I
		dialog.cboIPWindow.Items.Clear()
		' "None" sits at index 0, so item k from 1 upward stands for window k. Later code relies
		' on this offset.
		dialog.cboIPWindow.Items.Add("None")	
		If iwin > 0 Then
			For i = 1 To iwin
				dialog.cboIPWindow.Items.Add("IPW-" & i & " (" & VB6.Format(IPWindow(i - 1), "###0.00") & " sec.)")
			Next i
			dialog.cboIPWindow.Enabled = True
			dialog.txtIPMin.Enabled = True
			dialog.txtIPMax.Enabled = True
			dialog.txtIPError.Enabled = True
		Else
			dialog.cboIPWindow.Enabled = False
			dialog.txtIPMin.Enabled = False
			dialog.txtIPMax.Enabled = False
			dialog.txtIPError.Enabled = False
		End If
		dialog.cboIPWindow.SelectedIndex = 0
		
		' The dialog reopens until all eight fields are numeric. Cancel leaves without writing
		' anything.
		Do 
			Cursor.Current = System.Windows.Forms.Cursors.Default
			dialog.ShowDialog()
			If dialog.ExitCode = frmDataFilter.eExitCodes.Cancel Then GoTo ExitProcedure
			DoItem = True
			DoItem = DoItem And Not (dialog.txtDestinationFile.Text = "")
			DoItem = DoItem And IsNumeric(dialog.txtCurrent.Text)
			DoItem = DoItem And IsNumeric(dialog.txtVoltage.Text)
			DoItem = DoItem And IsNumeric(dialog.txtResistivityMin.Text)
			DoItem = DoItem And IsNumeric(dialog.txtResistivityMax.Text)
			DoItem = DoItem And IsNumeric(dialog.txtResisitvityError.Text)
			DoItem = DoItem And IsNumeric(dialog.txtIPMin.Text)
			DoItem = DoItem And IsNumeric(dialog.txtIPMax.Text)
			DoItem = DoItem And IsNumeric(dialog.txtIPError.Text)
			If DoItem = True Then Exit Do
			MsgBox("No valid item! Check it.", MsgBoxStyle.Exclamation, vbNullString)
		Loop 
		Current = dialog.txtCurrent.Text
		Voltage = dialog.txtVoltage.Text
		RMin = dialog.txtResistivityMin.Text
		RMax = dialog.txtResistivityMax.Text
		RError = dialog.txtResisitvityError.Text
		IPMin = dialog.txtIPMin.Text
		IPMax = dialog.txtIPMax.Text
		IPError = dialog.txtIPError.Text
		' Clamps the limits, e.g. RMin -5 becomes 0.01, and an RMax of 0 is then raised to 0.01.
		' RMax stays below 99999.99 and IPMin within 0 to 99.99.
		If Current <= 0 Then Current = 0.01
		If Voltage <= 0 Then Voltage = 0.01
		If RMin <= 0 Then RMin = 0.01
		If RMax < RMin Then RMax = RMin
		If RMax >= 99999.99 Then RMax = 99999.98
		If IPMin < 0 Then IPMin = 0
		If IPMin > 99.99 Then IPMin = 99.99

		If iwin > 0 And Voltage < 50 Then MsgBox("Warning: Minimal measured potential is too low for IP measure!", MsgBoxStyle.Information, vbNullString)
	
		'Check total number of data for RES2DINV import/export
		Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		' Second pass: counts the rows the writing pass will emit, because the count must precede
		' the data.
		TotPnt = 0
		For JJ = 0 To dialog.cboSourceFile.Items.Count - 1
			infile = FSys.OpenTextFile(FileNames(JJ), Scripting.IOMode.ForReading, False)
			If JJ = 0 Then
				infile.SkipLine()
				vals = Split(infile.ReadLine, vbTab)
				tmp = Trim(vals(1))
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				vals = Split(infile.ReadLine, vbTab)
				tmp = tmp & ", Grid #" & Trim(vals(1))
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				vals = Split(infile.ReadLine, vbTab)
				dx = Val(vals(1))
				vals = Split(infile.ReadLine, vbTab)
				dy = Val(vals(1))
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
			Else
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				vals = Split(infile.ReadLine, vbTab)
				x0 = Val(vals(1))
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				vals = Split(infile.ReadLine, vbTab)
				' Later files can only lower the spacing, so dx and dy end as the smallest values
				' across all files.
				dx = IIf(dx < Val(vals(1)), dx, Val(vals(1)))
				vals = Split(infile.ReadLine, vbTab)
				dy = IIf(dy < Val(vals(1)), dy, Val(vals(1)))
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
				infile.SkipLine()
			End If
			Do Until infile.AtEndOfStream
				vals = Split(infile.ReadLine, vbTab)
				If UBound(vals) < 9 Then Exit Do
				DoItem = True
				' A row is kept when its method ID matches the selection, its current (field 5)
				' and voltage (field 6) reach the minima, its resistivity (field 8) lies in range
				' and its error (field 9) is within the limit.
				DoItem = DoItem And VB6.GetItemData(dialog.cboMethod, dialog.cboMethod.SelectedIndex) = GetRes2DInvMethodID(UCase(Trim(vals(4))))
				DoItem = DoItem And Val(vals(5)) >= Current
				DoItem = DoItem And Val(vals(6)) >= Voltage
				z = Val(vals(8))
				DoItem = DoItem And z >= RMin And z <= RMax
				DoItem = DoItem And Val(vals(9)) <= RError
				If dialog.cboIPWindow.SelectedIndex > 0 Then
					' Window k's value is field 8+2k and its error is field 9+2k; e.g. IPW-2 uses
					' fields 12 and 13.
					ip = Val(vals(8 + 2 * dialog.cboIPWindow.SelectedIndex))
					DoItem = DoItem And ip >= IPMin And ip <= IPMax
					DoItem = DoItem And Val(vals(9 + 2 * dialog.cboIPWindow.SelectedIndex)) <= IPError
				End If
				If DoItem Then TotPnt = TotPnt + 1
			Loop 
			infile.Close()
		Next JJ
		
		' Counts grid intervals per axis, e.g. X-Dim 9 with dx 1 gives col 9, written as 10
		' electrodes via col+1.
		col = (x / dx)
		row = (y / dy)
		
		outfile = FSys.OpenTextFile(dialog.txtDestinationFile.Text, Scripting.IOMode.ForWriting, True)
		outfile.WriteLine(tmp)
		outfile.WriteLine(col + 1)
		outfile.WriteLine(row + 1)
		outfile.WriteLine(dx)
		outfile.WriteLine(dy)
		' Maps the chosen method ID to the integer type code written in the header. Any other ID
		' aborts with the output open, and the handler closes it.
		Select Case VB6.GetItemData(dialog.cboMethod, dialog.cboMethod.SelectedIndex)
			Case eRes2DMethodID.ermWA 
				outfile.WriteLine(1)
			Case eRes2DMethodID.ermWB
				outfile.WriteLine(4)
			Case eRes2DMethodID.ermWG
				outfile.WriteLine(5)
			Case eRes2DMethodID.ermWS
				outfile.WriteLine(7)
			Case eRes2DMethodID.ermDD
				outfile.WriteLine(3)
			Case eRes2DMethodID.ermPD
				outfile.WriteLine(6)
			Case eRes2DMethodID.ermPP
				outfile.WriteLine(2)
			Case eRes2DMethodID.ermGEN
				outfile.WriteLine(11)
				outfile.WriteLine(0)
				outfile.WriteLine("Type of measurement (0=app. resistivity,1=resistance)")
				outfile.WriteLine(0)
			Case Else
				GoTo errhandler
		End Select
		outfile.WriteLine(TotPnt)
		If dialog.cboIPWindow.SelectedIndex = 0 Then
		Else
			outfile.WriteLine("IP present")
			outfile.WriteLine("Chargeability")
			outfile.WriteLine("msec")
			' The delay is 0.02 plus the widths of the windows before the chosen one. E.g. widths
			' 0.1, 0.2, 0.4 with IPW-3 give 0.32, and 0.4 follows as the width.
			Win = 0.02
			For i = 0 To dialog.cboIPWindow.SelectedIndex - 2
				Win = Win + IPWindow(i)
			Next i
			outfile.WriteLine(Trim(Str(Win)))
			outfile.WriteLine(Trim(Str(IPWindow(dialog.cboIPWindow.SelectedIndex - 1))))
		End If

		For JJ = 0 To dialog.cboSourceFile.Items.Count - 1
			infile = FSys.OpenTextFile(FileNames(JJ), Scripting.IOMode.ForReading, False)
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			vals = Split(infile.ReadLine, vbTab)
			x0 = Val(vals(1))
			vals = Split(infile.ReadLine, vbTab)
			y0 = Val(vals(1))
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			infile.SkipLine()
			Do Until infile.AtEndOfStream
				vals = Split(infile.ReadLine, vbTab)
				If UBound(vals) < 9 Then Exit Do
				DoItem = True
				' This filter must stay identical to the counting pass, or the header count will
				' not match the rows written.
				DoItem = DoItem And VB6.GetItemData(dialog.cboMethod, dialog.cboMethod.SelectedIndex) = GetRes2DInvMethodID(UCase(Trim(vals(4))))
				DoItem = DoItem And Val(vals(5)) >= Current
				DoItem = DoItem And Val(vals(6)) >= Voltage
				z = Val(vals(8))
				DoItem = DoItem And z >= RMin And z <= RMax
				DoItem = DoItem And Val(vals(9)) <= RError
				If dialog.cboIPWindow.SelectedIndex > 0 Then
					ip = Val(vals(8 + 2 * dialog.cboIPWindow.SelectedIndex))
					DoItem = DoItem And ip >= IPMin And ip <= IPMax
					DoItem = DoItem And Val(vals(9 + 2 * dialog.cboIPWindow.SelectedIndex)) <= IPError
				End If
				If DoItem Then
					MeasureCode = UCase(Trim(vals(4)))
					If MeasureCode = "WA" Then
						For i = 0 To 3
							x = Val(vals(i))
							' Electrode number n is laid out row by row in a serpentine: the row
							' is n \ (col+1) and the position is n Mod (col+1), mirrored on odd
							' rows. E.g. with col 9, n 13 gives row 1 and position 3, mirrored to
							' 6; with dx 1 and dy 2 this yields (x0+6, y0+2).
							y = Int(x / (col + 1))
							x = Val(vals(i)) Mod (col + 1)
							If y / 2 <> Int(y / 2) Then x = col - x
							x = x * dx
							y = y * dy
							outfile.Write(Trim(Str(x + x0)) & vbTab)
							outfile.Write(Trim(Str(y + y0)) & vbTab)
						Next i
					ElseIf MeasureCode = "WB" Then
						For i = 0 To 3
							x = Val(vals(i))
							y = Int(x / (col + 1))
							x = Val(vals(i)) Mod (col + 1)
							If y / 2 <> Int(y / 2) Then x = col - x
							x = x * dx
							y = y * dy
							outfile.Write(Trim(Str(x + x0)) & vbTab)
							outfile.Write(Trim(Str(y + y0)) & vbTab)
						Next i
					ElseIf MeasureCode = "WG" Then
						For i = 0 To 3
							x = Val(vals(i))
							y = Int(x / (col + 1))
							x = Val(vals(i)) Mod (col + 1)
							If y / 2 <> Int(y / 2) Then x = col - x
							x = x * dx
							y = y * dy
							outfile.Write(Trim(Str(x + x0)) & vbTab)
							outfile.Write(Trim(Str(y + y0)) & vbTab)
						Next i
					ElseIf MeasureCode = "WS" Then
						For i = 0 To 3
							x = Val(vals(i))
							y = Int(x / (col + 1))
							x = Val(vals(i)) Mod (col + 1)
							If y / 2 <> Int(y / 2) Then x = col - x
							x = x * dx
							y = y * dy
							outfile.Write(Trim(Str(x + x0)) & vbTab)
							outfile.Write(Trim(Str(y + y0)) & vbTab)
						Next i
					ElseIf MeasureCode = "DD" Then
						For i = 0 To 3
							x = Val(vals(i))
							y = Int(x / (col + 1))
							x = Val(vals(i)) Mod (col + 1)
							If y / 2 <> Int(y / 2) Then x = col - x
							x = x * dx
							y = y * dy
							outfile.Write(Trim(Str(x + x0)) & vbTab)
							outfile.Write(Trim(Str(y + y0)) & vbTab)
						Next i
					ElseIf MeasureCode = "PD" Then
						For i = 0 To 3
							' Fields reading "inf" are left out, so these rows can carry fewer
							' than four coordinate pairs.
							If vals(i) <> "inf" Then
								x = Val(vals(i))
								y = Int(x / (col + 1))
								x = Val(vals(i)) Mod (col + 1)
								If y / 2 <> Int(y / 2) Then x = col - x
								x = x * dx
								y = y * dy
								outfile.Write(Trim(Str(x + x0)) & vbTab)
								outfile.Write(Trim(Str(y + y0)) & vbTab)
							End If
						Next i
					ElseIf MeasureCode = "PP" Then
						For i = 0 To 3
							If vals(i) <> "inf" Then
								x = Val(vals(i))
								y = Int(x / (col + 1))
								x = Val(vals(i)) Mod (col + 1)
								If y / 2 <> Int(y / 2) Then x = col - x
								x = x * dx
								y = y * dy
								outfile.Write(Trim(Str(x + x0)) & vbTab)
								outfile.Write(Trim(Str(y + y0)) & vbTab)
							End If
						Next i
					ElseIf MeasureCode = "GEN" Then
						For i = 0 To 3
							If vals(i) <> "inf" Then
								x = Val(vals(i))
								y = Int(x / (col + 1))
								x = Val(vals(i)) Mod (col + 1)
								If y / 2 <> Int(y / 2) Then x = col - x
								x = x * dx
								y = y * dy
								outfile.Write(Trim(Str(x + x0)) & vbTab)
								outfile.Write(Trim(Str(y + y0)) & vbTab)
							End If
						Next i
					End If
					' Resistivity is written as an absolute value. The chosen window's IP value is
					' appended after being multiplied by ten.
					outfile.Write(Trim(Str(Math.Abs(Val(vals(8))))))
					If dialog.cboIPWindow.SelectedIndex > 0 Then
						outfile.Write(vbTab & Str(Val(vals(8 + 2 * dialog.cboIPWindow.SelectedIndex)) * 10))
					End If
					outfile.WriteLine("")
				End If
			Loop 
			infile.Close()
		Next JJ
		' Five zero lines close the data block.
		outfile.WriteLine(Trim(Str(0)))
		outfile.WriteLine(Trim(Str(0)))
		outfile.WriteLine(Trim(Str(0)))
		outfile.WriteLine(Trim(Str(0)))
		outfile.WriteLine(Trim(Str(0)))
		outfile.Close()
		
		MsgBox("Exported " & TotPnt & " points into """ & FSys.GetFileName(dialog.txtDestinationFile.Text) & """ file.", MsgBoxStyle.Information, vbNullString)
		
' Shared by the cancel path and by successful completion; neither needs to close streams here,
' because each pass has already closed its files.
ExitProcedure: 
		dialog = Nothing
		Cursor.Current = System.Windows.Forms.Cursors.Default
		infile = Nothing
		outfile = Nothing
		Exit Function
		
errhandler: 
		dialog = Nothing
		If Not infile Is Nothing Then infile.Close()
		If Not outfile Is Nothing Then outfile.Close()
		infile = Nothing
		outfile = Nothing
		
		Cursor.Current = System.Windows.Forms.Cursors.Default
		MsgBox("Unexcepted Error!", MsgBoxStyle.Critical, vbNullString)
	End Function
End Class
