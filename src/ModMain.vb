Imports System.Xml

''' <summary>
''' Lecture du log GPX de la NaviCtrl et fichiers écrits par les exports.
''' </summary>
Module ModMain
    ''' <summary>
    ''' Fichiers écrits par les exports, que FrmMain ouvre quand la case "Auto" est cochée
    ''' </summary>
    Public FichierKML As String = ""
    Public FichierCSV As String = ""
    Public FichierImage As String = ""

    'Bits de l'octet NCFlag de la NaviCtrl
    Public Const NC_FLAG_FREE As Integer = &H1
    Public Const NC_FLAG_PH As Integer = &H2
    Public Const NC_FLAG_CH As Integer = &H4
    Public Const NC_FLAG_RANGE_LIMIT As Integer = &H8
    Public Const NC_FLAG_NOSERIALLINK As Integer = &H10
    Public Const NC_FLAG_TARGET_REACHED As Integer = &H20
    Public Const NC_FLAG_MANUAL_CONTROL As Integer = &H40
    Public Const NC_FLAG_8 As Integer = &H80

    ' ------------------------------------------------------------------------
    ' Lit le fichier GPX (ou tous les GPX du dossier, en une seule trace) dans GPSTous
    ' et calcule les statistiques. False si le fichier n'est pas un GPX lisible.
    ' ------------------------------------------------------------------------
    Function Export() As Boolean
        Dim Points As New List(Of StrucPointGPS)
        Dim Fichiers() As String
        If SourceFile <> "" Then
            Fichiers = New String() {SourceFile}
        Else
            Fichiers = IO.Directory.GetFiles(SourcePath, "*.gpx")
            Array.Sort(Fichiers)
        End If
        Try
            For Each Fichier As String In Fichiers
                Dim Doc As New XmlDocument
                Doc.Load(Fichier)
                For Each Trkpt As XmlElement In Doc.GetElementsByTagName("trkpt")
                    Points.Add(LitPoint(Trkpt, Points.Count + 1))
                Next
            Next
        Catch ex As Exception
            Return False
        End Try
        If Points.Count = 0 Then Return False

        GPSTous = Points.ToArray
        'Min et Max partent du premier point, la moyenne de zéro
        GPSPointMin = GPSTous(0)
        GPSPointMax = GPSTous(0)
        GPSPointMoy = New StrucPointGPS
        For Each Point As StrucPointGPS In GPSTous
            CalculStats(Point)
        Next
        FinaliseStat()
        GPSPointDebut = GPSTous(0)
        GPSPointDebut.Name = Trad("Départ")
        GPSPointFin = GPSTous(GPSTous.Length - 1)
        GPSPointFin.Name = Trad("Arrivée")
        Return True
    End Function

    Private Function LitPoint(ByVal Trkpt As XmlElement, ByVal Numero As Integer) As StrucPointGPS
        Dim Point As New StrucPointGPS
        With Point
            .Name = Numero.ToString
            .lat = CDbl2(Trkpt.GetAttribute("lat"))
            .lon = CDbl2(Trkpt.GetAttribute("lon"))
            .ele = CDbl2(Valeur(Trkpt, "ele"))
            .time = Valeur(Trkpt, "time")
            .sat = CDbl2(Valeur(Trkpt, "sat"))
            .Altimeter = Nombre(Valeur(Trkpt, "Altimeter"), 0)
            .Variometer = CDbl2(Valeur(Trkpt, "Variometer"))
            .Course = CDbl2(Valeur(Trkpt, "Course"))
            .GroundSpeed = CDbl2(Valeur(Trkpt, "GroundSpeed"))
            .VerticalSpeed = CDbl2(Valeur(Trkpt, "VerticalSpeed"))
            .FlightTime = CDbl2(Valeur(Trkpt, "FlightTime"))
            .Voltage = CDbl2(Valeur(Trkpt, "Voltage"))
            .Current = CDbl2(Valeur(Trkpt, "Current"))
            .Capacity = CDbl2(Valeur(Trkpt, "Capacity"))
            .RCQuality = CDbl2(Valeur(Trkpt, "RCQuality"))
            .RCRSSI = CDbl2(Valeur(Trkpt, "RCRSSI"))
            .Compass = Nombre(Valeur(Trkpt, "Compass"), 0)
            .NickAngle = CDbl2(Valeur(Trkpt, "NickAngle"))
            .RollAngle = CDbl2(Valeur(Trkpt, "RollAngle"))
            .NCFlag = CDbl2(Valeur(Trkpt, "NCFlag"))
            .TargetBearing = CDbl2(Valeur(Trkpt, "TargetBearing"))
            .TargetDistance = CDbl2(Valeur(Trkpt, "TargetDistance"))
            .RCSticksX = Nombre(Valeur(Trkpt, "RCSticks"), 0)
            .RCSticksY = Nombre(Valeur(Trkpt, "RCSticks"), 1)
            .RCSticksZ = Nombre(Valeur(Trkpt, "RCSticks"), 2)
            .GPSSticksX = Nombre(Valeur(Trkpt, "GPSSticks"), 0)
            .GPSSticksY = Nombre(Valeur(Trkpt, "GPSSticks"), 1)
            .GPSSticksZ = Nombre(Valeur(Trkpt, "GPSSticks"), 2)
        End With
        Return Point
    End Function

    'Texte de la balise (sous trkpt ou sous extensions), "" si elle manque
    Private Function Valeur(ByVal Trkpt As XmlElement, ByVal Balise As String) As String
        Dim Noeuds As XmlNodeList = Trkpt.GetElementsByTagName(Balise)
        If Noeuds.Count = 0 Then Return ""
        Return Noeuds(0).InnerText
    End Function

    'Nombre à la place Index d'une liste séparée par des virgules (ex: "349,344,356,357")
    Private Function Nombre(ByVal Liste As String, ByVal Index As Integer) As Double
        Dim Champs() As String = Liste.Split(","c)
        If Index > Champs.GetUpperBound(0) Then Return 0
        Return CDbl2(Champs(Index).Trim)
    End Function
End Module
