' A small working stand-in for the maker's library: CryptRc4Class, RC4 of UTF-8 text kept as Base64 text.
Namespace Global.TechnoStyle
    Public Class CryptRc4Class
        ''' <summary>RC4 of the UTF-8 text with the key, as Base64; "" stays "".</summary>
        Public Shared Function CryptString(ByVal vText As String, ByVal vKey As String) As String
            If String.IsNullOrEmpty(vText) Then Return ""
            Return Convert.ToBase64String(Rc4(Encoding.UTF8.GetBytes(vText), vKey))
        End Function
        ''' <summary>The text CryptString was given; "" stays "".</summary>
        Public Shared Function DecryptString(ByVal vText As String, ByVal vKey As String) As String
            If String.IsNullOrEmpty(vText) Then Return ""
            Return Encoding.UTF8.GetString(Rc4(Convert.FromBase64String(vText), vKey))
        End Function
        Private Shared Function Rc4(ByVal vData() As Byte, ByVal vKey As String) As Byte()
            Dim lKey() As Byte = Encoding.UTF8.GetBytes(vKey)
            Dim s(255) As Byte
            For i As Integer = 0 To 255
                s(i) = CByte(i)
            Next
            Dim j As Integer = 0
            For i As Integer = 0 To 255
                j = (j + s(i) + lKey(i Mod lKey.Length)) And 255
                Dim t As Byte = s(i) : s(i) = s(j) : s(j) = t
            Next
            Dim lResult(vData.Length - 1) As Byte
            Dim x As Integer = 0
            j = 0
            For n As Integer = 0 To vData.Length - 1
                x = (x + 1) And 255
                j = (j + s(x)) And 255
                Dim t As Byte = s(x) : s(x) = s(j) : s(j) = t
                lResult(n) = vData(n) Xor s((CInt(s(x)) + s(j)) And 255)
            Next
            Return lResult
        End Function
    End Class
End Namespace
