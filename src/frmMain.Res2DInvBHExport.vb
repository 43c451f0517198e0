' Converts one or more tab-separated borehole profile files into a single cross-borehole inversion
' data file, after the user picks a method, an IP window and acceptance limits in a frmDataFilter
' dialog. Every source file is read three times. The first pass learns the header geometry, the IP
' window timings and the method codes present. The second counts the rows that pass the chosen
' filters, because the count is written before the data. The third writes those same rows. All
' passes skip the same 17-line header, and the row filter in the last two passes must stay
' identical or the declared count will not match the rows written.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class frmMain
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' FileNames needs at least one path; the first entry supplies the title and the default
  ''' destination name. Results reach the user only through the written file and message boxes.
  ''' </summary>
  Private Function ExportBHToRes2DInv(ByRef FileNames() As String)
    Dim BHFileTitle As String
    Dim StartDistance As Single
    Dim LastDistance As Single
    Dim BHSpacing As Single
    Dim extract As frmDataFilter
    Dim Datafile As Scripting.TextStream
    Dim Profile As Scripting.TextStream
    Dim ProfileCount As Short
    ' Holds up to ten IP window durations from the first file; WNDNumber counts the leading
    ' nonzero ones and drops to 0 if any later file disagrees.
    Dim Windows(9) As Single
    Dim WNDNumber As Short
    Dim Count As Integer
    Dim Min1 As Integer
    Dim Min2 As Integer
    Dim MinCnt As Integer
    Dim BHDensity As Integer
    Dim GoodData As Boolean
    Dim n As Short
    Dim X1, X2, Distance As Single
    Dim CurMin, CurMax, CurError As Single
    Dim VoltMin, VoltError As Single
    Dim IPMin, IPMax, IPError As Single
    Dim FieldParts() As String
    Dim Mean As Single
    Dim TempString As String
    Dim CurrentID As Single
    Dim ChargeabilitySum As Single

    extract = New frmDataFilter
    ' From here any runtime error, such as an index past a row's last field or a failed
    ' conversion, jumps to DErr.
    On Error GoTo DErr

    FSys = New Scripting.FileSystemObject
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
    extract.cboSourceFile.Items.Clear()
    extract.cboMethod.Items.Clear()
    For n = 0 To 9
      Windows(n) = 0
    Next n
    WNDNumber = 0
    Count = 0
    Dim x5 As Single
    Dim s1 As String
    Dim goodResults As Boolean
    For ProfileCount = 0 To UBound(FileNames)
      Profile = FSys.OpenTextFile(FileNames(ProfileCount))
      Profile.SkipLine() '* #Type of array
      Profile.SkipLine() 'Type
      Profile.SkipLine() '* #Cable type number of dipole data tracks
      Profile.SkipLine() 'CabNum
      Profile.SkipLine() '* #Array name
      Profile.SkipLine() 'Array name
      ' The seventh header line carries, in field 1, the spacing used as the first borehole's x
      ' position.
      FieldParts = Split(Profile.ReadLine, Chr(9))
      BHSpacing = Val(FieldParts(1))
      Profile.SkipLine() '* #Transmit pattern (0=Shared, 1=Dedicated)
      Profile.SkipLine() 'TxPattern
      FieldParts = Split(Profile.ReadLine, Chr(9))
      ' The tenth and eleventh header lines give Min1 and Min2; after this loop they and
      ' StartDistance hold the last file's values.
      Min1 = CInt(Val(FieldParts(1)))
      FieldParts = Split(Profile.ReadLine, Chr(9))
      Min2 = CInt(Val(FieldParts(1)))
      FieldParts = Split(Profile.ReadLine, Chr(9))
      StartDistance = Val(FieldParts(1))
      FieldParts = Split(Profile.ReadLine, Chr(9))
      ' The counting pass later replaces this interval with the smallest one over all files.
      Distance = Val(FieldParts(1))
      Profile.SkipLine() 'DIP
      FieldParts = Split(Profile.ReadLine, Chr(9))
      ' The first file defines the windows: values are taken until the first zero, e.g. fields
      ' 0.1, 0.2, 0, 0.4 give WNDNumber 2.
      If ProfileCount = LBound(FileNames) Then
        For n = 1 To UBound(FieldParts)
          Windows(n - 1) = Val(FieldParts(n))
          If Windows(n - 1) = 0 Then
            Exit For
          Else
            WNDNumber = WNDNumber + 1
          End If
        Next n
      Else
        For n = 1 To WNDNumber
          ' OrElse keeps a shorter window line from being indexed past its end; any mismatch turns
          ' IP export off for every file.
          If n > UBound(FieldParts) OrElse Windows(n - 1) <> CSng(Val(FieldParts(n))) Then
            WNDNumber = 0
          End If
        Next n
      End If
      ' The sixteenth header line must be blank; anything else is treated as a format error.
      s1 = Trim(Profile.ReadLine())
      If s1 <> "" Then
        GoTo DErr
      End If
      Profile.SkipLine() '* #Electrode 1 offset, measure station interval
      Do While Not Profile.AtEndOfStream
        FieldParts = Split(Profile.ReadLine, Chr(9))
        ' A row with fewer than 10 tab fields ends the data block, and any lines after it are
        ' ignored.
        If UBound(FieldParts) < 9 Then
          Exit Do
        End If
        Count = Count + 1
        goodResults = True
        ' Collects each distinct upper-cased method code from field 4, so the dialog lists every
        ' method found in any file.
        For n = 1 To extract.cboMethod.Items.Count
          If VB6.GetItemString(extract.cboMethod, n - 1) = UCase(Trim(FieldParts(4))) Then
            goodResults = False
            Exit For
          End If
        Next n
        If goodResults = True Then
          extract.cboMethod.Items.Add(UCase(Trim(FieldParts(4))))
        End If
      Loop
      Profile.Close()
      extract.cboSourceFile.Items.Add(FSys.GetBaseName(FileNames(ProfileCount)) & "  (Start=" & BHSpacing & "m, Length=" & LastDistance & "m, Dist=" & Distance & "m)")
      extract.cboSourceFile.SelectedIndex = 0
    Next ProfileCount
    extract.cboMethod.SelectedIndex = 0

    ' The default destination is the first file's path with its extension replaced by .dat; a path
    ' without a dot makes the Mid length negative and ends in DErr.
    TempString = Mid(FileNames(LBound(FileNames)), 1, InStrRev(FileNames(LBound(FileNames)), ".") - 1) & ".dat"
    extract.txtDestinationFile.Text = TempString
    For n = 0 To extract.cboMethod.Items.Count - 1
      ' ItemData keeps the numeric method ID that the row filters compare against, while the text
      ' is swapped for a readable name; an ID of 0 aborts the export.
      VB6.SetItemData(extract.cboMethod, n, GetRes2DInvMethodID(VB6.GetItemString(extract.cboMethod, n)))
      VB6.SetItemString(extract.cboMethod, n, GetMethodName(VB6.GetItemString(extract.cboMethod, n)))
      If VB6.GetItemData(extract.cboMethod, n) = 0 Then
        GoTo DErr
      End If
    Next
    extract.cboIPWindow.Items.Clear()
    ' Index 0 means no IP, so window n sits at index n, and rows read its value and error from
    ' fields 8+2n and 9+2n.
    extract.cboIPWindow.Items.Add("None")
    If WNDNumber > 0 Then
      For n = 1 To WNDNumber
        extract.cboIPWindow.Items.Add("IPW-" & CStr(n) & " (" & VB6.Format(Windows(n - 1), "###0.00") & " sec.)")
      Next n
      extract.cboIPWindow.Enabled = True
      extract.txtIPMin.Enabled = True
      extract.txtIPMax.Enabled = True
      extract.txtIPError.Enabled = True
    Else
      extract.cboIPWindow.Enabled = False
      extract.txtIPMin.Enabled = False
      extract.txtIPMax.Enabled = False
      extract.txtIPError.Enabled = False
    End If
    extract.cboIPWindow.SelectedIndex = 0
    ' The dialog is shown again until every numeric box parses or the user cancels.
    Do
      System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
      extract.txtBHDensity.Visible = True
      extract.txtBHDensity.Text = "6"
      extract.lblBHDensity.Visible = True
      extract.ShowDialog()
      If extract.ExitCode = frmDataFilter.eExitCodes.Cancel Then
        GoTo EndSub
      End If
      GoodData = True
      GoodData = GoodData And (extract.txtDestinationFile.Text <> "")
      GoodData = GoodData And IsNumeric(extract.txtCurrent.Text)
      GoodData = GoodData And IsNumeric(extract.txtVoltage.Text)
      GoodData = GoodData And IsNumeric(extract.txtResistivityMin.Text)
      GoodData = GoodData And IsNumeric(extract.txtResistivityMax.Text)
      GoodData = GoodData And IsNumeric(extract.txtResisitvityError.Text)
      GoodData = GoodData And IsNumeric(extract.txtIPMin.Text)
      GoodData = GoodData And IsNumeric(extract.txtIPMax.Text)
      GoodData = GoodData And IsNumeric(extract.txtIPError.Text)
      GoodData = GoodData And IsNumeric(extract.txtBHDensity.Text)
      If GoodData = True Then
        Exit Do
      Else
        MsgBox("Some invalid item! Check it.", MsgBoxStyle.Exclamation)
      End If
    Loop
    ' The resistivity min, max and error boxes feed CurMax, CurError and VoltError, which bound
    ' fields 8 and 9 in the row filter.
    CurMin = CSng(extract.txtCurrent.Text)
    VoltMin = CSng(extract.txtVoltage.Text)
    CurMax = CSng(extract.txtResistivityMin.Text)
    CurError = CSng(extract.txtResistivityMax.Text)
    VoltError = CSng(extract.txtResisitvityError.Text)
    IPMin = CSng(extract.txtIPMin.Text)
    IPMax = CSng(extract.txtIPMax.Text)
    IPError = CSng(extract.txtIPError.Text)
    ' Zero or negative minima become 1, the upper resistivity bound is kept at least the lower and
    ' below 99999.99, and IPMin stays within 0 to 99.99; IPMax is used as entered.
    If CurMin <= 0 Then
      CurMin = 1
    End If
    If VoltMin <= 0 Then
      VoltMin = 1
    End If
    If CurMax <= 0 Then
      CurMax = 1
    End If
    If CurError < CurMax Then
      CurError = CurMax
    End If
    If CurError >= 99999.99 Then
      CurError = 99999.98
    End If
    If IPMin < 0 Then
      IPMin = 0
    End If
    If IPMin > 99.99 Then
      IPMin = 99.99
    End If
    ' Electrodes per interval, clamped to 1 through 10; it sets the grid step Distance /
    ' BHDensity.
    BHDensity = CInt(Val(extract.txtBHDensity.Text))
    If BHDensity < 1 Then BHDensity = 1
    If BHDensity > 10 Then BHDensity = 10
    If WNDNumber > 0 And VoltMin < 50 Then MsgBox("Warning: Minimal measured potential is too low for IP measure!", MsgBoxStyle.Information)

    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

    Count = 0
    Dim k As Short
    Dim Distance2 As Single
    Dim NumberOfElectrodes As Integer
    Dim Separation As Boolean
    Dim Y1 As Single

    ' The data file declares its row count before the rows, so rows are filtered once here and
    ' again, identically, while writing.
    For ProfileCount = 0 To extract.cboSourceFile.Items.Count - 1
      Profile = FSys.OpenTextFile(FileNames(ProfileCount))
      ' Only the first file supplies the title, built from its type and array name lines.
      If ProfileCount = 0 Then
        Profile.SkipLine() '* #Type of array
        FieldParts = Split(Profile.ReadLine, Chr(9))
        BHFileTitle = Trim(FieldParts(1))
        Profile.SkipLine() '* #Cable type number of dipole data tracks
        Profile.SkipLine() 'CabNum
        Profile.SkipLine() '* #Array name
        FieldParts = Split(Profile.ReadLine, Chr(9))
        BHFileTitle = BHFileTitle & ", Profile #" & Trim(FieldParts(1))
        Profile.SkipLine()
        Profile.SkipLine() '* #Transmit pattern (0=Shared, 1=Dedicated)
        Profile.SkipLine() 'TxPattern
        Profile.SkipLine() 'MN1
        Profile.SkipLine() 'MN2
        Profile.SkipLine() 'ID2
        FieldParts = Split(Profile.ReadLine, Chr(9))
        Distance = Val(FieldParts(1))
        Profile.SkipLine() 'DIP
        Profile.SkipLine()
        Profile.SkipLine()
        Profile.SkipLine() '* #Electrode 1 offset, measure station interval
      Else
        Profile.SkipLine() '* #Type of array
        Profile.SkipLine() 'Type
        Profile.SkipLine() '* #Cable type number of dipole data tracks
        Profile.SkipLine() 'CabNum
        Profile.SkipLine() '* #Array name
        Profile.SkipLine() 'Array name
        FieldParts = Split(Profile.ReadLine, Chr(9))
        BHSpacing = Val(FieldParts(1))
        Profile.SkipLine() '* #Transmit pattern (0=Shared, 1=Dedicated)
        Profile.SkipLine() 'TxPattern
        Profile.SkipLine() 'MN1
        Profile.SkipLine() 'MN2
        Profile.SkipLine() 'ID2
        FieldParts = Split(Profile.ReadLine, Chr(9))
        ' Keeps the smallest interval across the files.
        Distance = CSng(IIf(Distance < Val(FieldParts(1)), Distance, Val(FieldParts(1))))
        Profile.SkipLine() 'DIP
        Profile.SkipLine()
        Profile.SkipLine()
        Profile.SkipLine() '* #Electrode 1 offset, measure station interval
      End If

      Do While Not Profile.AtEndOfStream
        FieldParts = Split(Profile.ReadLine, Chr(9))
        If UBound(FieldParts) < 9 Then
          Exit Do
        End If
        GoodData = True
        ' A row passes only if its method ID matches the chosen one, fields 5 and 6 reach the
        ' current and voltage minima, field 8 lies in the resistivity range and field 9 is within
        ' its error limit. With an IP window selected, its value and error fields are checked too,
        ' and a row lacking them raises an index error.
        GoodData = GoodData And (VB6.GetItemData(extract.cboMethod, extract.cboMethod.SelectedIndex) = GetRes2DInvMethodID(UCase(Trim(FieldParts(4)))))
        GoodData = GoodData And (Val(FieldParts(5)) >= CurMin)
        GoodData = GoodData And (Val(FieldParts(6)) >= VoltMin)
        CurrentID = Val(FieldParts(8))
        GoodData = GoodData And ((CurrentID >= CurMax) And (CurrentID <= CurError))
        GoodData = GoodData And (Val(FieldParts(9)) <= VoltError)
        If extract.cboIPWindow.SelectedIndex > 0 Then
          ChargeabilitySum = Val(FieldParts(8 + 2 * extract.cboIPWindow.SelectedIndex))
          GoodData = GoodData And ((ChargeabilitySum >= IPMin) And (ChargeabilitySum <= IPMax))
          GoodData = GoodData And (Val(FieldParts(9 + 2 * extract.cboIPWindow.SelectedIndex)) <= IPError)
        End If
        If GoodData = True Then
          Count = Count + 1
        End If
      Loop
      Profile.Close()
    Next ProfileCount

    ' Mode 2 with create set to True opens the file for writing, replacing any existing content.
    Datafile = FSys.OpenTextFile(extract.txtDestinationFile.Text, 2, True, 0)
    Datafile.WriteLine(BHFileTitle)
    Datafile.WriteLine(toDot(Distance))
    Datafile.WriteLine(CStr(12))
    Datafile.WriteLine(CStr(Count))
    Datafile.WriteLine(CStr(2))
    If extract.cboIPWindow.SelectedIndex = 0 Then
      Datafile.WriteLine(CStr(0))
    Else
      Datafile.WriteLine(CStr(1))
      Datafile.WriteLine("Chargeability")
      Datafile.WriteLine("msec")
      ' The delay is 0.02 plus the durations of all windows before the chosen one, followed by the
      ' chosen window's duration; e.g. windows 0.1, 0.2, 0.3 with window 3 selected give 0.32 and
      ' 0.3.
      Mean = 0.02
      For n = 0 To extract.cboIPWindow.SelectedIndex - 2
        Mean = Mean + Windows(n)
      Next n
      Datafile.WriteLine(Trim(Str(Mean)))
      Datafile.WriteLine(Trim(Str(Windows(extract.cboIPWindow.SelectedIndex - 1))))
    End If
    Datafile.WriteLine("Surface electrodes")
    ' The surface grid runs from -Distance to (round(StartDistance/Distance)+1)*Distance in steps
    ' of Distance/BHDensity. E.g. StartDistance 10, Distance 2 and density 6 give 43 points from
    ' -2 to 12. StartDistance 9 rounds 4.5 to 4, giving 37 points plus one extra point at 13.
    NumberOfElectrodes = CInt((Math.Round(StartDistance / Distance) + 2) * BHDensity + 1)
    If NumberOfElectrodes < 7 Then
      NumberOfElectrodes = 7
    End If
    Separation = False
    ' A non-integer ratio adds one to the declared count: the point at Distance2, written after
    ' the grid, which always ends before it.
    If Math.Round(StartDistance / Distance) <> (StartDistance / Distance) Then
      Separation = True
      Datafile.WriteLine(CStr(NumberOfElectrodes + 1))
    Else
      Datafile.WriteLine(CStr(NumberOfElectrodes))
    End If
    Distance2 = 2 * Distance + StartDistance
    ' Should the grid pass Distance2, the check inserts it in order; otherwise it is appended
    ' after the loop.
    For k = -BHDensity To NumberOfElectrodes - BHDensity - 1
      Y1 = k * Distance / BHDensity
      If (Separation = True) AndAlso (Y1 > Distance2) Then
        Datafile.WriteLine("" & toDot(Distance2) & ", 0.0")
        Separation = False
      End If
      Datafile.WriteLine("" & toDot(Y1) & ", 0.0")
    Next
    If Separation = True Then Datafile.WriteLine("" & toDot(Distance2) & ", 0.0")
    ' Each borehole gets (max(Min1, Min2) - 1) * BHDensity electrodes at depths k * Distance /
    ' BHDensity; e.g. Min1 11, Min2 9, Distance 2 and density 6 give 60 electrodes from 1/3 to 20.
    If Min1 > Min2 Then
      MinCnt = Min1
    Else
      MinCnt = Min2
    End If
    MinCnt = MinCnt - 1
    Datafile.WriteLine("Borehole 1 electrodes")
    X1 = 0 + BHSpacing
    Datafile.WriteLine(CStr(MinCnt * BHDensity))
    For k = 1 To MinCnt * BHDensity
      Y1 = k * Distance / BHDensity
      Datafile.WriteLine("" & toDot(X1) & ", " & toDot(Y1))
    Next
    Datafile.WriteLine("Borehole 2 electrodes")
    ' The second borehole sits StartDistance plus another BHSpacing beyond the first, which is at
    ' BHSpacing.
    X2 = X1 + StartDistance + BHSpacing
    Datafile.WriteLine(CStr(MinCnt * BHDensity))
    For k = 1 To MinCnt * BHDensity
      Y1 = k * Distance / BHDensity
      Datafile.WriteLine("" & toDot(X2) & ", " & toDot(Y1))
    Next

    Datafile.WriteLine("Measured data")

    ' Writing pass; its filter must match the counting pass exactly.
    For ProfileCount = 0 To extract.cboSourceFile.Items.Count - 1
      ' Opened for reading as ASCII, without creating a missing file.
      Profile = FSys.OpenTextFile(FileNames(ProfileCount), Scripting.IOMode.ForReading, False, Scripting.Tristate.TristateFalse)
      Profile.SkipLine() '* #Type of array
      Profile.SkipLine() 'Type
      Profile.SkipLine() '* #Cable type number of dipole data tracks
      Profile.SkipLine() 'CabNum
      Profile.SkipLine() '* #Array name
      Profile.SkipLine() 'Array name
      FieldParts = Split(Profile.ReadLine(), Chr(9))
      BHSpacing = Val(FieldParts(1))
      Profile.SkipLine() '* #Transmit pattern (0=Shared, 1=Dedicated)
      Profile.SkipLine() 'TxPattern
      Profile.SkipLine() 'MN1
      Profile.SkipLine() 'MN2
      Profile.SkipLine() 'ID2
      Profile.SkipLine() 'ID1
      Profile.SkipLine() 'DIP
      Profile.SkipLine()
      Profile.SkipLine()
      Profile.SkipLine() '* #Electrode 1 offset, measure station interval

      Do While Not Profile.AtEndOfStream
        FieldParts = Split(Profile.ReadLine, Chr(9))
        If UBound(FieldParts) < 9 Then
          Exit Do
        End If
        GoodData = True
        GoodData = GoodData And (VB6.GetItemData(extract.cboMethod, extract.cboMethod.SelectedIndex) = GetRes2DInvMethodID(UCase(Trim(FieldParts(4)))))
        GoodData = GoodData And (Val(FieldParts(5)) >= CurMin)
        GoodData = GoodData And (Val(FieldParts(6)) >= VoltMin)
        CurrentID = Val(FieldParts(8))
        GoodData = GoodData And ((CurrentID >= CurMax) And (CurrentID <= CurError))
        GoodData = GoodData And (Val(FieldParts(9)) <= VoltError)
        If extract.cboIPWindow.SelectedIndex > 0 Then
          ChargeabilitySum = Val(FieldParts(8 + 2 * extract.cboIPWindow.SelectedIndex))
          GoodData = GoodData And ((ChargeabilitySum >= IPMin) And (ChargeabilitySum <= IPMax))
          GoodData = GoodData And (Val(FieldParts(9 + 2 * extract.cboIPWindow.SelectedIndex)) <= IPError)
        End If
        If GoodData = True Then
          ' Each row starts with 4, then the x and depth of four electrodes taken from fields 0 to
          ' 3, alternating borehole 1 and borehole 2.
          Datafile.Write("4" & Chr(9))

          ' Borehole 1 numbers count down from Min1 - 1 and borehole 2 numbers count up from Min1;
          ' e.g. with Min1 11 and Distance 2, field 0 = 3 gives depth 14 and field 1 = 14 gives 6.
          x5 = (Min1 - 1 - Val(FieldParts(0))) * Distance
          Datafile.Write(Trim(Str(X1)) & Chr(9))
          Datafile.Write(Trim(Str(x5)) & Chr(9))

          x5 = (Val(FieldParts(1)) - Min1) * Distance
          Datafile.Write(Trim(Str(X2)) & Chr(9))
          Datafile.Write(Trim(Str(x5)) & Chr(9))

          x5 = (Min1 - 1 - Val(FieldParts(2))) * Distance
          Datafile.Write(Trim(Str(X1)) & Chr(9))
          Datafile.Write(Trim(Str(x5)) & Chr(9))

          x5 = (Val(FieldParts(3)) - Min1) * Distance
          Datafile.Write(Trim(Str(X2)) & Chr(9))
          Datafile.Write(Trim(Str(x5)) & Chr(9))

          ' The apparent value is the absolute field 8; the selected window's IP value follows,
          ' scaled by 10.
          Datafile.Write(Trim(Str(Math.Abs(Val(FieldParts(8))))))
          If extract.cboIPWindow.SelectedIndex > 0 Then
            '                        -- rho             --- chrg
            Datafile.Write(Chr(9) & Str(10 * Val(FieldParts(8 + 2 * extract.cboIPWindow.SelectedIndex))))
          End If
          Datafile.WriteLine("")
        End If
      Loop
      Profile.Close()
    Next ProfileCount

    ' Five zero lines close the file after the data.
    Datafile.WriteLine(CStr(0))
    Datafile.WriteLine(CStr(0))
    Datafile.WriteLine(CStr(0))
    Datafile.WriteLine(CStr(0))
    Datafile.WriteLine(CStr(0))

    Datafile.Close()

    ' Count is the counting pass's total, which matches the rows written.
    MsgBox("Exported " & CStr(Count) & " points into """ & FSys.GetFileName(extract.txtDestinationFile.Text) & """ file.", MsgBoxStyle.Information)

' Normal exit, also reached on cancel; the source streams are already closed here.
EndSub:
    extract = Nothing
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    Profile = Nothing
    Datafile = Nothing
    Exit Function
' Any error lands here: open streams are closed, leaving any partly written destination file in
' place, and a generic message is shown.
DErr:
    extract = Nothing
    If Not Profile Is Nothing Then Profile.Close()
    If Not Datafile Is Nothing Then Datafile.Close()
    Profile = Nothing
    Datafile = Nothing
    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    MsgBox("Unexcepted Error!", MsgBoxStyle.Critical)
  End Function

End Class
