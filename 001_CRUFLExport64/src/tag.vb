''' <summary>
''' Keeps an ordered list of name/value pairs in memory, fills it from the elements of an XML file,
''' and writes it back as a flat XML document. Load clears the list and reads every element with the
''' requested name. Store updates a pair by name or appends a new one, and the Fetch and Exists
''' members read pairs by name or by position. Save writes each pair that has a value as a child
''' element of a TagDocument root. Tags and TagCount are the shared state: rows 0 to TagCount - 1
''' are live.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("CB13B831-C3DD-43D7-BDA9-FC8A384F7857"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class Tag
    Implements AlraTroInterfaces.iTag
    Dim Savetag As String
    Dim SaveVal As String
    Dim SaveID As Long
    Dim SaveGroup As String
    Dim SaveAttr As String
    Dim SaveGroupID As Long
    Dim SaveEndGroup As String
    Dim SaveEndID As Long
    Dim SFileName As String
    Dim sDocument As String
    Dim sPrefix As String
    Dim sBody As String
    Dim iCount As Long

    ' Tag Control Properties
    Dim Tags(8000, 1) As String
    ''' <summary>
    ''' The number of live rows in Tags. Column 0 of each row holds the name and column 1 the value,
    ''' with room for rows 0 to 8000.
    ''' </summary>
    Dim TagCount As Integer
    Dim TagFile As String
    ''' <summary>
    ''' Clear replaces this document, so each Load parses the file into a fresh one.
    ''' </summary>
    Dim xDoc As System.Xml.XmlDocument

    Public Function Load(sFile As String, TagNames As String) As String Implements AlraTroInterfaces.iTag.Load
        Dim xNodes As System.Xml.XmlNodeList
        Dim xN As System.Xml.XmlNode
        Dim iPos As Integer

        Call Clear()
        TagFile = sFile
        TagCount = 0
        ' An empty file name still clears the list and returns no error text.
        If sFile = "" Then Return ""
        If Not IO.File.Exists(sFile) Then Return "UFL Error: Cannot find file=" & sFile
        xDoc.Load(sFile)
        ' GetElementsByTagName matches at any depth. With TagNames set to Item, every Item element
        ' becomes one pair; the pairs all share that name, and each holds its element's whole
        ' inner text.
        xNodes = xDoc.GetElementsByTagName(TagNames)
        For Each xN In xNodes
            iPos = TagCount
            TagCount += 1
            Tags(iPos, 0) = xN.Name
            Tags(iPos, 1) = xN.InnerText
        Next
        Return "Load " & TagCount & " tags into memory"
    End Function
    Public Function Save(sFile As String) As String Implements AlraTroInterfaces.iTag.Save
        Dim x As Integer
        Dim xSave As New Text.StringBuilder
        ' This is a local document, separate from the field that Load fills, so saving leaves the
        ' loaded copy unchanged.
        Dim xDoc As System.Xml.XmlDocument
        Dim nParent As System.Xml.XmlNode
        Dim nChild As System.Xml.XmlNode
        xDoc = New System.Xml.XmlDocument
        xSave.AppendLine("<TagDocument>")
        xSave.AppendLine("</TagDocument>")
        xDoc.LoadXml(xSave.ToString)
        nParent = xDoc.SelectSingleNode("TagDocument")
        Try
            'Save TagNames
            If TagCount > 0 Then
                For x = 0 To TagCount - 1
                    ' Pairs with an empty value are left out, though the count in the returned
                    ' message still includes them.
                    If Tags(x, 1) = "" Then Continue For
                    ' The tag name becomes the element name. A name that XML rejects makes
                    ' CreateElement throw, and the Catch returns the message before any file is
                    ' deleted or written.
                    nChild = xDoc.CreateElement(Tags(x, 0))
                    nChild.InnerText = Tags(x, 1)
                    nParent.AppendChild(nChild)
                Next
            End If
            If IO.File.Exists(sFile) Then IO.File.Delete(sFile)
            xDoc.Save(sFile)
            Return "Tag data saved to " & sFile & " (" & TagCount & " lines) "
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    Public Function Clear() As String
        TagFile = ""
        TagCount = 0
        Clear = "File and Counter Reset"
        xDoc = New System.Xml.XmlDocument
    End Function
    Public Function FetchValueByTag(TagName As String) As String
        Dim x As Integer
        If TagCount > 0 Then
            For x = 0 To TagCount - 1
                ' Names are compared exactly, case included, and the first match wins.
                If TagName = Tags(x, 0) Then Return Tags(x, 1)
            Next
        End If
        Return ""
    End Function
    Public Function FetchValueByPos(Index As Integer) As String
        If Index < 0 Or Index >= TagCount Then Return ""
        Return Tags(Index, 1)
    End Function
    Public Function FetchTagByPos(Index As Integer) As String
        If Index < 0 Or Index >= TagCount Then Return ""
        Return Tags(Index, 0)
    End Function
    Public Function Exists(TagName As String) As Boolean
        Dim x As Integer
        If TagName = "" Then Return False
        If TagCount > 0 Then
            For x = 0 To TagCount - 1
                If TagName = Tags(x, 0) Then Return True
            Next
        End If
        Return False
    End Function
    Public Function Store(TagName As String, TagValue As String) As String
        Dim x As Integer
        ' Spaces are refused because Save later uses the name as an XML element name.
        If TagName = "" Or TagName.IndexOf(" ") >= 0 Then Return "ERROR: TagName cannot be blank or include spaces"
        If TagCount > 0 Then
            For x = 0 To TagCount - 1
                If TagName = Tags(x, 0) Then
                    Tags(x, 1) = TagValue
                    Return TagName & " updated"
                End If
            Next
        End If
        If TagCount >= 8000 Then
            Return "No More tags may be added"
        Else
            TagCount += 1
            ' When the loop finds no match, x ends one past the last index, so it equals TagCount
            ' before the increment. With no tags the If is skipped and x stays 0. Either way, the
            ' new pair lands in the next free row.
            Tags(x, 0) = TagName
            Tags(x, 1) = TagValue
            Return TagName & " added"
        End If
    End Function
    Public Function Count() As Integer
        Return TagCount
    End Function
End Class
