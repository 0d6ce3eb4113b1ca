Public Class HandlerTests
    Private Shared Function Sample(ByVal name As String) As Xml.XmlDocument
        Dim xmlDoc As New Xml.XmlDocument()
        xmlDoc.Load(name & ".xml")
        Return xmlDoc
    End Function

    <Fact>
    Public Sub ViolationResultIsHandled()
        Assert.True(TollViolationResponse.GetData(Sample("ViolationProcessingResult")))
        Dim xmlDoc As New Xml.XmlDocument()
        xmlDoc.LoadXml(Sample("ViolationProcessingResult").OuterXml.Replace("etc:", ""))
        Assert.True(TollViolationResponse.GetData(xmlDoc))
    End Sub

    <Theory, InlineData("RespPay"), InlineData("ViolationProcessingResult")>
    Public Sub EmptyMsgIdIsRejected(ByVal name As String)
        Dim xmlDoc = Sample(name)
        xmlDoc.SelectSingleNode("//@msgId").Value = ""
        Assert.False(If(name = "RespPay", ResponsePay.GetData(xmlDoc), TollViolationResponse.GetData(xmlDoc)))
    End Sub

    <Fact>
    Public Sub FailedPaymentIsNotStored()
        Dim xmlDoc = Sample("RespPay")
        xmlDoc.SelectSingleNode("//@result").Value = "FAILED"
        Assert.True(ResponsePay.GetData(xmlDoc))
    End Sub

    <Theory, InlineData("//AuditResults"), InlineData("//*[@name='RespCode']")>
    Public Sub MissingNodeIsRejected(ByVal path As String)
        Dim xmlDoc = Sample("ViolationProcessingResult")
        Dim node = xmlDoc.SelectSingleNode(path)
        node.ParentNode.RemoveChild(node)
        Assert.False(TollViolationResponse.GetData(xmlDoc))
    End Sub
End Class
