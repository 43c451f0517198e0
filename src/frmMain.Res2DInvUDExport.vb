' Converts one or more tab-separated survey text files into one combined inversion data file,
' using a filter dialog to choose which rows are kept. A first pass reads each file's fixed header
' and rows to fill the dialog's source and method lists and to find the IP delay windows shared by
' every file. After the dialog accepts valid numbers, a second pass counts the rows that pass the
' filter, because that count must be written into the header before any data. A third pass writes
' the header and the rows that pass. All three passes assume the same header line positions in
' every file.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports Scripting

Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Any runtime error, and any deliberate jump such as a header layout that does not match, goes
	''' to ErrorHandler, which closes open streams and shows one generic message.
	''' </summary>
	Private Function ExportUDToRes2DInv(ByRef FileNames() As String) As Object
		Dim f As New frmDataFilter
		Dim aTitle As String
		Dim ElectrodeSpacing As Single
        
		On Error GoTo ErrorHandler
		' FSys is a class-level object; every file open and every name helper below goes through
		' this new instance.
		FSys = New FileSystemObjectClass
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		f.cboSourceFile.Items.Clear()
		f.cboMethod.Items.Clear()
		
		Dim i As Short
		' Holds up to ten IP delay times read from the first file; the first zero delay ends the
		' list.
		Dim iDelay(9) As Single
		For i = 0 To 9
			iDelay(i) = 0
		Next 
		Dim iIPWindowDim As Short = 0
		
		Dim iDataCount As Integer = 0
		Dim SourceFile As TextStream
		Dim s() As String
		Dim ifile As Short
		For ifile = 0 To UBound(FileNames)
			
			SourceFile = FSys.OpenTextFile(FileNames(ifile), IOMode.ForReading, False, Tristate.TristateFalse)
			
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			
			s = Split(SourceFile.ReadLine, vbTab)
			Dim tZeroLine As Single = Val(s(1))
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			s = Split(SourceFile.ReadLine, vbTab)
			Dim TotalSNum As Single = Val(s(1))
			s = Split(SourceFile.ReadLine, vbTab)
			Dim SDist As Single = Val(s(1))
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			s = Split(SourceFile.ReadLine, vbTab)
			
			If ifile = LBound(FileNames) Then
				For i = 1 To UBound(s)
					iDelay(i - 1) = Val(s(i))
					If iDelay(i - 1) = 0 Then Exit For
					iIPWindowDim = iIPWindowDim + 1
				Next 
			Else
				' A later file that has fewer delay fields or a different delay sets iIPWindowDim
				' to 0, which turns off IP filtering for the whole export.
				For i = 1 To iIPWindowDim
					If i > UBound(s) OrElse iDelay(i - 1) <> CSng(Val(s(i))) Then iIPWindowDim = 0
				Next 
			End If
			
			Dim aLine As String = Trim(SourceFile.ReadLine)
            If aLine <> "" Then GoTo ErrorHandler
			SourceFile.SkipLine()
			Do Until SourceFile.AtEndOfStream
				s = Split(SourceFile.ReadLine, vbTab)
				' A row with fewer than 10 fields ends reading of this file; it is not just
				' skipped.
				If UBound(s) < 9 Then Exit Do
				iDataCount = iDataCount + 1
				
				' Existed is True when the upper-cased method code is not yet in the list, so each
				' distinct code is added only once.
				Dim Existed As Boolean = True
				For i = 1 To f.cboMethod.Items.Count
					If VB6.GetItemString(f.cboMethod, i - 1) = UCase(Trim(s(4))) Then
						Existed = False
						Exit For
					End If
				Next 
				
				If Existed = True Then f.cboMethod.Items.Add((UCase(Trim(s(4)))))
				
			Loop 
			SourceFile.Close()
			f.cboSourceFile.Items.Add(FSys.GetBaseName(FileNames(ifile)) & "  (Start=" & tZeroLine & "m, Length=" & TotalSNum & "m, Dist=" & SDist & "m)")
			f.cboSourceFile.SelectedIndex = 0
			
		Next 
		
		f.cboMethod.SelectedIndex = 0
		
		' The default output is the first file's path with its extension replaced by ".dat". A
		' path with no dot makes the Mid length negative, which raises an error.
		Dim DestFileName As String = Mid(FileNames(LBound(FileNames)), 1, InStrRev(FileNames(LBound(FileNames)), ".") - 1) & ".dat"
		f.txtDestinationFile.Text = DestFileName
		
		' ItemData must be set from the raw code before the text is replaced by a display name,
		' because later filtering compares ItemData with the ID of each row's raw code. An ID of 0
		' aborts the export.
		For i = 0 To f.cboMethod.Items.Count - 1
			VB6.SetItemData(f.cboMethod, i, GetRes2DInvMethodID(VB6.GetItemString(f.cboMethod, i)))
			VB6.SetItemString(f.cboMethod, i, GetMethodName(VB6.GetItemString(f.cboMethod, i)))
			If VB6.GetItemData(f.cboMethod, i) = 0 Then GoTo ErrorHandler
		Next 
		
		f.cboIPWindow.Items.Clear()
		f.cboIPWindow.Items.Add(("None"))
		' Entry k (k ≥ 1) stands for delay iDelay(k-1) and for row fields 8+2k (the value) and
		' 9+2k (its error).
		If iIPWindowDim > 0 Then
			For i = 1 To iIPWindowDim
				f.cboIPWindow.Items.Add("IPW-" & i & " (" & VB6.Format(iDelay(i - 1), "###0.00") & " sec.)")
			Next 
			f.cboIPWindow.Enabled = True
			f.txtIPMin.Enabled = True
			f.txtIPMax.Enabled = True
			f.txtIPError.Enabled = True
		Else
			f.cboIPWindow.Enabled = False
			f.txtIPMin.Enabled = False
			f.txtIPMax.Enabled = False
			f.txtIPError.Enabled = False
		End If
		f.cboIPWindow.SelectedIndex = 0
		
		' The dialog is shown again until every field, including any disabled IP box, holds a
		' number, or until the user cancels.
		Do
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
			f.ShowDialog()
			If f.ExitCode = frmDataFilter.eExitCodes.Cancel Then GoTo ExitFunction
			Dim GoodValue As Boolean = True
			GoodValue = GoodValue And f.txtDestinationFile.Text <> ""
			GoodValue = GoodValue And IsNumeric(f.txtCurrent.Text)
			GoodValue = GoodValue And IsNumeric(f.txtVoltage.Text)
			GoodValue = GoodValue And IsNumeric(f.txtResistivityMin.Text)
			GoodValue = GoodValue And IsNumeric(f.txtResistivityMax.Text)
			GoodValue = GoodValue And IsNumeric(f.txtResisitvityError.Text)
			GoodValue = GoodValue And IsNumeric(f.txtIPMin.Text)
			GoodValue = GoodValue And IsNumeric(f.txtIPMax.Text)
			GoodValue = GoodValue And IsNumeric(f.txtIPError.Text)
			If GoodValue = True Then
				Exit Do
			Else
				MsgBox("No valid item! Check it.", MsgBoxStyle.Exclamation)
			End If
			
		Loop 
		
		' With Option Strict Off, the text converts to Single directly; the IsNumeric checks above
		' keep this conversion from failing.
		Dim ii As Single = f.txtCurrent.Text
		Dim iv As Single = f.txtVoltage.Text
		Dim ir As Single = f.txtResistivityMin.Text
		Dim ie As Single = f.txtResistivityMax.Text
		Dim ire As Single = f.txtResisitvityError.Text
		Dim ip As Single = f.txtIPMin.Text
		Dim ipx As Single = f.txtIPMax.Text
		Dim ipe As Single = f.txtIPError.Text
		If ii <= 0 Then ii = 0
		If iv <= 0 Then iv = 0
		If ir <= 0 Then ir = 0
		' A maximum below the minimum is raised to the minimum. For example, Min 10 and Max 5
		' becomes 10 to 10, so only a resistivity of exactly 10 passes.
		If ie < ir Then ie = ir
		If ie >= 99999.99 Then ie = 99999.98
		If ip < 0 Then ip = 0
		If ip > 99.99 Then ip = 99.99
		
		' This is only a warning; the export goes on.
		If iIPWindowDim > 0 And iv < 50 Then
			MsgBox("Warning: Minimal measured potential is too low for IP measure!", MsgBoxStyle.Information)
		End If
		
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
		' This counting pass uses the same filter as the writing pass below. The two must stay
		' identical, or the header count will not match the rows written.
		iDataCount = 0
		For ifile = 0 To f.cboSourceFile.Items.Count - 1
			SourceFile = FSys.OpenTextFile(FileNames(ifile), IOMode.ForReading, False, Tristate.TristateFalse)
			
			If ifile = 0 Then
				SourceFile.SkipLine()
				s = Split(SourceFile.ReadLine, vbTab)
				aTitle = Trim(s(1))
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				s = Split(SourceFile.ReadLine, vbTab)
				aTitle = aTitle & ", Profile #" & Trim(s(1))
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				s = Split(SourceFile.ReadLine, vbTab)
				ElectrodeSpacing = Val(s(1)) '= SDist
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				SourceFile.SkipLine()
			Else
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				s = Split(SourceFile.ReadLine, vbTab)
				Dim tZeroLine As Single = Val(s(1))
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				s = Split(SourceFile.ReadLine, vbTab)
				' The header takes the smallest spacing of all files, e.g. 2.5 and 5 give 2.5. The
				' positions use each file's own spacing.
				ElectrodeSpacing = IIf(ElectrodeSpacing < Val(s(1)), ElectrodeSpacing, Val(s(1)))
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				SourceFile.SkipLine()
				
			End If
			
			Do Until SourceFile.AtEndOfStream
				s = Split(SourceFile.ReadLine, vbTab)
				If UBound(s) < 9 Then Exit Do
				
				Dim GoodValue As Boolean = True
				' In a row, fields 0–3 are electrode indices and field 4 is the method code.
				' Fields 5 and 6 are checked against the minimum current and voltage, field 8 is
				' resistivity and field 9 is its error.
				GoodValue = GoodValue And VB6.GetItemData(f.cboMethod, f.cboMethod.SelectedIndex) = GetRes2DInvMethodID(UCase(Trim(s(4))))
				GoodValue = GoodValue And Val(s(5)) >= ii
				GoodValue = GoodValue And Val(s(6)) >= iv
				Dim Rho As Single = Val(s(8))
				GoodValue = GoodValue And Rho >= ir And Rho <= ie
				GoodValue = GoodValue And Val(s(9)) <= ire
				If f.cboIPWindow.SelectedIndex > 0 Then
					Dim IPValue As Single = Val(s(8 + 2 * f.cboIPWindow.SelectedIndex))
					GoodValue = GoodValue And IPValue >= ip And IPValue <= ipx
					GoodValue = GoodValue And Val(s(9 + 2 * f.cboIPWindow.SelectedIndex)) <= ipe
				End If
				If GoodValue Then iDataCount = iDataCount + 1
			Loop 
			SourceFile.Close()
		Next 
		
		Dim DestFile As TextStream
        
        DestFile = FSys.OpenTextFile(f.txtDestinationFile.Text, IOMode.ForWriting, True, Tristate.TristateFalse)
		
		' The header is a fixed sequence of lines. The line with iDataCount must equal the number
		' of data lines that follow.
		DestFile.WriteLine(aTitle)
		DestFile.WriteLine(toDot(ElectrodeSpacing))
		DestFile.WriteLine(CStr(11))
		DestFile.WriteLine(CStr(0))
		DestFile.WriteLine("Type of measurement (0=app. resistivity,1=resistance)")
		DestFile.WriteLine(CStr(0))
		DestFile.WriteLine(CStr(iDataCount))
		' This line is 0 for every method except ermGEN, which writes 2.
		DestFile.WriteLine(CStr(IIf(VB6.GetItemData(f.cboMethod, f.cboMethod.SelectedIndex) <> eRes2DMethodID.ermGEN, 0, 2)))
		
		If f.cboIPWindow.SelectedIndex = 0 Then
			DestFile.WriteLine(CStr(0))
		Else
			DestFile.WriteLine(CStr(1))
			DestFile.WriteLine("Chargeability")
			DestFile.WriteLine("msec")
			' Start time = 0.02 plus the delays of all earlier windows. For example, window 3 with
			' delays 0.1 and 0.2 gives 0.32. The selected window's own delay is written next.
			Dim tIP As Single = 0.02
			For i = 0 To f.cboIPWindow.SelectedIndex - 2
				tIP = tIP + iDelay(i)
			Next 
			DestFile.WriteLine(Trim(Str(tIP)))
			DestFile.WriteLine(Trim(Str(iDelay(f.cboIPWindow.SelectedIndex - 1))))
		End If
		
		For ifile = 0 To f.cboSourceFile.Items.Count - 1
			SourceFile = FSys.OpenTextFile(FileNames(ifile), IOMode.ForReading, False, Tristate.TristateFalse)
			
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			s = Split(SourceFile.ReadLine, vbTab)
			Dim tZeroLine As Single = Val(s(1))
			s = Split(SourceFile.ReadLine, vbTab)
			Dim SourceProf As Single = Val(s(1))
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			s = Split(SourceFile.ReadLine, vbTab)
			' The position uses this file's own spacing, not the smallest spacing written in the
			' header.
			ElectrodeSpacing = Val(s(1))
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			SourceFile.SkipLine()
			
			Do Until SourceFile.AtEndOfStream
				s = Split(SourceFile.ReadLine, vbTab)
				If UBound(s) < 9 Then Exit Do
				
				Dim GoodValue As Boolean = True
				GoodValue = GoodValue And VB6.GetItemData(f.cboMethod, f.cboMethod.SelectedIndex) = GetRes2DInvMethodID(UCase(Trim(s(4))))
				GoodValue = GoodValue And Val(s(5)) >= ii
				GoodValue = GoodValue And Val(s(6)) >= iv
				Dim Rho As Single = Val(s(8))
				GoodValue = GoodValue And Rho >= ir And Rho <= ie
				GoodValue = GoodValue And Val(s(9)) <= ire
				If f.cboIPWindow.SelectedIndex > 0 Then
					Dim IPValue As Single = Val(s(8 + 2 * f.cboIPWindow.SelectedIndex))
					GoodValue = GoodValue And IPValue >= ip And IPValue <= ipx
					GoodValue = GoodValue And Val(s(9 + 2 * f.cboIPWindow.SelectedIndex)) <= ipe
				End If
				If GoodValue Then
					' Each row starts with 4, followed by four pairs of position and profile
					' value. A position is start + spacing × index, so start 10, spacing 2.5 and
					' index 3 give 17.5. Str always uses a dot as the decimal sign, and Trim
					' removes its leading space.
					DestFile.Write(CStr(4) & vbTab)
					
					DestFile.Write(Trim(Str(tZeroLine + ElectrodeSpacing * Val(s(0)))) & vbTab)
					DestFile.Write(Trim(Str(SourceProf)) & vbTab)
					DestFile.Write(Trim(Str(tZeroLine + ElectrodeSpacing * Val(s(1)))) & vbTab)
					DestFile.Write(Trim(Str(SourceProf)) & vbTab)
					DestFile.Write(Trim(Str(tZeroLine + ElectrodeSpacing * Val(s(2)))) & vbTab)
					DestFile.Write(Trim(Str(SourceProf)) & vbTab)
					DestFile.Write(Trim(Str(tZeroLine + ElectrodeSpacing * Val(s(3)))) & vbTab)
					DestFile.Write(Trim(Str(SourceProf)) & vbTab)
					' Resistivity is written as its absolute value. The IP value that follows is
					' multiplied by 10.
					DestFile.Write(Trim(Str(Math.Abs(Val(s(8))))))
					If f.cboIPWindow.SelectedIndex > 0 Then
						DestFile.Write(vbTab & Str(10 * Val(s(8 + 2 * f.cboIPWindow.SelectedIndex))))
					End If
					DestFile.WriteLine("")
				End If
			Loop 
			SourceFile.Close()
		Next 
		
		' Five zero lines close the data file after the last row.
		DestFile.WriteLine(CStr(0))
		DestFile.WriteLine(CStr(0))
		DestFile.WriteLine(CStr(0))
		DestFile.WriteLine(CStr(0))
		DestFile.WriteLine(CStr(0))
		DestFile.Close()
		
		MsgBox("Exported " & CStr(iDataCount) & " points into """ & FSys.GetFileName(f.txtDestinationFile.Text) & """ file.", MsgBoxStyle.Information)
		
' On normal exit, and on cancel, both streams are already closed, so only the references are
' cleared.
ExitFunction: 
		f = Nothing
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		SourceFile = Nothing
		DestFile = Nothing
		Exit Function
		
ErrorHandler: 
		f = Nothing
		' Either stream may still be Nothing if the error came before it was opened.
		If Not SourceFile Is Nothing Then SourceFile.Close()
		If Not DestFile Is Nothing Then DestFile.Close()
		SourceFile = Nothing
		DestFile = Nothing
		System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        MsgBox("Unexcepted Error!", MsgBoxStyle.Critical)
		Exit Function
		
	End Function
	
End Class
