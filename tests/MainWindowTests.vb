''' <summary>
''' The main window's own jobs: start, projects and groups, file list, settings, editor, sets.
''' </summary>
Public Class MainWindowTests

    ''' <summary>
    ''' Data folder with projects A (a VES and a 2DM file) and B (an SP file).
    ''' </summary>
    Private Function Group() As String
        ' Builds the fixture that the tests choose nodes from: A holds two survey files and B
        ' holds one, plus a text file that must stay out of the file list, as the check of B's
        ' list requires. NewFolder empties any earlier copy, so each test starts from the same
        ' tree.
        Dim Data As String = NewFolder("data")
        Directory.CreateDirectory(Data & "/A")
        Directory.CreateDirectory(Data & "/B")
        ' WriteFile turns each "|" into a tab, so each line becomes a key-tab-value header line.
        ' The empty line ends the header, which is why the NOTE after it must not replace "first"
        ' in the Line1 check.
        WriteFile(Data & "/A/Line1.ves", "TYPE:|VES", "LOCALITY:|Hill", "OPERATOR:|Jan", "DATE:|2026-01-02", "NOTE:|first", "", "NOTE:|not header")
        ' Only LOCALITY is given here, so the other columns of Grid keep their placeholders in the
        ' file list check.
        WriteFile(Data & "/A/Grid.2dm", "LOCALITY:|Field")
        WriteFile(Data & "/B/Spot.sp", "OPERATOR:|Eva")
        File.WriteAllText(Data & "/B/readme.txt", "not a survey")
        Return Data
    End Function

    ''' <summary>
    ''' An editing program that records the file it was asked to open.
    ''' </summary>
    Private Function Editor() As String
        ' The script appends its first argument to a .log file beside itself, so each launch adds
        ' one line and Opened reads the launches back in order.
        Dim Path As String = NewFolder("editor") & "/edit.sh"
        File.WriteAllText(Path, "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & Path & ".log""" & vbLf)
        ' Waiting for chmod ensures the script is executable before any test starts the program
        ' that will launch it.
        Process.Start("chmod", "+x " & Path).WaitForExit()
        Return Path
    End Function

    ''' <summary>
    ''' Polls up to 100 times at 50 ms, about five seconds, because the editor runs as a separate
    ''' process. It returns "" when no log appears, which is what a test checks when no editor
    ''' should have been launched.
    ''' </summary>
    Private Function Opened(ByVal Editor As String) As String
        For i As Integer = 1 To 100
            If File.Exists(Editor & ".log") Then Return File.ReadAllText(Editor & ".log").Trim()
            Threading.Thread.Sleep(50)
        Next
        Return ""
    End Function

    ''' <summary>
    ''' With ARES.xml and Methods removed, start-up asks for the data folder. The cancelled first
    ''' run leaves the tree empty and stores no folder. The second run picks Data, shows its group
    ''' with the last project selected, and creates the settings and both folders.
    ''' </summary>
    <Fact>
    Public Sub FirstStartAsksForTheDataFolderAndMakesSettingsAndFolders()
        Dim Data As String = Group()
        File.Delete(Home & "/ARES.xml")
        If Directory.Exists(Home & "/Methods") Then Directory.Delete(Home & "/Methods", True)
        ' Answers are queued before Run, whose timer uses them in order as dialogs appear. Each
        ' queued answer must meet a shown dialog, or Run fails.
        Expect(Click("Cancel"))
        Run(Sub(Main) Assert.Equal(0, Find(Of TreeView)(Main, "TreFolder2").Nodes.Count))
        Assert.DoesNotContain("<folder>", Settings())
        Expect(ChooseFolder(Data))
        Run(Sub(Main)
                Dim Tree As TreeView = Find(Of TreeView)(Main, "TreFolder2")
                Assert.Equal("Measured data", Tree.Nodes(0).Text)
                Assert.Equal({"A", "B"}, Tree.Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
                Assert.Equal("B", Tree.SelectedNode.Text)
                Assert.Equal("Spot", FileList(Main).Items(0).Text)
            End Sub)
        Assert.Contains("<value>" & Data & "</value>", Settings())
        Assert.True(Directory.Exists(Home & "/Methods"))
        Assert.True(Directory.Exists(Home & "/Data"))
    End Sub

    <Fact>
    Public Sub GroupThatNoLongerExistsIsDroppedFromSettingsAndTree()
        Dim Data As String = Group()
        Seed(Data & "/gone")
        ' The Replace works on the raw XML text, adding a group at Data and a group with an empty
        ' value after the seeded group, whose folder does not exist. After start, only Kept may
        ' remain.
        Dim x As String = Settings().Replace("</DATA_FOLDERS>", "<folder><name>Kept</name><value>" & Data & "</value></folder><folder><name>Empty</name><value /></folder></DATA_FOLDERS>")
        File.WriteAllText(Home & "/ARES.xml", x)
        Run(Sub(Main)
                Dim Tree As TreeView = Find(Of TreeView)(Main, "TreFolder2")
                Assert.Equal(1, Tree.Nodes.Count)
                Assert.Equal("Kept", Tree.Nodes(0).Text)
                Assert.Equal("B", Tree.SelectedNode.Text)
            End Sub)
        Assert.DoesNotContain("/gone", Settings())
        Assert.DoesNotContain("Empty", Settings())
    End Sub

    <Fact>
    Public Sub ChoosingAProjectListsItsSurveyFilesWithTheirHeaders()
        Seed(Group())
        Run(Sub(Main)
                ChooseNode(Main, "A")
                ' Keying by text lets the checks pick rows by name, and the sort on the next line
                ' keeps list order out of the check.
                Dim Items = FileList(Main).Items.Cast(Of ListViewItem)().ToDictionary(Function(i) i.Text)
                Assert.Equal({"Grid", "Line1"}, Items.Keys.OrderBy(Function(k) k))
                ' Columns run name, type, locality, operator, date and note, taken from the header
                ' only.
                Assert.Equal({"Line1", "VES", "Hill", "Jan", "2026-01-02", "first"}, Items("Line1").SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))
                ' keys that the header lacks keep the placeholder
                Assert.Equal({"Grid", "2D-MC", "Field", "3", "4", "5"}, Items("Grid").SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))
                ChooseNode(Main, "B")
                Assert.Equal({"Spot"}, FileList(Main).Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
            End Sub)
    End Sub

    <Fact>
    Public Sub ButtonsFollowTheTypesOfTheSelectedFiles()
        Seed(Group())
        Run(Sub(Main)
                ChooseNode(Main, "A")
                ' Buttons are tested in a fixed order, so each expected string says both which
                ' buttons are on and that the rest are off.
                Dim Enabled = Function() String.Join(",", {"btnOpen", "btnSurfer", "btnIPI2Win", "btnIx1D", "btnRes2DInv", "btnRes3DInv", "btnDelete"}.Where(Function(b) Find(Of Button)(Main, b).Enabled))
                SelectFiles(Main, "Line1")
                ' A VES file enables the viewer and the 1D buttons. A 2DM file enables Res2DInv.
                ' Both together give the union, and Res3DInv stays off in all three cases.
                Assert.Equal("btnOpen,btnSurfer,btnIPI2Win,btnIx1D,btnDelete", Enabled())
                SelectFiles(Main, "Grid")
                Assert.Equal("btnOpen,btnRes2DInv,btnDelete", Enabled())
                SelectFiles(Main, "Line1", "Grid")
                Assert.Equal("btnOpen,btnSurfer,btnIPI2Win,btnIx1D,btnRes2DInv,btnDelete", Enabled())
            End Sub)
    End Sub

    <Fact>
    Public Sub NewGroupIsRegisteredAndShown()
        Seed(Group())
        Dim Other As String = NewFolder("other")
        ' This answers the folder browser that New Group opens.
        Expect(ChooseFolder(Other))
        Run(Sub(Main)
                ClickMenu(Main, "Project", "New Group")
                ' named after the path's last part, split at the backslash of Windows paths
                Assert.Equal({"Measured data", Other}, Find(Of TreeView)(Main, "TreFolder2").Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
            End Sub)
        Assert.Contains("<value>" & Other & "</value>", Settings())
    End Sub

    <Fact>
    Public Sub NewProjectIsMadeInTheGroupOfTheSelectedProject()
        Dim Data As String = Group()
        Seed(Data)
        Expect(InputText("C"))
        Run(Sub(Main)
                ChooseNode(Main, "A")
                ClickMenu(Main, "Project", "New Project")
                ' C joins A and B under the same group node, and its folder appears on disk, as
                ' the check after Run shows.
                Assert.Equal({"A", "B", "C"}, Find(Of TreeView)(Main, "TreFolder2").Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
            End Sub)
        Assert.True(Directory.Exists(Data & "/C"))
    End Sub

    <Fact>
    Public Sub RenameMovesTheFolderAndAGroupsSettingsEntry()
        Dim Data As String = Group()
        Dim Renamed As String = NewFolder("NewGroup")
        ' Deleting the fresh folder leaves a free path whose parent exists, so renaming the group
        ' can move Data there.
        Directory.Delete(Renamed)
        Seed(Data)
        ' The first input box answers the project rename and the second the group rename, matching
        ' the order of the menu clicks.
        Expect(InputText("Renamed"))
        Expect(InputText("NewGroup"))
        Run(Sub(Main)
                ChooseNode(Main, "A")
                ClickMenu(Main, "Project", "Rename")
                ChooseNode(Main, "Measured data")
                ClickMenu(Main, "Project", "Rename")
                Dim Tree As TreeView = Find(Of TreeView)(Main, "TreFolder2")
                Assert.Equal("NewGroup", Tree.Nodes(0).Text)
                Assert.Equal({"B", "Renamed"}, Tree.Nodes(0).Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text))
            End Sub)
        ' The renamed project moved with the group and the old folder is gone, so the group rename
        ' is a move on disk.
        Assert.True(Directory.Exists(Renamed & "/Renamed"))
        Assert.False(Directory.Exists(Data))
        Assert.Contains("<name>NewGroup</name>", Settings())
        Assert.Contains("<value>" & Renamed & "</value>", Settings())
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheFolderOnlyAfterYes()
        Dim Data As String = Group()
        Seed(Data)
        ' The prompts differ only in the full path they show, which is how each answer finds its
        ' dialog: No then Yes for A, then Yes for the whole group.
        Expect(Click("No", "Delete folder " & Data & "/A?"))
        Expect(Click("Yes", "Delete folder " & Data & "/A?"))
        Expect(Click("Yes", "Delete folder " & Data & "?"))
        ' with no group left, the program asks for the data folder again
        Dim Other As String = NewFolder("other")
        Expect(ChooseFolder(Other))
        Run(Sub(Main)
                ChooseNode(Main, "A")
                ClickMenu(Main, "Project", "Delete")
                Assert.True(Directory.Exists(Data & "/A"))
                ChooseNode(Main, "A")
                ClickMenu(Main, "Project", "Delete")
                Assert.False(Directory.Exists(Data & "/A"))
                ChooseNode(Main, "Measured data")
                ClickMenu(Main, "Project", "Delete")
            End Sub)
        Assert.False(Directory.Exists(Data))
        ' Appending "<" matches the path only as a whole element value, not as the start of a
        ' longer one.
        Assert.DoesNotContain(Data & "<", Settings())
        Assert.Contains(Other & "<", Settings())
    End Sub

    <Theory>
    <InlineData("menu")>
    <InlineData("button")>
    Public Sub ExitEndsTheProgram(ByVal Way As String)
        Seed(Group())
        ' Exit ends the whole process, so each way runs in a child process. Program prints "shown"
        ' and exits with 3 if Exit returns, so the single line and exit code 0 prove that Exit
        ' ended it.
        Dim Child As New ProcessStartInfo("mono", """" & Home & "/Tests.exe"" " & Way)
        Child.UseShellExecute = False
        Child.RedirectStandardOutput = True
        Using p As Process = Process.Start(Child)
            Assert.True(p.WaitForExit(60000))
            Assert.Equal("shown", p.StandardOutput.ReadToEnd().Trim())
            Assert.Equal(0, p.ExitCode)
        End Using
    End Sub

    <Fact>
    Public Sub DeleteFilesRemovesTheSelectedAfterConfirmation()
        Dim Data As String = Group()
        Seed(Data)
        ' Both deletions ask the same question. The first, from the button, is declined and the
        ' second, from the Data menu, is accepted.
        Expect(Click("No", "Delete selected files?"))
        Expect(Click("Yes", "Delete selected files?"))
        Run(Sub(Main)
                ChooseNode(Main, "A")
                SelectFiles(Main, "Line1")
                Press(Main, "btnDelete")
                Assert.Equal(2, FileList(Main).Items.Count)
                ClickMenu(Main, "Data", "Delete")
                Assert.Equal({"Grid"}, FileList(Main).Items.Cast(Of ListViewItem)().Select(Function(i) i.Text))
            End Sub)
        Assert.False(File.Exists(Data & "/A/Line1.ves"))
        Assert.True(File.Exists(Data & "/A/Grid.2dm"))
    End Sub

    <Fact>
    Public Sub ViewOpensTheSelectedFileInTheStoredEditingProgram()
        Dim Data As String = Group()
        Dim Edit As String = Editor()
        ' Storing the editor under Edit lets btnOpen launch the script with the file's full path
        ' as its argument.
        Seed(Data, "Edit", Edit)
        Run(Sub(Main)
                ChooseNode(Main, "A")
                SelectFiles(Main, "Line1")
                Press(Main, "btnOpen")
            End Sub)
        Assert.Equal(Data & "/A/Line1.ves", Opened(Edit))
    End Sub

    <Fact>
    Public Sub ViewWithoutAnEditingProgramAsksForOneAndStoresIt()
        Dim Edit As String = Editor()
        Seed(Group())
        ' With no Edit setting, opening asks for a program through a file dialog.
        Expect(ChooseFile(Edit))
        Run(Sub(Main)
                ChooseNode(Main, "A")
                SelectFiles(Main, "Line1")
                ClickMenu(Main, "Data", "Open")
            End Sub)
        ' The program is only stored on this open, not launched, so no log appears.
        Assert.Equal("", Opened(Edit))
        ' Spaces and line breaks are removed, so the check does not depend on how the settings
        ' file is laid out.
        Assert.Contains("<name>Edit</name><value>" & Edit & "</value>", Settings().Replace(" ", "").Replace(vbCr, "").Replace(vbLf, ""))
        ' Splitting and skipping the first part leaves one part per occurrence, so Single means
        ' Edit is stored exactly once.
        Assert.Single(Settings().Split({"<name>Edit</name>"}, StringSplitOptions.None).Skip(1))
    End Sub

    <Fact>
    Public Sub ConnectionPortIsCheckedStoredAndCheckedAgainAtTheNextStart()
        Seed(Group(), "Communication_port", "2")
        ' Reads the first submenu of the fourth top menu and returns the texts of its checked
        ' items without ampersands.
        Dim Checked = Function(Main As Form) Main.Menu.MenuItems(3).MenuItems(0).MenuItems.Cast(Of MenuItem)().Where(Function(m) m.Checked).Select(Function(m) m.Text.Replace("&", "")).ToArray()
        Run(Sub(Main)
                Assert.Equal({"COM 2"}, Checked(Main))
                ClickMenu(Main, "Options", "Connection port", "COM 7")
                Assert.Equal({"COM 7"}, Checked(Main))
            End Sub)
        ' The same split-and-skip count shows that the port change did not add a second entry.
        Assert.Single(Settings().Split({"Communication_port"}, StringSplitOptions.None).Skip(1))
        ' A fresh Run starts the program again from the stored file, showing that COM 7 is read
        ' back.
        Run(Sub(Main) Assert.Equal({"COM 7"}, Checked(Main)))
    End Sub

    <Fact>
    Public Sub NewSetsAreRecordedAsLastSetAndOpenedInTheEditor()
        Dim Edit As String = Editor()
        Seed(Group(), "Edit", Edit)
        ' Three input boxes name the sets in menu order.
        Expect(InputText("Ves1"))
        Expect(InputText("Mc1"))
        Expect(InputText("Mc3"))
        Run(Sub(Main)
                ClickMenu(Main, "Sets", "New VES-set")
                ClickMenu(Main, "Sets", "New MC-set")
                ClickMenu(Main, "Sets", "New MC3D-set")
            End Sub)
        ' Opened returns as soon as the log exists, so this wait lets all three launches write
        ' their lines first.
        Threading.Thread.Sleep(500)
        ' Set paths use backslashes under Home\Methods with one extension per kind of set, and
        ' splitting on LF gives one line per launch.
        Assert.Equal({Home & "\Methods\Ves1.vss", Home & "\Methods\Mc1.mcs", Home & "\Methods\Mc3.m3s"}, Opened(Edit).Split({vbLf}, StringSplitOptions.None))
        Assert.Contains("<name>MTH_File</name>", Settings())
        Assert.Contains("Mc3.m3s", Settings())
        ' A later new set replaces the earlier one as MTH_File, so Mc3 is stored and Mc1 is not.
        Assert.DoesNotContain("Mc1.mcs", Settings())
    End Sub

    <Fact>
    Public Sub EditSetOpensTheChosenSetInTheEditor()
        Dim Edit As String = Editor()
        Seed(Group(), "Edit", Edit)
        Directory.CreateDirectory(Home & "/Methods")
        File.WriteAllText(Home & "/Methods/Old.mcs", "set")
        ' The file dialog is answered with an existing set, which must reach the editor unchanged.
        Expect(ChooseFile(Home & "/Methods/Old.mcs"))
        Run(Sub(Main) ClickMenu(Main, "Sets", "Edit set"))
        Assert.Equal(Home & "/Methods/Old.mcs", Opened(Edit))
    End Sub

End Class
