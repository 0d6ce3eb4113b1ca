''' <summary>
''' Builds SqlClient parameters and runs stored procedures on the database named by the ETC_DB
''' environment variable. Callers make parameters with GetSqlParam and pass them to ExecuteSQL,
''' which returns ExecuteNonQuery's count.
''' </summary>
Public Class DAL
    Public Shared Function GetSqlParam(ByVal name As String, ByVal type As SqlDbType, ByVal size As Integer, ByVal value As Object) As SqlClient.SqlParameter
        Return New SqlClient.SqlParameter(name, type, size) With {.Value = value}
    End Function

    ' chay stored procedure tren CSDL co chuoi ket noi ETC_DB; timeOut 0 la khong gioi han
    Public Shared Function ExecuteSQL(ByVal spName As String, ByVal timeOut As Integer, ByVal ParamArray params() As SqlClient.SqlParameter) As Integer
        ' A new connection is opened and disposed on each call, and ETC_DB is read each time, so
        ' setting it at runtime takes effect.
        Using con As New SqlClient.SqlConnection(Environment.GetEnvironmentVariable("ETC_DB")), cmd As New SqlClient.SqlCommand(spName, con)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.CommandTimeout = timeOut
            cmd.Parameters.AddRange(params)
            con.Open()
            Return cmd.ExecuteNonQuery()
        End Using
    End Function
End Class
