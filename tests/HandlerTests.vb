''' <summary>
''' Runs ResponsePay and TollViolationResponse against a python3 sqlserver.py process backed by a
''' temporary file. Tests load sample XML files from the working directory. Row reads stored
''' ResponsePay rows straight from that file through SQLite, checking that a SUCCESS payment is
''' saved under its msgId and a FAILED one is not.
''' </summary>
Public Class HandlerTests
    Private Shared ReadOnly File As String = IO.Path.GetTempFileName()

    ' Starts the SQL Server stand-in on a temporary SQLite file, points ETC_DB at it and ends it on exit.
    Shared Sub New()
        Dim server = Process.Start(New ProcessStartInfo("python3", "sqlserver.py " & File) With {.RedirectStandardOutput = True})
        ' Reading one line blocks until the server prints it, so no test connects before the
        ' server has started.
        server.StandardOutput.ReadLine()
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() server.Kill()
        Environment.SetEnvironmentVariable("ETC_DB", "Server=127.0.0.1;User ID=sa;Password=sa")
    End Sub

    Private Shared Function Row(ByVal msgId As String) As String
        Using con As New Microsoft.Data.Sqlite.SqliteConnection("Data Source=" & File), cmd = con.CreateCommand()
            con.Open()
            cmd.CommandText = "select * from etc_api_Resp_ResponsePay where msgId = $msgId"
            cmd.Parameters.AddWithValue("$msgId", msgId)
            Try
                Dim reader = cmd.ExecuteReader()
                ' Joins every column of the first matching row with "|", giving the string checked
                ' in PaymentIsStored.
                If reader.Read() Then Return String.Join("|", Enumerable.Range(0, reader.FieldCount).Select(Function(i) reader.GetValue(i)))
            Catch ex As Microsoft.Data.Sqlite.SqliteException ' no table yet: nothing stored
            End Try
        End Using
        ' Nothing here means either no matching row or no table yet.
        Return Nothing
    End Function

    Private Shared Function Sample(ByVal name As String) As Xml.XmlDocument
        Dim xmlDoc As New Xml.XmlDocument()
        xmlDoc.Load(name & ".xml")
        Return xmlDoc
    End Function

    <Fact>
    Public Sub PaymentIsStored()
        Assert.True(ResponsePay.GetData(Sample("RespPay")))
        Assert.Equal("RP001|T001|SUCCESS|3416214B880000000000001|35000|2|51A12345|0", Row("RP001"))
    End Sub

    <Fact>
    Public Sub ViolationResultIsHandled()
        Assert.True(TollViolationResponse.GetData(Sample("ViolationProcessingResult")))
        Dim xmlDoc As New Xml.XmlDocument()
        ' Removing every "etc:" prefix checks that the same message is still handled when its
        ' element names have no prefix.
        xmlDoc.LoadXml(Sample("ViolationProcessingResult").OuterXml.Replace("etc:", ""))
        Assert.True(TollViolationResponse.GetData(xmlDoc))
    End Sub

    <Theory, InlineData("RespPay"), InlineData("ViolationProcessingResult")>
    Public Sub EmptyMsgIdIsRejected(ByVal name As String)
        Dim xmlDoc = Sample(name)
        ' //@msgId picks the first msgId attribute in document order, and blanking it must fail
        ' the header check.
        xmlDoc.SelectSingleNode("//@msgId").Value = ""
        Assert.False(If(name = "RespPay", ResponsePay.GetData(xmlDoc), TollViolationResponse.GetData(xmlDoc)))
    End Sub

    <Fact>
    Public Sub FailedPaymentIsNotStored()
        Dim xmlDoc = Sample("RespPay")
        ' A fresh msgId keeps this check apart from the RP001 row stored by PaymentIsStored.
        xmlDoc.SelectSingleNode("//@msgId").Value = "RP002"
        xmlDoc.SelectSingleNode("//@result").Value = "FAILED"
        Assert.True(ResponsePay.GetData(xmlDoc))
        Assert.Null(Row("RP002"))
    End Sub

    <Fact>
    Public Sub MissingNodeIsRejected()
        Dim xmlDoc = Sample("ViolationProcessingResult")
        Dim node = xmlDoc.SelectSingleNode("//AuditResults")
        ' Without AuditResults the handler must return False rather than throw.
        node.ParentNode.RemoveChild(node)
        Assert.False(TollViolationResponse.GetData(xmlDoc))
    End Sub
End Class
