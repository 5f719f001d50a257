' Resizes photos and reads their capture time so they can be placed on the KML track. Both
' RetailleImage overloads draw the source onto a new Bitmap kept in the module field
' ImRetailleImage, and carry over EXIF tag 306, the date and time. InfoExif opens a file, shows it
' in FInfo, and parses tag &H132 into a UTC date. It falls back to the file's last write time,
' then applies a shift in seconds.
Imports System.IO
Imports System.Drawing.Imaging
Imports System.Globalization

Module ModExif
    ''' <summary>
    ''' Holds the last resized image. Each RetailleImage call disposes it first, so an image
    ''' returned by an earlier call becomes unusable after the next one.
    ''' </summary>
    Dim ImRetailleImage As Image

    Public Function RetailleImage(ByVal ImImage As Image, Optional ByVal Width As Integer = -1, Optional ByVal Height As Integer = -1) As Image
        ' Tag 306 (&H132) is the EXIF date and time. A photo without it gives a copy without it.
        Dim PropertyItem = If(Array.IndexOf(ImImage.PropertyIdList, 306) >= 0, ImImage.GetPropertyItem(306), Nothing)

        Dim g As Graphics
        Dim DestR As Rectangle
        Dim SrcR As Rectangle

        If ImRetailleImage IsNot Nothing Then
            ImRetailleImage.Dispose()
        End If

        'Je calcule le multiplicateur 
        Dim coefficient As Double = ImImage.Width / ImImage.Height
        If Width = -1 Then Width = CInt(Height * coefficient)
        If Height = -1 Then Height = CInt(Width / coefficient)

        ImRetailleImage = New Bitmap(Width, Height)

        g = Graphics.FromImage(ImRetailleImage)

        DestR.X = 0
        DestR.Y = 0
        DestR.Width = Width
        DestR.Height = Height

        SrcR.X = 0
        SrcR.Y = 0
        SrcR.Width = ImImage.Width
        SrcR.Height = ImImage.Height

        Try
            g.DrawImage(ImImage, DestR, SrcR, GraphicsUnit.Pixel)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


        g.Dispose()

        ' Copies the capture date onto the resized image. libgdiplus refuses it on a bitmap made in
        ' memory; the copy then has no date.
        Try
            If PropertyItem IsNot Nothing Then ImRetailleImage.SetPropertyItem(PropertyItem)
        Catch ex As Exception
        End Try

        Return ImRetailleImage
    End Function

    ''' <summary>
    ''' Scales both sides by the same factor: 4000x3000 with 0.25 gives 1000x750. Here an error from
    ''' SetPropertyItem is not caught, so it reaches the caller.
    ''' </summary>
    Public Function RetailleImage(ByVal ImImage As Image, ByVal Multiplicateur As Double) As Image
        Dim PropertyItem = If(Array.IndexOf(ImImage.PropertyIdList, 306) >= 0, ImImage.GetPropertyItem(306), Nothing)

        Dim g As Graphics
        Dim DestR As Rectangle
        Dim SrcR As Rectangle

        If ImRetailleImage IsNot Nothing Then
            ImRetailleImage.Dispose()
        End If

        Dim Width As Integer = CInt(ImImage.Width * Multiplicateur)
        Dim Height As Integer = CInt(ImImage.Height * Multiplicateur)
        ImRetailleImage = New Bitmap(Width, Height)

        g = Graphics.FromImage(ImRetailleImage)

        DestR.X = 0
        DestR.Y = 0
        DestR.Width = Width
        DestR.Height = Height

        SrcR.X = 0
        SrcR.Y = 0
        SrcR.Width = ImImage.Width
        SrcR.Height = ImImage.Height

        Try
            g.DrawImage(ImImage, DestR, SrcR, GraphicsUnit.Pixel)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


        g.Dispose()

        If PropertyItem IsNot Nothing Then ImRetailleImage.SetPropertyItem(PropertyItem)

        Return ImRetailleImage
    End Function

    Public Function InfoExif(ByVal Fichier As String, Optional ByVal DecalageSecondes As Integer = 0) As Date
        Dim Info As Image
        Dim Temps As Date

        ' Turns backslashes into the platform's separator, so Windows-style paths also open on
        ' other systems.
        Info = Image.FromFile(Fichier.Replace("\", IO.Path.DirectorySeparatorChar))

        If NbFichierImageTrouve > 0 Then
            FInfo.AfficheInfo(Trad("Analyse les images pour le KML...") & " (" & Trad("Fichiers Trouvés") & " " & NbFichierImageTrouve.ToString & ")", Info)
        Else
            FInfo.AfficheInfo(Trad("Analyse les images pour le KML..."), Info)
        End If


        Try
            Dim propItem As PropertyItem = Info.GetPropertyItem(&H132)

            Dim Tampon As String = System.Text.Encoding.UTF8.GetString(propItem.Value)
            Tampon = Tampon.Trim()
            ' EXIF stores "YYYY:MM:DD HH:MM:SS". With 1-based Mid, "2014:06:05 10:20:30" becomes
            ' "2014-06-05T10:20:30Z".
            Tampon = Mid(Tampon, 1, 4) & "-" & Mid(Tampon, 6, 2) & "-" & Mid(Tampon, 9, 2) & "T" & Mid(Tampon, 12, 8) & "Z"

            Dim dfi As DateTimeFormatInfo = New CultureInfo("fr-FR", False).DateTimeFormat
            ' The trailing "Z" together with AdjustToUniversal keeps the result in UTC instead of
            ' shifting it to local time.
            Temps = DateTime.Parse(Tampon, dfi, DateTimeStyles.AdjustToUniversal)
        Catch ex As Exception
            ' A missing tag or text that cannot be parsed lands here. The file's last write time
            ' is used instead.
            Dim Inf As New FileInfo(Fichier)
            Temps = Inf.LastWriteTime
        End Try

        Info.Dispose()

        ' The shift applies to both the EXIF and the fallback time. A negative DecalageSecondes
        ' moves the time earlier.
        Temps = Temps.AddSeconds(DecalageSecondes)

        Return Temps
    End Function

End Module
