''' <summary>
''' Keeps name/value pairs in an XML file, grouped into sections directly under an ARES_config root,
''' and reloads and rewrites the whole file on every call. Each public operation first runs Validate
''' on the path, which sets the shared validate_success flag. If the file is missing, empty,
''' unreadable or not well-formed, InitialFileSet overwrites it with an empty root. An entry is a
''' "folder" element whose two children are "name" then "value". GetKeys lists entries, DeleteKey
''' removes matching ones, and WriteKey deletes a matching pair before appending a fresh one; the
''' overloads without a path use the Path property.
''' </summary>
Friend Class clsINIFile
    ''' <summary>
    ''' Absolute XPath prefix that has the section name appended unescaped, so section "Folders"
    ''' selects "/ARES_config/Folders", meaning only sections that are direct children of the root
    ''' are found.
    ''' </summary>
    Private Const cesta As String = "/ARES_config/"

    ''' <summary>
    ''' Overwritten by every Validate call and read by the caller straight afterwards, so its value
    ''' only describes the most recent path checked.
    ''' </summary>
    Private validate_success As Boolean
    Private reader As System.Xml.XmlValidatingReader = Nothing
    Dim m_sPath As String


    ''' <summary>
    ''' Reports problems through validate_success rather than exceptions: missing file, zero length,
    ''' no read access and XmlException all clear the flag, while other exceptions from opening the
    ''' stream still propagate.
    ''' </summary>
    Private Sub Validate(ByVal xmlFilePath As String)
        Dim file As System.IO.FileStream
        Dim xmlReader As System.Xml.XmlValidatingReader

        ' Starts optimistic; each failing branch below clears it.
        Me.validate_success = True

        'XML file not found:
        If Not System.IO.File.Exists(xmlFilePath) Then

            'First run:
            Me.validate_success = False

            'XML file found:
        Else
            'Open the file to check that it can be read:
            file = New System.IO.FileStream(xmlFilePath, IO.FileMode.Open)

            ' A zero-length file is treated like a missing one, so both a first run and an emptied
            ' file lead callers to reinitialize it.
            If Not file.CanRead Or file.Length = 0 Then
                Me.validate_success = False
                If Not file Is Nothing Then
                    file.Close()
                End If
            Else
                ' The stream was only a readability probe; it is closed before the text reader
                ' opens the same path.
                If Not file Is Nothing Then
                    file.Close()
                End If

                Dim txtReader = New System.Xml.XmlTextReader(xmlFilePath)
                ' With no resolver, external DTDs and entities referenced by the file are not
                ' fetched.
                txtReader.XmlResolver = Nothing
                Try
                    xmlReader = New System.Xml.XmlValidatingReader(txtReader)
                    xmlReader.XmlResolver = Nothing
                    ' Reading to the end forces every well-formedness error to surface as an
                    ' XmlException.
                    While (xmlReader.Read()) 'XmlValidatingReader checks for valid XML syntax - also we want to close it properly.
                    End While
                    If Not xmlReader Is Nothing Then
                        xmlReader.Close()
                    End If
                Catch ex As System.Xml.XmlException
                    ' xmlReader is still Nothing here if the constructor itself threw, hence the
                    ' check.
                    If Not xmlReader Is Nothing Then
                        xmlReader.Close()
                    End If
                    Me.validate_success = False
                End Try
            End If
        End If
    End Sub


    Private Sub Validate()
        Validate(m_sPath)
    End Sub

    Private Sub ValidationEventHandle(ByVal sender As Object, ByVal args As System.Xml.Schema.ValidationEventArgs)
        Me.validate_success = False
        If Not Me.reader Is Nothing Then
            Me.reader.Close()
        End If
    End Sub

    ''' <summary>
    ''' Creates or truncates the file and writes a declaration, a comment and an empty ARES_config
    ''' root, discarding any earlier content, so a later GetKeys returns an empty list.
    ''' </summary>
    Public Sub InitialFileSet(ByVal xmlFilePath As String)

        Dim xmlwriter As New System.Xml.XmlTextWriter(xmlFilePath, System.Text.Encoding.UTF8)
        xmlwriter.Formatting = System.Xml.Formatting.Indented
        xmlwriter.Indentation = 2

        xmlwriter.WriteStartDocument()
        xmlwriter.WriteComment("ARES-G software configuration set")
        xmlwriter.WriteStartElement("ARES_config")
        xmlwriter.WriteEndElement()
        xmlwriter.WriteEndDocument()
        xmlwriter.Flush()
        xmlwriter.Close()
    End Sub


    Public Sub InitialFileSet()
        InitialFileSet(m_sPath)
    End Sub

    ''' <summary>
    ''' Returns an ArrayList of two-element String arrays {name, value}, in document order across
    ''' every section element that matches.
    ''' </summary>
    Public Function GetKeys(ByVal Section As String, ByVal xmlFilePath As String) As ArrayList
        Validate(xmlFilePath)
        If Not Me.validate_success Then
            InitialFileSet(xmlFilePath)
        End If

        Dim keysList As New ArrayList
        Dim nodeList As System.Xml.XmlNodeList
        Dim root As System.Xml.XmlNode

        Dim xmldoc = New System.Xml.XmlDocument
        Dim xmlReader = New System.Xml.XmlTextReader(xmlFilePath)
        xmlReader.XmlResolver = Nothing
        xmldoc.Load(xmlReader)
        If Not xmlReader Is Nothing Then
            xmlReader.Close()
        End If

        root = xmldoc.DocumentElement
        ' Several sibling sections with the same name are all matched and scanned.
        nodeList = root.SelectNodes(cesta & Section)

        For Each nd As System.Xml.XmlNode In nodeList
            For Each nd2 As System.Xml.XmlNode In nd.ChildNodes
                ' Any extra child, such as a comment inside the folder, makes the count differ
                ' from 2, and the entry is skipped; for example,
                ' <folder><name>A</name><value>B</value></folder> yields {"A","B"}.
                If nd2.Name = "folder" And nd2.ChildNodes.Count = 2 Then
                    If nd2.FirstChild.Name = "name" AndAlso nd2.LastChild.Name = "value" Then
                        Dim pair() As String = {"", ""}
                        pair(0) = nd2.FirstChild.InnerText
                        pair(1) = nd2.LastChild.InnerText
                        keysList.Add(pair)
                    End If
                End If
            Next
        Next
        Return keysList
    End Function

    Public Function GetKeys(ByVal Section As String) As ArrayList
        Dim tmp As ArrayList = GetKeys(Section, m_sPath)
        Return tmp
    End Function

    ''' <summary>
    ''' Removes every folder in the section whose name and value both equal the arguments, then
    ''' saves the file even when nothing matched; both return paths give True.
    ''' </summary>
    Public Function DeleteKey(ByVal Section As String, ByVal Key As String, ByVal Value As String, ByVal xmlFilePath As String) As Boolean
        Dim xmldoc As System.Xml.XmlDocument
        Dim root As System.Xml.XmlNode
        Dim xmlReader As System.Xml.XmlTextReader
        Dim xmlwriter As System.Xml.XmlTextWriter
        Dim pnodelist As System.Xml.XmlNodeList

        Validate(xmlFilePath)

        'XML file not found:
        If Not Me.validate_success Then
            ' An invalid file is replaced by an empty root, which holds nothing to delete.
            InitialFileSet(xmlFilePath)
            Return True
        End If

        xmldoc = New System.Xml.XmlDocument

        'Open up the XML file.
        xmlReader = New System.Xml.XmlTextReader(xmlFilePath)
        xmlReader.XmlResolver = Nothing
        xmldoc.Load(xmlReader)
        If Not xmlReader Is Nothing Then
            xmlReader.Close()
        End If

        root = xmldoc.DocumentElement
        pnodelist = root.SelectNodes(cesta & Section)

        'Go though nodes and compare Keys to the query. If found remove node:
        For Each pnode As System.Xml.XmlNode In pnodelist
            ' Walks backwards because RemoveChild shifts later indexes in the live ChildNodes
            ' list; with children 0, 1, 2, removing 1 moves the old 2 to index 1, which a backward
            ' loop has already visited.
            For i As Integer = pnode.ChildNodes.Count - 1 To 0 Step -1
                If pnode.ChildNodes.Item(i).Name = "folder" And pnode.ChildNodes.Item(i).ChildNodes.Count = 2 Then
                    If pnode.ChildNodes.Item(i).FirstChild.Name = "name" AndAlso pnode.ChildNodes.Item(i).LastChild.Name = "value" Then
                        If pnode.ChildNodes.Item(i).FirstChild.InnerText = Key AndAlso pnode.ChildNodes.Item(i).LastChild.InnerText = Value Then
                            pnode.ChildNodes.Item(i).ParentNode.RemoveChild(pnode.ChildNodes.Item(i))
                        End If
                    End If
                End If
            Next
        Next
        ' The document is already in memory and the reader closed, so the writer can truncate the
        ' file and save it again.
        xmlwriter = New System.Xml.XmlTextWriter(xmlFilePath, System.Text.Encoding.UTF8)
        xmlwriter.Formatting = System.Xml.Formatting.Indented
        xmlwriter.Indentation = 2
        xmldoc.Save(xmlwriter)
        xmlwriter.Close()
        Return True
    End Function

    Public Function DeleteKey(ByVal Section As String, ByVal Key As String, ByVal Value As String) As Boolean
        Dim tmp As Boolean = DeleteKey(Section, Key, Value, m_sPath)
        Return tmp
    End Function

    ''' <summary>
    ''' Because DeleteKey matches on name and value together, writing ("S","k","1") and then
    ''' ("S","k","2") leaves two entries named k rather than replacing the first.
    ''' </summary>
    Public Function WriteKey(ByVal Section As String, ByVal Key As String, ByVal Value As String, ByVal xmlFilePath As String) As Boolean
        Dim xmldoc As System.Xml.XmlDocument
        Dim root As System.Xml.XmlNode
        Dim xmlReader As System.Xml.XmlTextReader

        Validate(xmlFilePath)

        'XML file not found:
        If Not Me.validate_success Then
            ' DeleteKey validates again below and now finds the freshly written root.
            InitialFileSet(xmlFilePath)
        End If

        'Make sure that no duplicate of element is entered:
        DeleteKey(Section, Key, Value, xmlFilePath)

        ' Reloads from disk because DeleteKey saved its removals there.
        xmldoc = New System.Xml.XmlDocument

        'Open up the XML file.
        xmlReader = New System.Xml.XmlTextReader(xmlFilePath)
        xmlReader.XmlResolver = Nothing
        xmldoc.Load(xmlReader)
        If Not xmlReader Is Nothing Then
            xmlReader.Close()
        End If

        root = xmldoc.DocumentElement
        ' If several sections share the name, the new entry goes into the first one.
        Dim Node As System.Xml.XmlNode = root.SelectSingleNode(cesta + Section)

        'Node not found - write new node:
        If Node Is Nothing Then
            ' Appended directly under the root, so the same XPath finds this section on later
            ' calls.
            Node = xmldoc.CreateNode(System.Xml.XmlNodeType.Element, Section, "")
            xmldoc.DocumentElement.AppendChild(Node)
        End If

        Dim nodeq As System.Xml.XmlNode = xmldoc.CreateNode(System.Xml.XmlNodeType.Element, "folder", "")

        Dim nodeKeyTag As System.Xml.XmlNode = xmldoc.CreateNode(System.Xml.XmlNodeType.Element, "name", "")
        ' The key is stored as a text node, and the writer escapes characters such as < and & when
        ' saving.
        Dim nodeKeyElement As System.Xml.XmlNode = xmldoc.CreateNode(System.Xml.XmlNodeType.Text, "name", "")
        nodeKeyElement.Value = Key
        nodeKeyTag.AppendChild(nodeKeyElement)

        Dim nodeValueTag As System.Xml.XmlNode = xmldoc.CreateNode(System.Xml.XmlNodeType.Element, "value", "")
        Dim nodeValueElement As System.Xml.XmlNode = xmldoc.CreateNode(System.Xml.XmlNodeType.Text, "value", "")
        nodeValueElement.Value = Value
        nodeValueTag.AppendChild(nodeValueElement)

        nodeq.AppendChild(nodeKeyTag)
        nodeq.AppendChild(nodeValueTag)

        Node.AppendChild(nodeq)

        Dim xmlwriter As New System.Xml.XmlTextWriter(xmlFilePath, System.Text.Encoding.UTF8)
        xmlwriter.Formatting = System.Xml.Formatting.Indented
        xmlwriter.Indentation = 2
        xmldoc.Save(xmlwriter)
        xmlwriter.Close()
        Return True
    End Function

    Public Function WriteKey(ByVal Section As String, ByVal Key As String, ByVal Value As String) As Boolean
        Dim tmp As Boolean = WriteKey(Section, Key, Value, m_sPath)
        Return tmp
    End Function

    ''' <summary>
    ''' Stays Nothing until assigned; the overloads without a path pass m_sPath straight through, so
    ''' set it before calling them.
    ''' </summary>
    Public Property Path() As String
        Get
            Return m_sPath
        End Get
        Set(ByVal Value As String)
            m_sPath = Value
        End Set
    End Property

End Class
