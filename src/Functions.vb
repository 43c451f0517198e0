''' <summary>
''' Serial-link helpers for a device on a COM port. Connect opens a port, asks for the device name
''' with GetStrNo and reports the outcome in the shared stbStatus1 status bar. Every request goes
''' out through TransmitData as a frame of cSYNC, a length byte one less than the payload size, then
''' the payload, with any &amp;HAA or &amp;HAB byte sent as &amp;HAB followed by its bitwise
''' inverse; ReceiveData undoes that framing. The C variants send and receive raw bytes with no
''' length or escaping. GetString, GetInteger, GetLong and GetSingle decode fields of received
''' buffers, while MakeFileHeader and GetFileHeader build or fetch the 107-byte file header.
''' </summary>
Module Functions

    ''' <summary>
    ''' Written by Connect and Disconnect: panel 0 holds the progress message, panel 1 the device
    ''' name and version, panel 2 the serial number. It has to be assigned before either runs,
    ''' because both index its panels directly.
    ''' </summary>
    Public stbStatus1 As System.Windows.Forms.StatusBar

    Enum eMeasureType
        eMT_GEN = 0
        eMT_WA = 1
        eMT_WB = 2
        eMT_WG = 3
        eMT_WS = 4
        eMT_DD = 5
        eMT_EDD = 6
        eMT_PD = 7
        eMT_PP = 8
        eMT_MSG = 9
        eMT_RPD = 10
    End Enum

    ''' <summary>
    ''' Codes passed to GetFileExt and stored in bytes 101-102 of a header by MakeFileHeader; the
    ''' numbering has gaps, so values such as 9 or 12 match no member.
    ''' </summary>
    Enum eFileType
        eFT_Unknown = 0
        eFT_SP = 1
        eFT_RP = 2
        eFT_VES = 3
        eFT_MC2D = 4
        eFT_MC3D = 5
        eFT_BH = 6
        eFT_BS = 7
        eFT_UD = 8
        eFT_SPSet = 11
        eFT_VSS = 15
        eFT_MCS = 16
        eFT_M3S = 17
        eFT_UDS = 18
    End Enum

    '*** Query related ********
    Public Const LVM_FIRST As Short = &H1000
    ''' <summary>
    ''' Windows shell folder picker; BROWSEINFO is passed by reference, so its fields must stay in
    ''' the order of the native structure.
    ''' </summary>
    Public Declare Function SHBrowseForFolder Lib "shell32.dll" Alias "SHBrowseForFolderA" (ByRef lpBrowseInfo As BROWSEINFO) As Integer

    ' User structure to store browser info
    Public Structure BROWSEINFO
        Dim hOwner As Integer
        Dim pidlRoot As Integer
        Dim pszDisplayName As String
        Dim lpszTitle As String
        Dim ulFlags As Integer
        Dim lpfn As Integer
        Dim lParam As Integer
        Dim iImage As Integer
    End Structure

    ' DLL declarations to load common dialog

    Public Declare Function SHGetPathFromIDList Lib "shell32.dll" Alias "SHGetPathFromIDListA" (ByVal _
    pidl As Integer, ByVal pszPath As String) As Integer

    ''' <summary>
    ''' Flag for BROWSEINFO.ulFlags that limits the picker to file system folders.
    ''' </summary>
    Public Const BIF_RETURNONLYFSDIRS As Short = 1


    ''' <summary>
    ''' Starts every frame in both directions; inside a ReceiveData frame an unescaped cSYNC also
    ''' ends the frame.
    ''' </summary>
    Public Const cSYNC As Short = &HAAs

    Public Const cOK As Short = 0
    Public Const cERR As Short = &HFFs

    ''' <summary>
    ''' Command codes sent as the first payload byte of a TransmitData frame.
    ''' </summary>
    Public Const cmdDeviceOff As Short = 0
    Public Const cmdGetStrID As Short = 1
    Public Const cmdGetFileName As Short = 2
    Public Const cmdMemoryErase As Short = 3
    Public Const cmdFileNew As Short = 4
    Public Const cmdFileOpenWR As Short = 5
    Public Const cmdFileOpenRD As Short = 6
    Public Const cmdFileDelete As Short = 7
    Public Const cmdFileRead As Short = 8
    Public Const cmdFileWrite As Short = 9

    ''' <summary>
    ''' String indices sent with cmdGetStrID by GetStrNo.
    ''' </summary>
    Public Const idsDeviceName As Short = 1
    Public Const idsDeviceVersion As Short = 3
    Public Const idsDeviceSN As Short = 5

    ''' <summary>
    ''' GetFileHeader accepts a reply only when it is exactly this many bytes long.
    ''' </summary>
    Public Const cFileHeaderLength As Short = 107

    ''' <summary>
    ''' Opens the port at 115200 baud, no parity and one stop bit, then closes it at once; any
    ''' exception from Open or Close gives False.
    ''' </summary>
    Private Function IsPortAvailable(ByVal ComPort As Integer, ByVal m_CommPort As Rs232) As Boolean
        Try
            m_CommPort.Open(ComPort, 115200, 8, Rs232.DataParity.Parity_None, Rs232.DataStopBit.StopBit_1, 4096)
            m_CommPort.Close()
            IsPortAvailable = True
        Catch
            IsPortAvailable = False
        End Try
    End Function

    ''' <summary>
    ''' Returns True once a port answers with one of the accepted device names, leaving that port
    ''' open; otherwise the port is closed and the status bar reports no connection. COMNo 0 scans
    ''' COM1 to COM15: with no device the loop tries 1 to 15, wraps COMNo back to 1 and then exits
    ''' because LoopCount is not below 0. A nonzero COMNo is tried once.
    ''' </summary>
    Function Connect(ByVal COMNo As Short, ByVal m_CommPort As Rs232) As Boolean

        Dim AutoSelect As Boolean
        Dim LoopCount As Short
        Dim CommState As Boolean
        Dim StrTmp As String

        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        CommState = False
        stbStatus1.Panels(1).Text = "Not connect"
        stbStatus1.Panels(2).Text = ""

        ' Errors from Open or the status bar are ignored, so the search moves on to the next port
        ' instead of throwing.
        On Error Resume Next

        AutoSelect = (COMNo = 0)
        If (AutoSelect) Then
            COMNo = 1
        End If

        LoopCount = 0

        ' Closing first lets Open below reconnect a port that was already open.
        If m_CommPort.IsOpen Then
            m_CommPort.Close()
        End If

        Do
            Err.Clear()

            stbStatus1.Panels(0).Text = "Search device..."

            ' Device link settings: 57600 baud, 8 data bits, even parity, two stop bits.
            m_CommPort.Open(COMNo, 57600, 8, Rs232.DataParity.Parity_Even, Rs232.DataStopBit.StopBit_2, 1024)
            Dim Found = False
            If m_CommPort.IsOpen Then
                Dim timeout As Single
                stbStatus1.Panels(0).Text = "Search device " & "at COM" & COMNo & "..."
                ' Waits half a second while pumping window messages before the first request,
                ' keeping the window responsive.
                timeout = DateAndTime.Timer + 0.5
                Do
                    Application.DoEvents()
                Loop Until DateAndTime.Timer > timeout
                StrTmp = GetStrNo(idsDeviceName, m_CommPort)
                ' Only an exact match counts; the empty string GetStrNo returns after a timeout
                ' fails the test.
                Found = (StrTmp = "ARES-G2") Or (StrTmp = "ARES-G3") Or (StrTmp = "ARES-G4") Or (StrTmp = "ARES-3D") Or (StrTmp = "ARES-850")
            End If

            If Found Then
                ' Name, version and serial number each take a separate request and reply.
                stbStatus1.Panels(1).Text = " " & GetStrNo(idsDeviceName, m_CommPort) & " v" & GetStrNo(idsDeviceVersion, m_CommPort) & " "
                stbStatus1.Panels(2).Text = " SN: " & GetStrNo(idsDeviceSN, m_CommPort) & " "
                stbStatus1.Panels(0).Text = "Found" & " " & stbStatus1.Panels(1).Text & " " & "at COM" & COMNo
                CommState = True
                Exit Do
            Else
                If m_CommPort.IsOpen Then
                    m_CommPort.Close()
                End If
                If AutoSelect Then
                    COMNo = COMNo + 1
                    ' After COM15 the number wraps to 1 and control falls through to the retry
                    ' check; below that the next port is tried at once.
                    If (COMNo > 15) Then
                        COMNo = 1
                    Else
                        Continue Do
                    End If
                End If
                If (LoopCount < 0) Then
                    LoopCount = LoopCount + 1
                    Dim timeout As Single
                    timeout = DateAndTime.Timer + 0.5
                    Do
                        System.Windows.Forms.Application.DoEvents()
                    Loop Until DateAndTime.Timer > timeout
                Else
                    Exit Do
                End If
            End If
        Loop

        If (CommState = False) Then
            stbStatus1.Panels(0).Text = "Device is not connected!"
            stbStatus1.Panels(1).Text = "Not connect"
            stbStatus1.Panels(2).Text = ""
        End If

        Connect = CommState

        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Default

    End Function

    ''' <summary>
    ''' Sends a one-byte cmdDeviceOff frame, closes the port and resets the status bar; does nothing
    ''' if the port is already closed.
    ''' </summary>
    Function Disconnect(ByVal m_CommPort As Rs232) As Boolean

        Dim DataBuff As Byte()

        If m_CommPort.IsOpen Then
            ReDim DataBuff(0)
            DataBuff(0) = cmdDeviceOff
            Call TransmitData(DataBuff, m_CommPort)
            m_CommPort.Close()
            stbStatus1.Panels(0).Text = "Device is disconnected!"
            stbStatus1.Panels(1).Text = "Not connect"
            stbStatus1.Panels(2).Text = ""
        End If

    End Function

    Function Disconnect() As Boolean


    End Function

    ''' <summary>
    ''' Sends a two-byte cmdGetStrID request and turns the reply bytes into characters; returns an
    ''' empty string when ReceiveData fails. DataBuff is reused for the reply, which ReceiveData
    ''' reallocates.
    ''' </summary>
    Function GetStrNo(ByRef StrNo As Byte, ByVal m_CommPort As Rs232) As String

        Dim StrBuff As String
        Dim DataBuff(1) As Byte
        Dim i As Short

        DataBuff(0) = cmdGetStrID
        DataBuff(1) = StrNo

        TransmitData(DataBuff, m_CommPort)

        StrBuff = ""
        If ReceiveData(DataBuff, m_CommPort) Then
            ' The last reply byte is left out, so a five-byte reply gives a four-character string.
            For i = 0 To UBound(DataBuff) - 1
                StrBuff = StrBuff & Chr(DataBuff(i))
            Next i
        End If

        GetStrNo = StrBuff

    End Function

    ''' <summary>
    ''' Returns True after reading one frame, or False if no cSYNC arrives within 1 second or the
    ''' frame is not done within 5 seconds after that. The first decoded byte is the length L, and
    ''' DataBuff is reallocated to L + 1 bytes to match TransmitData; a length byte of 3 gives four
    ''' payload bytes.
    ''' </summary>
    Public Function ReceiveData(ByRef DataBuff() As Byte, ByVal m_CommPort As Rs232) As Boolean

        Dim timeout As Single
        Dim i As Short
        Dim Data As Byte
        Dim Lenght As Boolean
        Dim InvertNext As Boolean

        On Error Resume Next

        timeout = DateAndTime.Timer + 1
        Do
            If DateAndTime.Timer > timeout Then Exit Function
            System.Windows.Forms.Application.DoEvents()
            ' Bytes that arrive before the first cSYNC are discarded.
            If m_CommPort.Read(1) = 1 Then
                If m_CommPort.InputStream(0) = cSYNC Then Exit Do
            End If
        Loop

        InvertNext = False
        Lenght = True
        i = 0

        ' One 5-second deadline covers the whole frame, not each byte.
        timeout = DateAndTime.Timer + 5
        Do
            Do
                If DateAndTime.Timer > timeout Then Exit Function
                System.Windows.Forms.Application.DoEvents()

            Loop Until m_CommPort.Read(1) = 1

            Data = m_CommPort.InputStream(0)
            ' A raw cSYNC ends the frame and the function still returns True; if the length was
            ' already read, unfilled bytes of DataBuff stay 0.
            If (Data = cSYNC) Then Exit Do
            ' &HAB is an escape: the next byte arrives bitwise inverted, so &HAB &H55 decodes to
            ' &HAA.
            If (InvertNext) Then
                Data = Not Data
                InvertNext = False
            Else
                If (Data = &HABs) Then
                    InvertNext = True
                    Continue Do
                End If
            End If

            If (Lenght) Then
                ReDim DataBuff(Data)
                Lenght = False
            Else
                DataBuff(i) = Data
                i = i + 1
            End If

        Loop Until i > UBound(DataBuff)

        ReceiveData = True

    End Function

    ''' <summary>
    ''' Waits up to 1 second for cSYNC, then up to 5 seconds for one raw byte, which is stored
    ''' unescaped in DataBuff(0). DataBuff is not reallocated, so it needs at least one element.
    ''' </summary>
    Public Function ReceiveCData(ByRef DataBuff() As Byte, ByVal m_CommPort As Rs232) As Boolean

        Dim timeout As Single
        Dim i As Short
        Dim Data As Byte
        Dim Lenght As Boolean
        Dim InvertNext As Boolean

        On Error Resume Next

        timeout = DateAndTime.Timer + 1
        Do
            If DateAndTime.Timer > timeout Then Exit Function
            System.Windows.Forms.Application.DoEvents()
            If m_CommPort.Read(1) = 1 Then
                If m_CommPort.InputStream(0) = cSYNC Then Exit Do
            End If
        Loop

        InvertNext = False
        Lenght = True
        i = 0

        timeout = DateAndTime.Timer + 5
        Do Until m_CommPort.Read(1) = 1
            If DateAndTime.Timer > timeout Then Exit Function
            System.Windows.Forms.Application.DoEvents()
        Loop

        Data = m_CommPort.InputStream(0)
        DataBuff(i) = Data

        ReceiveCData = True

    End Function

    ''' <summary>
    ''' Clears pending input so stale bytes cannot be read as the reply, then writes cSYNC, the
    ''' length byte and the escaped payload in a single Write. The length byte is UBound - LBound,
    ''' one less than the element count, and is escaped like the payload; a two-byte request starts
    ''' &amp;HAA &amp;H01.
    ''' </summary>
    Function TransmitData(ByRef DataBuff() As Byte, ByVal m_CommPort As Rs232) As Boolean

        Dim Data As Byte
        Dim i As Short
        Dim TcpBuff As String
        Dim TcpArray As New System.Collections.ArrayList()
        Dim ReturnArray() As Byte

        m_CommPort.ClearInputBuffer()

        Data = cSYNC
        TcpBuff = Chr(Data).ToString()
        TcpArray.Add(Data)

        Data = UBound(DataBuff) - LBound(DataBuff) 'check size
        If (Data = cSYNC Or Data = &HABs) Then
            Data = &HABs
            TcpBuff = TcpBuff & Chr(Data).ToString()
            TcpArray.Add(Data)
            Data = Not CByte(UBound(DataBuff) - LBound(DataBuff))
        End If
        TcpBuff = TcpBuff & Chr(Data).ToString()
        TcpArray.Add(Data)

        ' Escaping example: a payload byte &HAB goes out as &HAB &H54.
        For i = 0 To UBound(DataBuff)
            Data = DataBuff(i)
            If (Data = cSYNC Or Data = &HABs) Then
                Data = &HABs
                TcpBuff = TcpBuff & Chr(Data).ToString()
                TcpArray.Add(Data)
                Data = Not DataBuff(i)
            End If
            TcpBuff = TcpBuff & Chr(Data).ToString()
            TcpArray.Add(Data)
        Next i

        ReDim ReturnArray(TcpArray.Count - 1)
        TcpArray.CopyTo(ReturnArray)

        m_CommPort.Write(ReturnArray)

    End Function

    ''' <summary>
    ''' Clears pending input, then sends cSYNC followed by the raw bytes, with no length byte and no
    ''' escaping.
    ''' </summary>
    Public Function TransmitCData(ByRef DataBuff() As Byte, ByVal m_CommPort As Rs232) As Boolean

        Dim Data As Byte
        Dim i As Short
        Dim TcpBuff As String
        Dim TcpArray As New System.Collections.ArrayList()
        Dim ReturnArray() As Byte

        m_CommPort.ClearInputBuffer()

        Data = cSYNC
        TcpBuff = Chr(Data).ToString()
        TcpArray.Add(Data)

        For i = 0 To UBound(DataBuff)
            Data = DataBuff(i)
            TcpBuff = TcpBuff & Chr(Data).ToString()
            TcpArray.Add(Data)
        Next i

        ReDim ReturnArray(TcpArray.Count - 1)
        TcpArray.CopyTo(ReturnArray)

        m_CommPort.Write(ReturnArray)

    End Function

    ''' <summary>
    ''' Reads characters from StartPos until a 0 byte or MaxLength characters, whichever comes
    ''' first; &amp;H41 &amp;H42 &amp;H00 gives "AB".
    ''' </summary>
    Public Function GetString(ByRef Buff() As Byte, ByRef StartPos As Short, Optional ByRef MaxLength As Short = 255) As String

        Dim StrBuff As String
        Dim i As Short

        StrBuff = ""

        For i = 0 To MaxLength - 1
            If Buff(StartPos + i) = 0 Then Exit For
            StrBuff = StrBuff & Chr(Buff(StartPos + i))
        Next i

        GetString = StrBuff

    End Function

    ''' <summary>
    ''' Decodes a little-endian signed 16-bit value by writing the two bytes to a memory stream and
    ''' reading them back with BinaryReader; &amp;H34 &amp;H12 gives 4660, and &amp;HFF &amp;HFF
    ''' gives -1.
    ''' </summary>
    Public Function GetInteger(ByRef Buff() As Byte, ByRef StartPos As Short) As Short

        Dim B As System.IO.BinaryWriter
        Dim R As System.IO.BinaryReader
        Dim S As System.IO.MemoryStream
        S = New System.IO.MemoryStream()
        B = New System.IO.BinaryWriter(S)
        B.Write(Buff(StartPos - 0))
        B.Write(Buff(StartPos + 1))
        B.Flush()
        R = New System.IO.BinaryReader(S)
        S.Position = 0
        GetInteger = R.ReadInt16()
        S.Close()

    End Function

    ''' <summary>
    ''' Same approach for a little-endian signed 32-bit value in four bytes starting at StartPos.
    ''' </summary>
    Public Function GetLong(ByVal Buff() As Byte, ByVal StartPos As Short) As Integer

        Dim B As System.IO.BinaryWriter
        Dim R As System.IO.BinaryReader
        Dim S As System.IO.MemoryStream
        S = New System.IO.MemoryStream()
        B = New System.IO.BinaryWriter(S)
        B.Write(Buff(StartPos - 0))
        B.Write(Buff(StartPos + 1))
        B.Write(Buff(StartPos + 2))
        B.Write(Buff(StartPos + 3))
        B.Flush()
        R = New System.IO.BinaryReader(S)
        S.Position = 0
        GetLong = R.ReadInt32()
        S.Close()

    End Function

    ''' <summary>
    ''' Same approach for a four-byte little-endian IEEE single; &amp;H00 &amp;H00 &amp;H80 &amp;H3F
    ''' gives 1.0.
    ''' </summary>
    Public Function GetSingle(ByRef Buff() As Byte, ByRef StartPos As Short) As Single

        Dim B As System.IO.BinaryWriter
        Dim R As System.IO.BinaryReader
        Dim S As System.IO.MemoryStream
        S = New System.IO.MemoryStream()
        B = New System.IO.BinaryWriter(S)
        B.Write(Buff(StartPos - 0))
        B.Write(Buff(StartPos + 1))
        B.Write(Buff(StartPos + 2))
        B.Write(Buff(StartPos + 3))
        B.Flush()
        R = New System.IO.BinaryReader(S)
        S.Position = 0
        GetSingle = R.ReadSingle()
        S.Close()

    End Function

    ''' <summary>
    ''' Each replacement keeps the string length, so later positions stay valid during the loop;
    ''' "a:b" becomes "a_b".
    ''' </summary>
    Public Function RemWrongChars(ByVal instr As String) As String
        'Removes wrong characters from the file name
        Dim i As Byte
        Dim sChar As Char

        For i = 1 To instr.Length
            ' Mid from position i returns the rest of the string; converting it to Char keeps only
            ' its first character.
            sChar = CStr(Mid(instr, i))
            If sChar = "\" Or sChar = "/" Or sChar = "*" Or sChar = "?" Or sChar = "<" Or sChar = ">" Or sChar = "|" Or sChar = ":" Then
                instr = Mid(instr, 1, i - 1) & "_" & Mid(instr, i + 1, instr.Length - i)
            End If
        Next

        RemWrongChars = instr

    End Function

    ''' <summary>
    ''' The file extension of a device file type, "" for a type the device does not store.
    ''' </summary>
    Public Function GetFileExt(ByVal FileType As Short) As String

        Select Case FileType
            Case eFileType.eFT_SP : GetFileExt = "sp"
            Case eFileType.eFT_RP : GetFileExt = "rp"
            Case eFileType.eFT_VES : GetFileExt = "ves"
            Case eFileType.eFT_MC2D : GetFileExt = "2dm"
            Case eFileType.eFT_MC3D : GetFileExt = "3dm"
            Case eFileType.eFT_BH : GetFileExt = "bhs"
            Case eFileType.eFT_BS : GetFileExt = "bss"
            Case eFileType.eFT_UD : GetFileExt = "uds"
            Case eFileType.eFT_VSS : GetFileExt = "vss"
            Case eFileType.eFT_MCS : GetFileExt = "mcs"
            Case eFileType.eFT_M3S : GetFileExt = "m3s"
            Case Else : GetFileExt = ""
        End Select

    End Function

    ''' <summary>
    ''' The cFileHeaderLength bytes that describe a device file: the name without extension,
    ''' 0-padded, in bytes 0-100, the type in 101-102 and the size in 103-106, little-endian.
    ''' </summary>
    Public Function MakeFileHeader(ByVal Name As String, ByVal FileType As Short, ByVal Size As Integer) As Byte()

        Dim Header(cFileHeaderLength - 1) As Byte
        Dim i As Short

        ' Names longer than 101 characters are cut; shorter ones leave the remaining name bytes 0,
        ' which GetString treats as the end.
        For i = 0 To Math.Min(Len(Name), 101) - 1
            Header(i) = Asc(Name.Chars(i))
        Next i
        ' On little-endian machines Size 1000 fills bytes 103-106 with &HE8 &H03 &H00 &H00.
        BitConverter.GetBytes(FileType).CopyTo(Header, 101)
        BitConverter.GetBytes(Size).CopyTo(Header, 103)

        MakeFileHeader = Header

    End Function

    ''' <summary>
    ''' Asks the device for the header of file FileNo (0-based). False when there is no such file or
    ''' no reply.
    ''' </summary>
    Public Function GetFileHeader(ByVal FileNo As Short, ByRef Header() As Byte, ByVal m_CommPort As Rs232) As Boolean

        ' The request is cmdGetFileName followed by FileNo as two little-endian bytes; file 258 is
        ' sent as &H02 &H02 &H01.
        Dim DataBuff(2) As Byte

        DataBuff(0) = cmdGetFileName
        BitConverter.GetBytes(FileNo).CopyTo(DataBuff, 1)
        TransmitData(DataBuff, m_CommPort)

        ' The result stays False unless a reply arrives; ReceiveData reallocates Header to the
        ' reply length.
        If ReceiveData(Header, m_CommPort) Then
            GetFileHeader = (UBound(Header) = cFileHeaderLength - 1)
        End If

    End Function

End Module
