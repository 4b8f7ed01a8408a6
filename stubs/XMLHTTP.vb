' Stand-in for the Windows COM object Msxml2.XMLHTTP, which this machine lacks: CreateObject("Msxml2.XMLHTTP")
' makes this class, and it hands the HTTP request on to System.Net. Only the members that SendRequest calls.
<Runtime.InteropServices.ProgId("Msxml2.XMLHTTP")>
Public Class XMLHTTP

    Private request As Net.HttpWebRequest
    Public responseText As String

    Public Sub Open(ByVal method As String, ByVal url As String, ByVal async As Boolean)
        request = CType(Net.WebRequest.Create(url), Net.HttpWebRequest)
        request.Method = method
    End Sub

    Public Sub setRequestHeader(ByVal name As String, ByVal value As String)
        If name = "Content-Type" Then
            request.ContentType = value
        Else
            request.Headers(name) = value
        End If
    End Sub

    Public Sub Send(ByVal body As String)
        Dim bytes As Byte() = Text.Encoding.UTF8.GetBytes(body)
        Using stream As IO.Stream = request.GetRequestStream()
            stream.Write(bytes, 0, bytes.Length)
        End Using
        Using response As Net.WebResponse = request.GetResponse(), reader As New IO.StreamReader(response.GetResponseStream())
            responseText = reader.ReadToEnd()
        End Using
    End Sub
End Class
