Imports System.IO

''' <summary>
''' Holds program-wide state: install, configuration and documents paths, a CR-LF string and a
''' shared FrmInfo instance. It also provides a decimal parser that accepts either separator, and a
''' startup routine that strips URI prefixes from the paths before running the loading steps.
''' DoEvents wraps Application.DoEvents so any exception is ignored.
''' </summary>
Module ModBaseCode


    ''' <summary>
    ''' CodeBase is a URI, so this keeps a "file:\" prefix until InitProg strips it.
    ''' </summary>
    Public AppPath As String = Path.GetDirectoryName([System].Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase)
    ''' <summary>
    ''' Takes the parent folder of ApplicationData, not ApplicationData itself, then appends the
    ''' application's subfolder.
    ''' </summary>
    Public PathConfig As String = Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)) + "\ValriLin.Info\MKGPXExport"
    Public PathDocs As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

    Public RetourLigne As String = Chr(13) & Chr(10)
    Public FInfo As New FrmInfo


    ' ------------------------------------------------------------------------
    ' Traduction du ( " , " ) par ( " . " )
    ' ------------------------------------------------------------------------
    Function CDbl2(ByVal Chaine As String) As Double
        Dim Signe As Boolean, Valeur As Double
        Dim CurrValue() As String
        ' A minus sign anywhere in the text makes the result negative.
        If InStr(Chaine, "-") > 0 Then Signe = True
        Chaine = Chaine.Replace("-", "")
        Chaine = Chaine.Replace(".", "|")
        Chaine = Chaine.Replace(",", "|")
        If InStr(Chaine, "|") < 1 Then Chaine = Chaine & "|"
        CurrValue = Chaine.Split("|"c)
        Try
            Valeur = CurrValue(0)
            ' Example: "-3,25" becomes "3|25", so 3 + 25/100 = 3.25, then -3.25. With no
            ' separator, part 1 is empty and fails to convert, so only the integer part is kept.
            Valeur = Valeur + (CurrValue(1) / (10 ^ CurrValue(1).Length))
        Catch ex As Exception


        End Try
        If Signe = True Then Valeur = -Valeur
        Return Valeur
    End Function

    Sub InitProg()
        ' Normalizes the paths before the loading calls below use them. The second test catches a
        ' prefix without a backslash.
        If Mid(AppPath, 1, 6) = "file:\" Then AppPath = Mid(AppPath, 7)
        If Mid(AppPath, 1, 5) = "file:" Then AppPath = Mid(AppPath, 6)
        If Mid(PathConfig, 1, 6) = "file:\" Then PathConfig = Mid(PathConfig, 7)

        ChargesToutesVariables()
        CopieFichiersLangues()
        LoadImages()
    End Sub

    Public Sub DoEvents()
        Try
            Application.DoEvents()
        Catch ex As Exception
        End Try
    End Sub

End Module
