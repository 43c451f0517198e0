' Stand-in for the instrument, which these machines lack (see README): a console
' program that serves the files of FOLDER as the device's memory on COM port N, reached through
' the Rs232 stand-in, session after session until stopped. The line opened at 19200 baud is
' the patch mode of Options > Upgrade; any other is the command mode of Functions.vb.
' Usage: AresDevice FOLDER [N]
Module Device

    Private Folder As String

    Sub Main(ByVal Args() As String)
        Dim Port As Integer = 1
        Dim Listener As System.Net.Sockets.TcpListener
        Dim Line As Rs232

        Folder = Args(0)
        If Args.Length > 1 Then Port = CInt(Args(1))
        Listener = New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, Rs232.TcpPort(Port))
        Listener.Start()
        Console.WriteLine("ARES device stand-in: " & Folder & " on COM" & Port)
        Do
            ' Each session has a thread of its own, so a new one is served while the last is still
            ' noticing that its line was closed
            Line = New Rs232
            Line.Open(Listener.AcceptTcpClient())
            Dim Session As New System.Threading.Thread(AddressOf Serve)
            Session.Start(Line)
        Loop
    End Sub

    Private Sub Serve(ByVal Session As Object)
        Dim Line As Rs232 = Session
        Dim Settings As String = ""
        ' The first line holds the line settings: baud, bits, parity, stop bits
        Do While Line.IsOpen AndAlso Not Settings.EndsWith(vbLf)
            If Line.Read(1) = 1 Then Settings = Settings & Chr(Line.InputStream(0))
        Loop
        If Settings.StartsWith("19200 ") Then PatchSession(Line) Else CommandSession(Line)
        Line.Close()
    End Sub

    ''' <summary>
    ''' The files the device holds, in the order of their numbers: those of the folder whose
    ''' extension belongs to a file type.
    ''' </summary>
    Private Function DeviceFiles() As System.Collections.Generic.List(Of String)
        Dim Files As New System.Collections.Generic.List(Of String)
        Dim f As String
        For Each f In System.IO.Directory.GetFiles(Folder)
            If FileType(f) <> eFileType.eFT_Unknown Then Files.Add(f)
        Next
        Files.Sort(StringComparer.Ordinal)
        Return Files
    End Function

    Private Function FileType(ByVal FileName As String) As Short
        Dim t As Short
        For t = 1 To eFileType.eFT_UDS
            If GetFileExt(t) <> "" And LCase(System.IO.Path.GetExtension(FileName)) = "." & GetFileExt(t) Then Return t
        Next
        Return eFileType.eFT_Unknown
    End Function

    Private Sub Reply(ByVal Line As Rs232, ByVal ParamArray Data() As Byte)
        TransmitData(Data, Line)
    End Sub

    Private Sub CommandSession(ByVal Line As Rs232)
        Dim Request() As Byte = Nothing
        Dim Files As System.Collections.Generic.List(Of String)
        Dim Reading() As Byte = Nothing
        Dim ReadPos As Integer
        Dim Writing As String = Nothing
        Dim Block() As Byte
        Dim n As Integer

        Do While Line.IsOpen
            If Not ReceiveData(Request, Line) Then Continue Do
            Files = DeviceFiles()
            If UBound(Request) >= 2 Then n = GetInteger(Request, 1) Else n = -1
            Select Case Request(0)
                Case cmdDeviceOff
                    Exit Do
                Case cmdGetStrID
                    Select Case Request(1)
                        Case idsDeviceName : Reply(Line, System.Text.Encoding.ASCII.GetBytes("ARES-G4" & Chr(0)))
                        Case idsDeviceVersion : Reply(Line, System.Text.Encoding.ASCII.GetBytes("1.0" & Chr(0)))
                        Case idsDeviceSN : Reply(Line, System.Text.Encoding.ASCII.GetBytes("0001" & Chr(0)))
                        Case Else : Reply(Line, cERR)
                    End Select
                Case cmdGetFileName
                    If n >= 0 And n < Files.Count Then
                        Reply(Line, MakeFileHeader(System.IO.Path.GetFileNameWithoutExtension(Files(n)), FileType(Files(n)), CInt(New System.IO.FileInfo(Files(n)).Length)))
                    Else
                        Reply(Line, cERR)
                    End If
                Case cmdFileOpenRD
                    If n >= 0 And n < Files.Count Then
                        Reading = System.IO.File.ReadAllBytes(Files(n))
                        ReadPos = 0
                        Reply(Line, cOK)
                    Else
                        Reply(Line, cERR)
                    End If
                Case cmdFileRead
                    If Reading Is Nothing OrElse ReadPos >= Reading.Length Then
                        Reply(Line, cERR)
                    Else
                        ReDim Block(Math.Min(256, Reading.Length - ReadPos) - 1)
                        Array.Copy(Reading, ReadPos, Block, 0, Block.Length)
                        ReadPos = ReadPos + Block.Length
                        Reply(Line, Block)
                    End If
                Case cmdFileNew
                    Writing = System.IO.Path.Combine(Folder, RemWrongChars(GetString(Request, 1, 101)) & "." & GetFileExt(GetInteger(Request, 102)))
                    System.IO.File.WriteAllBytes(Writing, New Byte() {})
                    Reply(Line, cOK)
                Case cmdFileWrite
                    ReDim Block(UBound(Request) - 1)
                    Array.Copy(Request, 1, Block, 0, Block.Length)
                    Using f As New System.IO.FileStream(Writing, System.IO.FileMode.Append)
                        f.Write(Block, 0, Block.Length)
                    End Using
                    Reply(Line, cOK)
                Case cmdFileDelete
                    If n >= 0 And n < Files.Count Then
                        System.IO.File.Delete(Files(n))
                        Reply(Line, cOK)
                    Else
                        Reply(Line, cERR)
                    End If
                Case Else
                    Reply(Line, cERR)
            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Each raw byte is answered with sync and one byte: 13 with 14, 113 with 114, which starts the
    ''' patch. Patch bytes are echoed; after each 256 comes 10, or 13 when the block was all 0xFF (the
    ''' end). The 113 after the end stores the patch as FOLDER\patch.ahf.
    ''' </summary>
    Private Sub PatchSession(ByVal Line As Rs232)
        Dim Buff(0) As Byte
        Dim Patch As System.IO.MemoryStream = Nothing
        Dim Ended As Boolean = False
        Dim AllFF As Boolean = True

        Do While Line.IsOpen
            If Not ReceiveCData(Buff, Line) Then Continue Do
            If Patch Is Nothing Then
                If Buff(0) = 113 Then Patch = New System.IO.MemoryStream
                If Buff(0) = 13 Or Buff(0) = 113 Then
                    Buff(0) = Buff(0) + 1
                    TransmitCData(Buff, Line)
                End If
            ElseIf Ended Then
                If Buff(0) = 113 Then System.IO.File.WriteAllBytes(System.IO.Path.Combine(Folder, "patch.ahf"), Patch.ToArray())
                Exit Do
            Else
                Patch.WriteByte(Buff(0))
                AllFF = AllFF And Buff(0) = &HFF
                TransmitCData(Buff, Line)
                If Patch.Length Mod 256 = 0 Then
                    Ended = AllFF
                    Buff(0) = IIf(AllFF, 13, 10)
                    TransmitCData(Buff, Line)
                    AllFF = True
                End If
            End If
        Loop
    End Sub

End Module
