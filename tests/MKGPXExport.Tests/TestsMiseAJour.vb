''' <summary>
''' Runs NouvelleVersion against a local HttpListener that serves the text in Fichier at
''' /maj/version.txt and answers 404 elsewhere. Each case first sets LastUpdate two days back to
''' pass the once-a-day gate. It then checks both the returned news and whether LastUpdate moved.
''' </summary>
Public Class TestsMiseAJour

    <Fact>
    Sub MiseAJour_ProposeUneVersionPlusRecente()
        Dim Port As Integer
        ' Binding port 0 picks a free port, which is released at once for HttpListener to use.
        With New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            .Start() : Port = CType(.LocalEndpoint, Net.IPEndPoint).Port : .Stop()
        End With
        Dim Actuelle As Version = MKGPXExport.My.Application.Info.Version
        Dim Fichier As String = "?"
        Dim Site As New Net.HttpListener
        Site.Prefixes.Add($"http://127.0.0.1:{Port}/maj/")
        Site.Start()
        Dim Serveur = Threading.Tasks.Task.Run(
            Sub()
                While Site.IsListening
                    ' GetContext throws once the listener stops; the error is swallowed and the
                    ' loop ends on IsListening.
                    Try
                        Dim Contexte = Site.GetContext()
                        Dim Octets = Text.Encoding.UTF8.GetBytes(Fichier)
                        Contexte.Response.StatusCode = If(Contexte.Request.Url.AbsolutePath = "/maj/version.txt", 200, 404)
                        Contexte.Response.OutputStream.Write(Octets, 0, Octets.Length)
                        Contexte.Response.Close()
                    Catch ex As Exception
                    End Try
                End While
            End Sub)
        Try
            UrlUpdate = $"http://127.0.0.1:{Port}/maj/"
            ' Build plus one makes the served version newer; CRs are stripped and the first line
            ' is dropped from the returned news.
            Fichier = New Version(Actuelle.Major, Actuelle.Minor, Actuelle.Build + 1, 0).ToString & vbCrLf & "Nouveautés :" & vbCrLf & "- export plus rapide"
            LastUpdate = Now.AddDays(-2)
            Assert.Equal("Nouveautés :" & vbCrLf & "- export plus rapide", NouvelleVersion())
            Assert.True(Now.Subtract(LastUpdate).TotalMinutes < 1)
            ' Une fois par jour au plus
            Assert.Null(NouvelleVersion())

            ' The same version gives Nothing, yet LastUpdate moves because the site did answer.
            Fichier = Actuelle.ToString & vbLf & "rien de neuf"
            LastUpdate = Now.AddDays(-2)
            Assert.Null(NouvelleVersion())
            Assert.True(Now.Subtract(LastUpdate).TotalMinutes < 1)

            ' Sans réponse du site, LastUpdate ne change pas
            Dim Ancienne As Date = Now.AddDays(-2)
            LastUpdate = Ancienne
            ' A 404 makes GetResponse throw, so NouvelleVersion returns Nothing before LastUpdate
            ' is touched.
            UrlUpdate = $"http://127.0.0.1:{Port}/absent/"
            Assert.Null(NouvelleVersion())
            ' With the listener stopped the request fails outright.
            Site.Stop()
            UrlUpdate = $"http://127.0.0.1:{Port}/maj/"
            Assert.Null(NouvelleVersion())
            Assert.Equal(Ancienne, LastUpdate)
        Finally
            Site.Close()
            ' LastUpdate is set to Now so that NouvelleVersion returns Nothing for a day after
            ' this test.
            LastUpdate = Now
        End Try
    End Sub
End Class
