' Exports one or more tab-separated measurement files as a single Res2DInv data file. Each source
' file is read three times. The first pass checks the headers, collects the method codes and the
' IP window widths, and fills a filter dialog. After the user picks a method, thresholds and an
' optional IP window, the second pass counts the rows that pass the filter so the count can go
' into the header, and the third pass writes those same rows. All passes assume the same fixed
' header layout, with data rows starting on the nineteenth line, and any runtime error jumps to
' one handler that closes open streams and shows a generic message.
Option Strict Off
Option Explicit On

Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form

	
    ''' <summary>
    ''' Files are handled in array order. The first file supplies the station name, the profile
    ''' number, the IP window widths and the default destination name.
    ''' </summary>
    Private Function ExportToRes2DInv(ByRef FileNames() As String)
        Dim x As String
        Dim dpw As Single
        Dim rhomin As Single
        Dim rhomax As Single
        Dim rhoerror As Single
        Dim Processing As Boolean
        Dim FirstFile As Short
        Dim i As Short
        Dim j As Short
        Dim k As Integer
        Dim frm As frmDataFilter
        Dim ts As Scripting.TextStream
        Dim dsf As Scripting.TextStream
        Dim dv_mV, di_mA As Single
        Dim AppRes As String
        Dim Line() As String
        Dim linedepth As Single
        Dim DatafileDistperAppMeter, DatafileLength As Single
        Dim DatafileDist As Single
        Dim AprRes, zm As Single
        ' Holds the IP window widths read from the first file, at most ten. IPWindowN counts how
        ' many of them lead before the first zero.
        Dim ChargeNumber(9) As Single
        Dim IPWindowN As Short
        Dim IPTotalTime As Single
        Dim IPmin, IPmax, IPerror As Single
        Dim msg1 As String
        Dim strHeader As String
        Dim LineNumber As Single
        frm = New frmDataFilter


        ' Every runtime error from here on lands in the common handler, including a missing tab
        ' field, an unreadable file or a bad combo index.
        On Error GoTo ExportToRes2DInvError

        ' FSys is shared with the rest of the form and is replaced on every call.
        FSys = New Scripting.FileSystemObject



        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor


        frm.cboSourceFile.Items.Clear()
        frm.cboMethod.Items.Clear()

        '*** INIT DATATFILTER WINDOW
        'UPGRADE_WARNING: Lower bound of array ChargeNumber was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9BE3-D96A-476D-9A1A-41E3BCDF5522"'
        For i = 0 To 9
            ChargeNumber(i) = 0
        Next i
        IPWindowN = 0
        k = 0
        FirstFile = 0

        ' First pass: validates each header and gathers the method codes present in the data rows.
        For j = 0 To UBound(FileNames)

            '*** OPEN FILE
            dsf = FSys.OpenTextFile(FileNames(j))

            '*** SKIP UNUSED LINES
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            '*********** READ FILE HEADER
            Line = Split(dsf.ReadLine, vbTab)
            ' The seventh header line carries the profile start position in field 1. The tenth and
            ' eleventh lines carry the length and the electrode spacing.
            DatafileDist = Val(Line(1))
            '*** SKIP UNUSED LINES
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Line = Split(dsf.ReadLine, vbTab)
            DatafileLength = Val(Line(1))
            Line = Split(dsf.ReadLine, vbTab)
            DatafileDistperAppMeter = Val(Line(1))

            '*** SKIP UNUSED LINES
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()

            Line = Split(dsf.ReadLine, vbTab)
            ' Only the first file defines the IP windows, and reading stops at the first zero
            ' field. For example, fields 0.1, 0.2, 0.4, 0 give IPWindowN = 3.
            If j = LBound(FileNames) Then
                For i = 1 To UBound(Line)
                    ChargeNumber(i - 1) = Val(Line(i))
                    If ChargeNumber(i - 1) = 0 Then Exit For
                    IPWindowN = IPWindowN + 1
                Next i
            Else
                ' Every later file must repeat the same widths. Any differing or missing value
                ' sets IPWindowN to 0, which turns IP export off for the whole run.
                For i = 1 To IPWindowN
                    If i > UBound(Line) OrElse ChargeNumber(i - 1) <> CSng(Val(Line(i))) Then
                        IPWindowN = 0
                    End If
                Next i
            End If

            'test for res2dinv datatype 33
            'x system 
            strHeader = Trim(dsf.ReadLine)

            ' The line after the IP windows must be blank. Otherwise the file is treated as the
            ' wrong format and the export stops in the error handler.
            If (strHeader <> "") Then
                GoTo ExportToRes2DInvError
            End If
            'x=station name , skip pot and current
            Call dsf.SkipLine()

            ' Field 4 holds the method code. Each distinct upper-cased, trimmed code is added
            ' once, and a linear search over the combo items skips duplicates.
            Do While dsf.AtEndOfStream = False
                Line = Split(dsf.ReadLine, vbTab)
                ' Rows with fewer than ten tab fields end the data, so text after the readings is
                ' never parsed as a reading.
                If UBound(Line) < 9 Then Exit Do 'end of header or info at end of file
                k = k + 1
                Processing = True
                For i = 1 To frm.cboMethod.Items.Count
                    If Compatibility.VB6.GetItemString(frm.cboMethod, i - 1) = UCase(Trim(Line(4))) Then
                        Processing = False
                        Exit For
                    End If
                Next i
                If Processing = True Then frm.cboMethod.Items.Add(UCase(Trim(Line(4))))
            Loop

            Call dsf.Close()

            ' One entry is added per file. The later passes loop over this combo's item count, so
            ' it must stay in step with FileNames.
            frm.cboSourceFile.Items.Add(FSys.GetBaseName(FileNames(j)) & "  (Start=" & DatafileDist & "m, Length=" & DatafileLength & "m, Dist=" & DatafileDistperAppMeter & "m)")
            frm.cboSourceFile.SelectedIndex = 0
        Next j

        ' If no data rows were found, the combo is empty, and selecting index 0 throws, which ends
        ' in the error handler.
        frm.cboMethod.SelectedIndex = 0

        msg1 = Mid(FileNames(LBound(FileNames)), 1, InStrRev(FileNames(LBound(FileNames)), ".") - 1) & ".dat"
        frm.txtDestinationFile.Text = msg1

        'check if mehtod is allowed
        For i = 0 To frm.cboMethod.Items.Count - 1
            ' The method ID is computed from the raw code before the item text is replaced by its
            ' display name. Swapping the two calls would look up the display name instead. A
            ' single code with ID 0 aborts the whole export.
            Compatibility.VB6.SetItemData(frm.cboMethod, i, GetRes2DInvMethodID(Compatibility.VB6.GetItemString(frm.cboMethod, i)))
            Compatibility.VB6.SetItemString(frm.cboMethod, i, GetMethodName(Compatibility.VB6.GetItemString(frm.cboMethod, i)))

            'not a res2dinv method
            If Compatibility.VB6.GetItemData(frm.cboMethod, i) = 0 Then GoTo ExportToRes2DInvError
        Next i

        '*** complete IP
        frm.cboIPWindow.Items.Clear()
        ' Index 0 means no IP. Index n maps to ChargeNumber(n - 1) and to data fields 8 + 2n
        ' (chargeability) and 9 + 2n (its error).
        frm.cboIPWindow.Items.Add("None")
        If IPWindowN > 0 Then
            For i = 1 To IPWindowN
                frm.cboIPWindow.Items.Add("IPW-" & CStr(i) & " (" & Compatibility.VB6.Format(ChargeNumber(i - 1), "###0.00") & " sec.)")
            Next i
            frm.cboIPWindow.Enabled = True
            frm.txtIPMin.Enabled = True
            frm.txtIPMax.Enabled = True
            frm.txtIPError.Enabled = True
        Else
            frm.cboIPWindow.Enabled = False
            frm.txtIPMin.Enabled = False
            frm.txtIPMax.Enabled = False
            frm.txtIPError.Enabled = False
        End If
        frm.cboIPWindow.SelectedIndex = 0

