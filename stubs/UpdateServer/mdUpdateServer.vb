' Stand-in for the vendor's update service, which can't be had here: listens on a loopback prefix (the argument,
' else http://127.0.0.1:8765/), reads the request XML that CreateCheckDayNode builds and, for GetLastUpdate,
' answers <Root Ok="yes"> with the entry that UpdateData.xml holds for the requested product, else <Root Ok="no"/>.
Public Module mdUpdateServer

    Sub Main(ByVal args() As String)
        Dim data As XElement = XElement.Load(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdateData.xml"))
        Dim listener As New Net.HttpListener()
        listener.Prefixes.Add(If(args.Length > 0, args(0), "http://127.0.0.1:8765/"))
        listener.Start()
        While True
            Dim context As Net.HttpListenerContext = listener.GetContext()
            Dim answer As XElement = <Root Ok="no"/>
            Try
                Dim request As XElement = XElement.Parse(New IO.StreamReader(context.Request.InputStream).ReadToEnd())
                Dim entry As XElement = data.<Update>.FirstOrDefault(Function(u) u.@SanPham = request.<SanPham>.Value)
                If request.<Function>.Value = "GetLastUpdate" AndAlso entry IsNot Nothing Then
                    answer = <Root Ok="yes"><%= entry.Value %></Root>
                End If
            Catch ex As Xml.XmlException
            End Try
            Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(answer.ToString())
            context.Response.ContentType = "text/xml"
            context.Response.OutputStream.Write(bytes, 0, bytes.Length)
            context.Response.Close()
        End While
    End Sub
End Module
