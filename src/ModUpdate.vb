''' <summary>
''' Vérification des mises à jour au démarrage, au plus une fois par jour, sur le site UrlUpdate.
''' </summary>
Module ModUpdate

    ' ------------------------------------------------------------------------
    ' Propose le téléchargement si le site offre une version plus récente
    ' ------------------------------------------------------------------------
    Sub UpDateAvaible()
        Dim Nouveautes As String = NouvelleVersion()
        If Nouveautes Is Nothing Then Exit Sub
        Dim Dialogue As New Dialog1
        Dialogue.RichTextBox1.Text = Nouveautes
        Dialogue.LabelQuestion.Text = Trad("Télécharger ?")
        If Dialogue.ShowDialog() = DialogResult.OK Then
            OuvreFichier(UrlUpdate)
        End If
    End Sub

    ''' <summary>
    ''' Lit UrlUpdate &amp; "version.txt" : la première ligne est la dernière version, les suivantes
    ''' disent ce qui est nouveau. Rend ces lignes si la version est plus récente, sinon Nothing.
    ''' Sans réponse du site, LastUpdate ne change pas.
    ''' </summary>
    Function NouvelleVersion() As String
        If Now.Subtract(LastUpdate).TotalDays < 1 Then Return Nothing
        Dim Lignes() As String
        Try
            Dim Requete As Net.WebRequest = Net.WebRequest.Create(UrlUpdate & "version.txt")
            Requete.Timeout = TimeOutWeb
            If ProxyUse Then Requete.Proxy = InfoProxy()
            Using Reponse As Net.WebResponse = Requete.GetResponse()
                Using Lecteur As New IO.StreamReader(Reponse.GetResponseStream(), System.Text.Encoding.UTF8)
                    Lignes = Lecteur.ReadToEnd().Replace(vbCr, "").Split(CChar(vbLf))
                End Using
            End Using
        Catch ex As Exception
            Return Nothing
        End Try
        LastUpdate = Now

        Dim Derniere As Version = Nothing
        If Not Version.TryParse(Lignes(0).Trim, Derniere) Then Return Nothing
        If Derniere <= My.Application.Info.Version Then Return Nothing
        Return String.Join(RetourLigne, Lignes.Skip(1)).Trim
    End Function
End Module
