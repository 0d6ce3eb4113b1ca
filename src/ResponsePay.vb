' Parses a payment response message, checks its header through XmlDataProcess.VerifyXmlData, and
' for a SUCCESS or ACCEPTED result saves the transaction, tag and vehicle values with the
' etc_api_Resp_ResponsePay procedure. It returns False when verification fails or anything throws,
' and True otherwise, including for other results, which are acknowledged but not saved. Nodes are
' taken by child position, so the element order of the message decides which value each variable
' holds.
Imports System.Data.SqlClient

Public Class ResponsePay
    Public Shared Function GetData(ByVal xmlDoc As Xml.XmlDocument) As Boolean
        Try
            'lay du lieu nhan ve tu TMS
            Dim Head, Body, Content, Items As Xml.XmlNode
            ' Only the first etc:RespPay element is used; if there is none, Head is Nothing and
            ' the next line throws into the Catch, giving False.
            Head = xmlDoc.GetElementsByTagName("etc:RespPay").Item(0)
            Body = Head.ChildNodes(0) 'MessageHeader
            ' Child index 1 is skipped on purpose by the fixed indexes, so reordering elements
            ' shifts every value read below.
            Content = Head.ChildNodes(2) 'Priceds
            Items = Head.ChildNodes(3) 'Items
            Dim msgId = Body.Attributes("msgId").Value
            Dim ts = Convert.ToDateTime(Body.Attributes("ts").Value)
            Dim transId = Content.Attributes("id").Value
            Dim result = Items.Attributes("result").Value
            Dim respCode = Items.Attributes("respCode").Value
            Dim FareType = Items.Attributes("FareType").Value
            'end lay du lieu nhan ve

            ' kiem tra phan header hop le?
            If Not XmlDataProcess.VerifyXmlData(xmlDoc, "RespPay", msgId, ts, result, transId, respCode) Then : Return False : End If
            ' request nay bi loi
            If result <> "SUCCESS" AndAlso result <> "ACCEPTED" Then : Return True : End If

            Dim row, tagValue, tagInfos As Xml.XmlNode
            ' Items must have the row node first and the tag info node second.
            row = Items.ChildNodes(0)
            tagInfos = Items.ChildNodes(1)
            tagValue = tagInfos.ChildNodes(0)
            Dim tagId = tagInfos.Attributes("tagId").Value

            Dim TollFare = row.Attributes("TollFare").Value
            ' The three vehicle values are the first three children of tagValue, each read from
            ' its value attribute.
            Dim VEHICLECLASS = tagValue.ChildNodes(0).Attributes("value").Value
            Dim REGNUMBER = tagValue.ChildNodes(1).Attributes("value").Value
            Dim COMVEHICLE = tagValue.ChildNodes(2).Attributes("value").Value

            'End try get info

            DAL.ExecuteSQL("etc_api_Resp_ResponsePay", 0, _
                         DAL.GetSqlParam("@msgId", SqlDbType.VarChar, 50, msgId), _
                         DAL.GetSqlParam("@transId", SqlDbType.VarChar, 50, transId), _
                         DAL.GetSqlParam("@result", SqlDbType.VarChar, 50, result), _
                         DAL.GetSqlParam("@tagId", SqlDbType.VarChar, 50, tagId), _
                         DAL.GetSqlParam("@TollFare", SqlDbType.VarChar, 50, TollFare), _
                         DAL.GetSqlParam("@VEHICLECLASS", SqlDbType.VarChar, 50, VEHICLECLASS), _
                         DAL.GetSqlParam("@REGNUMBER", SqlDbType.VarChar, 50, REGNUMBER), _
                         DAL.GetSqlParam("@COMVEHICLE", SqlDbType.VarChar, 50, COMVEHICLE) _
                         )
            ' True is returned only after the procedure call finishes without throwing.
            Return True
        Catch ex As Exception
            ' Both the exception and the whole message XML are logged so a bad message can be
            ' traced.
            WriteLogFile(ex.ToString & " -- RespPay")
            WriteLogFile(" ------ Error in data: " & xmlDoc.OuterXml)
        End Try
        Return False
    End Function


End Class
