' Exports borehole survey data from one or more tab-separated text files into one .dat file for 2D
' inversion. The export function reads every source file three times. The first pass gathers IP
' time windows and the distinct array codes for the filter dialog. The second pass counts the rows
' that pass the chosen filters, and the third writes those rows after a header and an electrode
' layout. The second and third passes use the same filter, so the count in the header matches the
' rows that follow. Small helpers map array codes to IDs and display names and force a dot decimal
' separator.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form

#Region "Export BS to ws"
	Private Function ExportBSToRes2DInv(ByRef FileNames() As String) 'DataType
		'Export selected items into ws file
		'All items must be same type of BSMethod in the same Survey
        Dim ProfileInfo As String
        Dim LineStr As String
        Dim DataRow() As String
        Dim i, j As Short
        Dim k As Short
        Dim NoOfIPWindow As Short
        ' Later passes overwrite ox and dn. After the second pass dn is the smallest spacing of
        ' all files, and ox is the last file's offset, which becomes the x position of the first
        ' borehole.
        Dim ox, L, dn As Single
        Dim NumOfEl As Integer, BHDist As Integer
        Dim isUsed As Boolean
        Dim isOK As Boolean
        Dim tmpStr As String
        Dim BHDensity As Single
        Dim NumOfBHEl As Integer
        Dim DoneElectrode As Integer
        Dim NumOfData As Integer
		Dim frmFilter As frmDataFilter
		Dim FileCursor As Scripting.TextStream, FileWrite As Scripting.TextStream
        Dim BH1Pos, BH2Pos As Single
        Dim MinCurrent, MinVoltage As Single
        Dim RhoMin, RhoMax, RhoError As Single
        Dim Rho As Single
        Dim IPMin, IPMax, IPError As Single
        Dim IPV As Single
        Dim IPStart As Single
        Dim Pos As Single
		
		frmFilter = New frmDataFilter
		
		On Error GoTo ErrorHandler
		
		FSys = New Scripting.FileSystemObjectClass
		
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
		
        '
        'Find Electrode Spacing and count # of selected item and # of IP window
        '
        frmFilter.cboSourceFile.Items.Clear()
		frmFilter.cboMethod.Items.Clear()
        ' Holds up to ten window lengths from the first file; a zero value ends the list.
        Dim IPArray(9) As Single
		For j = 0 To 9
			IPArray(j) = 0
		Next 
		NoOfIPWindow = 0
		NumOfData = 0
		' Later passes loop over the cboSourceFile count and index FileNames with it, so one combo
		' entry must be added per file, in this order.
		For i = 0 To UBound(FileNames)
            FileCursor = FSys.OpenTextFile(FileNames(i), Scripting.IOMode.ForReading)
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            DataRow = Split(FileCursor.ReadLine, vbTab)
            ox = Val(DataRow(1))
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            DataRow = Split(FileCursor.ReadLine, vbTab)
            ' NumOfEl and BHDist are overwritten for each file, so the last file's values set the
            ' electrode layout written later.
            NumOfEl = Val(DataRow(1))
            DataRow = Split(FileCursor.ReadLine, vbTab)
            BHDist = Val(DataRow(1))
            DataRow = Split(FileCursor.ReadLine, vbTab)
            dn = Val(DataRow(1))
            FileCursor.SkipLine()
            DataRow = Split(FileCursor.ReadLine, vbTab)

            ' The first file defines the window list; each later file is only compared against it.
            If i = LBound(FileNames) Then
				'All survey must have some kind of IP-Window
				'It is confirmed when read in
				'TimeWindow is first param in row TimeWindow
                For j = 1 To UBound(DataRow)
                    IPArray(j - 1) = Val(DataRow(j))
                    If IPArray(j - 1) = 0 Then Exit For
                    NoOfIPWindow = NoOfIPWindow + 1
                Next
            Else
                For j = 1 To NoOfIPWindow
                    ' If a later file lacks a window or has a different length, the count drops to
                    ' 0 and IP is disabled for the whole export. For example, windows 0.1, 0.2 in
                    ' one file and 0.1, 0.3 in another leave no IP choice.
                    If j > UBound(DataRow) OrElse IPArray(j - 1) <> CSng(Val(DataRow(j))) Then NoOfIPWindow = 0
                Next
            End If

			'read/display BSData Method
            LineStr = Trim(FileCursor.ReadLine)

            If LineStr <> "" Then GoTo ErrorHandler
            FileCursor.SkipLine()

            'File doesn't check
            'File cursor read to end of file
            While Not FileCursor.AtEndOfStream

                DataRow = Split(FileCursor.ReadLine, vbTab)

                ' A row with fewer than ten columns ends the reading of that file. Rows after it
                ' are ignored in all passes.
                If UBound(DataRow) < 9 Then Exit While

                ' This count only covers rows read in this pass; it is reset before the filtered
                ' count.
                NumOfData = NumOfData + 1

                'Add to MethodList (no dup)
                isUsed = True
                ' A linear search keeps the list free of duplicates. Codes are trimmed and
                ' upper-cased first, so "dd " and "DD" share one entry.
                For j = 1 To frmFilter.cboMethod.Items.Count
                    If VB6.GetItemString(frmFilter.cboMethod, j - 1) = UCase(Trim(DataRow(4))) Then
                        isUsed = False
                        Exit For
                    End If
                Next
                If isUsed = True Then frmFilter.cboMethod.Items.Add(UCase(Trim(DataRow(4))))
            End While
            FileCursor.Close()


            '------------------------------------------------------------------------------------->>
            'Add item to sourcelist
            '------------------------------------------------------------------------------------->>
            frmFilter.cboSourceFile.Items.Add(FSys.GetBaseName(FileNames(i)) & "  (Start=" & CStr(ox) & "m, Length=" & CStr(L) & "m, Dist=" & CStr(dn) & "m)")
            ' Resetting the selection on every file leaves the first file selected.
            frmFilter.cboSourceFile.SelectedIndex = 0
        Next

        frmFilter.cboMethod.SelectedIndex = 0

        '
        'Default destination file path
        '
        tmpStr = Mid(FileNames(LBound(FileNames)), 1, InStrRev(FileNames(LBound(FileNames)), ".") - 1) & ".dat"
		' The first file's path with its last extension replaced, e.g. survey\bh1.txt becomes
		' survey\bh1.dat.
		frmFilter.txtDestinationFile.Text = tmpStr
		'Convert method
		'-> itemdata = res2dinv val
        For j = 0 To frmFilter.cboMethod.Items.Count - 1
            ' The ID must be stored before the text is replaced by the long name, because it is
            ' computed from the raw code. Later filters compare this ItemData with the ID of each
            ' row's code. A code with no ID gives 0 and aborts the export.
            VB6.SetItemData(frmFilter.cboMethod, j, GetRes2DInvMethodID(VB6.GetItemString(frmFilter.cboMethod, j)))
            VB6.SetItemString(frmFilter.cboMethod, j, GetMethodName(VB6.GetItemString(frmFilter.cboMethod, j)))
            If VB6.GetItemData(frmFilter.cboMethod, j) = 0 Then GoTo ErrorHandler
        Next

        '
        'Add IP-Window list
        '
        frmFilter.cboIPWindow.Items.Clear()
        ' Index 0 means no IP. Index n maps to IPArray(n-1) and to data columns 8+2n (value) and
        ' 9+2n (error).
        frmFilter.cboIPWindow.Items.Add("None")
        If NoOfIPWindow > 0 Then
            For j = 1 To NoOfIPWindow
                frmFilter.cboIPWindow.Items.Add("IPW-" & j & " (" & VB6.Format(IPArray(j - 1), "###0.00") & " sec.)")
            Next
            frmFilter.cboIPWindow.Enabled = True
            frmFilter.txtIPMin.Enabled = True
            frmFilter.txtIPMax.Enabled = True
            frmFilter.txtIPError.Enabled = True
        Else
            frmFilter.cboIPWindow.Enabled = False
            frmFilter.txtIPMin.Enabled = False
            frmFilter.txtIPMax.Enabled = False
            frmFilter.txtIPError.Enabled = False
        End If
        frmFilter.cboIPWindow.SelectedIndex = 0

        ' The dialog is shown again until every field holds numeric text. The IP boxes are checked
        ' even when disabled, so they still need numbers.
        Do
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

            '----------------------------------------------------------------------------
            'Tell the Dialog this is DC Exporter
            '----------------------------------------------------------------------------
            With frmFilter.txtBHDensity
                ' Reset to a density of 6 each time the dialog opens.
                .Visible = True
                .Text = "6"
            End With
            frmFilter.lblBHDensity.Visible = True
            frmFilter.ShowDialog()

            ' Cancel skips to cleanup with no file written and no message.
            If frmFilter.ExitCode = frmDataFilter.eExitCodes.Cancel Then GoTo hell

            '
            'Check validaty
            '
            isOK = True
            isOK = isOK And Not (frmFilter.txtDestinationFile.Text = "")
            isOK = isOK And IsNumeric(frmFilter.txtCurrent.Text)
            isOK = isOK And IsNumeric(frmFilter.txtVoltage.Text)
            isOK = isOK And IsNumeric(frmFilter.txtResistivityMin.Text)
            isOK = isOK And IsNumeric(frmFilter.txtResistivityMax.Text)
            isOK = isOK And IsNumeric(frmFilter.txtResisitvityError.Text)
            isOK = isOK And IsNumeric(frmFilter.txtIPMin.Text)
            isOK = isOK And IsNumeric(frmFilter.txtIPMax.Text)
            isOK = isOK And IsNumeric(frmFilter.txtIPError.Text)
            isOK = isOK And IsNumeric(frmFilter.txtBHDensity.Text)

            If isOK = True Then Exit Do
            MsgBox("No valid item! Check it.", MsgBoxStyle.OKOnly + MsgBoxStyle.Exclamation)

        Loop

        'Get INPUTPARAMETERS
        MinCurrent = frmFilter.txtCurrent.Text
        ' The texts convert implicitly under Option Strict Off; the loop above already checked
        ' that they are numeric.
        MinVoltage = frmFilter.txtVoltage.Text
        RhoMin = frmFilter.txtResistivityMin.Text
        RhoMax = frmFilter.txtResistivityMax.Text
        RhoError = frmFilter.txtResisitvityError.Text
        IPMin = frmFilter.txtIPMin.Text
        IPMax = frmFilter.txtIPMax.Text
        IPError = frmFilter.txtIPError.Text

        'CHECK INPUTPARAMETERS
        If MinCurrent <= 0 Then MinCurrent = 1
        ' Non-positive thresholds become 1. RhoMax is raised to RhoMin and kept below 99999.99,
        ' and IPMin is kept in 0 to 99.99. IPMax and IPError are not adjusted.
        If MinVoltage <= 0 Then MinVoltage = 1
        If RhoMin <= 0 Then RhoMin = 1
        If RhoMax < RhoMin Then RhoMax = RhoMin
        If RhoMax >= 99999.99 Then RhoMax = 99999.98
        If IPMin < 0 Then IPMin = 0
        If IPMin > 99.99 Then IPMin = 99.99
		
		'force BHDensity can be value 1,2,3,4,....,10
		BHDensity = Val(frmFilter.txtBHDensity.Text)
		' The value is clamped to 1 through 10 but not rounded, so 2.5 stays 2.5.
		If BHDensity < 1 Then BHDensity = 1
		If BHDensity > 10 Then BHDensity = 10
		
        ' This is only a warning; the export continues.
        If NoOfIPWindow > 0 And MinVoltage < 50 Then MsgBox("Warning: Minimal measured potential is too low for IP measure!", MsgBoxStyle.OKOnly + MsgBoxStyle.Information)
		
		'Start export
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

		'Make a Count for export # of data
        NumOfData = 0
		' The combo count equals the number of files, so i indexes FileNames in the same order as
		' the first pass.
		For i = 0 To frmFilter.cboSourceFile.Items.Count - 1
            FileCursor = FSys.OpenTextFile(FileNames(i), Scripting.IOMode.ForReading)

            If i = 0 Then
                'Skip # of line and Get ProfileInfo Name in the fist line + FirstProfile
                FileCursor.SkipLine()
                DataRow = Split(FileCursor.ReadLine, vbTab)
                ProfileInfo = Trim(DataRow(1))
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                DataRow = Split(FileCursor.ReadLine, vbTab)
                ProfileInfo = ProfileInfo & ", Profile #" & Trim(DataRow(1))
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                'Don't use length,offset in ws file
                DataRow = Split(FileCursor.ReadLine, vbTab)
                dn = Val(DataRow(1))
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                FileCursor.SkipLine()
            Else
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                DataRow = Split(FileCursor.ReadLine, vbTab)
                ox = Val(DataRow(1))
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                'Don't use length,offset in ws file
                DataRow = Split(FileCursor.ReadLine, vbTab)
                ' Keeps the smaller spacing, e.g. 1.0 then 0.5 leaves 0.5.
                dn = IIf(dn < Val(DataRow(1)), dn, Val(DataRow(1)))
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                FileCursor.SkipLine()
                FileCursor.SkipLine()
            End If

            'read/display BSData Method
            While Not FileCursor.AtEndOfStream

                '### File doesn't check
                DataRow = Split(FileCursor.ReadLine, vbTab)

                ' Uses the same end rule as the first pass, so both passes see the same rows.
                If UBound(DataRow) < 9 Then Exit While

                isOK = True

                'Selected method
                isOK = isOK And (VB6.GetItemData(frmFilter.cboMethod, frmFilter.cboMethod.SelectedIndex) = GetRes2DInvMethodID(UCase(Trim(DataRow(4)))))
				'Selected current
				isOK = isOK And (Val(DataRow(5)) >= MinCurrent)
				'Selected Voltage
                isOK = isOK And (Val(DataRow(6)) >= MinVoltage)

                'Selected rho range,error
                Rho = Val(DataRow(8))
                ' Both resistivity bounds are inclusive.
                isOK = isOK And Rho >= RhoMin And Rho <= RhoMax
                isOK = isOK And (Val(DataRow(9)) <= RhoError)

                'Selected IP range,error,phase
                If frmFilter.cboIPWindow.SelectedIndex > 0 Then
                    '### All dataset have IP1 by default
                    IPV = Val(DataRow(8 + 2 * frmFilter.cboIPWindow.SelectedIndex))
                    ' For example, window 2 reads its IP value from column 12 and its error from
                    ' column 13.
                    isOK = isOK And IPV >= IPMin And IPV <= IPMax
                    isOK = isOK And (Val(DataRow(9 + 2 * frmFilter.cboIPWindow.SelectedIndex)) <= IPError)
                End If

                ' This count goes into the header, so the test must match the writing pass
                ' exactly.
                If isOK = True Then NumOfData = NumOfData + 1

            End While
            FileCursor.Close()
        Next

        '
        'Write NumData in ws file
        '
        FileWrite = FSys.OpenTextFile(frmFilter.txtDestinationFile.Text, Scripting.IOMode.ForWriting, True)
        ' Header order is title, dot-decimal spacing, the constants 12, the filtered row count, 2,
        ' then the IP flag block.
        FileWrite.WriteLine(ProfileInfo)
        FileWrite.WriteLine(toDot(dn))
        FileWrite.WriteLine(12)
        FileWrite.WriteLine(NumOfData)

        FileWrite.WriteLine(2)

        '
        '### Datatype is hard coding ###
        '
        If frmFilter.cboIPWindow.SelectedIndex = 0 Then
            FileWrite.WriteLine(0)
        Else
            FileWrite.WriteLine(1)
            FileWrite.WriteLine("Chargeability")
            FileWrite.WriteLine("msec")
            ' The start time is 0.02 plus the lengths of all earlier windows. For windows 0.1,
            ' 0.2, 0.3 with window 3 selected, the start is 0.32 and the length written is 0.3.
            ' Window 1 skips the loop and starts at 0.02.
            IPStart = 0.02 '*Res2DInv's start time is real decay
            For j = 0 To frmFilter.cboIPWindow.SelectedIndex - 2
                IPStart = IPStart + IPArray(j)
            Next
            FileWrite.WriteLine(Trim(Str(IPStart)))
            FileWrite.WriteLine(Trim(Str(IPArray(frmFilter.cboIPWindow.SelectedIndex - 1))))
        End If

        '
        'Write Electrode location
        '
        FileWrite.WriteLine("Surface electrodes")

        ' For example, BHDist 5 and density 6 give (5+2)*6+1 = 43 surface electrodes. Very small
        ' layouts are raised to 7.
        DoneElectrode = ((BHDist + 2) * BHDensity) + 1
        If DoneElectrode < 7 Then DoneElectrode = 7
        'write num of electrode
        FileWrite.WriteLine(DoneElectrode)

        ' The loop runs exactly DoneElectrode times, from -dn up to (BHDist+1)*dn in steps of
        ' dn/BHDensity. When the count was raised to 7, the range shifts so it still gives 7
        ' positions.
        For k = -BHDensity To (DoneElectrode) - (BHDensity + 1)
            FileWrite.WriteLine(toDot((k * dn) / BHDensity) & ", 0.0")
        Next

        'Write Borehole1 Electrode
        NumOfBHEl = NumOfEl - 1
        ' Each borehole gets (NumOfEl-1)*BHDensity electrodes at depths dn/BHDensity up to
        ' (NumOfEl-1)*dn. For example, 9 electrodes, density 6 and dn 1 give 48 electrodes down to
        ' depth 8.
        FileWrite.WriteLine("Borehole 1 electrodes")
        BH1Pos = 0 + ox
        FileWrite.WriteLine(NumOfBHEl * BHDensity)
        For k = 1 To NumOfBHEl * BHDensity
            FileWrite.WriteLine(toDot(BH1Pos) & ", " & toDot((k * dn) / BHDensity))
        Next

        'Write Borehole2 Electrode
        FileWrite.WriteLine("Borehole 2 electrodes")
        ' The second borehole's x is BHDist*dn with no offset added, while the first sits at ox.
        BH2Pos = BHDist * dn
        FileWrite.WriteLine(NumOfBHEl * BHDensity)
        For k = 1 To NumOfBHEl * BHDensity
            FileWrite.WriteLine(toDot(BH2Pos) & ", " & toDot((k * dn) / BHDensity))
        Next

        FileWrite.WriteLine("Measured data")
        ' This pass reads each file's own offset again and adds it to the surface potential
        ' positions.
        For i = 0 To frmFilter.cboSourceFile.Items.Count - 1
            FileCursor = FSys.OpenTextFile(FileNames(i), Scripting.IOMode.ForReading)

            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            DataRow = Split(FileCursor.ReadLine, vbTab)
            ox = Val(DataRow(1))
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()
            FileCursor.SkipLine()

			'read BSData Method
            While Not FileCursor.AtEndOfStream

                '### File doesn't check
                DataRow = Split(FileCursor.ReadLine, vbTab)

                If UBound(DataRow) < 9 Then Exit While

                isOK = True
                ' Same filter as the counting pass; any change must be made in both places.
                isOK = isOK And (VB6.GetItemData(frmFilter.cboMethod, frmFilter.cboMethod.SelectedIndex) = GetRes2DInvMethodID(UCase(Trim(DataRow(4)))))
                isOK = isOK And (Val(DataRow(5)) >= MinCurrent)
                isOK = isOK And (Val(DataRow(6)) >= MinVoltage)

                Rho = Val(DataRow(8))
                isOK = isOK And Rho >= RhoMin And Rho <= RhoMax
                isOK = isOK And (Val(DataRow(9)) <= RhoError)

                If frmFilter.cboIPWindow.SelectedIndex > 0 Then
                    IPV = Val(DataRow(8 + 2 * frmFilter.cboIPWindow.SelectedIndex))
                    isOK = isOK And IPV >= IPMin And IPV <= IPMax
                    isOK = isOK And (Val(DataRow(9 + 2 * frmFilter.cboIPWindow.SelectedIndex)) <= IPError)
                End If

                If isOK = True Then
                    '---------------------------------------------------------------->>
                    'Write data
                    '---------------------------------------------------------------->>
                    'All IP data have 4 point(8 electrode)
                    FileWrite.Write("4" & vbTab)

                    'Change pos. to ARES ProfileInfo
                    'C+
                    Pos = ((NumOfEl - 1 - Val(DataRow(0))) * dn)
                    ' C+ sits on borehole 1 at depth (NumOfEl-1-col0)*dn, so index 0 is deepest.
                    ' For example, 9 electrodes, dn 1 and col0 = 3 give depth 5.
                    FileWrite.Write(Trim(Str(BH1Pos)) & vbTab)
                    FileWrite.Write(Trim(Str(Pos)) & vbTab)

                    'P+
                    Pos = ((Val(DataRow(1)) - NumOfEl + 1) * dn)
                    ' P+ is on the surface at (col1-NumOfEl+1)*dn plus the file's offset, e.g.
                    ' col1 = 12 with 9 electrodes, dn 1 and ox 0 gives x = 4.
                    FileWrite.Write(Trim(Str(Pos + ox)) & vbTab)
                    FileWrite.Write("0" & vbTab)

                    'C-
                    Pos = ((NumOfEl - 1 - Val(DataRow(2))) * dn)
                    ' C- uses column 2 and the same depth rule as C+.
                    FileWrite.Write(Trim(Str(BH1Pos)) & vbTab)
                    FileWrite.Write(Trim(Str(Pos)) & vbTab)

                    'P-
                    Pos = ((Val(DataRow(3)) - NumOfEl + 1) * dn)
                    ' P- uses column 3 and the same surface rule as P+.
                    FileWrite.Write(Trim(Str(Pos + ox)) & vbTab)
                    FileWrite.Write("0" & vbTab)

                    ' Resistivity is written as its absolute value, while the filter used the
                    ' signed value.
                    FileWrite.Write(Trim(Str(Math.Abs(Val(DataRow(8))))))
					
                    If frmFilter.cboIPWindow.SelectedIndex > 0 Then
                        ' The selected window's IP value is multiplied by 10; without Trim, Str
                        ' keeps a leading space for non-negative values.
                        FileWrite.Write(vbTab & Str(10 * Val(DataRow(8 + 2 * frmFilter.cboIPWindow.SelectedIndex))))
                    End If
					FileWrite.WriteLine("")

                End If
            End While
            FileCursor.Close()
        Next

        'Write 5 zero lines
        FileWrite.WriteLine(0)
        ' Five zero lines close the data section.
        FileWrite.WriteLine(0)
        FileWrite.WriteLine(0)
        FileWrite.WriteLine(0)
        FileWrite.WriteLine(0)

        FileWrite.Close()
        ' The reported count comes from the counting pass, not from the rows actually written.
        MsgBox("Exported " & NumOfData & " points into """ & FSys.GetFileName(frmFilter.txtDestinationFile.Text) & """ file.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information)

' Reached by cancel and by a normal finish; streams are already closed on these paths.
hell:
        frmFilter = Nothing
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		FileCursor = Nothing
		FileWrite = Nothing
		Exit Function
		
ErrorHandler: 
        frmFilter = Nothing
        ' Closes whichever streams are still assigned before releasing them.
        If Not FileCursor Is Nothing Then FileCursor.Close()
        If Not FileWrite Is Nothing Then FileWrite.Close()
        FileCursor = Nothing
		FileWrite = Nothing
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		MsgBox("Unexcepted Error!", MsgBoxStyle.Critical)
	End Function
	
    ''' <summary>
    ''' Makes a number use a dot decimal separator whatever the current culture. "2,5" becomes
    ''' "2.5", "2.5" is returned as it is, and a whole number such as 3 becomes "3.0".
    ''' </summary>
    Private Function toDot(ByVal Value As Single) As String
        Dim tmpInt As Integer
        Dim tmpStr01 As String, tmpStr02 As String
        Dim tmpStr As String

        tmpStr = Value.ToString()
        tmpInt = tmpStr.IndexOf(",")
        If tmpInt = -1 Then
            If tmpStr.IndexOf(".") <> -1 Then
                toDot = tmpStr
                Exit Function
            End If
            tmpStr01 = tmpStr
            tmpStr02 = "0"
        Else
            tmpStr01 = Mid(tmpStr, 1, tmpInt)
            ' IndexOf is zero-based and Mid is one-based, so +2 starts just after the comma; for
            ' "2,5" the comma index is 1 and Mid(tmpStr, 3) is "5".
            tmpStr02 = Mid(tmpStr, tmpInt + 2)
        End If

        toDot = tmpStr01 & "." & tmpStr02
    End Function
	
    Private  Function GetRes2DInvMethodID(ByRef MethodID As String) As Short
        'Force MethodID to Res2DInv ID
        'ex. PP<ws> -> 2

        Select Case MethodID
            ' The input must already be trimmed and upper-cased. Codes not listed, including RPD
            ' and MSG, return 0, which callers treat as unsupported.
            Case "WA"
                GetRes2DInvMethodID = eRes2DMethodID.ermWA
            Case "WB"
                GetRes2DInvMethodID = eRes2DMethodID.ermWB
            Case "WG"
                GetRes2DInvMethodID = eRes2DMethodID.ermWG
            Case "WS"
                GetRes2DInvMethodID = eRes2DMethodID.ermWS
            Case "DD"
                GetRes2DInvMethodID = eRes2DMethodID.ermDD
            Case "EDD"
                GetRes2DInvMethodID = eRes2DMethodID.ermEDD
            Case "PD"
                GetRes2DInvMethodID = eRes2DMethodID.ermPD
            Case "PP"
                GetRes2DInvMethodID = eRes2DMethodID.ermPP
            Case "GEN"
                GetRes2DInvMethodID = eRes2DMethodID.ermGEN
            Case Else
                GetRes2DInvMethodID = 0

        End Select

    End Function

    ''' <summary>
    ''' The display name of an array code, as upper-cased and trimmed for GetRes2DInvMethodID. An
    ''' unlisted code is returned as it is.
    ''' </summary>
    Private Function GetMethodName(ByRef MethodID As String) As String

        ' RPD and MSG have names here but no ID in GetRes2DInvMethodID, so files with those codes
        ' abort the export.
        Select Case MethodID
            Case "WA"
                GetMethodName = "Wenner Alpha"
            Case "WB"
                GetMethodName = "Wenner Beta"
            Case "WG"
                GetMethodName = "Wenner Gamma"
            Case "WS"
                GetMethodName = "Wenner-Schlumberger"
            Case "DD"
                GetMethodName = "Dipole-Dipole"
            Case "EDD"
                GetMethodName = "Equatorial Dipole-Dipole"
            Case "PD"
                GetMethodName = "Pole-Dipole"
            Case "RPD"
                GetMethodName = "Reverse Pole-Dipole"
            Case "PP"
                GetMethodName = "Pole-Pole"
            Case "GEN"
                GetMethodName = "General array"
            Case "MSG"
                GetMethodName = "Multiple gradient"
            Case Else
                GetMethodName = MethodID

        End Select

    End Function
#End Region
End Class
