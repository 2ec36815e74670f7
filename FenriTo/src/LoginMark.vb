' The designer's login cookies, "utmlogin_ok" (the session's mark) and "utmcookie" (kept CookieExp
' days): each holds a random value and its keyed hash, whose key is the password in web.config. No
' client can make one without the password, and neither holds the password itself.
Public Class LoginMark

    Public Shared Function Make(ByVal name As String) As String
        Dim nonce As String = Guid.NewGuid().ToString("N")
        Return nonce & "-" & Sign(name, nonce)
    End Function

    Public Shared Function IsValid(ByVal cookie As HttpCookie) As Boolean
        If cookie Is Nothing Then Return False
        Dim parts As String() = Split(cookie.Value, "-")
        Return parts.Length = 2 AndAlso parts(1) = Sign(cookie.Name, parts(0))
    End Function

    Private Shared Function Sign(ByVal name As String, ByVal nonce As String) As String
        Dim key As Byte() = Text.Encoding.UTF8.GetBytes(System.Configuration.ConfigurationSettings.AppSettings("Password"))
        Using hmac As New Security.Cryptography.HMACSHA256(key)
            Return BitConverter.ToString(hmac.ComputeHash(Text.Encoding.UTF8.GetBytes(name & nonce))).Replace("-", "")
        End Using
    End Function

End Class
