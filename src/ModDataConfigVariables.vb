''' <summary>
''' Holds the program's settings as module-wide variables with built-in defaults, and moves them to
''' and from the configuration store by key. ChargesToutesVariables reads each variable through
''' LoadConfig, and SauveToutesVariables writes each one through SaveConfig. Both finish with a
''' private helper for the colors. Saving ends with SauveConfig. Every variable is handed over
''' together with a string key, and a stored value only reaches its variable when the key used to
''' save it matches the key used to load it. Any field not listed in both routines keeps its default
''' on each run.
''' </summary>
Module ModDataConfigVariables
    ''' <summary>
    ''' Path the main file to export
    ''' </summary>
    Public SourcePath As String = "" 'MKGPS no by default

    ''' <summary>
    ''' Nom du fichier source pour la fiche de vol (par ex. X74 - Livret de vol 25-09-2013.swb)
    ''' </summary>
    Public SourceFile As String = ""

    ''' <summary>
    ''' Path where we will save the exports
    ''' </summary>
    Public DestinationPath As String = PathDocs

    ''' <summary>
    ''' Path of the image directory
    ''' </summary>
    Public SourcePathImages As String = ""

    ''' <summary>
    ''' Coefficient correctif pour les images
    ''' </summary>
    Public DecalageTempsImage As Integer

    ''' <summary>
    ''' Coefficient correctif pour les images avec date (ex: ILCE-5100 -> 2014-06-05|4) 
    ''' </summary>
    Public DecalageTempsImageDate As String = ""

    ''' <summary>
    ''' Distance maxi en mètres à laquelle la data graph apparait pour le tracé du parcour
    ''' </summary>
    Public DistanceMaxErreur As Integer = 100

    Public NomAdresseGPS As String

    'Définit que nous voulons la variable ou non
    Public S_ele As Boolean = False
    ''' <summary>
    ''' Display switches, all off by default. Each one is stored under a key spelled exactly like
    ''' its field, both when loading and when saving.
    ''' </summary>
    Public S_sat As Boolean = False
    Public S_Altimeter As Boolean = False
    Public S_Variometer As Boolean = False
    Public S_Course As Boolean = False
    Public S_GroundSpeed As Boolean = False
    Public S_VerticalSpeed As Boolean = False
    Public S_FlightTime As Boolean = False
    Public S_Voltage As Boolean = False
    Public S_Current As Boolean = False
    Public S_Capacity As Boolean = False
    Public S_RCQuality As Boolean = False
    Public S_RCRSSI As Boolean = False
    Public S_Compass As Boolean = False
    Public S_NickAngle As Boolean = False
    Public S_RollAngle As Boolean = False
    Public S_NCFlag As Boolean = False
    Public S_TargetBearing As Boolean = False
    Public S_TargetDistance As Boolean = False
    Public S_RCSticks As Boolean = False
    Public S_GPSSticks As Boolean = False

    ''' <summary>
    ''' Export and photo-import switches, also off by default. They use the same rule: the key is
    ''' identical to the field name.
    ''' </summary>
    Public C_ExportCSV As Boolean = False
    Public C_ExportCSVAuto As Boolean = False
    Public C_ExportKML As Boolean = False
    Public C_ImportPhoto As Boolean = False
    Public C_ExportKMLAuto As Boolean = False
    Public C_ExportIMA As Boolean = False
    Public C_ExportIMAAuto As Boolean = False

    'Couleurs 
    Public Color_Line As Color = Color.Gainsboro
    ''' <summary>
    ''' Color_Line and the six stick colors are stored as "ColorLine", "ColorRCSticksX" and so on,
    ''' with no underscore, while the other colors keep the field name. Renaming a key on only one
    ''' side, load or save, leaves that color at its default. RCSticks and GPSSticks each have one
    ''' switch but three colors, one per axis. RCQuality and RCRSSI share the same default color.
    ''' </summary>
    Public Color_Ele As Color = Color.Red
    Public Color_Sat As Color = Color.Lime
    Public Color_Altimeter As Color = Color.Blue
    Public Color_Variometer As Color = Color.BlueViolet
    Public Color_Course As Color = Color.Cyan
    Public Color_GroundSpeed As Color = Color.Chartreuse
    Public Color_VerticalSpeed As Color = Color.LightPink
    Public Color_Compass As Color = Color.Yellow
    Public Color_Voltage As Color = Color.Coral
    Public Color_Current As Color = Color.DeepSkyBlue
    Public Color_Capacity As Color = Color.Honeydew
    Public Color_RCQuality As Color = Color.DarkSalmon
    Public Color_RCRSSI As Color = Color.DarkSalmon
    Public Color_NickAngle As Color = Color.DarkRed
    Public Color_RollAngle As Color = Color.LightGreen
    Public Color_TargetBearing As Color = Color.SpringGreen
    Public Color_TargetDistance As Color = Color.Gold
    Public Color_RCSticksX As Color = Color.MediumVioletRed
    Public Color_RCSticksY As Color = Color.DeepPink
    Public Color_RCSticksZ As Color = Color.Violet
    Public Color_GPSSticksX As Color = Color.Black
    Public Color_GPSSticksY As Color = Color.DarkGray
    Public Color_GPSSticksZ As Color = Color.LightGray

    'Config
    Public LastUpdate As Date = Now
    ''' <summary>
    ''' Both values are defaults until ChargesToutesVariables replaces them with stored ones.
    ''' </summary>
    Public TimeOutWeb As Integer = 5000
    Public ProxyUse As Boolean = True
    ''' <summary>
    ''' Site of the updates: version.txt and the download page
    ''' </summary>
    Public UrlUpdate As String = "http://www.flightlogs.example/MKGPXExport/"

    ''' <summary>
    ''' These are 0.0 until a stored value is loaded.
    ''' </summary>
    Public LastCenterLati As Double
    Public LastCenterLongi As Double

    ''' <summary>
    ''' Fills every persisted variable from the configuration store. LoadConfig receives the
    ''' variable itself plus its key, so the defaults above are in place before each call.
    ''' LangueTrad is read first, and the colors are read last through LoadColors. A new setting
    ''' needs a matching line here and in SauveToutesVariables, with the identical key.
    ''' </summary>
    Sub ChargesToutesVariables()
        LoadConfig(LangueTrad, "LangueTrad")
        LoadConfig(SourcePath, "SourcePath")
        LoadConfig(SourceFile, "SourceFile")
        LoadConfig(DestinationPath, "DestinationPath")
        LoadConfig(DistanceMaxErreur, "DistanceMaxErreur")
        LoadConfig(SourcePathImages, "SourcePathImages")
        LoadConfig(DecalageTempsImageDate, "DecalageTempsImageDate")
        LoadConfig(DecalageTempsImage, "DecalageTempsImage")
        LoadConfig(S_ele, "S_ele")
        LoadConfig(S_sat, "S_sat")
        LoadConfig(S_Altimeter, "S_Altimeter")
        LoadConfig(S_Variometer, "S_Variometer")
        LoadConfig(S_Course, "S_Course")
        LoadConfig(S_GroundSpeed, "S_GroundSpeed")
        LoadConfig(S_VerticalSpeed, "S_VerticalSpeed")
        LoadConfig(S_FlightTime, "S_FlightTime")
        LoadConfig(S_Voltage, "S_Voltage")
        LoadConfig(S_Current, "S_Current")
        LoadConfig(S_Capacity, "S_Capacity")
        LoadConfig(S_RCQuality, "S_RCQuality")
        LoadConfig(S_RCRSSI, "S_RCRSSI")
        LoadConfig(S_Compass, "S_Compass")
        LoadConfig(S_NickAngle, "S_NickAngle")
        LoadConfig(S_RollAngle, "S_RollAngle")
        LoadConfig(S_NCFlag, "S_NCFlag")
        LoadConfig(S_TargetBearing, "S_TargetBearing")
        LoadConfig(S_TargetDistance, "S_TargetDistance")
        LoadConfig(S_RCSticks, "S_RCSticks")
        LoadConfig(S_GPSSticks, "S_GPSSticks")
        LoadConfig(C_ExportCSV, "C_ExportCSV")
        LoadConfig(C_ExportCSVAuto, "C_ExportCSVAuto")
        LoadConfig(C_ExportKML, "C_ExportKML")
        LoadConfig(C_ImportPhoto, "C_ImportPhoto")
        LoadConfig(C_ExportKMLAuto, "C_ExportKMLAuto")
        LoadConfig(C_ExportIMA, "C_ExportIMA")
        LoadConfig(C_ExportIMAAuto, "C_ExportIMAAuto")
        ' LastUpdate starts as the time the module was initialised. It keeps that value until this
        ' call replaces it.
        LoadConfig(LastUpdate, "LastUpdate")
        LoadConfig(TimeOutWeb, "TimeOutWeb")
        LoadConfig(ProxyUse, "ProxyUse")
        LoadConfig(UrlUpdate, "UrlUpdate")
        LoadConfig(LastCenterLati, "LastCenterLati")
        LoadConfig(LastCenterLongi, "LastCenterLongi")
        LoadColors()
    End Sub

    ''' <summary>
    ''' Only called from ChargesToutesVariables. Its key list must stay identical to the one in
    ''' SaveColors.
    ''' </summary>
    Private Sub LoadColors()
        LoadConfig(Color_Line, "ColorLine")
        LoadConfig(Color_Ele, "Color_Ele")
        LoadConfig(Color_Sat, "Color_Sat")
        LoadConfig(Color_Altimeter, "Color_Altimeter")
        LoadConfig(Color_Variometer, "Color_Variometer")
        LoadConfig(Color_Course, "Color_Course")
        LoadConfig(Color_GroundSpeed, "Color_GroundSpeed")
        LoadConfig(Color_VerticalSpeed, "Color_VerticalSpeed")
        LoadConfig(Color_Voltage, "Color_Voltage")
        LoadConfig(Color_Current, "Color_Current")
        LoadConfig(Color_Capacity, "Color_Capacity")
        LoadConfig(Color_RCQuality, "Color_RCQuality")
        LoadConfig(Color_RCRSSI, "Color_RCRSSI")
        LoadConfig(Color_Compass, "Color_Compass")
        LoadConfig(Color_NickAngle, "Color_NickAngle")
        LoadConfig(Color_RollAngle, "Color_RollAngle")
        LoadConfig(Color_TargetBearing, "Color_TargetBearing")
        LoadConfig(Color_TargetDistance, "Color_TargetDistance")
        LoadConfig(Color_RCSticksX, "ColorRCSticksX")
        LoadConfig(Color_RCSticksY, "ColorRCSticksY")
        LoadConfig(Color_RCSticksZ, "ColorRCSticksZ")
        LoadConfig(Color_GPSSticksX, "ColorGPSSticksX")
        LoadConfig(Color_GPSSticksY, "ColorGPSSticksY")
        LoadConfig(Color_GPSSticksZ, "ColorGPSSticksZ")
    End Sub

    ''' <summary>
    ''' Writes every persisted variable under the same keys that ChargesToutesVariables reads. The
    ''' order of the lines differs from loading (for example DistanceMaxErreur and C_ImportPhoto).
    ''' Values are matched by key, not by position.
    ''' </summary>
    Sub SauveToutesVariables()
        SaveConfig(LangueTrad, "LangueTrad")
        SaveConfig(SourcePath, "SourcePath")
        SaveConfig(SourceFile, "SourceFile")
        SaveConfig(DestinationPath, "DestinationPath")
        SaveConfig(SourcePathImages, "SourcePathImages")
        SaveConfig(DecalageTempsImageDate, "DecalageTempsImageDate")
        SaveConfig(DecalageTempsImage, "DecalageTempsImage")
        SaveConfig(DistanceMaxErreur, "DistanceMaxErreur")
        SaveConfig(S_ele, "S_ele")
        SaveConfig(S_sat, "S_sat")
        SaveConfig(S_Altimeter, "S_Altimeter")
        SaveConfig(S_Variometer, "S_Variometer")
        SaveConfig(S_Course, "S_Course")
        SaveConfig(S_GroundSpeed, "S_GroundSpeed")
        SaveConfig(S_VerticalSpeed, "S_VerticalSpeed")
        SaveConfig(S_FlightTime, "S_FlightTime")
        SaveConfig(S_Voltage, "S_Voltage")
        SaveConfig(S_Current, "S_Current")
        SaveConfig(S_Capacity, "S_Capacity")
        SaveConfig(S_RCQuality, "S_RCQuality")
        SaveConfig(S_RCRSSI, "S_RCRSSI")
        SaveConfig(S_Compass, "S_Compass")
        SaveConfig(S_NickAngle, "S_NickAngle")
        SaveConfig(S_RollAngle, "S_RollAngle")
        SaveConfig(S_NCFlag, "S_NCFlag")
        SaveConfig(S_TargetBearing, "S_TargetBearing")
        SaveConfig(S_TargetDistance, "S_TargetDistance")
        SaveConfig(S_RCSticks, "S_RCSticks")
        SaveConfig(S_GPSSticks, "S_GPSSticks")
        SaveConfig(C_ExportCSV, "C_ExportCSV")
        SaveConfig(C_ExportCSVAuto, "C_ExportCSVAuto")
        SaveConfig(C_ImportPhoto, "C_ImportPhoto")
        SaveConfig(C_ExportKML, "C_ExportKML")
        SaveConfig(C_ExportKMLAuto, "C_ExportKMLAuto")
        SaveConfig(C_ExportIMA, "C_ExportIMA")
        SaveConfig(C_ExportIMAAuto, "C_ExportIMAAuto")
        SaveConfig(LastUpdate, "LastUpdate")
        SaveConfig(TimeOutWeb, "TimeOutWeb")
        SaveConfig(ProxyUse, "ProxyUse")
        SaveConfig(UrlUpdate, "UrlUpdate")
        SaveConfig(LastCenterLati, "LastCenterLati")
        SaveConfig(LastCenterLongi, "LastCenterLongi")
        SaveColors()
        ' Runs after every SaveConfig call, including the colors from SaveColors. All values are
        ' therefore set before this final step.
        SauveConfig()
    End Sub
    ''' <summary>
    ''' Mirrors LoadColors key for key. A new color must be added to both.
    ''' </summary>
    Private Sub SaveColors()
        SaveConfig(Color_Line, "ColorLine")
        SaveConfig(Color_Ele, "Color_Ele")
        SaveConfig(Color_Sat, "Color_Sat")
        SaveConfig(Color_Altimeter, "Color_Altimeter")
        SaveConfig(Color_Variometer, "Color_Variometer")
        SaveConfig(Color_Course, "Color_Course")
        SaveConfig(Color_GroundSpeed, "Color_GroundSpeed")
        SaveConfig(Color_VerticalSpeed, "Color_VerticalSpeed")
        SaveConfig(Color_Voltage, "Color_Voltage")
        SaveConfig(Color_Current, "Color_Current")
        SaveConfig(Color_Capacity, "Color_Capacity")
        SaveConfig(Color_RCQuality, "Color_RCQuality")
        SaveConfig(Color_RCRSSI, "Color_RCRSSI")
        SaveConfig(Color_Compass, "Color_Compass")
        SaveConfig(Color_NickAngle, "Color_NickAngle")
        SaveConfig(Color_RollAngle, "Color_RollAngle")
        SaveConfig(Color_TargetBearing, "Color_TargetBearing")
        SaveConfig(Color_TargetDistance, "Color_TargetDistance")
        SaveConfig(Color_RCSticksX, "ColorRCSticksX")
        SaveConfig(Color_RCSticksY, "ColorRCSticksY")
        SaveConfig(Color_RCSticksZ, "ColorRCSticksZ")
        SaveConfig(Color_GPSSticksX, "ColorGPSSticksX")
        SaveConfig(Color_GPSSticksY, "ColorGPSSticksY")
        SaveConfig(Color_GPSSticksZ, "ColorGPSSticksZ")
    End Sub
End Module
