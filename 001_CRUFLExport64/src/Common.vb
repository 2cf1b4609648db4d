''' <summary>
''' Helpers shared by the COM classes. Friend, so COM clients do not see them.
''' </summary>
Friend Module Common
    ''' <summary>
    ''' An XML document of one empty RootName element, as text for LoadXml.
    ''' </summary>
    Public Function XMLHeader(RootName As String) As String
        Return "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>" & vbCrLf & "<" & RootName & "></" & RootName & ">"
    End Function
    ''' <summary>
    ''' A Remote command document. With a TagName, the root holds that one element with TagValue as its text.
    ''' </summary>
    Public Function RemoteHeader(TagName As String, TagValue As String) As String
        If TagName = "" Then Return XMLHeader("Remote")
        Dim xD As New System.Xml.XmlDocument
        xD.LoadXml(XMLHeader("Remote"))
        Return NewElement(xD, "Remote", TagName, TagValue).OuterXml
    End Function
    ''' <summary>
    ''' Appends ElementName, holding ElementValue, as the last child of ParentName: the root, or
    ''' else the element most recently appended to it (followed down through last children), so that
    ''' elements, and lists of like elements, stand in call order. The search reads only that path,
    ''' not the whole document, so a long document is built in linear time.
    ''' </summary>
    Public Function NewElement(xD As System.Xml.XmlDocument, ParentName As String, ElementName As String, ElementValue As String) As System.Xml.XmlDocument
        Dim xE As System.Xml.XmlElement = xD.CreateElement(ElementName)
        Dim xParent As System.Xml.XmlNode = xD.DocumentElement
        Do Until xParent.Name = ParentName
            xParent = xParent.LastChild
        Loop
        xE.InnerText = ElementValue
        xParent.AppendChild(xE)
        Return xD
    End Function
    Public Function BuildBurstingLine(ParameterName As String, ParameterValue As String, OutputType As String, Format As String, Destination As String, OptionValue As String) As String
        Return String.Join("|", ParameterName, ParameterValue, OutputType, Format, Destination, OptionValue)
    End Function
    ''' <summary>
    ''' There is no licence scheme: a blank code runs in trial, and any other code is refused.
    ''' </summary>
    Public Function LicenseType(LicenseCode As String) As String
        If LicenseCode = "" Then Return "Trial"
        Return "Invalid"
    End Function
    ''' <summary>
    ''' Runs Work and returns Done, or the exception's message when it fails.
    ''' </summary>
    Public Function Attempt(Work As Action, Done As String) As String
        Try
            Work()
            Return Done
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Module
