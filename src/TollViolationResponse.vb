' Parses a violation processing result message whose root may carry the etc: prefix or not, looks
' up values by name through XmlDataProcess.GetValueFromSameNodes, and checks them with
' VerifyXmlData. It returns False on failed verification or any exception, and True otherwise;
' nothing is saved.
Imports System.Data.SqlClient

Public Class TollViolationResponse
    Public Shared Function GetData(ByVal xmlDoc As Xml.XmlDocument) As Boolean
        Try
            'lay du lieu nhan ve tu TMS
            Dim Head As Xml.XmlNode = xmlDoc.GetElementsByTagName("etc:ViolationProcessingResult").Item(0)
            ' The prefixed name is tried first and the bare name is the fallback.
            If Head Is Nothing Then Head = xmlDoc.GetElementsByTagName("ViolationProcessingResult").Item(0)

            Dim Body As Xml.XmlNode = Head.SelectSingleNode("Head")
            Dim Content As Xml.XmlNode = Head.SelectSingleNode("AuditResults")
            ' The transaction id is looked up inside the TransactionDetails node, while the result
            ' and response code come straight from AuditResults.
            Dim transDetails As Xml.XmlNode = XmlDataProcess.GetValueFromSameNodes(Content, "name", "TransactionDetails")

            Dim msgId = Body.Attributes("msgId").Value
            Dim ts = Convert.ToDateTime(Body.Attributes("ts").Value)
            ' The name TrasactionId is matched as it stands in the message.
            Dim transId = XmlDataProcess.GetValueFromSameNodes(transDetails, "name", "TrasactionId").Attributes("value").Value
            Dim result = XmlDataProcess.GetValueFromSameNodes(Content, "name", "ImageReviewResult").Attributes("value").Value
            Dim respCode = XmlDataProcess.GetValueFromSameNodes(Content, "name", "RespCode").Attributes("value").Value

            If Not XmlDataProcess.VerifyXmlData(xmlDoc, "ViolationProcessingResult", msgId, ts, result, transId, respCode) Then : Return False : End If
            If result <> "SUCCESS" AndAlso result <> "ACCEPTED" Then : Return True : End If

            Return True

        Catch ex As Exception
            ' The exception and the full message XML are both logged before False is returned.
            WriteLogFile(ex.ToString & " -- ViolationProcessingResult")
            WriteLogFile(" ------ Error in data: " & xmlDoc.OuterXml)
        End Try
        Return False
    End Function

End Class
