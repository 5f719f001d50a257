<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Outils des tests : logs GPX écrits pour le test, dossiers temporaires, fenêtre principale.
''' </summary>
Module Outils

    Function NouveauDossier() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())).FullName
    End Function

    ''' <summary>
    ''' Ecrit un log de NaviCtrl ; chaque point est "latitude longitude heure" (le 23/03/2012).
    ''' </summary>
    Function EcritGpx(Fichier As String, ParamArray Points() As String) As String
        Dim Texte As String = "<?xml version=""1.0"" encoding=""UTF-8""?>" & vbLf & "<gpx xmlns=""http://www.topografix.com/GPX/1/1""><trk><trkseg>"
        For i = 0 To Points.Length - 1
            Dim P() As String = Points(i).Split(" "c)
            Texte &= $"<trkpt lat=""{P(0)}"" lon=""{P(1)}""><ele>{10 + i}.5</ele><time>2012-03-23T{P(2)}Z</time><sat>{9 - i}</sat><extensions>" &
                $"<Altimeter>{20 + i},' '</Altimeter><GroundSpeed>{100 * (i + 1)}</GroundSpeed><FlightTime>{i}</FlightTime><Voltage>16.{i}</Voltage>" &
                $"<Compass>{349 - i},344,356,357</Compass><NCFlag>{If(i = 0, 1, 34)}</NCFlag><TargetBearing>093</TargetBearing>" &
                $"<RCSticks>10, -20, {30 + i}, 0</RCSticks></extensions></trkpt>" & vbLf
        Next
        File.WriteAllText(Fichier, Texte & "</trkseg></trk></gpx>")
        Return Fichier
    End Function

    Function VolDeTest(Dossier As String) As String
        Return EcritGpx(Path.Combine(Dossier, "vol.gpx"), "+53.2856050 +10.4149930 15:00:04", "+53.2857000 +10.4151000 15:00:05", "+53.2858000 +10.4150000 15:00:06")
    End Function

    ''' <summary>
    ''' Démarre la fenêtre principale puis règle la source, la destination, les formats et les relevés
    ''' comme le ferait l'utilisateur.
    ''' </summary>
    Function Demarre(Source As String, Destination As String, KML As Boolean, CSV As Boolean, Graphique As Boolean, ParamArray Releves() As String) As FrmMain
        Dim F As New FrmMain
        F.Show()
        F.ComboBoxLangue.SelectedItem = "Français"
        F.TextPathSource.Text = Source
        F.TextPathDestination.Text = Destination
        F.CheckBoxExportKML.Checked = KML
        F.CheckBoxImportPhotoKML.Checked = False
        F.CheckBoxExportCSV.Checked = CSV
        F.CheckBoxExportGraphique.Checked = Graphique
        F.CheckBoxExportKMLAuto.Checked = False
        F.CheckBoxExportCSVAuto.Checked = False
        F.CheckBoxExportGraphiqueAuto.Checked = False
        Coche(F, Releves)
        Return F
    End Function

    ''' <summary>
    ''' Coche les relevés nommés et décoche les autres ; la sélection de la liste les relève.
    ''' </summary>
    Sub Coche(F As FrmMain, ParamArray Releves() As String)
        For i = 0 To F.CheckedListBoxAff.Items.Count - 1
            F.CheckedListBoxAff.SetItemChecked(i, Releves.Contains(F.CheckedListBoxAff.Items(i).ToString))
        Next
        F.CheckedListBoxAff.SelectedIndex = -1
        F.CheckedListBoxAff.SelectedIndex = 0
    End Sub

    Function LitKmz(Fichier As String, Entree As String) As String
        Using Zip As New ICSharpCode.SharpZipLib.Zip.ZipFile(Fichier)
            Dim E = Zip.GetEntry(Entree)
            If E Is Nothing Then Return Nothing
            Using Lecteur As New StreamReader(Zip.GetInputStream(E))
                Return Lecteur.ReadToEnd()
            End Using
        End Using
    End Function
End Module
