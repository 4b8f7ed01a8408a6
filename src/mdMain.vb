''' <summary>
''' Prints the string GetLastUpdate returns, or a fixed message when that string is empty.
''' </summary>
Module mdMain

    Sub Main()
        Dim ketQua As String = GetLastUpdate()
        If ketQua = "" Then
            Console.WriteLine("No update information came back.")
        Else
            Console.WriteLine(ketQua)
        End If
    End Sub
End Module
