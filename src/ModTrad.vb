Imports System.IO

''' <summary>
''' Le texte français sert de clé : sa ligne dans Dico.txt donne la ligne de la traduction dans le
''' fichier de la langue choisie (PathConfig\Langues\LangueTrad.txt).
''' </summary>
Module ModTrad
    ''' <summary>
    ''' Langue choisie : nom d'un fichier de langue sans son extension
    ''' </summary>
    Public LangueTrad As String = "Français"

    Private LangueChargee As String
    Private Dico() As String
    Private Traduction() As String

    ' ------------------------------------------------------------------------
    ' Copie des fichiers de langues livrés avec le programme dans le dossier de config
    ' ------------------------------------------------------------------------
    Sub CopieFichiersLangues()
        Directory.CreateDirectory(PathConfig & "\Langues")
        For Each Fichier As String In Directory.GetFiles(AppPath & "\Langues", "*.txt")
            File.Copy(Fichier, PathConfig & "\Langues\" & Path.GetFileName(Fichier), True)
        Next
        'Les fichiers seront relus au prochain Trad
        LangueChargee = Nothing
    End Sub

    Function TradLangDispo() As String()
        Return Directory.GetFiles(PathConfig & "\Langues", "*.txt").Select(Function(Fichier) Path.GetFileNameWithoutExtension(Fichier)).ToArray
    End Function

    ' ------------------------------------------------------------------------
    ' Traduction d'un texte français dans LangueTrad, le texte lui-même s'il n'est pas dans Dico
    ' ------------------------------------------------------------------------
    Function Trad(ByVal Texte As String) As String
        If LangueChargee <> LangueTrad Then
            Dico = LitFichierLangue("Dico")
            Traduction = LitFichierLangue(LangueTrad)
            LangueChargee = LangueTrad
        End If
        Dim i As Integer = Array.IndexOf(Dico, Texte)
        If i < 0 Or i > Traduction.GetUpperBound(0) Then Return Texte
        Return Traduction(i)
    End Function

    'Une ligne par texte ; "\n" dans une ligne tient lieu de retour à la ligne
    Private Function LitFichierLangue(ByVal Langue As String) As String()
        Dim Fichier As String = PathConfig & "\Langues\" & Langue & ".txt"
        If Not File.Exists(Fichier) Then Return New String() {}
        Return File.ReadAllLines(Fichier, System.Text.Encoding.UTF8).Select(Function(Ligne) Ligne.Replace("\n", RetourLigne)).ToArray
    End Function
End Module
