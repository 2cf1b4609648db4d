' Builds an XML document step by step across calls and saves it to a file. XMLCreateHeader starts
' a new document and remembers its root. CreateNode makes one detached element held in xNew,
' CreateChild adds text-valued children to it, and SaveNode appends it under the root; SaveFile
' then writes the document. The calls depend on this order through the shared fields, and each
' method returns an exception's message instead of raising it.
Imports System.Text
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.Guid("0AD8677C-1451-42B7-AB18-A8BB14740CD8"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class xml
    Implements AlraTroInterfaces.iXML
    ''' <summary>
    ''' This is Nothing until XMLCreateHeader runs, so members called before that return the
    ''' null-reference message from their Catch.
    ''' </summary>
    Dim xDoc As System.Xml.XmlDocument
    Dim xRoot As System.Xml.XmlNode
    Dim xNew As System.Xml.XmlNode
    Public iMessage As Integer
    Dim sField As String

    Public Function SaveFile(FileName As String) As String Implements AlraTroInterfaces.iXML.SaveFile
        Try
            xDoc.Save(FileName)
            Return FileName & " saved"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Function XMLCreateHeader(RootName As String, ShortHeader As Boolean) As String Implements AlraTroInterfaces.iXML.XMLCreateHeader
        Dim xXML As StringBuilder = New StringBuilder("<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "utf-8" & Chr(34) & "?>")

        Try
            If ShortHeader Then
                xDoc = New System.Xml.XmlDocument
                ' A start tag and an end tag give an empty root. If RootName is not a valid XML
                ' name, LoadXml throws and the message is returned.
                xXML.AppendLine("<" & RootName & ">")
                xXML.AppendLine("</" & RootName & ">")
                xDoc.LoadXml(xXML.ToString)
            Else
                xXML.AppendLine("<!-- XML File Created by CRUFLEXPORT64.DLL -->")
                xXML.AppendLine("<!-- Developed by reportvendor.example -->")
                ' The long header adds comment lines, including the current year and the file
                ' version of the running assembly.
                xXML.AppendLine("<!-- (c) " & Today.ToString("yyyy") & " reportvendor.example -->")
                xXML.AppendLine("<!-- CRUFLEXPORT64.dll version " & FileVersionInfo.GetVersionInfo(Reflection.Assembly.GetExecutingAssembly.Location).FileVersion & ") -->")
                xXML.AppendLine("<!-- www.reportvendor.example for further details -->")
                xXML.AppendLine("<" & RootName & ">")
                xXML.AppendLine("</" & RootName & ">")
                xDoc = New System.Xml.XmlDocument
                xDoc.LoadXml(xXML.ToString)
            End If
            ' The root is a top-level element, so selecting it by name finds it; SaveNode appends
            ' records to this node.
            xRoot = xDoc.SelectSingleNode(RootName)
            Return "Header Created: " & RootName
        Catch ex As Exception

            Return ex.Message
        End Try
    End Function

    Public Function CreateNode(NodeName As String) As String Implements AlraTroInterfaces.iXML.CreateNode
        Try
            ' This only creates the element, which joins the document at SaveNode. A second
            ' CreateNode before then replaces the first element in xNew, and that element is never
            ' attached.
            xNew = xDoc.CreateElement(NodeName)
            Return NodeName & " Created"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    Public Function CreateChild(NodeName As String, NodeValue As String) As String Implements AlraTroInterfaces.iXML.CreateChild
        Try
            Dim xChild As System.Xml.XmlNode
            xChild = xDoc.CreateElement(NodeName)
            xChild.InnerText = NodeValue
            xNew.AppendChild(xChild)
            Return NodeName & " created"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
    Public Function SaveNode() As String Implements AlraTroInterfaces.iXML.SaveNode
        Try
            ' Appending a node that is already attached moves it to the end rather than copying
            ' it, so two SaveNode calls without a new CreateNode still leave one copy.
            xRoot.AppendChild(xNew)
            Return xNew.Name & " saved"
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function
End Class
