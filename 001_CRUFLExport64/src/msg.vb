' Collects the parts of a mail message in memory and writes them to an XML file. Clear creates the
' three builders and must run before any other member. The body, HTML and attachment methods
' append to those builders, and the Edit methods substitute text in them. SaveMessage writes To,
' Subject, one content element and the attachment list under a MailMessage root.
Imports System.IO
Imports System.Text
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("EA77B161-6810-458E-A7B9-AB0B5C19AF7B"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class Msg
    Implements AlraTroInterfaces.iMsg
    Dim sLine As String
    Dim sHTML As StringBuilder
    Dim sExtraTag As String
    Dim sReplace As String
    Dim BodyContents As StringBuilder
    Dim Attachments As StringBuilder

    Public Function Clear() As String Implements AlraTroInterfaces.iMsg.Clear
        sLine = ""
        sHTML = New StringBuilder
        sExtraTag = ""
        BodyContents = New StringBuilder
        Attachments = New StringBuilder
        Return "New Message started"
    End Function
    Public Function BodyLoad(Filename As String) As String Implements AlraTroInterfaces.iMsg.BodyLoad
        ' ReadAllText reads the whole file and AppendLine adds a line break after it, so loaded
        ' files and added lines follow one another in call order.
        BodyContents.AppendLine(File.ReadAllText(Filename))
        Return Filename & " Loaded into message body"
    End Function
    Public Function BodyAddLine(s As String) As String Implements AlraTroInterfaces.iMsg.BodyAddLine
        BodyContents.AppendLine(s)
        Return s
    End Function
    Public Function HTMLAddLine(s As String) As String Implements AlraTroInterfaces.iMsg.HTMLAddLine
        ' Unlike HTMLFile, this adds no line break, so successive calls join into one run of
        ' markup.
        sHTML.Append(s)
        Return s
    End Function
    Public Function HTMLFile(SourceFilename As String) As String Implements AlraTroInterfaces.iMsg.HTMLFile
        If SourceFilename = "" Then Return "No FileName Specified"
        If Not File.Exists(SourceFilename) Then Return "Cannot find" & SourceFilename
        sHTML.AppendLine(File.ReadAllText(SourceFilename))
        Return "HTML-File=" & SourceFilename
    End Function
    Public Function Attach(Filename As String) As String Implements AlraTroInterfaces.iMsg.Attach
        If Filename = "" Then Return "No FileName Specified"
        If Not File.Exists(Filename) Then Return "Cannot find" & Filename
        ' The paths are kept as one string, each followed by a semicolon: two calls give
        ' a.pdf;b.txt; in the saved element.
        Attachments.Append(Filename & ";")
        Return "Attach " & Filename
    End Function
    Public Function EditBody(Find As String, Replace As String) As String Implements AlraTroInterfaces.iMsg.EditBody
        If Find = "" Then Return "Cannot Replace Empty String"
        ' StringBuilder.Replace swaps every occurrence and is case-sensitive; an empty Find is
        ' refused above because Replace throws for it.
        BodyContents.Replace(Find, Replace)
        Return "Replacing all occurances of '" & Find & "' with '" & Replace & "'"
    End Function
    Public Function EditHTML(Find As String, Replace As String) As String Implements AlraTroInterfaces.iMsg.EditHTML
        If Find = "" Then Return "Cannot Replace Empty String"
        sHTML.Replace(Find, Replace)
        Return "Replacing all occurances of '" & Find & "' with '" & Replace & "'"
    End Function

    Public Function SaveMessage(RemoteFile As String, MsgTo As String, MsgSubject As String) As String Implements AlraTroInterfaces.iMsg.SaveMessage
        Dim xD As New System.Xml.XmlDocument
        If RemoteFile = "" Then Return "No remote control file specified"
        ' XMLHeader supplies the starting text for a document with a MailMessage root. Each
        ' NewElement call returns the updated document, which then replaces xD.
        xD.LoadXml(XMLHeader("MailMessage"))
        xD = NewElement(xD, "MailMessage", "To", MsgTo)
        xD = NewElement(xD, "MailMessage", "Subject", MsgSubject)
        ' HTML takes priority: body text is written only when no HTML was added, so a message
        ' carries one of the two, or neither.
        If sHTML.ToString <> "" Then
            xD = NewElement(xD, "MailMessage", "HTMLMessage", sHTML.ToString)
        ElseIf BodyContents.ToString <> "" Then
            xD = NewElement(xD, "MailMessage", "Body", BodyContents.ToString)
        End If
        If Attachments.ToString <> "" Then
            xD = NewElement(xD, "MailMessage", "Attachments", Attachments.ToString)
        End If
        ' XmlDocument.Save replaces an existing file of the same name.
        xD.Save(RemoteFile)
        Return "Message spooled to " & RemoteFile
    End Function
End Class
