''' <summary>
''' Checks and navigates incoming XML messages. VerifyXmlData accepts a header only when msgId,
''' transId and result are all non-empty, and otherwise logs the message type with the whole
''' document. ts and respCode are not checked.
''' </summary>
Public Class XmlDataProcess
    ' kiem tra phan header hop le
    Public Shared Function VerifyXmlData(ByVal xmlDoc As Xml.XmlDocument, ByVal msgType As String, ByVal msgId As String, ByVal ts As Date, ByVal result As String, ByVal transId As String, ByVal respCode As String) As Boolean
        ' VB string comparison treats Nothing as empty, so a missing value fails here too.
        If msgId <> "" AndAlso transId <> "" AndAlso result <> "" Then Return True
        WriteLogFile("Invalid header -- " & msgType & " ------ data: " & xmlDoc.OuterXml)
        Return False
    End Function

    ' lay node con dau tien co thuoc tinh attrName = attrValue
    Public Shared Function GetValueFromSameNodes(ByVal node As Xml.XmlNode, ByVal attrName As String, ByVal attrValue As String) As Xml.XmlNode
        For Each child As Xml.XmlNode In node.ChildNodes
            ' The null-conditional access keeps text nodes, or children without this attribute,
            ' from throwing.
            If child.Attributes?(attrName)?.Value = attrValue Then Return child
        Next
        Return Nothing
    End Function
End Class
