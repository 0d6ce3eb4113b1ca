Public Module LogFile
    ' ghi log theo ngay vao thu muc chuong trinh
    Public Sub WriteLogFile(ByVal msg As String)
        IO.File.AppendAllText(IO.Path.Combine(AppContext.BaseDirectory, "log" & Now.ToString("yyyyMMdd") & ".txt"), Now.ToString("HH:mm:ss ") & msg & vbCrLf)
    End Sub
End Module
