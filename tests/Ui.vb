''' <summary>
''' Drives the program as a user does: starts its Sub Main, runs a script on the main window and
''' answers the dialogs it shows, in the order they are expected.
''' </summary>
Public Module Ui

    ''' <summary>
    ''' The program's folder (VB6.GetPath): ARES.xml, Methods and Data live here.
    ''' </summary>
    Public ReadOnly Home As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)

    ''' <summary>
    ''' What each answered dialog said, in order.
    ''' </summary>
    Public Said As New List(Of String)

    Private Answers As New Queue(Of Func(Of Form, Boolean))
    Private Failure As String

    ''' <summary>
    ''' A new empty folder under the program's folder.
    ''' </summary>
    Public Function NewFolder(ByVal Name As String) As String
        Dim Path As String = Home & "/work/" & Name
        If Directory.Exists(Path) Then Directory.Delete(Path, True)
        Directory.CreateDirectory(Path)
        Return Path
    End Function

    ''' <summary>
    ''' Writes ARES.xml with one group and SETTING entries given as name, value pairs, so that
    ''' start-up asks nothing; no group when DataFolder is Nothing.
    ''' </summary>
    Public Sub Seed(ByVal DataFolder As String, ByVal ParamArray Settings() As String)
        Dim x As String = "<?xml version=""1.0"" encoding=""utf-8""?><ARES_config><DATA_FOLDERS>"
        If DataFolder IsNot Nothing Then x &= Entry("Measured data", DataFolder)
        x &= "</DATA_FOLDERS><SETTING>"
        For i As Integer = 0 To Settings.Length - 1 Step 2
            x &= Entry(Settings(i), Settings(i + 1))
        Next
        File.WriteAllText(Home & "/ARES.xml", x & "</SETTING></ARES_config>")
    End Sub

    Private Function Entry(ByVal Name As String, ByVal Value As String) As String
        Return "<folder><name>" & Security.SecurityElement.Escape(Name) & "</name><value>" & Security.SecurityElement.Escape(Value) & "</value></folder>"
    End Function

    Public Function Settings() As String
        Return File.ReadAllText(Home & "/ARES.xml")
    End Function

    ''' <summary>
    ''' Writes a text file, "|" standing for a tab.
    ''' </summary>
    Public Sub WriteFile(ByVal Path As String, ByVal ParamArray Lines() As String)
        File.WriteAllText(Path, String.Join(vbCrLf, Lines).Replace("|", vbTab) & vbCrLf)
    End Sub

    ''' <summary>
    ''' Expects a dialog next; Answer returns True once it has answered the form it is given.
    ''' </summary>
    Public Sub Expect(ByVal Answer As Func(Of Form, Boolean))
        Answers.Enqueue(Answer)
    End Sub

    ''' <summary>
    ''' Runs the program's Sub Main; Script runs on the main window once it is shown, then the
    ''' window is closed. Fails when a dialog expected was not shown; ends the test run when one stays open over 30 s.
    ''' </summary>
    Public Sub Run(ByVal Script As Action(Of Form))
        Dim Main As Form = Nothing
        Dim Ready As Boolean = False
        Dim Deadline As Date = Now.AddSeconds(30)
        Dim Started As Boolean = False
        ' The timer answers dialogs; the script runs as a posted call, since a timer does not tick
        ' again while its own tick waits for a dialog
        Dim Answering As New Timer
        Failure = Nothing
        Said.Clear()
        Answering.Interval = 50
        Dim OnError As Threading.ThreadExceptionEventHandler = Sub(s, e) Fail(e.Exception.ToString())
        AddHandler Application.ThreadException, OnError
        AddHandler Answering.Tick,
            Sub()
                Dim Forms As List(Of Form) = Application.OpenForms.Cast(Of Form)().ToList()
                If Main Is Nothing AndAlso Forms.Any(Function(f) f.GetType().Name = "frmMain") Then
                    ' Seen first inside a dialog of its Load, the window is ready once shown
                    Main = Forms.First(Function(f) f.GetType().Name = "frmMain")
                    Ready = Not Forms.Any(Function(f) f IsNot Main AndAlso f.Visible)
                    AddHandler Main.Shown, Sub() Ready = True
                End If
                Try
                    If WaitsForDevice() Then Exit Sub
                    For Each f As Form In Forms
                        If f IsNot Main AndAlso f.Visible AndAlso Answers.Count > 0 AndAlso Answers.Peek()(f) Then
                            Answers.Dequeue()
                            Exit For
                        End If
                    Next
                Catch ex As Exception
                    Fail(ex.ToString())
                End Try
                If Now > Deadline Then
                    ' A dialog left open cannot be unwound from here: the run ends with the reason
                    Console.Error.WriteLine("FAILED: timed out; open: " & String.Join(" / ", Forms.Select(Function(f) Describe(f))) & "; said: " & String.Join(" / ", Said) & "; " & Failure)
                    Environment.Exit(1)
                ElseIf Ready And Not Started Then
                    Started = True
                    Main.BeginInvoke(New MethodInvoker(
                        Sub()
                            Try
                                Script(Main)
                            Catch ex As Exception
                                Fail(ex.ToString())
                            End Try
                            Main.Close()
                        End Sub))
                End If
            End Sub
        Answering.Start()
        Try
            Reflection.Assembly.Load("ARES").EntryPoint.Invoke(Nothing, Nothing)
        Finally
            Answering.Stop()
            RemoveHandler Application.ThreadException, OnError
        End Try
        Dim Left As Integer = Answers.Count
        Answers.Clear()
        Assert.True(Failure Is Nothing, Failure)
        Assert.True(Left = 0, Left & " expected dialog(s) not shown; said: " & String.Join(" / ", Said))
    End Sub

    ''' <summary>
    ''' True while the program pumps messages only to wait for the device, not for the user.
    ''' </summary>
    Private Function WaitsForDevice() As Boolean
        Dim Frames As String() = New Diagnostics.StackTrace().GetFrames().Select(Function(f) f.GetMethod().Name).ToArray()
        Dim i As Integer = Array.LastIndexOf(Frames, "DoEvents")
        Return i >= 0 AndAlso {"ReceiveData", "ReceiveCData", "Connect"}.Contains(Frames(i + 1))
    End Function

    Private Sub Fail(ByVal Message As String)
        If Failure Is Nothing Then Failure = Message
    End Sub

    ''' <summary>
    ''' The text a dialog shows: a message box's message, else its title, labels and list lines.
    ''' </summary>
    Public Function Describe(ByVal f As Form) As String
        Dim Field As Reflection.FieldInfo = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        If Field IsNot Nothing Then Return CStr(Field.GetValue(f))
        Dim s As String = f.Text
        For Each c As Control In All(f)
            If TypeOf c Is Label Then s &= " " & c.Text
            If TypeOf c Is ListBox Then s &= " " & String.Join(" ", CType(c, ListBox).Items.Cast(Of Object)())
        Next
        Return s
    End Function

    Public Function All(ByVal Parent As Control) As List(Of Control)
        Dim List As New List(Of Control)
        For Each c As Control In Parent.Controls
            List.Add(c)
            List.AddRange(All(c))
        Next
        Return List
    End Function

    Public Function Find(Of T As Control)(ByVal Parent As Control, ByVal Name As String) As T
        Return CType(Parent.Controls.Find(Name, True)(0), T)
    End Function

    Private Function ButtonOf(ByVal f As Form, ByVal Text As String) As Button
        Return All(f).OfType(Of Button)().FirstOrDefault(Function(b) b.Visible AndAlso b.Enabled AndAlso b.Text.Replace("&", "") = Text)
    End Function

    ''' <summary>
    ''' Answers a dialog that shows Expected (when given) by clicking its button Text.
    ''' </summary>
    Public Function Click(ByVal Text As String, Optional ByVal Expected As String = "") As Func(Of Form, Boolean)
        Return Function(f)
                   Dim b As Button = ButtonOf(f, Text)
                   If b Is Nothing OrElse Not Describe(f).Contains(Expected) Then Return False
                   Said.Add(Describe(f))
                   b.PerformClick()
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' Answers an input box with Value.
    ''' </summary>
    Public Function InputText(ByVal Value As String) As Func(Of Form, Boolean)
        Return Function(f)
                   If f.GetType() IsNot GetType(Form) OrElse Not All(f).OfType(Of TextBox)().Any() Then Return False
                   Said.Add(Describe(f))
                   All(f).OfType(Of TextBox)().First().Text = Value
                   ButtonOf(f, "OK").PerformClick()
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' Answers a file dialog by typing Path as the file name.
    ''' </summary>
    Public Function ChooseFile(ByVal Path As String) As Func(Of Form, Boolean)
        Return Function(f)
                   Dim b As Button = If(ButtonOf(f, "Open"), ButtonOf(f, "Save"))
                   If b Is Nothing Then Return False
                   Dim Label As Label = All(f).OfType(Of Label)().First(Function(l) l.Text = "File name:")
                   All(f).OfType(Of ComboBox)().First(Function(c) Math.Abs(c.Top - Label.Top) < 10).Text = Path
                   Said.Add(f.Text)
                   b.PerformClick()
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' Answers the folder browser by opening the tree down to Path and choosing it.
    ''' </summary>
    Public Function ChooseFolder(ByVal Path As String) As Func(Of Form, Boolean)
        Return Function(f)
                   If f.Text <> "Browse For Folder" Then Return False
                   Dim Tree As TreeView = All(f).OfType(Of TreeView)().First()
                   Dim Node As TreeNode = Tree.Nodes(0)
                   If Node.Text <> "My Computer" Then Node = Node.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "My Computer")
                   Node.Expand()
                   Node = Node.Nodes(0)
                   For Each Part As String In Path.Split("/"c).Where(Function(p) p <> "")
                       Node.Expand()
                       Node = Node.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = Part)
                   Next
                   Tree.SelectedNode = Node
                   Said.Add(f.Text)
                   ButtonOf(f, "OK").PerformClick()
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' Answers the export's filter dialog: Fill sets its fields, then OK.
    ''' </summary>
    Public Function Filter(ByVal Fill As Action(Of Form)) As Func(Of Form, Boolean)
        Return Function(f)
                   If f.Name <> "frmDataFilter" Then Return False
                   Said.Add(Describe(f))
                   If Fill IsNot Nothing Then Fill(f)
                   ButtonOf(f, "OK").PerformClick()
                   Return True
               End Function
    End Function

    ''' <summary>
    ''' Clicks a menu item of the main window by the texts of its path, without the ampersands.
    ''' </summary>
    Public Sub ClickMenu(ByVal Main As Form, ByVal ParamArray Path() As String)
        Dim Items As Menu.MenuItemCollection = Main.Menu.MenuItems
        Dim Item As MenuItem = Nothing
        For Each Text As String In Path
            Item = Items.Cast(Of MenuItem)().First(Function(m) m.Text.Replace("&", "") = Text)
            Items = Item.MenuItems
        Next
        Item.PerformClick()
    End Sub

    Public Sub Press(ByVal Main As Form, ByVal Name As String)
        Find(Of Button)(Main, Name).PerformClick()
    End Sub

    Public Function FileList(ByVal Main As Form) As ListView
        Return Find(Of ListView)(Main, "lstFiles2")
    End Function

    ''' <summary>
    ''' Selects the files of the list by their names.
    ''' </summary>
    Public Sub SelectFiles(ByVal Main As Form, ByVal ParamArray Names() As String)
        For Each item As ListViewItem In FileList(Main).Items
            item.Selected = Names.Contains(item.Text)
        Next
    End Sub

    ''' <summary>
    ''' Chooses a node of the tree by its text.
    ''' </summary>
    Public Sub ChooseNode(ByVal Main As Form, ByVal Text As String)
        Dim Tree As TreeView = Find(Of TreeView)(Main, "TreFolder2")
        For Each Group As TreeNode In Tree.Nodes
            If Group.Text = Text Then Tree.SelectedNode = Group
            For Each Project As TreeNode In Group.Nodes
                If Project.Text = Text Then Tree.SelectedNode = Project
            Next
        Next
    End Sub

End Module
