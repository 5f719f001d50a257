' Builds a KMZ archive for viewing a recorded flight from the loaded GPS points.
' CreationFichierKML recreates a scratch folder PathConfig\KMZ, saves the logo there, and then
' calls the helpers in a fixed order to build the whole doc.kml in the module string Ligne: header
' and icon styles, the track line, a folder of per-point placemarks, a statistics folder, optional
' photos, and the footer. The text is then saved and every file in the scratch folder is zipped
' into the .kmz, after which the folder is deleted. LigneStyle gathers per-photo styles that only
' KMLPied writes out, so every placemark must be added before the footer. Photos are attached only
' where a photo's shifted EXIF time equals a GPS point's time exactly.
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip 'Required: DLL pris dans Projets SportTracks
Imports ICSharpCode.SharpZipLib.Core 'Required: DLL pris dans Projets SportTracks
Imports System.Globalization
Imports System.Drawing.Imaging
Imports System.Text

Module ModExportKML
	''' <summary>
	''' Set True by KMLEntete when a document starts and False only at the end of
	''' CreationFichierKML, so it stays True if an exception escapes during the build.
	''' </summary>
	Public KMLOuvert As Boolean
	''' <summary>
	''' The whole doc.kml text being built. KMLEntete resets it, every helper appends to it, and
	''' SauveFichierTexte writes it out.
	''' </summary>
	Dim Ligne As String = ""
	''' <summary>
	''' One "lon,lat,ele" line per GPS point, built by GenereCoordinates and copied into the track
	''' LineString by KMLCoordinates.
	''' </summary>
	Public LigneCoordonnes As String = ""
	''' <summary>
	''' StyleMap and Style blocks for photo placemarks. KMLAddPlaceMark collects them during the
	''' build and KMLPied writes them once at Document level, just before the Document closes.
	''' </summary>
	Dim LigneStyle As String = ""
	''' <summary>
	''' Incremented once for each photo/point time match in InsertionImages, so one photo matching
	''' two points counts twice. It is reset before each scan and used in the photo folder's name.
	''' </summary>
	Public NbFichierImageTrouve As Integer = 0
	''' <summary>
	''' Reset to False when the photo scan starts and checked after each file, so setting it True
	''' ends the scan once the current file is done.
	''' </summary>
	Public StopAnalysePhoto As Boolean
	
	
	''' <summary>
	''' KML needs a dot as decimal separator, but ToString and Format follow the current culture.
	''' Every comma is replaced, so "45,123456" becomes "45.123456". Apply it to each number before
	''' the numbers are joined with commas.
	''' </summary>
	Public Function VirguleToPoint(LaString As String) As String
		Return LaString.Replace(",", ".")
	End Function
	
	'---------------------------------------------------------------------
	' Création du Fichier KML pour afficher la trace de vol sur Google Maps
	'---------------------------------------------------------------------
	Public Sub CreationFichierKML()
		' Entry point of the export. GPSTous must hold at least one point, because the output name
		' and the statistics read from it. GPSPointDebut, GPSPointFin, GPSPointMin, GPSPointMax
		' and GPSPointMoy must already be computed.
		Dim RepertoireKML As String
		Dim FichierKMLDoc As String
		Dim GpsStat As New StrucPointGPS
		Dim D1 As Double
		Dim Distance As Integer
		
		' The scratch folder is emptied or created on every run because CreationKMZ zips
		' everything under it. Files left over from an earlier export would otherwise end up in
		' the new archive.
		If Not (IO.Directory.Exists(PathConfig & "\KMZ")) Then
		  IO.Directory.CreateDirectory(PathConfig & "\KMZ")
		Else
		  IO.Directory.Delete(PathConfig & "\KMZ", True)
		  DoEvents
		  IO.Directory.CreateDirectory(PathConfig & "\KMZ")
		  DoEvents
		End If
		
		' Sauvegarde du Logo Google Maps
		ImMKGPXExportLogo.Save((PathConfig & "\KMZ\logo.png").Replace("\", IO.Path.DirectorySeparatorChar),ImageFormat.Png)
		' The archive is named after the first point's time with the colons removed, so "12:34:56"
		' gives DestinationPath\123456.kmz. A second export of the same track overwrites it.
		FichierKML = DestinationPath & "\" & GPSTous(0).time.Replace(":","") & ".kmz"
		FichierKMLDoc = PathConfig & "\KMZ\doc.kml"
		' Order matters. KMLEntete clears Ligne and LigneStyle and leaves the track Placemark and
		' LineString open. GenereCoordinates must fill LigneCoordonnes before KMLCoordinates
		' writes it and closes both elements.
		KMLEntete
		GenereCoordinates 'La Chaine de Coordonnées des Points
		KMLCoordinates 'Ecriture des Coordonnées des Points de Trace
		KMLPointsTrace
		' Statistics folder: a LookAt framing the track, then placemarks for the start, for each
		' point holding a min or max value, and for the end.
		Ligne = Ligne & RetourLigne & "<Folder>"
		Ligne = Ligne & RetourLigne & "<name>" & Trad("Statistiques") & "</name>"
		Ligne = Ligne & RetourLigne & "<description>" & Trad("Durée du Vol") & ": " & GPSPointFin.FlightTime.ToString & " s</description>"
		'Affichage du Point pour le Pointage des Statistiques
		D1 = CalcDistance(GPSPointMax.lat,GPSPointMax.lon,GPSPointMin.lat,GPSPointMin.lon,1) * 1000
		Distance = 1.5 * Math.Abs(D1)'Distance en Mètre
		' A LookAt placed directly inside the folder sets the view used when the folder is
		' selected, centred on GPSPointMoy.
		KMLLookAt(GPSPointMoy,Distance)
		KMLAddPlaceMark(GPSPointDebut)
		FInfo.ProgressBar1.Minimum = 0
		FInfo.ProgressBar1.Maximum = GPSTous.Length - 1

		FInfo.AfficheInfo(Trad("Genération des Statistiques du KML"), Nothing)
		' Each point is compared with the extremes by exact equality, so every point that ties an
		' extreme gets its own placemark. An extreme equal to 0 is skipped entirely, and Current
		' extremes are shown only when S_Current is set.
		For i = 0 To GPSTous.Length - 1
			FInfo.ProgressBar1.Value = i
			FInfo.ProgressBar1.Refresh
			If GPSPointMax.ele <> 0 Then
				If GPSTous(i).ele = GPSPointMax.ele Then
					'Copy de l'Info 
					GpsStat = GPSTous(i)
					GpsStat.Name = Trad("Hauteur Max") & " " & Format(GPSPointMax.ele , "0.0") & " m"
					KMLAddPlaceMark(GpsStat)
				End If 
			End If
			If GPSPointMax.GroundSpeed <> 0 Then
				If GPSTous(i).GroundSpeed = GPSPointMax.GroundSpeed Then
					'Copy de l'Info 
					GpsStat = GPSTous(i)
					' Ground speed is divided by 27.777777 before being labelled Km/h, so
					' 2777.7777 prints as "100.0 Km/h". KMLAddPlaceMark uses the same divisor.
					GpsStat.Name = Trad("Vitesse Max") & " " & Format(GPSPointMax.GroundSpeed/27.777777 , "0.0") & " Km/h"
					KMLAddPlaceMark(GpsStat)
				End If 
			End If
			If GPSPointMax.VerticalSpeed <> 0 Then
				If GPSTous(i).VerticalSpeed = GPSPointMax.VerticalSpeed Then
					'Copy de l'Info 
					GpsStat = GPSTous(i)
					' Vertical speed is divided by 100, so 250 prints as "2.50 m/s".
					GpsStat.Name = Trad("Vitesse Verticale Max") & " " & Format(GPSPointMax.VerticalSpeed/100 , "0.00") & " m/s"
					KMLAddPlaceMark(GpsStat)
				End If 
			End If
			If GPSPointMax.Current <> 0 Then
				If GPSTous(i).Current = GPSPointMax.Current Then
					If S_Current Then 
						'Copy de l'Info 
						GpsStat = GPSTous(i)
						GpsStat.Name = Trad("Courant Max") & " " & Format(GPSPointMax.Current , "0.0") & " A"
						KMLAddPlaceMark(GpsStat)
					End If
				End If 
			End If
			If GPSPointMax.TargetDistance <> 0 Then
				If GPSTous(i).TargetDistance = GPSPointMax.TargetDistance Then
					'Copy de l'Info 
					GpsStat = GPSTous(i)
					' Target distance is divided by 10, so 125 prints as "12.5 m".
					GpsStat.Name = Trad("Distance Cible Max") & " " & Format(GPSPointMax.TargetDistance/10 , "0.0") & " m"
					KMLAddPlaceMark(GpsStat)
				End If
			End If 
			If GPSPointMin.ele <> 0 Then
				If GPSTous(i).ele = GPSPointMin.ele Then
					'Copy de l'Info 
					GpsStat = GPSTous(i)
					GpsStat.Name = Trad("Hauteur Min") & " " & Format(GPSPointMin.ele , "0.0") & " m"
					KMLAddPlaceMark(GpsStat)
				End If 
			End If
			If GPSPointMin.GroundSpeed <> 0 Then
				If GPSTous(i).GroundSpeed = GPSPointMin.GroundSpeed Then
					'Copy de l'Info 
					GpsStat = GPSTous(i)
					GpsStat.Name = Trad("Vitesse Min") & " " & Format(GPSPointMin.GroundSpeed/27.777777 , "0.0") & " Km/h"
					KMLAddPlaceMark(GpsStat)
				End If 
			End If
			If GPSPointMin.VerticalSpeed <> 0 Then
				If GPSTous(i).VerticalSpeed = GPSPointMin.VerticalSpeed Then
					'Copy de l'Info 
					GpsStat = GPSTous(i)
					GpsStat.Name = Trad("Vitesse Verticale Min") & " " & Format(GPSPointMin.VerticalSpeed/100 , "0.00") & " m/s"
					KMLAddPlaceMark(GpsStat)
				End If 
			End If
			If GPSPointMin.Current <> 0 Then
				If GPSTous(i).Current = GPSPointMin.Current Then
					If S_Current then 
						'Copy de l'Info 
						GpsStat = GPSTous(i)
						GpsStat.Name = Trad("Courant Min") & " " & Format(GPSPointMin.Current , "0.0") & " A"
						KMLAddPlaceMark(GpsStat)
					End If
				End If 
			End If
			If GPSPointMin.TargetDistance <> 0 Then
				If GPSTous(i).TargetDistance = GPSPointMin.TargetDistance Then
					'Copy de l'Info 
					GpsStat = GPSTous(i)
					GpsStat.Name = Trad("Distance Cible Min") & " " & Format(GPSPointMin.TargetDistance/10 , "0.0") & " m"
					KMLAddPlaceMark(GpsStat)
				End If
			End If
		Next
		' The end placemark is added after the loop so that it comes last in the folder, matching
		' the start placemark added before the loop.
		KMLAddPlaceMark(GPSPointFin)
		Ligne = Ligne & RetourLigne & "</Folder>"
		' Photos must be added before KMLPied, because the photo placemarks add to LigneStyle,
		' which only the footer writes.
		InsertionImages
		KMLPied
		' doc.kml goes into the scratch folder next to logo.png and the resized photos.
		' CreationKMZ then zips them with paths relative to that folder, so the relative hrefs in
		' the KML resolve inside the archive.
		SauveFichierTexte(FichierKMLDoc,Ligne)
		CreationKMZ(FichierKML)
		' Cleanup runs after the archive is written, so any failure to delete the scratch folder
		' is ignored.
		Try
			If IO.Directory.Exists(PathConfig & "\KMZ") Then
			  IO.Directory.Delete(PathConfig & "\KMZ", True)
			  DoEvents
			End If
		Catch Ex As Exception
		End Try
		KMLOuvert = False
	End Sub
	

	''' <summary>
	''' Starts a new document. It resets Ligne and LigneStyle and writes the XML declaration and the
	''' kml root, which declares the gx prefix used later by the PhotoOverlay. It also writes six
	''' icon StyleMaps, a screen overlay showing logo.png, and the opening of the track Placemark
	''' whose LineString KMLCoordinates completes.
	''' </summary>
	Private Sub KMLEntete()
		'Reinitialisation du Fichier KML
		KMLOuvert = True
		LigneStyle = ""
		Ligne = ""
		Ligne = "<?xml version=""1.0"" encoding=""UTF-8""?>"
		Ligne = Ligne & RetourLigne & "<kml xmlns=""http://earth.google.com/kml/2.0"" xmlns:gx=""http://www.google.com/kml/ext/2.2"">"
		Ligne = Ligne & RetourLigne & "<Document>"
		' These StyleMap ids are the targets of the styleUrl values KMLAddPlaceMark picks from
		' each point's NCFlag. Renaming one here requires the same change there.
		IconNormal
		IconHome
		IconAide
		IconCible
		IconCibleHome
		IconCibleAide
		Ligne = Ligne & RetourLigne & "<ScreenOverlay>"
		Ligne = Ligne & RetourLigne & "<name>" & Trad("Généré par") & " MKGPXExport</name>"
		Ligne = Ligne & RetourLigne & "<description>"
		Ligne = Ligne & RetourLigne & "http://www.flightlogs.example"
		Ligne = Ligne & RetourLigne & "</description>"
		'Affichage en Bas à Gauche
		Ligne = Ligne & RetourLigne &  "<overlayXY x=""0"" y=""1"" xunits=""fraction"" yunits=""fraction""/>"
		Ligne = Ligne & RetourLigne &  "<screenXY x=""0"" y=""1"" xunits=""fraction"" yunits=""fraction""/>"
		Ligne = Ligne & RetourLigne &  "<visibility>1</visibility>"
		Ligne = Ligne & RetourLigne &  "<open>1</open>"
 		Ligne = Ligne & RetourLigne &  "<Icon>"
		' A relative href, resolved against the logo.png that CreationFichierKML saves at the
		' archive root.
		Ligne = Ligne & RetourLigne &  "<href>logo.png</href>"
		Ligne = Ligne & RetourLigne & "</Icon>"
		Ligne = Ligne & RetourLigne &  "</ScreenOverlay>"
		Ligne = Ligne & RetourLigne &  "<Placemark>"
		' The count is the full length of GPSTous, including points that KMLAddPlaceMark later
		' skips because of a zero coordinate.
		Ligne = Ligne & RetourLigne &  "<name>" & Trad("Trace") & " " & GPSTous.Length.ToString & " " & Trad("points") & "</name>"
		Ligne = Ligne & RetourLigne &  "<visibility>1</visibility>"
		Ligne = Ligne & RetourLigne &  "<Style>"
		Ligne = Ligne & RetourLigne &  "<LineStyle>"
		' KML colours are aabbggrr. ff00ffff is opaque with blue 00 and green and red ff, which
		' gives yellow. 7f00ff00 is half-transparent green.
		Ligne = Ligne & RetourLigne &  "<color>ff00ffff</color>"
		Ligne = Ligne & RetourLigne &  "</LineStyle>"
		Ligne = Ligne & RetourLigne &  "<PolyStyle>"
		Ligne = Ligne & RetourLigne &  "<color>7f00ff00</color>"
  		Ligne = Ligne & RetourLigne & "</PolyStyle>"
		Ligne = Ligne & RetourLigne &  "</Style>"
		Ligne = Ligne & RetourLigne &  "<LineString>"
		Ligne = Ligne & RetourLigne &  "<tessellate>1</tessellate>"
		' Track elevations are taken as heights above the terrain, not above sea level.
		Ligne = Ligne & RetourLigne & "<altitudeMode>relativeToGround</altitudeMode>"
	End Sub

	''' <summary>
	''' Each icon helper writes a StyleMap that pairs a "normal" style with a "highlight" style.
	''' Here the dot is drawn at scale 0.4 and grows to 1.0 under the pointer. This style is used
	''' for points whose NCFlag has NC_FLAG_FREE set.
	''' </summary>
	Private Sub IconNormal()
		Ligne = Ligne & RetourLigne & "<StyleMap id=""msn_shaded_dot"">"
		Ligne = Ligne & RetourLigne & vbTab & "<Pair>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab &  "<key>normal</key>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<styleUrl>#sn_shaded_dot</styleUrl>"
		Ligne = Ligne & RetourLigne & "</Pair>"
		Ligne = Ligne & RetourLigne & "<Pair>"
		Ligne = Ligne & RetourLigne & vbTab & "    <key>highlight</key>"
		Ligne = Ligne & RetourLigne & vbTab & "    <styleUrl>#sh_shaded_dot</styleUrl>"
		Ligne = Ligne & RetourLigne & "</Pair>"
		Ligne = Ligne & RetourLigne & "</StyleMap>"
		
		Ligne = Ligne & RetourLigne & "<Style id=""sn_shaded_dot"">"
		Ligne = Ligne & RetourLigne & vbTab & "<IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<scale>0.4</scale>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab &  "<Icon>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & vbTab &  "<href>http://maps.google.com/mapfiles/kml/shapes/shaded_dot.png</href>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "</Icon>"
		Ligne = Ligne & RetourLigne & vbTab & "</IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<scale>0.4</scale>"
		Ligne = Ligne & RetourLigne & vbTab & "</LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<ListStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "</ListStyle>"
		Ligne = Ligne & RetourLigne & "</Style>"
		Ligne = Ligne & RetourLigne & vbTab & "<Style id=""sh_shaded_dot"">"
		Ligne = Ligne & RetourLigne & "<IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<scale>1.0</scale>"
		Ligne = Ligne & RetourLigne & vbTab & "<Icon>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<href>http://maps.google.com/mapfiles/kml/shapes/shaded_dot.png</href>"
		Ligne = Ligne & RetourLigne & vbTab & "</Icon>"
		Ligne = Ligne & RetourLigne & "</IconStyle>"
		Ligne = Ligne & RetourLigne & "<LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<scale>1.0</scale>"
		Ligne = Ligne & RetourLigne & "</LabelStyle>"
		Ligne = Ligne & RetourLigne & "<ListStyle>"
		Ligne = Ligne & RetourLigne & "</ListStyle>"
		Ligne = Ligne & RetourLigne & "</Style>"
	End Sub
	''' <summary>
	''' Same pattern with the suffix _aide, a base scale of 0.6 and a remote icon image.
	''' KMLAddPlaceMark picks it when NC_FLAG_CH is set and no earlier branch in its style chain
	''' matched.
	''' </summary>
	Private Sub IconAide()
		Ligne = Ligne & RetourLigne & "<StyleMap id=""msn_shaded_dot_aide"">"
		Ligne = Ligne & RetourLigne & vbTab & "<Pair>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab &  "<key>normal</key>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<styleUrl>#sn_shaded_dot_aide</styleUrl>"
		Ligne = Ligne & RetourLigne & "</Pair>"
		Ligne = Ligne & RetourLigne & "<Pair>"
		Ligne = Ligne & RetourLigne & vbTab & "    <key>highlight</key>"
		Ligne = Ligne & RetourLigne & vbTab & "    <styleUrl>#sh_shaded_dot_aide</styleUrl>"
		Ligne = Ligne & RetourLigne & "</Pair>"
		Ligne = Ligne & RetourLigne & "</StyleMap>"
		
		Ligne = Ligne & RetourLigne & "<Style id=""sn_shaded_dot_aide"">"
		Ligne = Ligne & RetourLigne & vbTab & "<IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<scale>0.6</scale>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab &  "<Icon>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & vbTab &  "<href>http://www.flightlogs.example/googleimages/shaded_dot_aide.png</href>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "</Icon>"
		Ligne = Ligne & RetourLigne & vbTab & "</IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<scale>0.4</scale>"
		Ligne = Ligne & RetourLigne & vbTab & "</LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<ListStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "</ListStyle>"
		Ligne = Ligne & RetourLigne & "</Style>"
		Ligne = Ligne & RetourLigne & vbTab & "<Style id=""sh_shaded_dot_aide"">"
		Ligne = Ligne & RetourLigne & "<IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<scale>1.0</scale>"
		Ligne = Ligne & RetourLigne & vbTab & "<Icon>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<href>http://www.flightlogs.example/googleimages/shaded_dot_aide.png</href>"
		Ligne = Ligne & RetourLigne & vbTab & "</Icon>"
		Ligne = Ligne & RetourLigne & "</IconStyle>"
		Ligne = Ligne & RetourLigne & "<LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<scale>1.0</scale>"
		Ligne = Ligne & RetourLigne & "</LabelStyle>"
		Ligne = Ligne & RetourLigne & "<ListStyle>"
		Ligne = Ligne & RetourLigne & "</ListStyle>"
		Ligne = Ligne & RetourLigne & "</Style>"
	End Sub

	''' <summary>
	''' Same pattern with the suffix _home, picked when NC_FLAG_PH is set without
	''' NC_FLAG_TARGET_REACHED or NC_FLAG_FREE.
	''' </summary>
	Private Sub IconHome()
		Ligne = Ligne & RetourLigne & "<StyleMap id=""msn_shaded_dot_home"">"
		Ligne = Ligne & RetourLigne & vbTab & "<Pair>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab &  "<key>normal</key>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<styleUrl>#sn_shaded_dot_home</styleUrl>"
		Ligne = Ligne & RetourLigne & "</Pair>"
		Ligne = Ligne & RetourLigne & "<Pair>"
		Ligne = Ligne & RetourLigne & vbTab & "    <key>highlight</key>"
		Ligne = Ligne & RetourLigne & vbTab & "    <styleUrl>#sh_shaded_dot_home</styleUrl>"
		Ligne = Ligne & RetourLigne & "</Pair>"
		Ligne = Ligne & RetourLigne & "</StyleMap>"
		
		Ligne = Ligne & RetourLigne & "<Style id=""sn_shaded_dot_home"">"
		Ligne = Ligne & RetourLigne & vbTab & "<IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<scale>0.6</scale>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab &  "<Icon>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & vbTab &  "<href>http://www.flightlogs.example/googleimages/shaded_dot_home.png</href>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "</Icon>"
		Ligne = Ligne & RetourLigne & vbTab & "</IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<scale>0.4</scale>"
		Ligne = Ligne & RetourLigne & vbTab & "</LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<ListStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "</ListStyle>"
		Ligne = Ligne & RetourLigne & "</Style>"
		Ligne = Ligne & RetourLigne & vbTab & "<Style id=""sh_shaded_dot_home"">"
		Ligne = Ligne & RetourLigne & "<IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<scale>1.0</scale>"
		Ligne = Ligne & RetourLigne & vbTab & "<Icon>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<href>http://www.flightlogs.example/googleimages/shaded_dot_home.png</href>"
		Ligne = Ligne & RetourLigne & vbTab & "</Icon>"
		Ligne = Ligne & RetourLigne & "</IconStyle>"
		Ligne = Ligne & RetourLigne & "<LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<scale>1.0</scale>"
		Ligne = Ligne & RetourLigne & "</LabelStyle>"
		Ligne = Ligne & RetourLigne & "<ListStyle>"
		Ligne = Ligne & RetourLigne & "</ListStyle>"
		Ligne = Ligne & RetourLigne & "</Style>"
	End Sub
	''' <summary>
	''' Same pattern with the suffix _cible, picked when NC_FLAG_TARGET_REACHED is set without
	''' NC_FLAG_PH or NC_FLAG_CH, and NC_FLAG_FREE is not set.
	''' </summary>
	Private Sub IconCible()
		Ligne = Ligne & RetourLigne & "<StyleMap id=""msn_shaded_dot_cible"">"
		Ligne = Ligne & RetourLigne & vbTab & "<Pair>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab &  "<key>normal</key>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<styleUrl>#sn_shaded_dot_cible</styleUrl>"
		Ligne = Ligne & RetourLigne & "</Pair>"
		Ligne = Ligne & RetourLigne & "<Pair>"
		Ligne = Ligne & RetourLigne & vbTab & "    <key>highlight</key>"
		Ligne = Ligne & RetourLigne & vbTab & "    <styleUrl>#sh_shaded_dot_cible</styleUrl>"
		Ligne = Ligne & RetourLigne & "</Pair>"
		Ligne = Ligne & RetourLigne & "</StyleMap>"
		Ligne = Ligne & RetourLigne & "<Style id=""sn_shaded_dot_cible"">"
		Ligne = Ligne & RetourLigne & vbTab & "<IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<scale>0.6</scale>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab &  "<Icon>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & vbTab &  "<href>http://www.flightlogs.example/googleimages/shaded_dot_cible.png</href>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "</Icon>"
		Ligne = Ligne & RetourLigne & vbTab & "</IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<scale>0.4</scale>"
		Ligne = Ligne & RetourLigne & vbTab & "</LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<ListStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "</ListStyle>"
		Ligne = Ligne & RetourLigne & "</Style>"
		Ligne = Ligne & RetourLigne & vbTab & "<Style id=""sh_shaded_dot_cible"">"
		Ligne = Ligne & RetourLigne & "<IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<scale>1.0</scale>"
		Ligne = Ligne & RetourLigne & vbTab & "<Icon>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<href>http://www.flightlogs.example/googleimages/shaded_dot_cible.png</href>"
		Ligne = Ligne & RetourLigne & vbTab & "</Icon>"
		Ligne = Ligne & RetourLigne & "</IconStyle>"
		Ligne = Ligne & RetourLigne & "<LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<scale>1.0</scale>"
		Ligne = Ligne & RetourLigne & "</LabelStyle>"
		Ligne = Ligne & RetourLigne & "<ListStyle>"
		Ligne = Ligne & RetourLigne & "</ListStyle>"
		Ligne = Ligne & RetourLigne & "</Style>"
	End Sub
	''' <summary>
	''' Same pattern with the suffix _cible_home, picked when both NC_FLAG_TARGET_REACHED and
	''' NC_FLAG_PH are set.
	''' </summary>
	Private Sub IconCibleHome()
		Ligne = Ligne & RetourLigne & "<StyleMap id=""msn_shaded_dot_cible_home"">"
		Ligne = Ligne & RetourLigne & vbTab & "<Pair>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab &  "<key>normal</key>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<styleUrl>#sn_shaded_dot_cible_home</styleUrl>"
		Ligne = Ligne & RetourLigne & "</Pair>"
		Ligne = Ligne & RetourLigne & "<Pair>"
		Ligne = Ligne & RetourLigne & vbTab & "    <key>highlight</key>"
		Ligne = Ligne & RetourLigne & vbTab & "    <styleUrl>#sh_shaded_dot_cible_home</styleUrl>"
		Ligne = Ligne & RetourLigne & "</Pair>"
		Ligne = Ligne & RetourLigne & "</StyleMap>"
		Ligne = Ligne & RetourLigne & "<Style id=""sn_shaded_dot_cible_home"">"
		Ligne = Ligne & RetourLigne & vbTab & "<IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<scale>0.6</scale>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab &  "<Icon>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & vbTab &  "<href>http://www.flightlogs.example/googleimages/shaded_dot_cible_home.png</href>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "</Icon>"
		Ligne = Ligne & RetourLigne & vbTab & "</IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<scale>0.4</scale>"
		Ligne = Ligne & RetourLigne & vbTab & "</LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<ListStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "</ListStyle>"
		Ligne = Ligne & RetourLigne & "</Style>"
		Ligne = Ligne & RetourLigne & vbTab & "<Style id=""sh_shaded_dot_cible_home"">"
		Ligne = Ligne & RetourLigne & "<IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<scale>1.0</scale>"
		Ligne = Ligne & RetourLigne & vbTab & "<Icon>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<href>http://www.flightlogs.example/googleimages/shaded_dot_cible_home.png</href>"
		Ligne = Ligne & RetourLigne & vbTab & "</Icon>"
		Ligne = Ligne & RetourLigne & "</IconStyle>"
		Ligne = Ligne & RetourLigne & "<LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<scale>1.0</scale>"
		Ligne = Ligne & RetourLigne & "</LabelStyle>"
		Ligne = Ligne & RetourLigne & "<ListStyle>"
		Ligne = Ligne & RetourLigne & "</ListStyle>"
		Ligne = Ligne & RetourLigne & "</Style>"
	End Sub
	''' <summary>
	''' Same pattern with the suffix _cible_aide, picked when NC_FLAG_TARGET_REACHED and NC_FLAG_CH
	''' are set and NC_FLAG_PH is not.
	''' </summary>
	Private Sub IconCibleAide()
		Ligne = Ligne & RetourLigne & "<StyleMap id=""msn_shaded_dot_cible_aide"">"
		Ligne = Ligne & RetourLigne & vbTab & "<Pair>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab &  "<key>normal</key>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<styleUrl>#sn_shaded_dot_cible_aide</styleUrl>"
		Ligne = Ligne & RetourLigne & "</Pair>"
		Ligne = Ligne & RetourLigne & "<Pair>"
		Ligne = Ligne & RetourLigne & vbTab & "    <key>highlight</key>"
		Ligne = Ligne & RetourLigne & vbTab & "    <styleUrl>#sh_shaded_dot_cible_aide</styleUrl>"
		Ligne = Ligne & RetourLigne & "</Pair>"
		Ligne = Ligne & RetourLigne & "</StyleMap>"
		
		Ligne = Ligne & RetourLigne & "<Style id=""sn_shaded_dot_cible_aide"">"
		Ligne = Ligne & RetourLigne & vbTab & "<IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<scale>0.6</scale>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab &  "<Icon>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & vbTab &  "<href>http://www.flightlogs.example/googleimages/shaded_dot_cible_aide.png</href>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "</Icon>"
		Ligne = Ligne & RetourLigne & vbTab & "</IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<scale>0.4</scale>"
		Ligne = Ligne & RetourLigne & vbTab & "</LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<ListStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "</ListStyle>"
		Ligne = Ligne & RetourLigne & "</Style>"
		Ligne = Ligne & RetourLigne & vbTab & "<Style id=""sh_shaded_dot_cible_aide"">"
		Ligne = Ligne & RetourLigne & "<IconStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<scale>1.0</scale>"
		Ligne = Ligne & RetourLigne & vbTab & "<Icon>"
		Ligne = Ligne & RetourLigne & vbTab & vbTab & "<href>http://www.flightlogs.example/googleimages/shaded_dot_cible_aide.png</href>"
		Ligne = Ligne & RetourLigne & vbTab & "</Icon>"
		Ligne = Ligne & RetourLigne & "</IconStyle>"
		Ligne = Ligne & RetourLigne & "<LabelStyle>"
		Ligne = Ligne & RetourLigne & vbTab & "<scale>1.0</scale>"
		Ligne = Ligne & RetourLigne & "</LabelStyle>"
		Ligne = Ligne & RetourLigne & "<ListStyle>"
		Ligne = Ligne & RetourLigne & "</ListStyle>"
		Ligne = Ligne & RetourLigne & "</Style>"
	End Sub
	
	
	''' <summary>
	''' Closes the LineString and Placemark that KMLEntete opened. Called before GenereCoordinates,
	''' it would write an empty or stale coordinate list.
	''' </summary>
	Private Sub KMLCoordinates()
		Ligne = Ligne & RetourLigne & "<coordinates>"
		Ligne = Ligne & RetourLigne & LigneCoordonnes
		Ligne = Ligne & RetourLigne & "</coordinates>"
		Ligne = Ligne & RetourLigne & "</LineString>"
		Ligne = Ligne & RetourLigne & "</Placemark>"
	End Sub

	''' <summary>
	''' Writes a view 45° from vertical at the given range, 15 by default. For a photo the heading
	''' is the point's Compass value; otherwise it is the bearing Heading returns from the point
	''' towards GPSPointMoy. Coordinates use plain ToString here, not a fixed number of decimals.
	''' </summary>
	Private Sub KMLLookAt(GPS As StrucPointGPS, Optional Distance As Integer = 15, Optional Photo As Boolean = false)
		Ligne = Ligne & RetourLigne & "<LookAt>"
		Ligne = Ligne & RetourLigne & "<longitude>" & VirguleToPoint(GPS.lon.ToString) & "</longitude>"
		Ligne = Ligne & RetourLigne & "<latitude>" & VirguleToPoint(GPS.lat.ToString) & "</latitude>"
		Ligne = Ligne & RetourLigne & "<altitude>" & VirguleToPoint(GPS.ele.ToString) & "</altitude>"
		Ligne = Ligne & RetourLigne & "<range>" & Distance.ToString & "</range>"
		Ligne = Ligne & RetourLigne & "<tilt>45.000000</tilt>"
		If Photo Then
			Ligne = Ligne & RetourLigne & "<heading>" & VirguleToPoint(GPS.Compass.ToString) & "</heading>"
		Else
			Ligne = Ligne & RetourLigne & "<heading>" & VirguleToPoint(Heading(GPS.lat,GPS.lon,GPSPointMoy.lat,GPSPointMoy.lon).ToString) & "</heading>"
		End If
		Ligne = Ligne & RetourLigne & "<altitudeMode>relativeToGround</altitudeMode>"
		Ligne = Ligne & RetourLigne & "</LookAt>"
	End Sub

	Private Sub KMLPied()
		' Falls back to SourcePath when no source file is set, so the title shows the last segment
		' of that path. It is XML-escaped because file names may contain & or <.
		Dim InfoFileName As New IO.FileInfo(If(SourceFile <> "", SourceFile, SourcePath))
		Ligne = Ligne & RetourLigne &  "<description>" & Trad("De") & " " &  GPSPointDebut.time & _
											" " & Trad("à") & " " & GPSPointFin.time & "</description>" 
		Ligne = Ligne & RetourLigne & "<name>" & Trad("Vol") & ": " & Security.SecurityElement.Escape(InfoFileName.Name) & "</name>" 
		Ligne = Ligne & RetourLigne & "<open>1</open>"
		' Photo styles gathered during the build are written here, at Document level, after all
		' folders.
		If LigneStyle <> "" then Ligne = Ligne & RetourLigne & LigneStyle
		Ligne = Ligne & RetourLigne & "</Document>" 
		Ligne = Ligne & RetourLigne & "</kml>"
	End Sub

	''' <summary>
	''' One placemark per point inside a folder that starts collapsed (open 0). DoEvents after each
	''' point handles pending UI messages during long tracks.
	''' </summary>
	Private Sub KMLPointsTrace()
		Ligne = Ligne & RetourLigne & "<Folder>"
		Ligne = Ligne & RetourLigne &  "<name>" & Trad("Points de la Trace") & "</name>" 
		Ligne = Ligne & RetourLigne &  "<open>0</open>" 
		FInfo.ProgressBar1.Minimum = 0
		FInfo.ProgressBar1.Maximum = GPSTous.Length - 1
		FInfo.AfficheInfo(Trad("Place les points sur la trace du KML"), Nothing)
		For i = 0 To GPSTous.GetUpperBound(0)
			FInfo.ProgressBar1.Value = i
			KMLAddPlaceMark(GPSTous(i),True)
			DoEvents
		Next
		Ligne = Ligne & RetourLigne & "</Folder>"
	End Sub

	Private Sub GenereCoordinates()
		LigneCoordonnes = ""
		FInfo.ProgressBar1.Minimum = 0
		FInfo.ProgressBar1.Maximum = GPSTous.Length - 1
		FInfo.AfficheInfo(Trad("Genération de la trace KML"), Nothing)
		For i = 0 To GPSTous.Length - 1
		' Longitude comes first, as KML requires. Each number is converted with VirguleToPoint
		' before the commas are added, so the separators are left alone. Lon 6.1, lat 45.9 and ele
		' 12.346 give "6.100000,45.900000,12.35".
		LigneCoordonnes = LigneCoordonnes & VirguleToPoint(Format(GPSTous(i).lon,"0.000000")) & "," & _
									VirguleToPoint(Format(GPSTous(i).lat,"0.000000")) & "," & _
									VirguleToPoint(Format(GPSTous(i).ele,"0.00")) & RetourLigne
			FInfo.ProgressBar1.Value = i
		Next
	End Sub

	''' <summary>
	''' Adds one Placemark in one of three modes. With IsTrace False it is an open, extruded
	''' statistics or start/end pin using a built-in icon. With IsTrace True it is a track dot
	''' styled by NCFlag. With a non-empty CheminPhoto it is a photo point with an HTML description
	''' and its own styles in LigneStyle.
	''' </summary>
	Private Sub KMLAddPlaceMark(GPS As StrucPointGPS, Optional IsTrace As Boolean = False, Optional Photo As Boolean = false, Optional CheminPhoto As String ="")
		'Ajout pour Google Maps des Informations par Placemark
		If GPS.lat = 0 Or GPS.lon = 0 then Exit Sub
		If CheminPhoto <> "" then 
			' The id "Photo_" plus the escaped file name is the target of the link written by
			' KML_PhotoOverlay. The two must stay spelled the same way.
			Ligne = Ligne & RetourLigne & "<Placemark id=""Photo_"& CheminPhoto & """>"
		else
			Ligne = Ligne & RetourLigne & "<Placemark>"
		End If 
		Ligne = Ligne & RetourLigne & "<name>" & Security.SecurityElement.Escape(GPS.Name) & "</name>" 
		If IsTrace Then 
			Ligne = Ligne & RetourLigne & "<open>0</open>" 
		else
			Ligne = Ligne & RetourLigne & "<open>1</open>" 
		End If 
		Ligne = Ligne & RetourLigne & "<description>"
		' In photo mode the description is HTML wrapped in CDATA, so the <br> and <a> tags are not
		' parsed as KML. The CDATA section is closed before </description>. The other modes use
		' plain text lines.
		If CheminPhoto <> "" then Ligne = Ligne & RetourLigne & RetourLigne & "<![CDATA[ " 
		Ligne = Ligne & RetourLigne &  Format(GPS.GroundSpeed/27.777777 , "0.0") & " Km/h / " 
		Ligne = Ligne &  Format(GPS.ele,"0.00")  & " m / " 
		Ligne = Ligne & GPS.sat.ToString & " " & Trad("Sats") & RetourLigne
		Ligne = Ligne & RetourLigne &  Trad("à") & ": " & GPS.time & RetourLigne 
		If CheminPhoto <> "" then Ligne = Ligne & "<br><br>"
		If CheminPhoto <> "" then
			' Links to the overlay whose id KML_PhotoOverlay builds as "PhotoOverlay_" plus the
			' same name. The ";balloonFlyto" suffix asks the viewer to fly there.
			Ligne = Ligne & RetourLigne & "<a href=""#PhotoOverlay_" & CheminPhoto & ";balloonFlyto"">" & Trad("Voir la Photo en situation") & "...</a>"
			Ligne = Ligne & "<br><br>"
		End If 
		' Each S_ setting adds one field. A group of related fields is followed by a blank line
		' whenever at least one field in the group is enabled.
		If IsTrace then
			If S_GroundSpeed Then
				Ligne = Ligne & RetourLigne & Trad("Vitesse Sol") & ": " & Format(GPS.GroundSpeed/27.777777 , "0.0") & " Km/h"
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_VerticalSpeed Then
				Ligne = Ligne & RetourLigne & Trad("Vitesse Verticale") & ": " & Format(GPS.VerticalSpeed/100 , "0.00") & " m/s"
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_Course Then
				Ligne = Ligne & RetourLigne & Trad("Direction GPS") & ": " & GPS.Course.ToString & " °"
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_Compass Then
				Ligne = Ligne & RetourLigne & Trad("Boussole") & ": " & GPS.Compass.ToString & " °"
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_FlightTime Then
				Ligne = Ligne & RetourLigne & Trad("Temps de Vol") & ": " & GPS.FlightTime.ToString & " s"
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_GroundSpeed Or S_VerticalSpeed Or S_Course Or S_Compass Or S_FlightTime Then 
				Ligne = Ligne & RetourLigne
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_Voltage Then
				Ligne = Ligne & RetourLigne & Trad("Voltage") & ": " & GPS.Voltage.ToString & " V"
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_Current Then
				Ligne = Ligne & RetourLigne & Trad("Courant") & ": " & GPS.Current.ToString & " A"
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_Capacity Then 
				Ligne = Ligne & RetourLigne & Trad("Capacité") & ": " & GPS.Capacity.ToString
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_Voltage Or S_Current Or S_Capacity Then 
				Ligne = Ligne & RetourLigne
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_RCQuality Then
				Ligne = Ligne & RetourLigne & Trad("Qualité RC") & ": " & GPS.RCQuality.ToString
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_RCRSSI Then
				Ligne = Ligne & RetourLigne & Trad("RCRSSI") & ": " & GPS.RCRSSI.ToString
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_RCQuality Or S_RCRSSI Then
				Ligne = Ligne & RetourLigne
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_NickAngle Then
				Ligne = Ligne & RetourLigne & Trad("Angle Tangage") & ": " & GPS.NickAngle.ToString & " °"
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_RollAngle Then
				Ligne = Ligne & RetourLigne & Trad("Angle Roulis") & ": " & GPS.RollAngle.ToString & " °"
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_NickAngle Or S_RollAngle Then
				Ligne = Ligne & RetourLigne
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_GPSSticks Then
				Ligne = Ligne & RetourLigne & Trad("Correction GPS") & " X:" & GPS.GPSSticksX.ToString & _
									", Y:" & GPS.GPSSticksY.ToString & _
									", Z:" & GPS.GPSSticksZ.ToString
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_TargetBearing Then
				Ligne = Ligne & RetourLigne & Trad("Axe Cible") & ": " & GPS.TargetBearing.ToString & " °"
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_TargetDistance Then
				Ligne = Ligne & RetourLigne & Trad("Distance Cible") & ": " & GPS.TargetDistance.ToString & " m"
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_GPSSticks Or S_TargetBearing Or S_TargetDistance Then 
				Ligne = Ligne & RetourLigne
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_NCFlag Then
				Ligne = Ligne & RetourLigne & Trad("Etats NC") & ": " & GPS.NCFlag.ToString
				' (NCFlag Or X) = NCFlag holds when every bit of X is already set. With NCFlag = 5
				' and X = 4, 5 Or 4 = 5, so the test passes. When NC_FLAG_FREE is set, the PH, CH,
				' target, manual and range lines are left out.
				If (GPS.NCFlag or NC_FLAG_FREE) = GPS.NCFlag Then
					Ligne = Ligne & RetourLigne & "- GPS: " & Trad("Vol Libre")
					If CheminPhoto <> "" then Ligne = Ligne & "<br>"
				Else
					' PH and CH are listed as exclusive, with PH checked first. The target, manual
					' and range tests are each independent.
					If (GPS.NCFlag or NC_FLAG_PH) = GPS.NCFlag Then 
						Ligne = Ligne & RetourLigne & "- GPS: " & Trad("Mode Waypoint ou Home")
						If CheminPhoto <> "" then Ligne = Ligne & "<br>"
					ElseIf (GPS.NCFlag or NC_FLAG_CH) = GPS.NCFlag Then 
						Ligne = Ligne & RetourLigne & "- GPS: " & Trad("Mode Aide") 
						If CheminPhoto <> "" then Ligne = Ligne & "<br>"
					End If 
					If (GPS.NCFlag or NC_FLAG_TARGET_REACHED) = GPS.NCFlag Then 
						Ligne = Ligne & RetourLigne & "- GPS: " & Trad("Cherche Cible") 
						If CheminPhoto <> "" then Ligne = Ligne & "<br>"
					End If
					If (GPS.NCFlag or NC_FLAG_MANUAL_CONTROL) = GPS.NCFlag Then 
						Ligne = Ligne & RetourLigne & "- " & Trad("Control Manuel")
						If CheminPhoto <> "" then Ligne = Ligne & "<br>"
					End If
					If (GPS.NCFlag or NC_FLAG_RANGE_LIMIT) = GPS.NCFlag Then 
						Ligne = Ligne & RetourLigne & "- " & Trad("Dans le Rayon")
						If CheminPhoto <> "" then Ligne = Ligne & "<br>"
					End If
				End If
				' These two flags are listed whether or not NC_FLAG_FREE is set.
				If (GPS.NCFlag or NC_FLAG_NOSERIALLINK) = GPS.NCFlag Then 
					Ligne = Ligne & RetourLigne & "- " & Trad("Pas de Liaison Série")
					If CheminPhoto <> "" then Ligne = Ligne & "<br>"
				End If 
				If (GPS.NCFlag or NC_FLAG_8) = GPS.NCFlag Then 
					Ligne = Ligne & RetourLigne & "- " & Trad("Non Défini")
					If CheminPhoto <> "" then Ligne = Ligne & "<br>"
				End If 
				Ligne = Ligne & RetourLigne 
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If 
			
			If S_RCSticks Then
				Ligne = Ligne & RetourLigne & Trad("Position Manettes") & " X:" & GPS.RCSticksX.ToString & _
									", Y:" & GPS.RCSticksY.ToString & _
									", Z:" & GPS.RCSticksZ.ToString
				Ligne = Ligne & RetourLigne 
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_Altimeter Then
				Ligne = Ligne & RetourLigne & Trad("Altimetre (Pression)") & ": " & GPS.Altimeter.ToString
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			If S_Variometer Then
				Ligne = Ligne & RetourLigne & Trad("Vario (Pression)") & ": " & GPS.Variometer.ToString
				If CheminPhoto <> "" then Ligne = Ligne & "<br>"
			End If
			Ligne = Ligne & RetourLigne 
			If CheminPhoto <> "" then Ligne = Ligne & "<br>"
		End If
		If CheminPhoto <> "" then Ligne = Ligne & RetourLigne &  "]]>"
		Ligne = Ligne & RetourLigne & "</description>"
		' Every placemark gets its own LookAt at range 15. In photo mode the heading follows the
		' camera's Compass value.
		KMLLookAt(GPS,15,Photo)
		If IsTrace Then
			Ligne = Ligne & RetourLigne & "<visibility>1</visibility>"
			' The first match wins. Free gives the plain dot. Target with PH gives cible_home,
			' then target with CH gives cible_aide, then target alone gives cible, then PH gives
			' home, then CH gives aide. A point with none of these flags gets no styleUrl and
			' falls back to the viewer's default.
			If CheminPhoto = "" then 
				If (GPS.NCFlag or NC_FLAG_FREE) = GPS.NCFlag Then
					Ligne = Ligne & RetourLigne & "<styleUrl>#msn_shaded_dot</styleUrl>"
				ElseIf (GPS.NCFlag or NC_FLAG_TARGET_REACHED) = GPS.NCFlag And _
																(GPS.NCFlag or NC_FLAG_PH) = GPS.NCFlag Then
					Ligne = Ligne & RetourLigne & "<styleUrl>#msn_shaded_dot_cible_home</styleUrl>"
				ElseIf (GPS.NCFlag or NC_FLAG_TARGET_REACHED) = GPS.NCFlag And _
																(GPS.NCFlag or NC_FLAG_CH) = GPS.NCFlag Then
					Ligne = Ligne & RetourLigne & "<styleUrl>#msn_shaded_dot_cible_aide</styleUrl>"
				ElseIf (GPS.NCFlag or NC_FLAG_TARGET_REACHED) = GPS.NCFlag  Then
					Ligne = Ligne & RetourLigne & "<styleUrl>#msn_shaded_dot_cible</styleUrl>"
				ElseIf (GPS.NCFlag or NC_FLAG_PH) = GPS.NCFlag Then
					Ligne = Ligne & RetourLigne & "<styleUrl>#msn_shaded_dot_home</styleUrl>"
				ElseIf (GPS.NCFlag or NC_FLAG_CH) = GPS.NCFlag Then
					Ligne = Ligne & RetourLigne & "<styleUrl>#msn_shaded_dot_aide</styleUrl>"
				End If
			else
				' Photo styles go to LigneStyle rather than into the placemark so that they sit at
				' Document level. The icon is the resized photo itself, named relative to the
				' archive, drawn at scale 1 and enlarged to 5 when highlighted.
				LigneStyle = LigneStyle & RetourLigne 
				LigneStyle = LigneStyle & RetourLigne & "<StyleMap id=""msn_" & CheminPhoto & """>" 
				LigneStyle = LigneStyle & RetourLigne & vbTab & "<Pair>"
				LigneStyle = LigneStyle & RetourLigne & vbTab & vbTab &  "<key>normal</key>"
				LigneStyle = LigneStyle & RetourLigne & vbTab & vbTab & "<styleUrl>#normal" & CheminPhoto & "</styleUrl>"
				LigneStyle = LigneStyle & RetourLigne & "</Pair>"
				LigneStyle = LigneStyle & RetourLigne & "<Pair>"
				LigneStyle = LigneStyle & RetourLigne & vbTab & "    <key>highlight</key>"
				LigneStyle = LigneStyle & RetourLigne & vbTab & "    <styleUrl>#highlight" & CheminPhoto & "</styleUrl>"
				LigneStyle = LigneStyle & RetourLigne & "</Pair>"
				LigneStyle = LigneStyle & RetourLigne & "</StyleMap>" 
				LigneStyle = LigneStyle & "<Style id=""normal" & CheminPhoto & """>" & RetourLigne
				LigneStyle = LigneStyle & "<IconStyle>" & RetourLigne
				LigneStyle = LigneStyle & "<scale>1</scale>" & RetourLigne
				LigneStyle = LigneStyle & "<Icon>" & RetourLigne
				LigneStyle = LigneStyle & "<href>" & CheminPhoto & "</href>" & RetourLigne
				LigneStyle = LigneStyle & "</Icon>" & RetourLigne
				LigneStyle = LigneStyle & "</IconStyle>" & RetourLigne
				LigneStyle = LigneStyle & RetourLigne & vbTab & "<LabelStyle>"
				LigneStyle = LigneStyle & RetourLigne & vbTab & vbTab & "<scale>0.4</scale>"
				LigneStyle = LigneStyle & RetourLigne & vbTab & "</LabelStyle>"
				LigneStyle = LigneStyle & "<ListStyle>" & RetourLigne
				LigneStyle = LigneStyle & "<listItemType>check</listItemType>" & RetourLigne
				LigneStyle = LigneStyle & "<ItemIcon>" & RetourLigne
				LigneStyle = LigneStyle & "<state>open closed error fetching0 fetching1 fetching2</state>" & RetourLigne
				LigneStyle = LigneStyle & "<href>http://maps.google.com/mapfiles/kml/shapes/camera-lv.png</href>" & RetourLigne
				LigneStyle = LigneStyle & "</ItemIcon>" & RetourLigne
				LigneStyle = LigneStyle & "<bgColor>00ffffff</bgColor>" & RetourLigne
				LigneStyle = LigneStyle & "<maxSnippetLines>2</maxSnippetLines>" & RetourLigne
				LigneStyle = LigneStyle & "</ListStyle>" & RetourLigne
				LigneStyle = LigneStyle & "</Style>" & RetourLigne
				LigneStyle = LigneStyle & "<Style id=""highlight" & CheminPhoto & """>" & RetourLigne
				LigneStyle = LigneStyle & "<IconStyle>" & RetourLigne
				LigneStyle = LigneStyle & "<scale>5</scale>" & RetourLigne
				LigneStyle = LigneStyle & "<Icon>" & RetourLigne
				LigneStyle = LigneStyle & "<href>" & CheminPhoto & "</href>" & RetourLigne
				LigneStyle = LigneStyle & "</Icon>" & RetourLigne
				LigneStyle = LigneStyle & "</IconStyle>" & RetourLigne
				LigneStyle = LigneStyle & RetourLigne & vbTab & "<LabelStyle>"
				LigneStyle = LigneStyle & RetourLigne & vbTab & vbTab & "<scale>1</scale>"
				LigneStyle = LigneStyle & RetourLigne & vbTab & "</LabelStyle>"
				LigneStyle = LigneStyle & "<ListStyle>" & RetourLigne
				LigneStyle = LigneStyle & "<listItemType>check</listItemType>" & RetourLigne
				LigneStyle = LigneStyle & "<ItemIcon>" & RetourLigne
				LigneStyle = LigneStyle & "<state>open closed error fetching0 fetching1 fetching2</state>" & RetourLigne
				LigneStyle = LigneStyle & "<href>http://maps.google.com/mapfiles/kml/shapes/camera-lv.png</href>" & RetourLigne
				LigneStyle = LigneStyle & "</ItemIcon>" & RetourLigne
				LigneStyle = LigneStyle & "<bgColor>00ffffff</bgColor>" & RetourLigne
				LigneStyle = LigneStyle & "<maxSnippetLines>2</maxSnippetLines>" & RetourLigne
				LigneStyle = LigneStyle & "</ListStyle>" & RetourLigne
				LigneStyle = LigneStyle & "</Style>" & RetourLigne
				Ligne = Ligne & RetourLigne & "<styleUrl>#msn_" & CheminPhoto & "</styleUrl>"
			End If
		else
			' Statistics and start/end pins use a built-in viewer style reference instead of one
			' defined in this document.
			Ligne = Ligne & RetourLigne & "<styleUrl>root://styles#default+icon=0x307</styleUrl>"
		End If
		Ligne = Ligne & RetourLigne & "<Point>"
		Ligne = Ligne & RetourLigne & "<altitudeMode>relativeToGround</altitudeMode>"
		' Only non-trace pins are extruded, which draws a line from the pin down to the ground.
		If Not(IsTrace) Then Ligne = Ligne & RetourLigne & "<extrude>1</extrude>"
		Ligne = Ligne & RetourLigne & "<coordinates>" & 
									VirguleToPoint(Format(GPS.lon,"0.000000")) & "," & 
									VirguleToPoint(Format(GPS.lat,"0.000000")) & "," & 
									VirguleToPoint(Format(GPS.ele,"0.00")) & "</coordinates>"
		Ligne = Ligne & RetourLigne & "</Point>"
		Ligne = Ligne & RetourLigne & "</Placemark>"
	End Sub

	''' <summary>
	''' Attaches photos from SourcePathImages when C_ImportPhoto is set. For each .jpg, it reads the
	''' EXIF time shifted by DecalageTempsImage and compares it with every point's time. Each match
	''' saves a resized copy into the scratch folder and writes a PhotoOverlay and a photo
	''' placemark. A photo matching several points produces several of each.
	''' </summary>
	Private Sub InsertionImages()
		Dim Rep As DirectoryInfo
		Dim files As FileInfo()
		Dim Fichier As String
		Dim Ecris As String
		Dim LigneDebut As Boolean = False
		Dim i,j As Integer
		Dim FichierTrouve As String
		Dim Image As Bitmap = Nothing
		Dim PhotoTime As DateTime
		Dim GPSTime As DateTime  
		Dim dtfi As DateTimeFormatInfo
		Dim D1 As Double
		Dim Distance As Integer
		
		'S'il n'y a pas d'image dans le répertoire défini, aucune photo ne sera ajoutée à la trace KML...
		If C_ImportPhoto = False Then Exit Sub
		If Not(IO.Directory.Exists(SourcePathImages)) Then Exit Sub
		StopAnalysePhoto = False 
		'Cherche les fichiers images
		Ecris = RetourLigne & "<Folder>"
		Rep = New DirectoryInfo(SourcePathImages)
		files = Rep.GetFiles("*.jpg")
		' GetFiles is used only to size the progress bar. The files themselves are enumerated with
		' Dir$, and Dir$() with no arguments continues the same search.
		FInfo.ProgressBar1.Minimum = 1
		FInfo.ProgressBar1.Maximum = files.Length
		NbFichierImageTrouve= 0
		FichierTrouve = Dir$(SourcePathImages & "\*.jpg") 
		Do While FichierTrouve <> ""
			i = i + 1
			FInfo.ProgressBar1.Value = i
			'Cherche le Fichier Image dans le Répertoire Images 
			Fichier = SourcePathImages & "\" & FichierTrouve
			' GPS time strings are parsed with French date rules, day before month, and adjusted
			' to universal time before comparison.
			dtfi = New CultureInfo("fr-FR", False).DateTimeFormat
			PhotoTime = InfoExif(Fichier,DecalageTempsImage)
			For j = 0 To GPSTous.Length - 1
				GPSTime = DateTime.Parse(GPSTous(j).time, dtfi,DateTimeStyles.AdjustToUniversal) 
				' The match is exact. A photo whose shifted time falls between two recorded points
				' is never placed, so the photo count depends on how often points were recorded.
				If GPSTime = PhotoTime Then
					LigneDebut = True
					Ligne = Ligne & Ecris
					Ecris = ""
					NbFichierImageTrouve = NbFichierImageTrouve + 1
					If NbFichierImageTrouve > 0 Then 
						FInfo.AfficheInfo(Trad("Ajout de l'image au KML...") & "(" & Trad("Fichiers Trouvés") & " " & NbFichierImageTrouve.ToString & ")",Image)
					Else
						FInfo.AfficheInfo(Trad("Ajout de l'image au KML..."),Image)
					End If
					Image = Image.FromFile(Fichier.Replace("\", IO.Path.DirectorySeparatorChar))
					Dim Photo As Bitmap = Image
					' The photo is resized to 1024 with -1 as the second size argument, and the
					' full-size bitmap is released at once. The copy keeps the original file name,
					' so the hrefs built from FichierTrouve resolve inside the archive.
					Image = RetailleImage(Photo , 1024, -1)
					Photo.Dispose()
					Image.Save((PathConfig & "\KMZ\" & FichierTrouve).Replace("\", IO.Path.DirectorySeparatorChar),ImageFormat.Jpeg)
					' Name and path are XML-escaped for output. An & in a file name is written as
					' &amp; and read back as & by the viewer.
					KML_PhotoOverlay(Fichier,GPSTous(j),Security.SecurityElement.Escape(FichierTrouve),Security.SecurityElement.Escape(FichierTrouve))
					' The name of the array element itself is changed, so the added photo text
					' stays on that point after this export.
					GPSTous(j).Name = GPSTous(j).Name & " " & Trad("Info Photo") & " " &  FichierTrouve
					KMLAddPlaceMark(GPSTous(j),True,True,Security.SecurityElement.Escape(FichierTrouve))
				End If
			Next
			FichierTrouve = Dir$()
			If StopAnalysePhoto then Exit Do
		Loop
		' The photo folder's name, description and framing LookAt are written after its
		' placemarks, and then the folder closed by the deferred tag is ended.
		If LigneDebut Then
			
			Ligne = Ligne & RetourLigne & "<name>" & NbFichierImageTrouve.ToString & " " & Trad("Photos") & "</name>" 
			Ligne = Ligne & RetourLigne & "<description>" & Trad("Photos du Vol") & "</description>"
		
			D1 = CalcDistance(GPSPointMax.lat,GPSPointMax.lon,GPSPointMin.lat,GPSPointMin.lon,1) * 1000
			Distance = 1.5 *Math.Abs(D1) 'Distance en Mètre
			KMLLookAt(GPSPointMoy,Distance)
			Ligne = Ligne & RetourLigne & "</Folder>"
		End If
		' Each loaded photo is released once resized; the last resized copy is disposed here.
		If Not(Image Is Nothing) then Image.Dispose
	End Sub
	
	'---------------------------------------------------------------------
	'Création de l'Item Photo Overlay permettant d'ajouter la Photo sur la trace KML
	'---------------------------------------------------------------------
	Private Sub KML_PhotoOverlay(Image As String,GPSMK As StrucPointGPS,ByVal Nom As String, Optional Path As String="")
		' A half-angle of 25° used for both sides of the horizontal field of view. The vertical
		' half-angle is derived from the image's aspect ratio.
		Dim FovHeuristreX As Integer = 25    '	FOV(Field Of View) du Capteur Utilisé en Degré
		Dim FovHeuristreY As Integer
  		Dim Altitude As Integer
  		Dim Near As Integer
  		Dim Coordonnes As String
  		Dim Image1 As Bitmap
  		Dim LargeurImage As Integer
  		Dim HauteurImage As Integer
  		Dim RatioXY As Double

  		Coordonnes = VirguleToPoint(Format(GPSMK.lon,"0.000000")) & "," &
							VirguleToPoint(Format(GPSMK.lat,"0.000000")) & "," &
							VirguleToPoint(Format(GPSMK.ele,"0.00")) & RetourLigne

		' Dimensions come from the original file on disk, not from the resized copy in the
		' archive.
		Image1 = Drawing.Image.FromFile(Image.Replace("\", IO.Path.DirectorySeparatorChar))
		LargeurImage = Image1.Width
		HauteurImage = Image1.Height
		RatioXY = LargeurImage / HauteurImage
		' A 4000×3000 image gives RatioXY 1.333. 25 / 1.333 = 18.75, which is stored as 19, so the
		' view volume spans ±25° by ±19°.
		FovHeuristreY = FovHeuristreX / RatioXY
		Near = 5
		Altitude = GPSMK.ele
		' Low camera heights are raised by 8, so an elevation of 3 becomes 11, while 8 stays 8.
		' The elevation is converted to Integer first.
		If Altitude <8 Then Altitude = Altitude + 8
		Image1.Dispose
		
		' Once the source file has been read, the href switches to the archive-relative name
		' passed in Path. The source's full path never appears in the KML.
		If Path <> "" Then 
			Image = Path 
		End If 
		' This id is the target of the link in the photo placemark, and the link below points back
		' to that placemark's "Photo_" id.
		Ligne = Ligne & "<PhotoOverlay id=""PhotoOverlay_" & Path & """>" & RetourLigne
		Ligne = Ligne & RetourLigne & "<description>"
		Ligne = Ligne & RetourLigne & RetourLigne & "<![CDATA[ " 
		Ligne = Ligne & RetourLigne & "<a href=""#Photo_" & Path & ";balloonFlyto"">" & Trad("Voir Position de la Photo") & "...</a>"
		Ligne = Ligne & RetourLigne & "]]>"
		Ligne = Ligne & RetourLigne & "</description>"
		' Overlays start hidden, so they only show when chosen through the links or the list.
		Ligne = Ligne & "<visibility>0</visibility>" & RetourLigne 
		Ligne = Ligne & "   <name>" & Nom & "</name>" & RetourLigne 
   		Ligne = Ligne & "			<Camera>" & RetourLigne 
		Ligne = Ligne & "				<longitude>" & VirguleToPoint(Format(GPSMK.lon,"0.000000")) & "</longitude>" & RetourLigne 
		Ligne = Ligne & "				<latitude>" & VirguleToPoint(Format(GPSMK.lat,"0.000000")) & "</latitude>" & RetourLigne 
		Ligne = Ligne & "				<altitude>" & Altitude.ToString & "</altitude>" & RetourLigne 
		Ligne = Ligne & "				<heading>" & GPSMK.Compass.ToString & "</heading>" & RetourLigne 
		' Tilt is NickAngle plus 60, so a NickAngle of 10 gives a 70° camera tilt. The heading
		' comes from Compass.
		Ligne = Ligne & "				<tilt>" & (GPSMK.NickAngle + 60).ToString  & "</tilt>" & RetourLigne 
		Ligne = Ligne & "				<roll>0</roll>" & RetourLigne 
		Ligne = Ligne & "				<altitudeMode>relativeToGround</altitudeMode>" & RetourLigne 
		Ligne = Ligne & "			</Camera>" & RetourLigne
		Ligne = Ligne & "			<Style>" & RetourLigne
		Ligne = Ligne & "				<IconStyle>" & RetourLigne
		Ligne = Ligne & "					<Icon>" & RetourLigne
		Ligne = Ligne & "						<href>http://maps.google.com/mapfiles/kml/shapes/camera-lv.png</href>" & RetourLigne
		Ligne = Ligne & "					</Icon>" & RetourLigne
		Ligne = Ligne & "				</IconStyle>" & RetourLigne
		Ligne = Ligne & "				<ListStyle>" & RetourLigne
		Ligne = Ligne & "					<listItemType>check</listItemType>" & RetourLigne
		Ligne = Ligne & "					<ItemIcon>" & RetourLigne
		Ligne = Ligne & "						<state>open closed error fetching0 fetching1 fetching2</state>" & RetourLigne
		Ligne = Ligne & "						<href>http://maps.google.com/mapfiles/kml/shapes/camera-lv.png</href>" & RetourLigne
		Ligne = Ligne & "					</ItemIcon>" & RetourLigne
		Ligne = Ligne & "					<bgColor>00ffffff</bgColor>" & RetourLigne
		Ligne = Ligne & "					<maxSnippetLines>2</maxSnippetLines>" & RetourLigne
		Ligne = Ligne & "				</ListStyle>" & RetourLigne
		Ligne = Ligne & "			</Style>" & RetourLigne
		Ligne = Ligne & "			<Icon>" & RetourLigne
		Ligne = Ligne & "				<href>" & Image & "</href>" & RetourLigne
		Ligne = Ligne & "			</Icon>" & RetourLigne
		Ligne = Ligne & "			<ViewVolume>" & RetourLigne
		Ligne = Ligne & "				<leftFov>" & (0 - FovHeuristreX).ToString & "</leftFov>" & RetourLigne
		Ligne = Ligne & "				<rightFov>" & FovHeuristreX.ToString & "</rightFov>" & RetourLigne
		Ligne = Ligne & "				<bottomFov>" & (0 - FovHeuristreY).ToString & "</bottomFov>" & RetourLigne
		Ligne = Ligne & "				<topFov>" & FovHeuristreY.ToString & "</topFov>" & RetourLigne
		Ligne = Ligne & "				<near>" & Near.ToString & "</near>" & RetourLigne
		Ligne = Ligne & "			</ViewVolume>" & RetourLigne
		Ligne = Ligne & "			<Point>" & RetourLigne
		Ligne = Ligne & "				<altitudeMode>relativeToGround</altitudeMode>" & RetourLigne
		' The gx: element is valid because KMLEntete declares the gx namespace on the kml root.
		Ligne = Ligne & "				<gx:altitudeMode>relativeToSeaFloor</gx:altitudeMode>" & RetourLigne
		Ligne = Ligne & "				<coordinates>" & Coordonnes & "</coordinates>" & RetourLigne
		Ligne = Ligne & "			</Point>" & RetourLigne
		Ligne = Ligne & "		</PhotoOverlay>"
	End Sub
	
	'----------------------------------------------------------------------------------
	' Création du Fichier KMZ et de la Structure d'Images Permettant Google Maps
	' De Passer par le Fichier doc.kml
	'----------------------------------------------------------------------------------
Private Sub CreationKMZ( nomzip as string)
        'Code Original trouvé sur Codeproject (ZipSTRtoFILE) : http://www.codeproject.com/KB/files/SharpZipLib1_zipstorage.aspx?display=Print
        ' mais modifié pour tenir compte du studio 2008 ....
        'Sauvegarde d'un Tableau de Fichier dans un Fichier Zip avec Compression
    Dim Fileoptr as FileStream
    ' Zips every file under PathConfig\KMZ, including subfolders, at compression level 9. Each
    ' file is read whole into memory, and entries are named by their path relative to the scratch
    ' folder.
    Dim entry as ZipEntry
    Dim Buffin() as Byte
    'Make output stream and store ZIP file ... dossier private à la session uniquement pour resource ...
    'Fichier zip de sortie
    dim Zipoptr as ZipOutputStream
    dim fichier() as string
    dim file as string 
    dim filer as string ' reduction du chemin pour faire un Zip sans chemins ...
    'creation du fichier zip en sortie
    Zipoptr = New ZipOutputStream(IO.File.Create(nomzip))
    'add a file to the package - open the output stream, read file into buffer        
    'fichier() contient les fichiers à copier dans le Zip ... chemin ?
    Zipoptr.SetLevel(9)
    ' Writes classic zip headers without Zip64 extensions.
    Zipoptr.UseZip64 = UseZip64.Off 'non compatible 64 bits .... pas 3 octets au lieu de 2 !
    dim base as string = PathConfig & "\KMZ\"
    dim longueurbase as integer = base.length
    fichier = ScannDir(base)
    for each file in fichier
        ' Mid is 1-based, so it starts just past the base prefix. With base "C:\cfg\KMZ\" of
        ' length 11, "C:\cfg\KMZ\doc.kml" becomes "doc.kml".
        filer = mid(file,1 + longueurbase)
        Fileoptr = IO.File.OpenRead(file)
        ' The buffer is sized to the file's length. For an empty file, ReDim(-1) gives an empty
        ' array and the entry is written with no data.
        ReDim Buffin(Fileoptr.Length - 1)
        Fileoptr.Read(Buffin,0, Buffin.Length)
        Fileoptr.Close()
        'add zip entry for this file, set its length and write to zip
        entry = new ZipEntry(filer)
        Zipoptr.PutNextEntry(entry)
        Zipoptr.Write(Buffin,0,Buffin.Length)
    next
    'Close the .zip file
    Zipoptr.Finish()
    Zipoptr.Close()
End Sub
''' <summary>
''' Returns the full paths of every file under the folder, with each directory's files listed before
''' its subdirectories'. The list is kept in the module field ResultScann, which is cleared at the
''' start of each call.
''' </summary>
Public Function ScannDir(nameOfDirectory as string) as String()
    Dim di as DirectoryInfo
    di = new DirectoryInfo(nameOfDirectory)
    ' Starting from a zero-length array makes UBound -1, so the first ReDim Preserve produces
    ' exactly one slot.
    ResultScann = New string() {}
    WorkWithDirectory(di)
    return ResultScann
end function

Private ResultScann() as string
''' <summary>
''' Depth-first recursion with no depth limit.
''' </summary>
private sub WorkWithDirectory( aDir as DirectoryInfo)
    
    WorkWithFilesInDir(aDir)

    dim subdir as directoryinfo
    For each subdir in aDir.GetDirectories
        WorkWithDirectory(subdir)
    next
end sub

''' <summary>
''' Each file grows the array by one with ReDim Preserve, which copies the existing entries, and its
''' full path is also written to the console.
''' </summary>
private sub WorkWithFilesInDir( aDir as DirectoryInfo) 
    dim fi as fileinfo
    for each fi in aDir.GetFiles
        console.writeline(fi.fullname)
        ' With UBound -1, this becomes ReDim Preserve (0) and the path is stored at index 0.
        redim preserve ResultScann(ubound(ResultScann) +1)
        ResultScann(ubound(ResultScann)) = fi.fullname
    next
end sub
End Module
