Imports System.IO

Public NotInheritable Class SplashScreen1

    Private Sub SplashScreen1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Format product name
        If Not My.Application.Info.Title = "" Then
            ApplicationTitle.Text = My.Application.Info.Title
        Else
            ' An empty title falls back to the assembly name without its extension.
            ApplicationTitle.Text = System.IO.Path.GetFileNameWithoutExtension(My.Application.Info.AssemblyName)
        End If
        ' The label's existing text is the format string, so version 2.5 turns {0} and {1} into 2
        ' and 5.
        Version.Text = System.String.Format(Version.Text, My.Application.Info.Version.Major, My.Application.Info.Version.Minor)

        ' Format copyright
        Copyright.Text = My.Application.Info.Copyright
    End Sub

End Class
