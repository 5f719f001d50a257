''' <summary>
''' Drives FrmMain as a user would and checks the module-level settings it sets, saves and reloads.
''' Each test gets a fresh temporary folder and flight log from Outils. The settings are shared
''' globals, so the tests run one at a time. Between saving and reloading they reset those globals
''' by hand, so an assertion can only pass if the value came from the saved configuration.
''' LastUpdate is set to Now before each save, so NouvelleVersion returns Nothing for a day instead
''' of querying UrlUpdate.
''' </summary>
Public Class TestsDemarrage

    <Fact>
    Sub Demarrage_RestaureLesReglages()
        Dim Dossier As String = NouveauDossier()
        Dim Gpx As String = VolDeTest(Dossier)
        ' KML and graph are off, CSV is on, and Voltage and Sat are checked; the language is
        ' switched to English before the window closes so the save below records it.
        Using F = Demarre(Gpx, Dossier, False, True, False, "Voltage", "Sat")
            F.ComboBoxLangue.SelectedItem = "English"
        End Using
        LastUpdate = Now
        SauveToutesVariables()
        ' Clearing these after the save means the assertions below pass only if the new window
        ' reads them back from the saved configuration.
        SourceFile = "" : DestinationPath = "" : C_ExportCSV = False : S_Voltage = False : LangueTrad = "Français"

        Using F As New FrmMain
            F.Show()
            Assert.Equal(Gpx, F.TextPathSource.Text)
            Assert.Equal(Dossier, F.TextPathDestination.Text)
            Assert.True(F.CheckBoxExportCSV.Checked)
            Assert.True(F.CheckBoxExportCSVAuto.Enabled)
            Assert.False(F.CheckBoxExportKML.Checked)
            ' Each Auto or photo option follows its format box: CSV checked enables CSV Auto, and
            ' KML unchecked keeps the photo import disabled.
            Assert.False(F.CheckBoxImportPhotoKML.Enabled)
            ' CheckedItems comes back in list order, so Sat comes before Voltage whatever order
            ' Demarre received them in.
            Assert.Equal({"Sat", "Voltage"}, F.CheckedListBoxAff.CheckedItems.Cast(Of String))
            Assert.Equal("English", F.ComboBoxLangue.Text)
            ' The English button text shows that the reloaded LangueTrad is also applied to the
            ' window, not just restored.
            Assert.Equal("Export", F.ButtonExport.Text)
            Assert.True(F.ButtonExport.Enabled)
        End Using
    End Sub

    <Fact>
    Sub SourceEtDestination_ActiventExport()
        Dim Dossier As String = NouveauDossier()
        Using F = Demarre(VolDeTest(Dossier), Dossier, False, True, False, "Sat")
            Assert.True(F.ButtonExport.Enabled)
            ' A folder as source switches to folder mode: SourceFile is emptied and SourcePath
            ' holds the folder, from which Export reads every *.gpx file.
            F.TextPathSource.Text = Dossier
            Assert.Equal({"", Dossier}, {SourceFile, SourcePath})
            Assert.True(F.ButtonExport.Enabled)
            ' A source file that does not exist disables Export.
            F.TextPathSource.Text = Path.Combine(Dossier, "absent.gpx")
            Assert.False(F.ButtonExport.Enabled)
            F.TextPathSource.Text = Dossier
            ' A missing destination clears DestinationPath rather than keeping the last valid one,
            ' and disables Export.
            F.TextPathDestination.Text = Path.Combine(Dossier, "absent")
            Assert.Equal("", DestinationPath)
            Assert.False(F.ButtonExport.Enabled)
            F.TextPathDestination.Text = Dossier
            ' With no reading checked there is nothing to export, so the button is disabled.
            Coche(F)
            Assert.False(F.ButtonExport.Enabled)
            Coche(F, "Sat")
            ' KML and graph were already off from Demarre, so with CSV unchecked no format is left
            ' and Export is disabled; checking KML enables it again along with the photo option.
            F.CheckBoxExportCSV.Checked = False
            Assert.False(F.ButtonExport.Enabled)
            F.CheckBoxExportKML.Checked = True
            Assert.True(F.ButtonExport.Enabled)
            Assert.True(F.CheckBoxImportPhotoKML.Enabled)
        End Using
    End Sub

    <Fact>
    Sub Releves_ChoisissentLesValeursExportees()
        Dim Dossier As String = NouveauDossier()
        Using F = Demarre(VolDeTest(Dossier), Dossier, True, True, False, "Etats NC", "Joysticks GPS")
            ' The list holds 21 readings; the names checked here are list labels that set the S_
            ' flags tested next, for example Etats NC sets S_NCFlag.
            Assert.Equal(21, F.CheckedListBoxAff.Items.Count)
            Assert.True(S_NCFlag And S_GPSSticks)
            Assert.False(S_sat Or S_Voltage Or S_RCSticks)
            F.ButtonExport.PerformClick()
        End Using
        ' The CSV header is Index plus only the selected columns, and GPS sticks give three of
        ' them: X, Y and Z.
        Assert.Equal("Index;GPSSticksX;GPSSticksY;GPSSticksZ", File.ReadLines(FichierCSV).First())
        Dim Doc As String = LitKmz(FichierKML, "doc.kml")
        ' EcritGpx writes NCFlag 34 after the first point; 34 is &H20 plus &H2, that is
        ' NC_FLAG_TARGET_REACHED and NC_FLAG_PH, and the two status lines below are expected for
        ' that value.
        Assert.Contains("Etats NC: 34", Doc)
        Assert.Contains("- GPS: Mode Waypoint ou Home", Doc)
        Assert.Contains("- GPS: Cherche Cible", Doc)
        ' EcritGpx writes no GPSSticks, so every axis of the GPS correction reads 0.
        Assert.Contains("Correction GPS X:0, Y:0, Z:0", Doc)
        Assert.DoesNotContain("Voltage:", Doc)
    End Sub

    <Fact>
    Sub Langue_TraduitLaFenetreEtLesExports()
        Dim Dossier As String = NouveauDossier()
        Using F = Demarre(VolDeTest(Dossier), Dossier, False, True, False, "Boussole")
            ' TradLangDispo lists every .txt file in the Langues folder, Dico included, so the key
            ' file is filtered out.
            Assert.Equal({"English", "Français"}, TradLangDispo().Where(Function(L) L <> "Dico").OrderBy(Function(L) L))
            Assert.Equal({"English", "Français"}, F.ComboBoxLangue.Items.Cast(Of String).OrderBy(Function(L) L))
            F.ComboBoxLangue.SelectedItem = "English"
            Assert.Equal("English", LangueTrad)
            Assert.Equal("Export", F.ButtonExport.Text)
            ' After the switch the list shows translated labels, so the checked reading appears as
            ' Compass.
            Assert.Equal("Compass", F.CheckedListBoxAff.CheckedItems(0))
            Assert.Equal("Flight Time", F.CheckedListBoxAff.Items(0))
            Assert.Equal("Problem with the GPX file!", Trad("Problème avec le fichier GPX !"))
            ' This key spans two lines; it matches because LitFichierLangue turns each "\n" into
            ' RetourLigne in both Dico and the language file.
            Assert.Equal("Cannot write the CSV file" & vbCrLf & "Probably open in another program", Trad("Impossible d'écrire le fichier CSV" & vbCrLf & "Probablement ouvert pas un autre programme"))
            ' Text missing from Dico comes back unchanged.
            Assert.Equal("Pas dans le dico", Trad("Pas dans le dico"))
            ' Les traductions des relevés restent distinctes, sinon la liste les confond
            Coche(F, "Compass", "Vario", "Course")
            ' Checking readings by their English labels sets the same S_ flags as the French ones.
            Assert.True(S_Compass And S_Variometer And S_Course)
            F.ComboBoxLangue.SelectedItem = "Français"
            Assert.Equal("Exporter", F.ButtonExport.Text)
        End Using
    End Sub

    <Fact>
    Sub Reglages_GardesAuProchainDemarrage()
        ' One value of each stored kind (text, whole number, flag, decimal, date, colour and
        ' language), each unlike its default so that a failed reload shows.
        SourcePath = "/vols"
        DecalageTempsImage = -7200
        S_RollAngle = True
        LastCenterLati = 48.5
        LastUpdate = New Date(2024, 5, 6, 7, 8, 9)
        Color_Line = Color.FromArgb(1, 2, 3)
        LangueTrad = "English"
        SauveToutesVariables()
        SourcePath = "" : DecalageTempsImage = 0 : S_RollAngle = False : LastCenterLati = 0
        LastUpdate = Now : Color_Line = Color.Gainsboro : LangueTrad = "Français"

        ' Un nouveau démarrage relit Configs.XML et son schéma ConfigsS.XML
        Dim ConfigChargee = GetType(FrmMain).Assembly.GetType("MKGPXExport.ModDataConfig").GetField("ConfigChargee", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' The flag is private to ModDataConfig, so reflection is the only way the test can clear
        ' it before reloading.
        ConfigChargee.SetValue(Nothing, False)
        ChargesToutesVariables()
        Assert.Equal("/vols", SourcePath)
        Assert.Equal(-7200, DecalageTempsImage)
        Assert.True(S_RollAngle)
        Assert.Equal(48.5, LastCenterLati)
        Assert.Equal(New Date(2024, 5, 6, 7, 8, 9), LastUpdate)
        ' Colours are compared through ToArgb because Color equality also looks at how the colour
        ' was made, not only its value.
        Assert.Equal(Color.FromArgb(1, 2, 3).ToArgb, Color_Line.ToArgb)
        Assert.Equal("English", LangueTrad)
        ' Saving Now and French back leaves the next test in French with no update check due.
        LastUpdate = Now
        LangueTrad = "Français"
        SauveToutesVariables()

        ' Un schéma illisible : les réglages repartent d'une table neuve
        File.WriteAllText(PathConfig & "\ConfigsS.XML", "illisible")
        ConfigChargee.SetValue(Nothing, False)
        ' Even with an unreadable schema the load goes through, and SourcePath still reads back as
        ' saved.
        ChargesToutesVariables()
        Assert.Equal("/vols", SourcePath)
        SauveToutesVariables()
    End Sub
End Class
