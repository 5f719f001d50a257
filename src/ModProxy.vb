Module ModProxy

    Public Function InfoProxy() As System.Net.WebProxy
        Dim HTTPProxy As New System.Net.WebProxy
        Dim DefaultWebProxy As System.Net.IWebProxy = System.Net.WebRequest.GetSystemWebProxy()
        ' GetProxy returns the same URI when the request bypasses any proxy. Address is then left
        ' unset and requests go direct.
        Dim TestUriProxy As Uri = DefaultWebProxy.GetProxy(New Uri("http://www.google.com"))
        ' If Uri.ToString is the same, Proxy is not set
        If TestUriProxy.OriginalString <> "http://www.google.com" Then
            ' Get the Uri of Proxy
            HTTPProxy.Address = TestUriProxy
        End If

        HTTPProxy.Credentials = System.Net.CredentialCache.DefaultCredentials
        Return HTTPProxy
    End Function
End Module
