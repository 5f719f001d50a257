Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' Checks how Export reads the log and what each export format writes, each test in its own
''' temporary folder. Output files are named after the first point's time with the colons dropped,
''' so 2012-03-23T15:00:04Z gives 2012-03-23T150004Z.
''' </summary>
Public Class TestsExport

    <Fact>
    Sub Export_LitLeLogEtCalculeLesStatistiques()
        Dim Dossier As String = NouveauDossier()
        SourceFile = VolDeTest(Dossier)
        Assert.True(Export())
        Assert.Equal(3, GPSTous.Length)
        With GPSTous(1)
            ' Points are named by their position in the log, counting from 1.
            Assert.Equal("2", .Name)
            Assert.Equal(53.2857, .lat, 6)
            Assert.Equal("2012-03-23T15:00:05Z", .time)
            ' Altimeter is written "21,' '" and Compass "348,344,356,357"; Nombre keeps the first
            ' field of each.
            Assert.Equal(21, .Altimeter)
            Assert.Equal(348, .Compass)
            ' TargetBearing "093" reads as 93.
            Assert.Equal(93, .TargetBearing)
            Assert.Equal(16.1, .Voltage, 6)
            ' RCSticks is "10, -20, 31, 0": fields are trimmed before conversion and the fourth is
            ' not kept.
            Assert.Equal({10, -20, 31}, {.RCSticksX, .RCSticksY, .RCSticksZ})
            ' Current is not in the log, and an absent tag is expected to read 0.
            Assert.Equal(0, .Current)
        End With
        Assert.Equal(Trad("Départ"), GPSPointDebut.Name)
        Assert.Equal("2012-03-23T15:00:06Z", GPSPointFin.time)
        ' The statistics follow from EcritGpx: elevations 10.5, 11.5 and 12.5 give a minimum of
        ' 10.5 and a maximum of 12.5, and GroundSpeed 100, 200 and 300 averages 200.
        Assert.Equal(10.5, GPSPointMin.ele, 6)
        Assert.Equal(12.5, GPSPointMax.ele, 6)
        Assert.Equal(200, GPSPointMoy.GroundSpeed, 6)

        ' Une seconde lecture repart de statistiques neuves
        Assert.True(Export())
        ' Export starts GPSPointMoy from a new StrucPointGPS, so the mean stays 200 instead of
        ' building on the previous read.
        Assert.Equal(200, GPSPointMoy.GroundSpeed, 6)

        ' Un dossier : tous ses GPX, par ordre de nom, en une seule trace
        EcritGpx(Path.Combine(Dossier, "a.gpx"), "+53.2850000 +10.4140000 14:00:00")
        SourceFile = ""
        SourcePath = Dossier
        Assert.True(Export())
        Assert.Equal(4, GPSTous.Length)
        Assert.Equal("2012-03-23T14:00:00Z", GPSTous(0).time)
        Assert.Equal("4", GPSTous(3).Name)
    End Sub

    <Fact>
    Sub Export_RefuseUnFichierQuiNEstPasUnLogGPX()
        Dim Dossier As String = NouveauDossier()
        SourcePath = ""
        SourceFile = Path.Combine(Dossier, "texte.gpx")
        File.WriteAllText(SourceFile, "ceci n'est pas un log")
        ' Text that is not XML makes Doc.Load throw, which Export turns into False.
        Assert.False(Export())
        File.WriteAllText(SourceFile, "<gpx><trk><trkseg/></trk></gpx>")
        ' Well-formed GPX with no trkpt gives zero points, which also returns False.
        Assert.False(Export())
    End Sub

    <Fact>
    Sub ExportKML_EcritLeKmz()
        Dim Dossier As String = NouveauDossier()
        Using F = Demarre(VolDeTest(Dossier), Dossier, True, False, False, "Voltage", "Boussole")
            F.ButtonExport.PerformClick()
        End Using
        ' Les chemins du programme sont joints par "\"
        Assert.Equal(Dossier & "\2012-03-23T150004Z.kmz", FichierKML)
        Dim Kmz As String = Path.Combine(Dossier, "2012-03-23T150004Z.kmz")
        Dim Doc As String = LitKmz(Kmz, "doc.kml")
        Assert.Contains("<name>Trace 3 points</name>", Doc)
        ' The second point is written as longitude, latitude and elevation: 10.4151, 53.2857 and
        ' 11.5 from EcritGpx.
        Assert.Contains("10.415100,53.285700,11.50", Doc)
        Assert.Contains("<styleUrl>#msn_shaded_dot_cible_home</styleUrl>", Doc)
        Assert.Contains("<name>Départ</name>", Doc)
        ' The flight takes the source file's name.
        Assert.Contains("<name>Vol: vol.gpx</name>", Doc)
        ' Only checked readings appear: Voltage is checked and shown, Courant is not.
        Assert.Contains("Voltage: 16.1 V", Doc)
        Assert.DoesNotContain("Courant:", Doc)
        ' The archive carries the logo alongside doc.kml.
        Assert.NotNull(LitKmz(Kmz, "logo.png"))
        ' Only KML was chosen, so no CSV is written.
        Assert.False(File.Exists(Path.Combine(Dossier, "2012-03-23T150004Z.csv")))
    End Sub

    <Fact>
    Sub ExportKML_AjouteLesPhotosALHeureDuLog()
        Dim Dossier As String = NouveauDossier()
        Dim Photos As String = NouveauDossier()
        ' Photo.jpg comes from the test output folder.
        File.Copy("Photo.jpg", Path.Combine(Photos, "Photo.jpg"))
        ' Une photo sans date EXIF prend l'heure du fichier, qui ne tombe sur aucun point
        Using Autre As New Bitmap(32, 24)
            Autre.Save(Path.Combine(Photos, "Autre.jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        File.SetLastWriteTime(Path.Combine(Photos, "Autre.jpg"), New Date(2000, 1, 1))
        ' Une image sans date EXIF dont l'heure du fichier tombe sur le troisième point
        Using Ecran As New Bitmap(40, 30)
            Ecran.Save(Path.Combine(Photos, "Ecran.jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        ' 13:00:06 plus the two-hour offset set below is 15:00:06, the third point's time.
        File.SetLastWriteTime(Path.Combine(Photos, "Ecran.jpg"), New Date(2012, 3, 23, 13, 0, 6))

        Using F = Demarre(VolDeTest(Dossier), Dossier, True, False, False, "Sat")
            F.CheckBoxImportPhotoKML.Checked = True
            SourcePathImages = Photos
            ' Appareil à GMT-2 (le bouton « - » ajoute le décalage) : 13:00:05 + 2 h tombe sur le deuxième point
            F.RadioButtonIncTemps.Checked = True
            ' The picker keeps its date and takes two hours as its time of day, which is the size
            ' of the offset.
            F.DateTimePickerDecalage.Value = F.DateTimePickerDecalage.Value.Date.AddHours(2)
            F.ButtonExport.PerformClick()
        End Using
        Dim Doc As String = LitKmz(FichierKML, "doc.kml")
        Assert.Contains("<PhotoOverlay id=""PhotoOverlay_Photo.jpg"">", Doc)
        Assert.Contains("<Placemark id=""Photo_Photo.jpg"">", Doc)
        ' Photo.jpg and Ecran.jpg match a point and Autre.jpg does not, so there are two photos.
        Assert.Contains("<name>2 Photos</name>", Doc)
        Assert.Contains("<PhotoOverlay id=""PhotoOverlay_Ecran.jpg"">", Doc)
        Assert.DoesNotContain("Autre.jpg", Doc)
        ' Le document est du XML bien formé (préfixe gx: déclaré)
        Call New Xml.XmlDocument().LoadXml(Doc)
        Using Zip As New ZipFile(FichierKML)
            ' The unmatched image is left out of the archive as well as out of the document.
            Assert.Null(Zip.GetEntry("Autre.jpg"))
            Using Photo As Image = Image.FromStream(Zip.GetInputStream(Zip.GetEntry("Photo.jpg")))
                ' The stored photo is expected to be 1024 by 768.
                Assert.Equal(1024, Photo.Width)
                Assert.Equal(768, Photo.Height)
            End Using
        End Using
        ' RetailleImage scales both sides by the factor: 40 times 0.5 gives 20.
        Assert.Equal(20, RetailleImage(New Bitmap(40, 30), 0.5).Width)
    End Sub

    <Fact>
    Sub ExportKML_LogSurPlace()
        ' A cette latitude, la distance d'un point à lui-même donnait NaN
        Dim Dossier As String = NouveauDossier()
        ' Two identical points, so the flight covers no distance.
        EcritGpx(Path.Combine(Dossier, "sol.gpx"), "45.001851 6.5 15:00:04", "45.001851 6.5 15:00:05")
        ' Source dossier : le vol prend le nom du dossier
        Using F = Demarre(Dossier, Dossier, True, False, False, "Sat")
            F.ButtonExport.PerformClick()
        End Using
        Dim Doc As String = LitKmz(Path.Combine(Dossier, "2012-03-23T150004Z.kmz"), "doc.kml")
        ' A stationary log is expected to give a view range of 0.
        Assert.Contains("<range>0</range>", Doc)
        Assert.Contains("<name>Vol: " & Path.GetFileName(Dossier) & "</name>", Doc)
    End Sub

    <Fact>
    Sub ExportCSV_UneLigneParPoint()
        Dim Dossier As String = NouveauDossier()
        Using F = Demarre(VolDeTest(Dossier), Dossier, False, True, False, "Altimetre", "Boussole", "Joysticks RC", "Voltage")
            F.ButtonExport.PerformClick()
        End Using
        Assert.Equal(Dossier & "\2012-03-23T150004Z.csv", FichierCSV)
        Dim Lignes() As String = File.ReadAllLines(Path.Combine(Dossier, "2012-03-23T150004Z.csv"))
        ' Fields are separated by semicolons and Index counts from 1. Altimeter and Compass keep
        ' their first field, RCSticks splits into three columns, and 16.0 volts is written as 16.
        Assert.Equal({"Index;Altimeter;Compass;RCSticksX;RCSticksY;RCSticksZ;Voltage", "1;20;349;10;-20;30;16", "2;21;348;10;-20;31;16.1", "3;22;347;10;-20;32;16.2"}, Lignes)
        ' Only CSV was chosen, so no KMZ is written.
        Assert.False(File.Exists(Path.Combine(Dossier, "2012-03-23T150004Z.kmz")))
    End Sub

    <Fact>
    Sub ExportGraphique_EcritLePng()
        Dim Dossier As String = NouveauDossier()
        Using F = Demarre(VolDeTest(Dossier), Dossier, False, False, True, "Vitesse Sol", "Voltage")
            F.ButtonExport.PerformClick()
        End Using
        Assert.Equal(Dossier & "\2012-03-23T150004Z.png", FichierImage)
        Using Graphique As New Bitmap(Path.Combine(Dossier, "2012-03-23T150004Z.png"))
            ' 5 px par point et 50 de marge, puis la légende, jamais plus étroite que le logo ;
            ' hauteur : deux fois la plus grande valeur (vitesse 300) plus 10
            Assert.InRange(Graphique.Width, 3 * 5 + 50 + 120, 600)
            Assert.Equal(620, Graphique.Height)
        End Using
    End Sub

    <Fact>
    Sub ExportAuto_OuvreLeFichierParXdgOpen()
        Dim Dossier As String = NouveauDossier()
        Dim Outil As String = NouveauDossier()
        Dim Trace As String = Path.Combine(Outil, "ouvert.txt")
        ' A fake xdg-open writes its first argument to a temporary file next to itself, then moves
        ' it to Trace, so Trace only appears once complete.
        File.WriteAllText(Path.Combine(Outil, "xdg-open"), "#!/bin/sh" & vbLf & "printf '%s' ""$1"" > ""$0.txt"" && mv ""$0.txt"" """ & Trace & """" & vbLf)
        ' The script is made executable because Process.Start runs it by name.
        Diagnostics.Process.Start("chmod", "+x """ & Path.Combine(Outil, "xdg-open") & """").WaitForExit()
        Dim Chemin As String = Environment.GetEnvironmentVariable("PATH")
        ' Putting Outil first on PATH makes OuvreFichier's Unix branch start the fake script.
        Environment.SetEnvironmentVariable("PATH", Outil & ":" & Chemin)
        Try
            Using F = Demarre(VolDeTest(Dossier), Dossier, False, True, False, "Sat")
                F.CheckBoxExportCSVAuto.Checked = True
                F.ButtonExport.PerformClick()
                ' The export must leave the button enabled after opening the file.
                Assert.True(F.ButtonExport.Enabled)
            End Using
            ' xdg-open runs as its own process, so Trace is polled for up to 5 seconds: 50 tries
            ' of 100 ms.
            For i = 1 To 50
                If File.Exists(Trace) Then Exit For
                Threading.Thread.Sleep(100)
            Next
            ' FichierCSV is built with "\", which OuvreFichier replaces with the Unix separator,
            ' so the script receives the same path as Path.Combine once the shell strips the
            ' quotes.
            Assert.Equal(Path.Combine(Dossier, "2012-03-23T150004Z.csv"), File.ReadAllText(Trace))
        Finally
            ' PATH is restored even when an assertion fails, so later tests start the real tools.
            Environment.SetEnvironmentVariable("PATH", Chemin)
        End Try
    End Sub
End Class
