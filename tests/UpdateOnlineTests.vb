''' <summary>
''' Checks the update client's helpers and its HTTP round trip: that test runs the update listener
''' on a background thread at a free loopback port, points the shared UpdateOnlineURL setting at it,
''' then checks Main's output and the CreateCheckDayNode, SendRequest1, KQPro chain.
''' </summary>
Public Class UpdateOnlineTests

    <Fact>
    Public Sub KQProReadsOnlyAnOkAnswer()
        Assert.Equal("2026-12-01", mdUpdateOnline.KQPro("<Root Ok=""yes"">2026-12-01</Root>"))
        ' Any Ok besides yes, or text that is not XML, gives an empty string.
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
        ' A new GUID stops Contains matching an older appended line.
        Dim message As String = "log test " & Guid.NewGuid().ToString()
        ErrorLog.ErrHandle(New Exception(message), "fileName", Nothing, "")
        Assert.Contains(message, IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ErrorLog.txt")))
    End Sub

    <Fact>
    Public Sub MainPrintsTheServiceEntryForTheProduct()
        Dim url As String = "http://127.0.0.1:" & FreePort() & "/"
        Dim server As New Threading.Thread(Sub() UpdateServer.mdUpdateServer.Main({url}))
        ' The listener loop never returns, so a background thread lets the process exit.
        server.IsBackground = True
        server.Start()
        Global.ECUSSIGNManualUpdate.My.MySettings.Default("UpdateOnlineURL") = url
        ' Up to 50 tries 100 ms apart until a TCP connect succeeds, so Main runs after
        ' listener.Start.
        For i As Integer = 1 To 50
            Try
                Using client As New Net.Sockets.TcpClient("127.0.0.1", New Uri(url).Port)
                End Using
                Exit For
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Dim entry As String = "Version 1.0.7, 28/11/2026"
        Dim output As New IO.StringWriter()
        Console.SetOut(output)
        mdMain.Main()
        Assert.Contains(entry, output.ToString())
        Assert.Equal(entry, mdUpdateOnline.KQPro(mdUpdateOnline.SendRequest1(mdUpdateOnline.CreateCheckDayNode())))
    End Sub

    <Fact>
    Public Sub GetLastUpdateIsEmptyWhenNothingListens()
        ' Nothing listens on FreePort's port, so the request fails and an empty result is
        ' expected.
        Global.ECUSSIGNManualUpdate.My.MySettings.Default("UpdateOnlineURL") = "http://127.0.0.1:" & FreePort() & "/"
        Assert.Equal("", mdUpdateOnline.GetLastUpdate())
    End Sub

    Private Shared Function FreePort() As Integer
        ' Port 0 lets the OS choose an unused port, which Stop releases again.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function
End Class