' Re-entered after invalid input, so the dialog is shown again with the user's values kept.
SetCriteria:
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        frm.ShowDialog()

        If (frm.ExitCode = frmDataFilter.eExitCodes.Cancel) Then GoTo CloseWin

        Processing = True

        ' All boxes must be numeric, including the IP boxes while they are disabled, so their text
        ' still has to parse.
        If frm.txtDestinationFile.Text = "" Then Processing = False
        If IsNumeric(frm.txtCurrent.Text) <> True Then Processing = False
        If IsNumeric(frm.txtVoltage.Text) <> True Then Processing = False
        If IsNumeric(frm.txtResistivityMin.Text) <> True Then Processing = False
        If IsNumeric(frm.txtResistivityMax.Text) <> True Then Processing = False
        If IsNumeric(frm.txtResisitvityError.Text) <> True Then Processing = False
        If IsNumeric(frm.txtIPMin.Text) <> True Then Processing = False
        If IsNumeric(frm.txtIPMax.Text) <> True Then Processing = False
        If IsNumeric(frm.txtIPError.Text) <> True Then Processing = False

        If Processing = False Then
            MsgBox("No valid item! Check it.", MsgBoxStyle.Exclamation)
            GoTo SetCriteria
        End If

        di_mA = CSng(frm.txtCurrent.Text)
        dv_mV = CSng(frm.txtVoltage.Text)
        rhomax = CSng(frm.txtResistivityMax.Text)
        rhomin = CSng(frm.txtResistivityMin.Text)
        rhoerror = CSng(frm.txtResisitvityError.Text)
        IPmin = CSng(frm.txtIPMin.Text)
        IPmax = CSng(frm.txtIPMax.Text)
        IPerror = CSng(frm.txtIPError.Text)

        ' Clamps the thresholds to usable ranges. For example, rhomin -5 becomes 0.01, and a
        ' rhomax of 0 then becomes 0.01 as well. IPmax and IPerror are left as typed.
        If di_mA <= 0 Then di_mA = 0.01
        If dv_mV <= 0 Then dv_mV = 0.01
        If rhomin <= 0 Then rhomin = 0.01
        If rhomax < rhomin Then rhomax = rhomin
        If rhomax >= 99999.99 Then rhomax = 99999.98
        If IPmin < 0 Then IPmin = 0
        If IPmin > 99.99 Then IPmin = 99.99

        ' This only warns; the export still goes on with the low voltage threshold.
        If IPWindowN > 0 And dv_mV < 50 Then
            MsgBox("Warning: Minimal measured potential is too low for IP measure!", MsgBoxStyle.OKOnly Or MsgBoxStyle.Information)
        End If

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Second pass: k counts the rows across all files that pass the filter, because Res2DInv
        ' needs the point count in the header before the data.
        k = 0

        '**** PROCESS FILES
        For j = 0 To frm.cboSourceFile.Items.Count - 1

            dsf = FSys.OpenTextFile(FileNames(j))

            ' Only the first file supplies the title. It is built as the station name from field 1
            ' of the second line plus ", Profile #" and field 1 of the sixth line.
            If j = 0 Then
                '*** only at the firs file read station name and topography
                Call dsf.SkipLine()
                Line = Split(dsf.ReadLine, vbTab)
                x = Trim(Line(1))

                '*** SKIP UNUSED LINES
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Line = Split(dsf.ReadLine, vbTab)
                x = x & ", Profile #" & Trim(Line(1))

                '*** SKIP UNUSED LINES
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Line = Split(dsf.ReadLine, vbTab)
                ' The first file's spacing is the starting value for the minimum taken over the
                ' later files.
                DatafileDistperAppMeter = Val(Line(1))

                '*** SKIP UNUSED LINES
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
            Else
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Line = Split(dsf.ReadLine, vbTab)
                DatafileDist = Val(Line(1))

                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Line = Split(dsf.ReadLine, vbTab)
                ' Keeps the smallest spacing found across all files. It is written once in the
                ' header; the positions below use each file's own value.
                DatafileDistperAppMeter = IIf(DatafileDistperAppMeter < Val(Line(1)), DatafileDistperAppMeter, Val(Line(1)))

                '*** SKIP UNUSED LINES
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
                Call dsf.SkipLine()
            End If

            Do While dsf.AtEndOfStream = False
                Line = Split(dsf.ReadLine, vbTab)
                If UBound(Line) < 9 Then Exit Do 'end of header or info at end of file
                Processing = True
                ' This filter must stay identical to the one in the writing pass. Otherwise the
                ' count written in the header would not match the rows that follow.
                Processing = Processing And (Compatibility.VB6.GetItemData(frm.cboMethod, frm.cboMethod.SelectedIndex) = GetRes2DInvMethodID(UCase(Trim(Line(4)))))
                Processing = Processing And Val(Line(5)) >= di_mA
                Processing = Processing And Val(Line(6)) >= dv_mV
                AprRes = Val(Line(8))
                Processing = Processing And (AprRes >= rhomin And AprRes <= rhomax)
                Processing = Processing And Val(Line(9)) <= rhoerror
                If frm.cboIPWindow.SelectedIndex > 0 Then
                    ' For example, IP window 2 reads chargeability from field 12 and its error
                    ' from field 13.
                    zm = Val(Line(8 + 2 * frm.cboIPWindow.SelectedIndex))
                    Processing = Processing And (zm >= IPmin And zm <= IPmax)
                    Processing = Processing And (Val(Line(9 + 2 * frm.cboIPWindow.SelectedIndex)) <= IPerror)
                End If
                If Processing = True Then k = k + 1
            Loop

            Call dsf.Close()

        Next j


        ' Creates the destination file, or overwrites it if it already exists.
        ts = FSys.OpenTextFile(frm.txtDestinationFile.Text, Scripting.IOMode.ForWriting, True)

        Call ts.WriteLine(x)

        Call ts.WriteLine(toDot(DatafileDistperAppMeter))
        ' Maps the chosen method ID to the array code written in the header. Only the general
        ' array adds a subtype line, a label line and a measurement-type line.
        Select Case Compatibility.VB6.GetItemData(frm.cboMethod, frm.cboMethod.SelectedIndex)
            Case eRes2DMethodID.ermWA
                Call ts.WriteLine(CStr(1))
            Case eRes2DMethodID.ermWB
                Call ts.WriteLine(CStr(4))
            Case eRes2DMethodID.ermWG
                Call ts.WriteLine(CStr(5))
            Case eRes2DMethodID.ermWS
                Call ts.WriteLine(CStr(7))
            Case eRes2DMethodID.ermDD
                Call ts.WriteLine(CStr(3))
            Case eRes2DMethodID.ermPD
                Call ts.WriteLine(CStr(6))
            Case eRes2DMethodID.ermPP
                Call ts.WriteLine(CStr(2))
            Case eRes2DMethodID.ermGEN
                Call ts.WriteLine(CStr(11))
                Call ts.WriteLine(CStr(0))
                Call ts.WriteLine("Type of measurement (0=app. resistivity,1=resistance)")
                Call ts.WriteLine(CStr(0))
            Case Else
                'not a res2dinv method
                GoTo ExportToRes2DInvError
        End Select
        Call ts.WriteLine(CStr(k))
        ' Writes 2 for the general array and 0 for all other methods.
        Call ts.WriteLine(CStr(IIf(Compatibility.VB6.GetItemData(frm.cboMethod, frm.cboMethod.SelectedIndex) <> eRes2DMethodID.ermGEN, 0, 2)))
        If frm.cboIPWindow.SelectedIndex = 0 Then
            Call ts.WriteLine(CStr(0))
        Else
            Call ts.WriteLine(CStr(1))
            Call ts.WriteLine("Chargeability")
            Call ts.WriteLine("msec")
            ' The delay is 0.02 plus the widths of all windows before the selected one. For
            ' example, with widths 0.1, 0.2 and 0.4 and window 3 selected, the delay is 0.32 and
            ' the width written is 0.4.
            IPTotalTime = 0.02
            For i = 0 To frm.cboIPWindow.SelectedIndex - 2
                IPTotalTime = IPTotalTime + ChargeNumber(i)
            Next
            Call ts.WriteLine(Trim(Str(IPTotalTime)))
            Call ts.WriteLine(Trim(Str(ChargeNumber(frm.cboIPWindow.SelectedIndex - 1))))
        End If

        ' Third pass: re-reads each file and writes the rows that pass the same filter as the
        ' counting pass.
        For j = 0 To frm.cboSourceFile.Items.Count - 1

            dsf = FSys.OpenTextFile(FileNames(j))

            '*** SKIP UNUSED LINES
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Line = Split(dsf.ReadLine, vbTab)
            DatafileDist = Val(Line(1))
            '*** SKIP UNUSED LINES
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Line = Split(dsf.ReadLine, vbTab)
            ' Each file's own start and spacing convert its position fields into profile metres,
            ' whatever minimum spacing went into the header.
            DatafileDistperAppMeter = Val(Line(1))
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()
            Call dsf.SkipLine()

            Do While dsf.AtEndOfStream = False
                Line = Split(dsf.ReadLine, vbTab)
                If UBound(Line) < 9 Then Exit Do 'end of header or info at end of file
                Processing = True
                Processing = Processing And (Compatibility.VB6.GetItemData(frm.cboMethod, frm.cboMethod.SelectedIndex) = GetRes2DInvMethodID(UCase(Trim(Line(4)))))
                Processing = Processing And Val(Line(5)) >= di_mA
                Processing = Processing And Val(Line(6)) >= dv_mV
                AprRes = Val(Line(8))
                Processing = Processing And (AprRes >= rhomin And AprRes <= rhomax)
                Processing = Processing And Val(Line(9)) <= rhoerror
                If frm.cboIPWindow.SelectedIndex > 0 Then
                    zm = Val(Line(8 + 2 * frm.cboIPWindow.SelectedIndex))
                    Processing = Processing And (zm >= IPmin And zm <= IPmax)
                    Processing = Processing And (Val(Line(9 + 2 * frm.cboIPWindow.SelectedIndex)) <= IPerror)
                End If
                If Processing = True Then
                    AppRes = UCase(Trim(Line(4)))

                    ' Fields 0 to 3 are positions in spacing units. For example, with start 10,
                    ' spacing 5 and fields 2, 5, 3, 4, WA gives x = 10 + 5 × 2 = 20 and a = 5 × |4
                    ' - 3| = 5.
                    If AppRes = "WA" Then
                        LineNumber = DatafileDist + DatafileDistperAppMeter * Val(Line(0))
                        linedepth = DatafileDistperAppMeter * Math.Abs(Val(Line(3)) - Val(Line(2)))
                        Call ts.Write(Trim(Str(LineNumber)) & Chr(9))
                        Call ts.Write(Trim(Str(linedepth)) & Chr(9))
                    ElseIf AppRes = "WB" Then
                        LineNumber = DatafileDist + DatafileDistperAppMeter * Val(Line(1))
                        linedepth = DatafileDistperAppMeter * Math.Abs(Val(Line(3)) - Val(Line(2)))
                        Call ts.Write(Trim(Str(LineNumber)) & Chr(9))
                        Call ts.Write(Trim(Str(linedepth)) & Chr(9))
                    ElseIf AppRes = "WG" Then
                        LineNumber = DatafileDist + DatafileDistperAppMeter * Val(Line(0))
                        ' WG takes its spacing from fields 2 and 0 instead of 3 and 2.
                        linedepth = DatafileDistperAppMeter * Math.Abs(Val(Line(2)) - Val(Line(0)))
                        Call ts.Write(Trim(Str(LineNumber)) & Chr(9))
                        Call ts.Write(Trim(Str(linedepth)) & Chr(9))
                    ElseIf AppRes = "WS" Then
                        LineNumber = DatafileDist + DatafileDistperAppMeter * Val(Line(0))
                        linedepth = DatafileDistperAppMeter * Math.Abs(Val(Line(3)) - Val(Line(2)))
                        ' The third column is the ratio rounded to four places. For example,
                        ' fields 0, 2 and 3 = 1, 4 and 5 give |4 - 1| / (5 - 4) = 3.
                        dpw = Math.Round(Math.Abs(Val(CStr(CDbl(Line(2)) - Val(Line(0)))) / (Val(Line(3)) - Val(Line(2)))), 4)
                        Call ts.Write(Trim(Str(LineNumber)) & Chr(9))
                        Call ts.Write(Trim(Str(linedepth)) & Chr(9))
                        Call ts.Write(Trim(Str(dpw)) & Chr(9))
                    ElseIf AppRes = "DD" Then
                        LineNumber = DatafileDist + DatafileDistperAppMeter * Val(Line(1))
                        linedepth = DatafileDistperAppMeter * Math.Abs(Val(Line(1)) - Val(Line(0)))
                        ' For example, fields 2, 3 and 6 give a = spacing × 1 and n = |(6 - 2) /
                        ' (3 - 2)| = 4, with x taken from field 1.
                        dpw = Math.Round(Math.Abs((Val(Line(2)) - Val(Line(0))) / (Val(Line(1)) - Val(Line(0)))), 4)
                        Call ts.Write(Trim(Str(LineNumber)) & Chr(9))
                        Call ts.Write(Trim(Str(linedepth)) & Chr(9))
                        Call ts.Write(Trim(Str(dpw)) & Chr(9))
                    ElseIf AppRes = "PD" Then
                        linedepth = DatafileDistperAppMeter * Math.Abs(Val(Line(3)) - Val(Line(2)))
                        dpw = Math.Round(Math.Abs((Val(Line(2)) - Val(Line(0))) / (Val(Line(3)) - Val(Line(2)))), 4)
                        ' The sign of the ratio records the direction. Fields 1, 3 and 2 give n =
                        ' |(3 - 1) / (2 - 3)| = 2, written as -2 with x taken from field 3 because
                        ' field 3 is not greater than field 2.
                        If Val(Line(3)) > Val(Line(2)) Then
                            LineNumber = DatafileDist + DatafileDistperAppMeter * Val(Line(0))
                            Call ts.Write(Trim(Str(LineNumber)) & Chr(9))
                            Call ts.Write(Trim(Str(linedepth)) & Chr(9))
                            Call ts.Write(Trim(Str(dpw)) & Chr(9))
                        Else
                            LineNumber = DatafileDist + DatafileDistperAppMeter * Val(Line(3))
                            Call ts.Write(Trim(Str(LineNumber)) & Chr(9))
                            Call ts.Write(Trim(Str(linedepth)) & Chr(9))
                            Call ts.Write(Trim(Str(-dpw)) & Chr(9))
                        End If
                    ElseIf AppRes = "PP" Then
                        ' PP takes x from field 0 and the spacing from fields 2 and 0, and writes
                        ' no ratio column.
                        LineNumber = DatafileDist + DatafileDistperAppMeter * Val(Line(0))
                        linedepth = DatafileDistperAppMeter * Math.Abs(Val(Line(2)) - Val(Line(0)))
                        Call ts.Write(Trim(Str(LineNumber)) & Chr(9))
                        Call ts.Write(Trim(Str(linedepth)) & Chr(9))
                    ElseIf AppRes = "GEN" Then
                        ' The general array writes four electrode positions, each followed by a
                        ' zero.
                        Call ts.Write(CStr(4) & Chr(9)) 'type of array, 4=general array
                        Call ts.Write(Trim(Str(DatafileDist + DatafileDistperAppMeter * Val(Line(0)))) & Chr(9))
                        Call ts.Write(CStr(0) & Chr(9))
                        Call ts.Write(Trim(Str(DatafileDist + DatafileDistperAppMeter * Val(Line(1)))) & Chr(9))
                        Call ts.Write(CStr(0) & Chr(9))
                        Call ts.Write(Trim(Str(DatafileDist + DatafileDistperAppMeter * Val(Line(2)))) & Chr(9))
                        Call ts.Write(CStr(0) & Chr(9))
                        Call ts.Write(Trim(Str(DatafileDist + DatafileDistperAppMeter * Val(Line(3)))) & Chr(9))
                        Call ts.Write(CStr(0) & Chr(9))
                    End If

                    ' Resistivity is written as the absolute value of field 8.
                    Call ts.Write(Trim(Str(Math.Abs(Val(Line(8))))))

                    If frm.cboIPWindow.SelectedIndex > 0 Then
                        ' The selected window's chargeability is written multiplied by 10. Str
                        ' gives non-negative values a leading space after the tab.
                        Call ts.Write(CStr(Chr(9) & Str(CDbl(10 * Val(Line(8 + 2 * frm.cboIPWindow.SelectedIndex))))))
                    End If
                    Call ts.WriteLine("")
                End If

            Loop

            Call dsf.Close()

        Next j

        ' Five zero lines close the data file. The first two are labelled resistivity and
        ' topography.
        Call ts.WriteLine(CStr(0)) 'resistivité
        Call ts.WriteLine(CStr(0)) 'topographie
        Call ts.WriteLine(CStr(0))
        Call ts.WriteLine(CStr(0))
        Call ts.WriteLine(CStr(0))
        Call ts.Close()

        ' k is the count from the second pass, which equals the number of rows written as long as
        ' the two filters match.
        MsgBox("Exported " & k & " points into """ & FSys.GetFileName(frm.txtDestinationFile.Text) & """ file.", MsgBoxStyle.OKOnly + MsgBoxStyle.Information)

' Shared exit for a finished export and for Cancel. It only clears the references, because the
' streams are already closed on these paths.
CloseWin:
        frm = Nothing
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        dsf = Nothing
        ts = Nothing

        Exit Function

ExportToRes2DInvError:

        frm = Nothing
        ' Closes whichever streams are still referenced before reporting the error.
        If Not dsf Is Nothing Then dsf.Close()
        If Not ts Is Nothing Then ts.Close()
        dsf = Nothing
        ts = Nothing

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        MsgBox("Unexcepted Error!", CType(MsgBoxStyle.Critical, MsgBoxStyle))

    End Function

End Class
