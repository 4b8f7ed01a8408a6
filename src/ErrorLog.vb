Module ErrorLog

    'Ghi một dòng lỗi vào file ErrorLog.txt bên cạnh chương trình
    Public Sub ErrHandle(ByVal ex As Exception, ByVal name As String, ByVal obj As Object, ByVal message As String)
        IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt"), Now & vbTab & name & vbTab & message & vbTab & ex.ToString() & vbCrLf)
    End Sub
End Module
