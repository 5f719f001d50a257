''' <summary>
''' Form that shows a status message as label text or, when an image is given, as that image scaled
''' to the picture box's height, and lets a click on the image set the shared StopAnalysePhoto flag.
''' </summary>
Public Class FrmInfo

    Private Sub FrmInfo_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Sub AfficheInfo(LeTexte As String, Optional Image As Bitmap = Nothing)
        Me.Text = "Info: " & LeTexte
        Me.LabelInfo.Text = LeTexte
        If Not Image Is Nothing Then
            Me.LabelInfo.Visible = False
            ' Width over height keeps the image's proportions, so a 400x200 image gives 2.0 and a
            ' 100-pixel-high box becomes 200 wide.
            Dim ratio As Double = Image.Width / Image.Height
            Me.PictureBoxInfo.Width = CInt(Me.PictureBoxInfo.Height * ratio)
            Me.PictureBoxInfo.Left = CInt((Me.Width) / 2 - Me.PictureBoxInfo.Width / 2 - 5)
            Me.PictureBoxInfo.Image = Image
            Me.PictureBoxInfo.Visible = True
            Me.PictureBoxInfo.Refresh()
        Else
            Me.PictureBoxInfo.Visible = False
            Me.LabelInfo.Visible = True
            Me.LabelInfo.Refresh()
        End If
        DoEvents()
    End Sub

    Private Sub PictureBoxInfo_Click(sender As System.Object, e As System.EventArgs) Handles PictureBoxInfo.Click
        Dim rep As MsgBoxResult

        rep = MsgBox(Trad("Voulez vous stoper l'analyse des photos ?"), MsgBoxStyle.Question + MsgBoxStyle.YesNo)
        If rep = MsgBoxResult.Yes Then
            ' Only a Yes answer sets the flag; No leaves it unchanged.
            StopAnalysePhoto = True
        End If


    End Sub

End Class
