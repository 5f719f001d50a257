Module ModFichiers
    ''' <summary>
    ''' Ecrit tout le texte dans le fichier en UTF-8, en remplaçant l'ancien. Une erreur remonte à
    ''' l'appelant.
    ''' </summary>
    Public Sub SauveFichierTexte(ByVal Fichier As String, ByVal Texte As String)
        IO.File.WriteAllText(Fichier, Texte, System.Text.Encoding.UTF8)
    End Sub
End Module
