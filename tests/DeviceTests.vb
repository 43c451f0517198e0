''' <summary>
''' Download, install / uninstall of sets and upgrade, against the device stand-in of stubs/.
''' </summary>
Public Class DeviceTests
    Implements IDisposable

    ''' <summary>
    ''' A fresh folder for each test, holding project folder P; the assertions look for downloaded
    ''' files in Data/P.
    ''' </summary>
    Private ReadOnly Data As String
    Private ReadOnly Memory As String
    Private Device As Process

    ''' <summary>
    ''' Sets a base TCP port of 30000 plus the process id modulo 20000, so 30000 to 49999. A process
    ''' id of 12345 gives 42345, and Rs232.TcpPort then maps COM port 3 to 42348.
    ''' </summary>
    Public Sub New()
        ' COM port N is TCP port ARES_DEVICE_PORT + N on this machine
        Environment.SetEnvironmentVariable("ARES_DEVICE_PORT", CStr(30000 + Process.GetCurrentProcess().Id Mod 20000))
        Data = NewFolder("data")
        Directory.CreateDirectory(Data & "/P")
        Memory = NewFolder("memory")
        ' Removes a Methods folder left under Home by an earlier test, since
        ' SetsAreInstalledThenUninstalled expects to list only the sets it writes there.
        If Directory.Exists(Home & "/Methods") Then Directory.Delete(Home & "/Methods", True)
    End Sub

    ''' <summary>
    ''' Starts the device stand-in serving Memory on COM port Port.
    ''' </summary>
    Private Sub StartDevice(ByVal Port As Integer)
        ' Runs AresDevice.exe from Home under mono, passing the memory folder and the COM port
        ' number; both paths are quoted in case they hold spaces.
        Dim Start As New ProcessStartInfo("mono", """" & Home & "/AresDevice.exe"" """ & Memory & """ " & Port)
        Start.UseShellExecute = False
        Start.RedirectStandardOutput = True
        Device = Process.Start(Start)
        Device.StandardOutput.ReadLine()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Device IsNot Nothing AndAlso Not Device.HasExited Then
            Device.Kill()
            Device.WaitForExit()
        End If
    End Sub

    Private Shared Function Bytes(ByVal Count As Integer) As Byte()
        ' Gives deterministic binary content: byte i is i × 7 mod 251, so Bytes(3) is 0, 7, 14 and
        ' byte 36 wraps to 1. Every value stays below 251, so CByte never overflows.
        Return Enumerable.Range(0, Count).Select(Function(i) CByte(i * 7 Mod 251)).ToArray()
    End Function

    <Fact>
    Public Sub DownloadSavesTheChosenSurveyFilesIntoTheProject()
        ' Builds a VES file with a two-line header, a blank line and 700 binary bytes, so the
        ' download can be compared byte for byte. Its name holds a colon, and the file comes back
        ' as Hill_1 in the project.
        Dim Big As Byte() = Text.Encoding.ASCII.GetBytes("TYPE:" & vbTab & "VES" & vbCrLf & "LOCALITY:" & vbTab & "Hill" & vbCrLf & vbCrLf).Concat(Bytes(700)).ToArray()
        File.WriteAllBytes(Memory & "/Hill:1.ves", Big)
        ' The listed sizes follow from tab-separated CR LF lines. TYPE: tab 2DM is 11 bytes and
        ' LOCALITY: tab Field is 17, so Grid.2dm is 28 bytes and Skipped.2dm, with one line, is
        ' 11.
        WriteFile(Memory & "/Grid.2dm", "TYPE:|2DM", "LOCALITY:|Field")
        WriteFile(Memory & "/Skipped.2dm", "TYPE:|2DM")
        ' A set file, which the download list must leave out; only the three survey files are
        ' expected.
        WriteFile(Memory & "/Set.vss", "set")
        StartDevice(3)
        Seed(Data, "Communication_port", "3")
        Expect(Function(f)
                   If f.Name <> "frmDownload" Then Return False
                   Dim List As ListView = Find(Of ListView)(f, "lstFiles")
                   ' Each row is name, type and size in bytes; the rows come in name order and the
                   ' set file is absent.
                   Assert.Equal({"Grid|2DM|28", "Hill:1|VES|" & Big.Length, "Skipped|2DM|11"}, List.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))))
                   List.Items(0).Checked = True
                   List.Items(1).Checked = True
                   Find(Of Button)(f, "btnDownload").PerformClick()
                   Find(Of Button)(f, "btnClose").PerformClick()
                   Return True
               End Function)
        Run(Sub(Main)
                ChooseNode(Main, "P")
                Press(Main, "btnDownload")
                ' In the project, Grid shows type 2D-MC with its locality and Hill:1 appears as
                ' Hill_1. The rows are sorted before the comparison, so their order in the view
                ' does not matter.
                Assert.Equal({"Grid|2D-MC|Field", "Hill_1|VES|Hill"}, FileList(Main).Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & "|" & i.SubItems(1).Text & "|" & i.SubItems(2).Text).OrderBy(Function(s) s))
                ' The status bar reads disconnected once the download dialog has closed.
                Assert.Equal("Device is disconnected!", Main.Controls.OfType(Of StatusBar)().First().Panels(0).Text)
            End Sub)
        Assert.Equal(Big, File.ReadAllBytes(Data & "/P/Hill_1.ves"))
        Assert.Equal(File.ReadAllBytes(Memory & "/Grid.2dm"), File.ReadAllBytes(Data & "/P/Grid.2dm"))
        ' Skipped.2dm was listed but left unchecked, so nothing is saved for it.
        Assert.False(File.Exists(Data & "/P/Skipped.2dm"))
    End Sub

    <Fact>
    Public Sub DeviceGoneWhileTheDownloadDialogIsOpen()
        WriteFile(Memory & "/Grid.2dm", "TYPE:|2DM", "LOCALITY:|Field")
        StartDevice(7)
        Seed(Data, "Communication_port", "7")
        Expect(Function(f)
                   If f.Name <> "frmDownload" Then Return False
                   Dispose()
                   Find(Of ListView)(f, "lstFiles").Items(0).Checked = True
                   Dim Download As Button = Find(Of Button)(f, "btnDownload")
                   ' The click is queued with BeginInvoke rather than run here. This handler
                   ' therefore returns first, and the next Expect entries answer the message boxes
                   ' the click raises.
                   f.BeginInvoke(New MethodInvoker(AddressOf Download.PerformClick))
                   Return True
               End Function)
        ' The answers come in this order: the failed download, closing the dialog, then the second
        ' Download press, which finds no device.
        Expect(Click("OK", "Communication error"))
        Expect(Click("Close"))
        Expect(Click("OK", "Device not connected!"))
        Run(Sub(Main)
                ChooseNode(Main, "P")
                Press(Main, "btnDownload")
                Press(Main, "btnDownload")
            End Sub)
        ' The failed download leaves no file in the project.
        Assert.False(File.Exists(Data & "/P/Grid.2dm"))
    End Sub

    ''' <summary>
    ''' Answers the sets dialog: checks the sets named in Checked, unchecks the others.
    ''' </summary>
    Private Function Sets(ByVal Listed As String, ByVal ParamArray Checked() As String) As Func(Of Form, Boolean)
        ' Listed is the expected list as name=checked pairs joined by commas, in list order. For
        ' example, Old.mcs=True,New.vss=False means the set on the device is checked and the set
        ' in Methods is not. The first button found then confirms.
        Return Function(f)
                   If f.Text <> "Install / Uninstall set" Then Return False
                   Dim List As CheckedListBox = All(f).OfType(Of CheckedListBox)().First()
                   Assert.Equal(Listed, String.Join(",", Enumerable.Range(0, List.Items.Count).Select(Function(i) List.Items(i) & "=" & List.GetItemChecked(i))))
                   For i As Integer = 0 To List.Items.Count - 1
                       List.SetItemChecked(i, Checked.Contains(List.Items(i).ToString()))
                   Next
                   All(f).OfType(Of Button)().First().PerformClick()
                   Return True
               End Function
    End Function

    <Fact>
    Public Sub SetsAreInstalledThenUninstalled()
        Directory.CreateDirectory(Home & "/Methods")
        File.WriteAllBytes(Home & "/Methods/New.vss", Bytes(600))
        File.WriteAllText(Home & "/Methods/Notes.txt", "not a set")
        File.WriteAllText(Memory & "/Old.mcs", "old set")
        StartDevice(2)
        Seed(Data, "Communication_port", "2")
        ' The first pass checks New.vss and unchecks Old.mcs, so New.vss is installed and Old.mcs
        ' removed; Notes.txt is never listed. The second pass checks nothing, so New.vss is
        ' removed and Memory ends empty.
        Expect(Sets("Old.mcs=True,New.vss=False", "New.vss"))
        Expect(Sets("New.vss=True"))
        Run(Sub(Main)
                ClickMenu(Main, "Sets", "Install / Uninstall set")
                Assert.Equal(Bytes(600), File.ReadAllBytes(Memory & "/New.vss"))
                Assert.False(File.Exists(Memory & "/Old.mcs"))
                Press(Main, "btnDownloadMethods")
            End Sub)
        Assert.Empty(Directory.GetFiles(Memory))
    End Sub

    ''' <summary>
    ''' Options > Upgrade with the patch file, then Finish once the upload has ended.
    ''' </summary>
    Private Sub Upgrade(ByVal Main As Form, ByVal Patch As String)
        ClickMenu(Main, "Options", "Upgrade ARES")
        ' The progress bar already reads 3 right after the menu command, before btnPatch is
        ' pressed.
        Assert.Equal(3, Find(Of ProgressBar)(Main, "prbPatch").Value)
        Press(Main, "btnPatch")
        ' Polls for up to 100 × 50 ms, which is 5 seconds, since the uploaded file may not be
        ' there yet when btnPatch returns.
        For i As Integer = 1 To 100
            If File.Exists(Memory & "/patch.ahf") Then Exit For
            Threading.Thread.Sleep(50)
        Next
        ' Compares only the first 600 bytes, the patch's length, so a longer file still passes.
        ' The file is then deleted so the second upgrade in the test must write it anew.
        Assert.Equal(File.ReadAllBytes(Patch), File.ReadAllBytes(Memory & "/patch.ahf").Take(600))
        File.Delete(Memory & "/patch.ahf")
    End Sub

    <Fact>
    Public Sub UpgradeSendsThePatchOnAFixedPortAndOnAuto()
        ' The patch sits beside Memory rather than in it, so it is not among the device's files.
        ' It is chosen once for each of the two upgrades.
        Dim Patch As String = Memory & "/../new.ahf"
        File.WriteAllBytes(Patch, Bytes(600))
        StartDevice(4)
        Seed(Data, "Communication_port", "4")
        Expect(ChooseFile(Patch))
        Expect(ChooseFile(Patch))
        Run(Sub(Main)
                Upgrade(Main, Patch)
                ClickMenu(Main, "Options", "Connection port", "Auto")
                Upgrade(Main, Patch)
            End Sub)
    End Sub

    <Fact>
    Public Sub NoDeviceAnsweringOnThePort()
        File.WriteAllBytes(Data & "/new.ahf", Bytes(10))
        Seed(Data, "Communication_port", "5")
        Expect(Click("OK", "Device not connected!"))
        Expect(Click("OK", "Device not connected!"))
        Expect(ChooseFile(Data & "/new.ahf"))
        Expect(Click("OK", "Port error"))
        Expect(ChooseFile(Data & "/new.ahf"))
        Expect(Click("OK", "Device not connected!"))
        Run(Sub(Main)
                ChooseNode(Main, "P")
                Press(Main, "btnDownload")
                Press(Main, "btnDownloadMethods")
                ClickMenu(Main, "Options", "Upgrade ARES")
                ClickMenu(Main, "Options", "Connection port", "Auto")
                ClickMenu(Main, "Options", "Upgrade ARES")
                Assert.Equal("Device is not connected!", Main.Controls.OfType(Of StatusBar)().First().Panels(0).Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub WrongEchoDuringThePatchIsACommunicationError()
        File.WriteAllBytes(Data & "/new.ahf", Bytes(10))
        Seed(Data, "Communication_port", "6")
        ' A device that starts patch mode, then echoes the first byte wrong
        Dim Listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, CInt(Environment.GetEnvironmentVariable("ARES_DEVICE_PORT")) + 6)
        Listener.Start()
        Dim Fake As New Threading.Thread(
            Sub()
                Using Client As Net.Sockets.TcpClient = Listener.AcceptTcpClient()
                    Dim s As Net.Sockets.NetworkStream = Client.GetStream()
                    ' Skips the settings line that Rs232.Open sends, which ends with a line feed
                    ' (10).
                    Do Until s.ReadByte() = 10
                    Loop
                    Dim Buff(1) As Byte
                    s.Read(Buff, 0, 2)
                    ' Answers the first two bytes with a fixed pair, then echoes the second byte
                    ' of the next pair plus one, so the echo does not match what was sent.
                    s.Write({&HAA, 114}, 0, 2)
                    s.Read(Buff, 0, 2)
                    s.Write({&HAA, CByte(Buff(1) + 1)}, 0, 2)
                    ' Holds the connection open for two seconds so the program meets the wrong
                    ' byte rather than a closed line.
                    Threading.Thread.Sleep(2000)
                End Using
            End Sub)
        Fake.Start()
        Expect(ChooseFile(Data & "/new.ahf"))
        Expect(Click("OK", "Communication error"))
        Run(Sub(Main) ClickMenu(Main, "Options", "Upgrade ARES"))
        ' Frees the port once the dialogs have been answered.
        Listener.Stop()
    End Sub

End Class
