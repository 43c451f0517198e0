' Stand-in for the Windows scripting runtime's file system object (no COM on these machines): only
' the members the program calls, done on System.IO.
Namespace Scripting

    Public Enum IOMode
        ForReading = 1
        ForWriting = 2
    End Enum

    Public Enum Tristate
        TristateFalse = 0
    End Enum

    Public Enum SpecialFolderConst
        WindowsFolder = 0
    End Enum

    Public Class FileSystemObject

        Public Function FolderExists(ByVal FolderSpec As String) As Boolean
            Return System.IO.Directory.Exists(FolderSpec)
        End Function

        Public Function FileExists(ByVal FileSpec As String) As Boolean
            Return System.IO.File.Exists(FileSpec)
        End Function

        Public Sub CreateFolder(ByVal Path As String)
            ' As in the library it stands for, an existing folder is an error.
            If System.IO.Directory.Exists(Path) Then Throw New System.IO.IOException("File already exists")
            System.IO.Directory.CreateDirectory(Path)
        End Sub

        Public Sub DeleteFolder(ByVal FolderSpec As String)
            System.IO.Directory.Delete(FolderSpec, True)
        End Sub

        Public Function GetFolder(ByVal FolderPath As String) As Folder
            If Not System.IO.Directory.Exists(FolderPath) Then Throw New System.IO.DirectoryNotFoundException("Path not found: " & FolderPath)
            Return New Folder(FolderPath)
        End Function

        ''' <summary>
        ''' The argument is ignored and the Windows folder is always returned, whereas
        ''' GetSpecialFolder in the Windows scripting runtime also answers the system and temporary
        ''' folder constants.
        ''' </summary>
        Public Function GetSpecialFolder(ByVal SpecialFolder As SpecialFolderConst) As Folder
            Return New Folder(Environment.GetFolderPath(Environment.SpecialFolder.Windows))
        End Function

        ''' <summary>
        ''' Format is ignored, so text is always code page 1252, and any mode other than ForReading
        ''' rewrites the file from its start; in the scripting runtime TristateTrue opens Unicode
        ''' text and ForAppending writes after the existing end.
        ''' </summary>
        Public Function OpenTextFile(ByVal FileName As String, Optional ByVal IOMode As IOMode = IOMode.ForReading, Optional ByVal Create As Boolean = False, Optional ByVal Format As Tristate = Tristate.TristateFalse) As TextStream
            Return New TextStream(FileName, IOMode, Create)
        End Function

        Public Function GetBaseName(ByVal Path As String) As String
            Return System.IO.Path.GetFileNameWithoutExtension(Path)
        End Function

        Public Function GetFileName(ByVal Path As String) As String
            Return System.IO.Path.GetFileName(Path)
        End Function

    End Class

    Public Class FileSystemObjectClass
        Inherits FileSystemObject
    End Class

    Public Class Folder

        Private m_Path As String

        Friend Sub New(ByVal Path As String)
            m_Path = Path
        End Sub

        Public ReadOnly Property Path() As String
            Get
                Return m_Path
            End Get
        End Property

        ''' <summary>
        ''' Setting the name renames the folder on disk.
        ''' </summary>
        Public Property Name() As String
            Get
                Return System.IO.Path.GetFileName(m_Path)
            End Get
            Set(ByVal Value As String)
                Dim NewPath As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(m_Path), Value)
                System.IO.Directory.Move(m_Path, NewPath)
                m_Path = NewPath
            End Set
        End Property

        Public ReadOnly Property SubFolders() As Folders
            Get
                Return New Folders(m_Path)
            End Get
        End Property

        Public ReadOnly Property Files() As Files
            Get
                Return New Files(m_Path)
            End Get
        End Property

    End Class

    Public Class Folders
        Implements IEnumerable

        Private m_List As New ArrayList

        Friend Sub New(ByVal Path As String)
            Dim d As String
            ' In name order, as NTFS lists them
            For Each d In Sorted(System.IO.Directory.GetDirectories(Path))
                m_List.Add(New Folder(d))
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_List.GetEnumerator()
        End Function

        Friend Shared Function Sorted(ByVal Names() As String) As String()
            Array.Sort(Names, StringComparer.OrdinalIgnoreCase)
            Return Names
        End Function

    End Class

    Public Class Files
        Implements IEnumerable

        Private m_List As New ArrayList

        Friend Sub New(ByVal Path As String)
            Dim f As String
            For Each f In Folders.Sorted(System.IO.Directory.GetFiles(Path))
                m_List.Add(New File(f))
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_List.GetEnumerator()
        End Function

    End Class

    Public Class File

        Private m_Path As String

        Friend Sub New(ByVal Path As String)
            m_Path = Path
        End Sub

        Public ReadOnly Property Path() As String
            Get
                Return m_Path
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return System.IO.Path.GetFileName(m_Path)
            End Get
        End Property

        Public Function OpenAsTextStream(ByVal IOMode As IOMode, ByVal Format As Tristate) As TextStream
            Return New TextStream(m_Path, IOMode, False)
        End Function

    End Class

    ''' <summary>
    ''' ANSI text (code page 1252), the only format the program asks for. Lines end with CR LF when
    ''' written; reading or skipping past the end raises an error.
    ''' </summary>
    Public Class TextStream

        Private m_Reader As System.IO.StreamReader
        Private m_Writer As System.IO.StreamWriter

        Friend Sub New(ByVal FileName As String, ByVal IOMode As IOMode, ByVal Create As Boolean)
            Dim Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
            If IOMode = IOMode.ForReading Then
                m_Reader = New System.IO.StreamReader(FileName, Enc, False)
            Else
                If Not Create And Not System.IO.File.Exists(FileName) Then Throw New System.IO.FileNotFoundException("File not found", FileName)
                m_Writer = New System.IO.StreamWriter(FileName, False, Enc)
            End If
        End Sub

        ''' <summary>
        ''' A stream opened for writing has no reader, so this, ReadLine and SkipLine fail with a
        ''' null reference error there, as do Write and WriteLine on a reading stream; the scripting
        ''' runtime raises a bad file mode error instead.
        ''' </summary>
        Public ReadOnly Property AtEndOfStream() As Boolean
            Get
                Return m_Reader.Peek() < 0
            End Get
        End Property

        Public Function ReadLine() As String
            If AtEndOfStream Then Throw New System.IO.EndOfStreamException("Input past end of file")
            Return m_Reader.ReadLine()
        End Function

        Public Sub SkipLine()
            ReadLine()
        End Sub

        Public Sub Write(ByVal Text As String)
            m_Writer.Write(Text)
        End Sub

        Public Sub WriteLine(Optional ByVal Text As String = "")
            m_Writer.Write(Text & vbCrLf)
        End Sub

        Public Sub Close()
            If Not m_Reader Is Nothing Then m_Reader.Close()
            If Not m_Writer Is Nothing Then m_Writer.Close()
        End Sub

    End Class

End Namespace
