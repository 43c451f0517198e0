''' <summary>
''' Exports to Surfer, IPI2Win, IX1D, Res2DInv and Res3DInv, run from the main window on survey
''' files laid out as the export code reads them.
''' </summary>
Public Class ExportTests

    ''' <summary>
    ''' Project folder P inside a fresh export folder. Seed gets the folder above it, and every
    ''' helper writes its survey files into P.
    ''' </summary>
    Private ReadOnly Folder As String

    Public Sub New()
        Folder = NewFolder("export") & "/P"
        Directory.CreateDirectory(Folder)
        Seed(Path.GetDirectoryName(Folder))
    End Sub

    Private Sub Sp(ByVal Name As String, ByVal ParamArray Rows() As String)
        ' Writes an SP file with five header fields, a blank line, the column row, then Rows as
        ' given.
        WriteFile(Folder & "/" & Name & ".sp", {"TYPE:|SP", "LOCALITY:|Hill", "OPERATOR:|Jan", "DATE:|2026-01-02", "NOTE:|sp", "", "Profile|Station|Voltage|St-dev"}.Concat(Rows).ToArray())
    End Sub

    Private Sub Ves(ByVal Name As String, ByVal Arr As String)
        ' Writes a VES file with three readings. The first two share station 12.3 and form one
        ' sounding at AB/2 3 and 6; the third, at station 10, forms a second sounding, so
        ' per-sounding exports write two files for each component.
        WriteFile(Folder & "/" & Name & ".ves", "TYPE:|VES", "LOCALITY:|Hill", "OPERATOR:|Jan", "NOTE:|ves", "DATE:|2026-01-02", "PROFILE:|1", "ARRAY:|" & Arr, "SPACING:|1", "IP:|0.1|0.2", "",
                  "X|Y|C1|C2|P1|P2|I|U|SP|Res|Dev|IP1|IP1dev|IP2|IP2dev",
                  "0|12.3|-3|3|-1|1|100|50|0|40|1|5|1|6|1",
                  "0|12.3|-6|6|-1|1|100|20|0|45|1|7|1|8|1",
                  "0|10|-3|3|-1|1|100|50|0|55|1|9|1|10|1")
    End Sub

    ''' <summary>
    ''' 2D multi-electrode file: start 10 m, spacing 2 m, IP windows 0.1 and 0.2 s; rows are
    ''' electrodes, method, current, voltage, -, resistivity, its error, then IP value and error.
    ''' </summary>
    Private Sub Dm2(ByVal Name As String, ByVal IP As String, ByVal ParamArray Rows() As String)
        ' Dashes fill the header lines the tests leave unset, keeping START, LENGTH, DIST and IP
        ' at their line positions. IP goes in as given, so "0" gives no window and "0.1|0.2|0"
        ' gives two.
        WriteFile(Folder & "/" & Name & ".2dm", {"TYPE:|2DM", "LOCALITY:|Field", "OPERATOR:|Jan", "NOTE:|2d", "DATE:|2026-01-02", "PROFILE:|7", "START:|10", "-", "-", "LENGTH:|50", "DIST:|2", "-", "-", "-", "-", "IP:|" & IP, "", "A|B|M|N|Method|I|U|-|Res|Err|IP1|E1|IP2|E2"}.Concat(Rows).ToArray())
    End Sub

    ''' <summary>
    ''' Three dipole-dipole rows and one Wenner Alpha row. The third row has a current of 0.5 and an
    ''' IP2 of 50, which the filter tests rely on.
    ''' </summary>
    Private Shared ReadOnly DmRows() As String = {"0|1|2|3|DD|100|200|0|50.5|1|5|1|6|1", "1|2|3|4|DD|100|200|0|60|1|7|1|8|1", "0|1|3|4|DD|0.5|200|0|70|1|9|1|50|1", "0|1|2|3|WA|100|200|0|80|1|9|1|10|1"}

    Private Function Lines(ByVal Name As String) As String()
        Return File.ReadAllLines(Folder & "/" & Name)
    End Function

    ''' <summary>
    ''' Selects the files in project P, then Script runs.
    ''' </summary>
    Private Sub Export(ByVal Files() As String, ByVal Script As Action(Of Form))
        Run(Sub(Main)
                ChooseNode(Main, "P")
                SelectFiles(Main, Files)
                Script(Main)
            End Sub)
    End Sub

    Private Shared Sub SetText(ByVal f As Form, ByVal Name As String, ByVal Value As String)
        Find(Of TextBox)(f, Name).Text = Value
    End Sub

    <Fact>
    Public Sub SurferWritesSpRpAndVesFilesAndListsThem()
        Sp("S1", "0|0|12.5|0.1", "0|5| 13 |0.2|extra")
        Sp("S2", "0|0|1|0.1")
        Directory.CreateDirectory(Folder & "/S2.srf.dat")
        WriteFile(Folder & "/R1.rp", "TYPE:|RP", "LOCALITY:|Hill", "-", "-", "-", "-", "-", "-", "-", "IP:|0.1|0.2", "", "header", "0|0|100|200|1|50|0.5|5|0.1|6|0.2|x")
        Ves("V1", "WS")
        ' an output that cannot be opened for writing ends that file only
        Expect(Click("OK", "File format error: " & Folder & "/S2.sp"))
        Expect(Click("Ok"))
        Export({"S1", "S2", "R1", "V1"}, Sub(Main) Press(Main, "btnSurfer"))
        ' The padded voltage " 13 " comes out as 13, and the row's extra column is dropped.
        Assert.Equal({"Profile" & vbTab & "Station" & vbTab & "Voltage" & vbTab & "St-dev", "0" & vbTab & "0" & vbTab & "12.5" & vbTab & "0.1", "0" & vbTab & "5" & vbTab & "13" & vbTab & "0.2"}, Lines("S1.srf.dat"))
        ' The RP row's trailing x is written as an empty last field.
        Assert.Equal({"Profile|Station|Current|Voltage|SP|AppRes|St-dev|IP1|IP1-dev|IP2|IP2-dev", "0|0|100|200|1|50|0.5|5|0.1|6|0.2|"}, Lines("R1.srf.dat").Select(Function(l) l.Replace(vbTab, "|")))
        Assert.Equal("Profile|Station|C1|C2|P1|P2|Current|Voltage|SP|AppRes|St-dev|IP1|IP1-dev|IP2|IP2-dev", Lines("V1.srf.dat")(0).Replace(vbTab, "|"))
        Assert.Equal("0|10|-3|3|-1|1|100|50|0|55|1|9|1|10|1|", Lines("V1.srf.dat")(3).Replace(vbTab, "|"))
        ' The output is the header plus the three readings; row 3 is the reading at station 10.
        Assert.Equal(4, Lines("V1.srf.dat").Length)
        ' S2 is not checked for, since its output could not be written.
        For Each Written As String In {"S1.srf.dat", "R1.srf.dat", "V1.srf.dat", "Done."}
            Assert.Contains(Written, Said(1))
        Next
    End Sub

    <Fact>
    Public Sub IPI2WinWritesAFilePerSoundingAndIpComponent()
        Ves("V1", "WS")
        Expect(Click("Ok"))
        Export({"V1"}, Sub(Main) Press(Main, "btnIPI2Win"))
        ' The first sounding holds a title from locality and date, then profile and station, the
        ' reading count 2, and AB/2 with resistivity per row: 3 with 40 and 6 with 45.
        Assert.Equal({"Hill, 2026-01-02", "Profile:|0|Station:|12.3", "2", "3|40", "6|45", "0.0 0.0"}, Lines("V1.ves1.sdg").Select(Function(l) l.Replace(vbTab, "|")))
        Assert.Equal({"-2", "3|55|10", "0.0 0.0"}, Lines("V1.ves2.ip2.sdg").Skip(2).Select(Function(l) l.Replace(vbTab, "|")))
        ' Two soundings times three outputs each (resistivity, IP1 and IP2) give six files.
        Assert.Equal(6, Directory.GetFiles(Folder, "*.sdg").Length)
        Assert.Contains("V1.ves2.ip1.sdg", Said(0))
    End Sub

    <Fact>
    Public Sub IX1DWritesAFilePerSoundingAndIpComponent()
        Ves("V1", "WS")
        Expect(Click("Ok"))
        ' In the expected row 3|2|40|5, AB/2 is 3, MN is 2 (from P1 at −1 to P2 at 1), resistivity
        ' is 40 and the IP1 value is 5.
        Export({"V1"}, Sub(Main) Press(Main, "btnIx1D"))
        ' Wenner-Schlumberger rows carry the potential electrode spacing too
        Assert.Equal({"Hill, 2026-01-02", "Profile:|0|Station:|12.3", "3|2|40|5", "6|2|45|7", "0.0 0.0"}, Lines("V1.ves1.ip1.dat").Select(Function(l) l.Replace(vbTab, "|")))
        ' Six files again: two soundings, each with a resistivity output and two IP outputs.
        Assert.Equal(6, Directory.GetFiles(Folder, "*.dat").Length)
        Assert.Contains("Export into IX1D format:", Said(0))
    End Sub

    <Fact>
    Public Sub Res2DInvWrites2DMReadingsOfTheChosenMethod()
        Dm2("L1", "0", DmRows)
        Expect(Filter(Sub(f) Assert.Equal({"Dipole-Dipole", "Wenner Alpha"}, Find(Of ComboBox)(f, "cboMethod").Items.Cast(Of Object)().Select(Function(i) i.ToString()))))
        ' Only the three dipole-dipole rows are written: the Wenner Alpha row is left out, while
        ' the 0.5 A row passes the default filter.
        Expect(Click("OK", "Exported 3 points into ""L1.dat"" file."))
        Export({"L1"}, Sub(Main) Press(Main, "btnRes2DInv"))
        ' Positions come out as START + DIST × (A + 1): the rows with A at 0 give 10 + 2 × 1 = 12,
        ' and the row with A at 1 gives 10 + 2 × 2 = 14. The header's 2.0 is the spacing.
        Assert.Equal({"Field, Profile #7", "2.0", "3", "3", "0", "0", "12|2|2|50.5", "14|2|2|60", "12|2|3|70", "0", "0", "0", "0", "0"}, Lines("L1.dat").Select(Function(l) l.Replace(vbTab, "|")))
    End Sub

    <Fact>
    Public Sub Res2DInvWritesUDSAsGeneralArray()
        ' Only U1's first row reaches the output, beside U2's single row, for 2 points. U1's other
        ' rows carry a negative resistivity, a missing error column, and a repeat of the first
        ' row's electrodes.
        WriteFile(Folder & "/U1.uds", "TYPE:|UDS", "LOCALITY:|Valley", "-", "-", "-", "PROFILE:|3", "START:|5", "PROF:|20", "-", "LENGTH:|40", "DIST:|2", "-", "-", "IP:|0", "", "header",
                  "0|1|2|3|GEN|100|200|0|50|1", "4|5|6|7|GEN|100|200|0|-70|1", "8|9|10|11|GEN|100|200|0|60", "0|1|2|3|GEN|100|200|0|70|1")
        WriteFile(Folder & "/U2.uds", "TYPE:|UDS", "LOCALITY:|Valley", "-", "-", "-", "PROFILE:|4", "START:|0", "PROF:|21", "-", "LENGTH:|30", "DIST:|3", "-", "-", "IP:|0", "", "header",
                  "0|1|2|3|GEN|100|200|0|60|1")
        Expect(Filter(Nothing))
        Expect(Click("OK", "Exported 2 points"))
        ' U1 electrodes 0 to 3, from start 5 in 2 m steps, sit at 5, 7, 9 and 11, each with 20
        ' from PROF. U2's, from 0 in 3 m steps, sit at 0, 3, 6 and 9 with 21.
        Export({"U1", "U2"}, Sub(Main) ClickMenu(Main, "Data", "Export", "Res2DInv / Res3DInv"))
        ' the header has the smallest spacing, each file's positions its own
        Assert.Equal({"Valley, Profile #3", "2.0", "11", "0", "Type of measurement (0=app. resistivity,1=resistance)", "0", "2", "2", "0", "4|5|20|7|20|9|20|11|20|50", "4|0|21|3|21|6|21|9|21|60", "0", "0", "0", "0", "0"}, Lines("U1.dat").Select(Function(l) l.Replace(vbTab, "|")))
    End Sub

    <Fact>
    Public Sub Res2DInvWritesBHSWithBoreholeElectrodes()
        ' B1 has borehole spacing 1 and start 4; B2 has spacing 0 and start 4.5. Each file is
        ' exported in its own run, so a filter answer and a result message are queued per file, in
        ' run order.
        For Each Name As String In {"B1", "B2"}
            WriteFile(Folder & "/" & Name & ".bhs", "TYPE:|BHS", "LOCALITY:|Well", "-", "-", "-", "PROFILE:|4", "BHSPACING:|" & If(Name = "B1", "1", "0"), "-", "-", "MIN1:|5", "MIN2:|5", "START:|" & If(Name = "B1", "4", "4.5"), "DIST:|1", "DIP:|0", "IP:|0", "", "header",
                      "0|1|2|3|DD|100|200|0|50|1")
            Expect(Filter(Sub(f) SetText(f, "txtBHDensity", "1")))
            Expect(Click("OK", "Exported 1 points"))
        Next
        Export({"B1"}, Sub(Main)
                           Press(Main, "btnRes2DInv")
                           SelectFiles(Main, "B2")
                           Press(Main, "btnRes2DInv")
                       End Sub)
        Dim Written As String() = Lines("B1.dat")
        Assert.Equal({"Well, Profile #4", "1.0", "12", "1", "2", "0", "Surface electrodes", "7"}, Written.Take(8))
        Assert.Equal({"Borehole 1 electrodes", "4", "1.0, 1.0"}, Written.Skip(15).Take(3))
        Assert.Equal({"Borehole 2 electrodes", "4", "6.0, 1.0"}, Written.Skip(21).Take(3))
        Assert.Equal({"Measured data", "4|1|4|6|-4|1|2|6|-2|50", "0"}, Written.Skip(27).Take(3).Select(Function(l) l.Replace(vbTab, "|")))
        ' 4.5 m between the holes: one surface electrode more, after the others
        Assert.Equal({"8", "5.0, 0.0", "6.5, 0.0", "Borehole 1 electrodes"}, Lines("B2.dat").Skip(7).Where(Function(l, i) i = 0 Or i > 6).Take(4))
    End Sub

    <Fact>
    Public Sub Res2DInvWritesBSSAndClampsTheElectrodeDensity()
        ' The two rows differ only in their error, 1 and 9, so the error limit of 5 set below
        ' leaves 1 point.
        WriteFile(Folder & "/C1.bss", "TYPE:|BSS", "LOCALITY:|Pit", "-", "-", "-", "PROFILE:|2", "OFFSET:|2", "-", "-", "ELECTRODES:|5", "BHDIST:|4", "DIST:|1", "-", "IP:|0", "", "header",
                  "0|1|2|3|DD|100|200|0|50|1", "0|1|2|3|DD|100|200|0|50|9")
        Expect(Filter(Sub(f)
                          SetText(f, "txtBHDensity", "20")
                          SetText(f, "txtResisitvityError", "5")
                      End Sub))
        Expect(Click("OK", "Exported 1 points"))
        Export({"C1"}, Sub(Main) Press(Main, "btnRes2DInv"))
        Dim Written As String() = Lines("C1.dat")
        ' density 20 counts as 10: (4 + 2) * 10 + 1 surface and (5 - 1) * 10 borehole electrodes
        Assert.Equal({"Pit, Profile #2", "1.0", "12", "1", "2", "0", "Surface electrodes", "61", "-1.0, 0.0"}, Written.Take(9))
        ' Index 69 is the borehole heading: the nine lines taken above run up to the first surface
        ' electrode at index 8, and its 61 electrode lines fill indexes 8 to 68.
        Assert.Equal({"Borehole 1 electrodes", "40"}, Written.Skip(69).Take(2))
        ' the hole is at the offset, both potential electrodes are shifted by it
        Assert.Equal({"Measured data", "4|2|4|-1|0|2|2|1|0|50", "0"}, Written.Skip(153).Take(3).Select(Function(l) l.Replace(vbTab, "|")))
    End Sub

    Private Sub Dm3(ByVal Name As String)
        ' Grid 9 has its origin at 100, 200. X 4 m at DX 2 and Y 2 m at DY 1 give 3 electrodes per
        ' line and 3 lines. The second row's IP1 of 500 is far above the first row's 5.
        WriteFile(Folder & "/" & Name & ".3dm", "TYPE:|3DM", "LOCALITY:|Plot", "-", "-", "-", "GRID:|9", "X0:|100", "Y0:|200", "-", "X:|4", "Y:|2", "DX:|2", "DY:|1", "-", "-", "-", "-", "IP:|0.1|0.2|0", "", "header",
                  "0|1|2|3|WA|100|200|0|50|1|5|1|6|1", "3|4|5|6|WA|100|200|0|60|1|500|1|7|1")
    End Sub

    <Fact>
    Public Sub Res3DInvWritesTheGridWithAndWithoutAnIpWindow()
        Dm3("G1")
        Dm3("G2")
        Expect(Filter(Sub(f)
                          ' Index 1 picks the first IP window. With IP maximum 100, each file's
                          ' first row passes (IP1 5, written as 50) but not its second, whose IP1
                          ' is 500, so G1 and G2 together give 2 points.
                          Find(Of ComboBox)(f, "cboIPWindow").SelectedIndex = 1
                          SetText(f, "txtIPMax", "100")
                          SetText(f, "txtVoltage", "100")
                      End Sub))
        Expect(Click("OK", "Exported 2 points into ""G1.dat"" file."))
        ' IP windows with a low minimal voltage only warn
        Expect(Filter(Nothing))
        Expect(Click("OK", "Warning: Minimal measured potential is too low for IP measure!"))
        Expect(Click("OK", "Exported 2 points"))
        Export({"G1", "G2"}, Sub(Main)
                           Press(Main, "btnRes3DInv")
                           ' The header's 3 and 3 are the electrode grid, and .02 and .1 are the
                           ' first window's start and length. Electrodes 0 to 3 sit at (100,200),
                           ' (102,200), (104,200) and (104,201).
                           Assert.Equal({"Plot, Grid #9", "3", "3", "2", "1", "1", "2", "IP present", "Chargeability", "msec", ".02", ".1", "100|200|102|200|104|200|104|201|50| 50", "100|200|102|200|104|200|104|201|50| 50", "0"}, Lines("G1.dat").Take(15).Select(Function(l) l.Replace(vbTab, "|")))
                           SelectFiles(Main, "G1")
                           ClickMenu(Main, "Data", "Export", "Res2DInv / Res3DInv")
                       End Sub)
        ' Electrodes are numbered back and forth: 3 to 5 run from x 104 down to 100 on y 201, and
        ' 6 starts y 202 at x 100.
        Assert.Equal({"1", "2", "100|200|102|200|104|200|104|201|50", "104|201|102|201|100|201|100|202|60", "0"}, Lines("G1.dat").Skip(5).Take(5).Select(Function(l) l.Replace(vbTab, "|")))
    End Sub

    <Fact>
    Public Sub FilterLimitsDropReadingsAndAreClamped()
        Dm2("L1", "0", DmRows)
        ' A current minimum of 1 drops the 0.5 A row and a resistivity maximum of 55 drops 60 and
        ' 70, which leaves 50.5.
        Expect(Filter(Sub(f)
                          SetText(f, "txtCurrent", "1")
                          SetText(f, "txtResistivityMax", "55")
                      End Sub))
        Expect(Click("OK", "Exported 1 points"))
        ' a maximum below the minimum is raised to it; negative limits are clamped
        Expect(Filter(Sub(f)
                          SetText(f, "txtResistivityMin", "60")
                          SetText(f, "txtResistivityMax", "10")
                          SetText(f, "txtVoltage", "-5")
                      End Sub))
        ' A minimum of 60 with a maximum of 10 becomes 60 to 60, so only the row with 60 remains;
        ' a voltage of −5 counts as 0.
        Expect(Click("OK", "Exported 1 points"))
        Export({"L1"}, Sub(Main)
                           Press(Main, "btnRes2DInv")
                           ' Index 6 is the first data row, after the six header lines.
                           Assert.Equal("12|2|2|50.5", Lines("L1.dat")(6).Replace(vbTab, "|"))
                           Press(Main, "btnRes2DInv")
                       End Sub)
        Assert.Equal({"1", "0", "0", "14|2|2|60", "0"}, Lines("L1.dat").Skip(3).Take(5).Select(Function(l) l.Replace(vbTab, "|")))
    End Sub

    <Fact>
    Public Sub IpWindowSetsStartTimeColumnAndLimits()
        Dm2("L1", "0.1|0.2|0", DmRows)
        Expect(Filter(Sub(f)
                          ' Index 2 picks the second window, IP2. Rows 1 and 2 have 6 and 8,
                          ' written as 60 and 80, while row 3's 50 is over the maximum of 20.
                          Find(Of ComboBox)(f, "cboIPWindow").SelectedIndex = 2
                          SetText(f, "txtIPMax", "20")
                          SetText(f, "txtVoltage", "100")
                      End Sub))
        Expect(Click("OK", "Exported 2 points"))
        Export({"L1"}, Sub(Main) Press(Main, "btnRes2DInv"))
        ' window 2 starts after 0.02 s and window 1, lasts 0.2 s and is column 12, written times ten
        Assert.Equal({"2", "0", "1", "Chargeability", "msec", ".12", ".2", "12|2|2|50.5| 60", "14|2|2|60| 80", "0"}, Lines("L1.dat").Skip(3).Take(10).Select(Function(l) l.Replace(vbTab, "|")))
    End Sub

    <Fact>
    Public Sub FilesWithTheSameIpWindowsAreMergedWithIpOthersWithout()
        Dm2("L1", "0.1|0.2|0", DmRows(0))
        Dm2("L2", "0.1|0.2|0", DmRows(1))
        ' L2's spacing becomes 4, so its row with A at 1 lands at 10 + 4 × 2 = 18 and carries 4 as
        ' its spacing in the merged file.
        File.WriteAllText(Folder & "/L2.2dm", File.ReadAllText(Folder & "/L2.2dm").Replace("DIST:" & vbTab & "2", "DIST:" & vbTab & "4"))
        ' L3 has a single, different IP window, so it does not share windows with L1.
        Dm2("L3", "0.3", DmRows(1))
        Expect(Filter(Sub(f)
                          ' L1 and L2 share both windows; index 1 picks IP1, written as 50 and 70.
                          Assert.Equal(3, Find(Of ComboBox)(f, "cboIPWindow").Items.Count)
                          Find(Of ComboBox)(f, "cboIPWindow").SelectedIndex = 1
                          SetText(f, "txtVoltage", "100")
                      End Sub))
        Expect(Click("OK", "Exported 2 points"))
        Expect(Filter(Sub(f)
                          ' With L1 and L3 the windows differ, so the IP choice is disabled and
                          ' both rows are written without IP.
                          Assert.False(Find(Of ComboBox)(f, "cboIPWindow").Enabled)
                          Assert.Equal(2, Find(Of ComboBox)(f, "cboSourceFile").Items.Count)
                      End Sub))
        Expect(Click("OK", "Exported 2 points"))
        Export({"L1", "L2"}, Sub(Main)
                                 Press(Main, "btnRes2DInv")
                                 Assert.Equal({"2", "0", "1", "Chargeability", "msec", ".02", ".1", "12|2|2|50.5| 50", "18|4|2|60| 70", "0"}, Lines("L1.dat").Skip(3).Take(10).Select(Function(l) l.Replace(vbTab, "|")))
                                 SelectFiles(Main, "L1", "L3")
                                 Press(Main, "btnRes2DInv")
                             End Sub)
        Assert.Equal({"2", "0", "0", "12|2|2|50.5", "14|2|2|60", "0"}, Lines("L1.dat").Skip(3).Take(6).Select(Function(l) l.Replace(vbTab, "|")))
    End Sub

    <Fact>
    Public Sub InvalidFilterValueAsksAgainAndCancelWritesNothing()
        Dm2("L1", "0.1|0.2|0", DmRows)
        ' A non-numeric current is rejected with a message, and the Cancel that follows ends the
        ' export without writing L1.dat.
        Expect(Filter(Sub(f) SetText(f, "txtCurrent", "abc")))
        Expect(Click("OK", "No valid item! Check it."))
        Expect(Click("Cancel"))
        Export({"L1"}, Sub(Main) Press(Main, "btnRes2DInv"))
        Assert.False(File.Exists(Folder & "/L1.dat"))
    End Sub

    <Fact>
    Public Sub MalformedFilesEndInTheirErrorMessages()
        ' Each file is broken in a different way, and each export ends in its own message, in this
        ' order. S1's row lacks the St-dev column, L1's blank line after the header gets an x, and
        ' V1 uses an array that IPI2Win rejects.
        Sp("S1", "0|0|12.5")
        Dm2("L1", "0.1|0", DmRows)
        File.WriteAllText(Folder & "/L1.2dm", File.ReadAllText(Folder & "/L1.2dm").Replace(vbCrLf & vbCrLf, vbCrLf & "x" & vbCrLf))
        Ves("V1", "WG")
        Expect(Click("OK", "File format error: " & Folder & "/S1.sp"))
        Expect(Click("Ok"))
        Expect(Click("OK", "Unexcepted Error!"))
        Expect(Click("OK", "This array is not support by IPI2Win"))
        Expect(Click("Ok"))
        Export({"S1"}, Sub(Main)
                           Press(Main, "btnSurfer")
                           SelectFiles(Main, "L1")
                           Press(Main, "btnRes2DInv")
                           SelectFiles(Main, "V1")
                           Press(Main, "btnIPI2Win")
                       End Sub)
        Assert.False(File.Exists(Folder & "/L1.dat"))
        Assert.Empty(Directory.GetFiles(Folder, "*.sdg"))
    End Sub

    <Fact>
    Public Sub FilesOfDifferentTypesSelectedTogether()
        Dm2("L1", "0.1|0", DmRows)
        Dm3("G1")
        Ves("V1", "WS")
        ' Mixing 2DM and 3DM files stops Res2DInv before anything is written. IPI2Win on a 2DM and
        ' a VES file shows the not-supported message, yet V1.ves1.sdg is still written.
        Expect(Click("OK", "Selected incompatible  only same type survey!"))
        Expect(Click("Ok", "Export is not suported!"))
        Export({"L1", "G1"}, Sub(Main)
                                 Press(Main, "btnRes2DInv")
                                 SelectFiles(Main, "L1", "V1")
                                 Press(Main, "btnIPI2Win")
                             End Sub)
        Assert.False(File.Exists(Folder & "/L1.dat"))
        Assert.True(File.Exists(Folder & "/V1.ves1.sdg"))
    End Sub

End Class
