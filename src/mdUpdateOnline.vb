Imports System.Xml

Module mdUpdateOnline

    Public Const AUTO_UPDATE_FILE As String = "ECUSSIGNUpdater"
    Public Const URL_DOWNLOAD As String = "http://www.vendor-updates.example/ecus/ECUSSIGNUpdate.EXE"
    'file này bắt buộc tải về tên phải giống tên ECUSSIGNUpdate.exe
    Public Const APP_UPDATE_DOWNLOAD_FILE_TEMP As String = "ECUSSIGNUpdateTempt.exe" 'Tên file tạm
    Public Const APP_UPDATE_DOWNLOAD_FILE_COMPLETE As String = "ECUSSIGNUpdate.exe" 'Tên file chương trình chính sẽ copy tên chính sẽ chạy
    Public Const APP_UPDATE_DOWNLOAD_FILE_SIZE As Integer = 2600   'chưa tính dung lượng file nén nguyên mẫu ngày 2/11/2008 là 37.59MB sau khi hồi phục là 2.428.656 bytes

    Public Const INTERNET_OPEN_TYPE_PRECONFIG = 0
    Public Const INTERNET_FLAG_EXISTING_CONNECT = &H20000000


    ''' <summary>
    ''' The "A" aliases bind the ANSI entry points of wininet, so VB strings passed to these
    ''' declarations are marshalled as ANSI text.
    ''' </summary>
    Public Declare Function InternetOpen Lib "wininet.dll" Alias "InternetOpenA" (ByVal lpszAgent As String, ByVal dwAccessType As Long, ByVal lpszProxyName As String, ByVal lpszProxyBypass As String, ByVal dwFlags As Long) As Long


    Public Declare Function InternetOpenUrl Lib "wininet.dll" Alias "InternetOpenUrlA" (ByVal hInternetSession As Long, ByVal lpszUrl As String, ByVal lpszHeaders As String, ByVal dwHeadersLength As Long, ByVal dwFlags As Long, ByVal dwContext As Long) As Long

    Public Declare Function InternetCloseHandle Lib "wininet.dll" (ByVal hInet As Long) As Integer

    Public Declare Function InternetReadFile Lib "wininet.dll" (ByVal hFile As Long, ByVal lpbuffer As String, ByVal dwNumberOfBytesToRead As Long, ByVal lNumberOfBytesRead As Long) As Integer


    ''' <summary>
    ''' Chains three steps: CreateCheckDayNode builds the request, SendRequest posts it and returns
    ''' the raw reply, and KQPro extracts the result; any exception along the way makes the function
    ''' return "".
    ''' </summary>
    Public Function GetLastUpdate() As String
        Dim xmlDocResquest As Xml.XmlDocument
        Dim ketQua As String
        Dim stKQRaiNhieu As String 'chuoi nhan ve neu helper them cac msg thua
        Try
            ' If this returns Nothing, SendRequest throws when it reads OuterXml, and the Catch
            ' below turns that into "".
            xmlDocResquest = CreateCheckDayNode() 'Tra ve xml check ngay tinh toan 10 Ngay
            stKQRaiNhieu = SendRequest(xmlDocResquest) 'chay soap request


            ketQua = KQPro(stKQRaiNhieu)

            xmlDocResquest = Nothing
        Catch ex As Exception
            xmlDocResquest = Nothing
            ketQua = ""
        End Try
        Return (ketQua)
    End Function


    ''' <summary>
    ''' Builds the request as one fixed XML string and loads it into a new document, so every call
    ''' yields the same Root element with Function, SanPham, Version and Demo children; if loading
    ''' fails, the error is logged and Nothing is returned.
    ''' </summary>
    Public Function CreateCheckDayNode() As Xml.XmlDocument
        Dim stXML As String
        Dim xmlDoc As Xml.XmlDocument
        xmlDoc = New Xml.XmlDocument()
        Try
            stXML = "<?xml version='1.0'?>"
            stXML += "<Root>"
            stXML += "<Function>GetLastUpdate</Function>"
            stXML += "<SanPham>ECUSSIGN</SanPham>"
            stXML += "<Version>1.0</Version>"
            stXML += "<Demo>Yes</Demo>"
            stXML += "</Root>"

            xmlDoc.LoadXml(stXML)

            Return xmlDoc
        Catch ex As Exception
            ErrorLog.ErrHandle(ex, "fileName", Nothing, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Parses the reply and returns its text only when the Root element carries Ok="yes" in exactly
    ''' that case, e.g. "&lt;Root Ok='yes'&gt;2.1&lt;/Root&gt;" gives "2.1", while Ok="Yes" or a
    ''' reply that won't parse gives "".
    ''' </summary>
    Public Function KQPro(ByVal KQ As String) As String
        Dim xmlDOM As Xml.XmlDocument
        Dim xmlElem As Xml.XmlElement
        Dim kq1 As String
        xmlDOM = New Xml.XmlDocument()
        Try
            xmlDOM.LoadXml(KQ)
        Catch ex As System.Exception
            Return ""
        End Try
        ' A reply without a top-level Root element gives Nothing here, and GetAttribute then
        ' throws; GetLastUpdate catches that.
        xmlElem = xmlDOM.SelectSingleNode("Root")
        kq1 = xmlElem.GetAttribute("Ok")
        If kq1 = "yes" Then
            ' InnerText of the whole document joins every text node, not just one child.
            kq1 = xmlDOM.InnerText
        Else
            kq1 = ""
        End If
        KQPro = kq1
        xmlDOM = Nothing
    End Function
    Public Function SendRequest(ByVal oMsgDOM As Xml.XmlDocument) As String
        'Tạo đối tượng MSXML2.XMLHTTP
        Dim hdResponse As Object
        Dim blnKetQua As Boolean
        Dim strResponse As String
        ' The object is late-bound COM, so the Open, setRequestHeader and Send calls are resolved
        ' at run time.
        hdResponse = CreateObject("Msxml2.XMLHTTP")
        Dim wsURI As String
        wsURI = "http://schemas.xmlsoap.org"

        Dim wsMethodName As String
        wsMethodName = "PutHopDong"

        Dim wsOperation As String
        wsOperation = wsURI + "#" + wsMethodName

        Dim wsURL As String
        ' The endpoint comes from application settings, while the SOAPAction header is wsURI
        ' followed by "#PutHopDong".
        wsURL = My.Settings.UpdateOnlineURL

        'Gọi phương thức Open của hdResponse
        hdResponse.Open("POST", wsURL, False)
        'Thiết lập giá trị cho header giá trị "SOAPAction"
        hdResponse.setRequestHeader("SOAPAction", wsOperation)
        hdResponse.setRequestHeader("Content-Type", "text/xml")
        blnKetQua = True
        ' The flag is cleared after the first Send, so the body runs exactly once.
        While (blnKetQua)
            hdResponse.Send(oMsgDOM.OuterXml)
            blnKetQua = False
        End While

        ' Open was called with False (synchronous), so Send has already blocked until the reply
        ' arrived and responseText is complete here.
        strResponse = hdResponse.responseText

        hdResponse = Nothing
        oMsgDOM = Nothing
        Return strResponse
    End Function
    ''' <summary>
    ''' Delegates unchanged to SendRequest.
    ''' </summary>
    Public Function SendRequest1(ByVal oMsgDOM As Xml.XmlDocument) As String
        Return SendRequest(oMsgDOM)
    End Function

    ''' <summary>
    ''' Strips trailing zeros after the decimal point, then the point itself if nothing follows it,
    ''' e.g. "12.500" gives "12.5", "3.000" gives "3", and "100" (no point) is returned as is.
    ''' </summary>
    Function CatChuoiZero(ByVal value As String) As String
        Dim chuoi As String
        Dim soRong As Long
        Dim N As Integer
        If IsDBNull(value) Then Return ""
        chuoi = value
        soRong = value.IndexOf(".")
        If soRong < 0 Then
            CatChuoiZero = value
            Exit Function
        End If
        If soRong >= 0 Then
            N = chuoi.LastIndexOf("0")
            ' Trims only while the last '0' is the final character and lies after the point:
            ' "10.0" becomes "10." and stops, because the next '0' found is at index 1, not at the
            ' end.
            While N = (chuoi.Length - 1) And N > soRong
                chuoi = chuoi.Substring(0, chuoi.Length - 1)
                N = chuoi.LastIndexOf("0")
            End While
            ' Drops a point left bare by the loop, so "10." becomes "10".
            If soRong = (chuoi.Length - 1) Then
                chuoi = chuoi.Substring(0, chuoi.Length - 1)
            End If
            Return chuoi
        Else
            Return chuoi
        End If

    End Function
End Module
