Public Class UpdateOnlineTests

    <Fact>
    Public Sub KQProReadsOnlyAnOkAnswer()
        Assert.Equal("2026-12-01", mdUpdateOnline.KQPro("<Root Ok=""yes"">2026-12-01</Root>"))
        Assert.Equal("", mdUpdateOnline.KQPro("<Root Ok=""no"">2026-12-01</Root>"))
        Assert.Equal("", mdUpdateOnline.KQPro("not xml"))
    End Sub

    <Fact>
    Public Sub CatChuoiZeroCutsTrailingZerosAfterThePoint()
        Assert.Equal("1.5", mdUpdateOnline.CatChuoiZero("1.500"))
        Assert.Equal("10", mdUpdateOnline.CatChuoiZero("10.00"))
        Assert.Equal("1200", mdUpdateOnline.CatChuoiZero("1200"))
    End Sub

    <Fact>
    Public Sub ErrHandleAppendsTheExceptionToTheLog()
        Dim message As String = "log test " & Guid.NewGuid().ToString()
        ErrorLog.ErrHandle(New Exception(message), "fileName", Nothing, "")
        Assert.Contains(message, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt")))
    End Sub
End Class
