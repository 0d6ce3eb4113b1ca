''' <summary>
''' Loads the XML file named by the first argument, sends it to ResponsePay when the root is RespPay
''' and to TollViolationResponse otherwise, and prints the result.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        Dim xmlDoc As New Xml.XmlDocument()
        xmlDoc.Load(args(0))
        Console.WriteLine(If(xmlDoc.DocumentElement.LocalName = "RespPay", ResponsePay.GetData(xmlDoc), TollViolationResponse.GetData(xmlDoc)))
    End Sub
End Module
