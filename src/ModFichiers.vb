Module ModFichiers
    ''' <summary>
    ''' Ecrit tout le texte dans le fichier en UTF-8, en remplaçant l'ancien. Une erreur remonte à
    ''' l'appelant.
    ''' </summary>
    Public Sub SauveFichierTexte(ByVal Fichier As String, ByVal Texte As String)
        IO.File.WriteAllText(Fichier, Texte, System.Text.Encoding.UTF8)
    End Sub

    ''' <summary>
    ''' Ouvre le fichier ou la page avec l'application associée. Sous Linux, Mono ne confie plus un
    ''' document à l'application du bureau : xdg-open le fait, avec les "\" du chemin remis en "/".
    ''' </summary>
    Public Sub OuvreFichier(ByVal Fichier As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            Process.Start("xdg-open", """" & Fichier.Replace("\", IO.Path.DirectorySeparatorChar) & """")
        Else
            Process.Start(Fichier)
        End If
    End Sub
End Module
