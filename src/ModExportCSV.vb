''' <summary>
''' Builds a semicolon-separated CSV text from an array of GPS points and saves it to a file in the
''' configured destination folder. The file is named after the first point's time with the colons
''' removed, so the array must hold at least one point. Each S_ flag in ModDataConfigVariables turns
''' a column on or off. GenereLigneIndex writes the header and the loop in ExportCSV writes the
''' rows, both testing the flags in the same order so the columns line up. The whole text is built
''' in memory and written once at the end.
''' </summary>
Friend Module ModExportCSV

    ''' <summary>
    ''' Module-level buffer for the whole file. ExportCSV resets it with the header line on each
    ''' call, so text from an earlier export is not carried over.
    ''' </summary>
    Dim Ligne As String

    '======================================================================================================================================
    Public Sub ExportCSV(ByVal GPS() As ModCalcul.StrucPointGPS)
        'On génère ici un fichiers CSV avec Index;Altimeter;Capacity;Compass;Course;Current;ele;GPSSticksX;GPSSticksY;GPSSticksZ;GroundSpeed;NickAngle;RCQuality;RCRSSI;RCSticksX;RCSticksY;RCSticksZ;RollAngle;sat;TargetBearing;TargetDistance;Variometer;VerticalSpeed;Voltage
        'On garde que les info cochées

        'Nom du fichier
        ModMain.FichierCSV = ModDataConfigVariables.DestinationPath & "\" & GPS(0).time.Replace(":", "") & ".csv"

        'On écrit l'index
        Ligne = "Index" & GenereLigneIndex() & ModBaseCode.RetourLigne

        Dim i As Integer

        ' One row per point, in array order.
        For i = 0 To GPS.Length - 1

            ' The first column is a 1-based row number: GPS(0) gives "1" and GPS(4) gives "5". For
            ' example, with only Altimeter and sat checked, the header is "Index;Altimeter;sat"
            ' and the first row is "1;<altitude>;<sat>".
            Ligne = Ligne & (i + 1).ToString

            If ModDataConfigVariables.S_Altimeter Then
                ' Values are formatted with ToString under the current culture, so the decimal
                ' separator follows the system settings.
                Ligne = Ligne & ";" & GPS(i).Altimeter.ToString
            End If
            If ModDataConfigVariables.S_Capacity Then
                Ligne = Ligne & ";" & GPS(i).Capacity.ToString
            End If

            If ModDataConfigVariables.S_Compass Then
                Ligne = Ligne & ";" & GPS(i).Compass.ToString
            End If

            If ModDataConfigVariables.S_Course Then
                Ligne = Ligne & ";" & GPS(i).Course.ToString
            End If

            If ModDataConfigVariables.S_Current Then
                Ligne = Ligne & ";" & GPS(i).Current.ToString
            End If

            If ModDataConfigVariables.S_ele Then
                Ligne = Ligne & ";" & GPS(i).ele.ToString
            End If

            ' One flag controls three columns. The header must add the same three names in the
            ' same X, Y, Z order (see GenereLigneIndex).
            If ModDataConfigVariables.S_GPSSticks Then
                Ligne = Ligne & ";" & GPS(i).GPSSticksX.ToString
                Ligne = Ligne & ";" & GPS(i).GPSSticksY.ToString
                Ligne = Ligne & ";" & GPS(i).GPSSticksZ.ToString
            End If

            If ModDataConfigVariables.S_GroundSpeed Then
                Ligne = Ligne & ";" & GPS(i).GroundSpeed.ToString
            End If

            If ModDataConfigVariables.S_NickAngle Then
                Ligne = Ligne & ";" & GPS(i).NickAngle.ToString
            End If

            If ModDataConfigVariables.S_RCQuality Then
                Ligne = Ligne & ";" & GPS(i).RCQuality.ToString
            End If

            If ModDataConfigVariables.S_RCRSSI Then
                Ligne = Ligne & ";" & GPS(i).RCRSSI.ToString
            End If

            ' Like GPSSticks, this one flag adds three columns in X, Y, Z order, matching the
            ' header.
            If ModDataConfigVariables.S_RCSticks Then
                Ligne = Ligne & ";" & GPS(i).RCSticksX.ToString
                Ligne = Ligne & ";" & GPS(i).RCSticksY.ToString
                Ligne = Ligne & ";" & GPS(i).RCSticksZ.ToString
            End If

            If ModDataConfigVariables.S_RollAngle Then
                Ligne = Ligne & ";" & GPS(i).RollAngle.ToString
            End If

            If ModDataConfigVariables.S_sat Then
                Ligne = Ligne & ";" & GPS(i).sat.ToString
            End If

            If ModDataConfigVariables.S_TargetBearing Then
                Ligne = Ligne & ";" & GPS(i).TargetBearing.ToString
            End If

            If ModDataConfigVariables.S_TargetDistance Then
                Ligne = Ligne & ";" & GPS(i).TargetDistance.ToString
            End If

            If ModDataConfigVariables.S_Variometer Then
                Ligne = Ligne & ";" & GPS(i).Variometer.ToString
            End If

            If ModDataConfigVariables.S_VerticalSpeed Then
                Ligne = Ligne & ";" & GPS(i).VerticalSpeed.ToString
            End If

            If ModDataConfigVariables.S_Voltage Then
                Ligne = Ligne & ";" & GPS(i).Voltage.ToString
            End If
            ' Every row ends with a line break, including the last one, so the file ends with an
            ' empty line.
            Ligne = Ligne & ModBaseCode.RetourLigne

        Next

        Try
            ' The file is written in a single call, only after every row has been built.
            ModFichiers.SauveFichierTexte(ModMain.FichierCSV, Ligne)
        Catch e As Exception
            ' The exception is not rethrown, so the caller carries on as if the export succeeded,
            ' and ModMain.FichierCSV still holds the path.
            MsgBox(ModTrad.Trad("Impossible d'écrire le fichier CSV" & ModBaseCode.RetourLigne & "Probablement ouvert pas un autre programme"), MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns only the part of the header after "Index". Each name is prefixed with ";", so it can
    ''' be appended directly. If no flag is set it returns an empty string, so the header is just
    ''' "Index" and each row holds only its number.
    ''' </summary>
    Private Function GenereLigneIndex() As String
        ' This local variable hides the module-level Ligne, so building the header does not touch
        ' the buffer that ExportCSV is filling.
        Dim Ligne As String

        Ligne = ""
        ' The order of these tests must stay the same as in the row loop of ExportCSV, or the
        ' column names will sit above the wrong values.
        If ModDataConfigVariables.S_Altimeter Then
            Ligne = Ligne & ";Altimeter"
        End If
        If ModDataConfigVariables.S_Capacity Then
            Ligne = Ligne & ";Capacity"
        End If

        If ModDataConfigVariables.S_Compass Then
            Ligne = Ligne & ";Compass"
        End If

        If ModDataConfigVariables.S_Course Then
            Ligne = Ligne & ";Course"
        End If

        If ModDataConfigVariables.S_Current Then
            Ligne = Ligne & ";Current"
        End If

        If ModDataConfigVariables.S_ele Then
            Ligne = Ligne & ";ele"
        End If

        If ModDataConfigVariables.S_GPSSticks Then
            Ligne = Ligne & ";GPSSticksX"
            Ligne = Ligne & ";GPSSticksY"
            Ligne = Ligne & ";GPSSticksZ"
        End If

        If ModDataConfigVariables.S_GroundSpeed Then
            Ligne = Ligne & ";GroundSpeed"
        End If

        If ModDataConfigVariables.S_NickAngle Then
            Ligne = Ligne & ";NickAngle"
        End If

        If ModDataConfigVariables.S_RCQuality Then
            Ligne = Ligne & ";RCQuality"
        End If

        If ModDataConfigVariables.S_RCRSSI Then
            Ligne = Ligne & ";RCRSSI"
        End If

        If ModDataConfigVariables.S_RCSticks Then
            Ligne = Ligne & ";RCSticksX"
            Ligne = Ligne & ";RCSticksY"
            Ligne = Ligne & ";RCSticksZ"
        End If

        If ModDataConfigVariables.S_RollAngle Then
            Ligne = Ligne & ";RollAngle"
        End If

        If ModDataConfigVariables.S_sat Then
            Ligne = Ligne & ";sat"
        End If

        If ModDataConfigVariables.S_TargetBearing Then
            Ligne = Ligne & ";TargetBearing"
        End If

        If ModDataConfigVariables.S_TargetDistance Then
            Ligne = Ligne & ";TargetDistance"
        End If

        If ModDataConfigVariables.S_Variometer Then
            Ligne = Ligne & ";Variometer"
        End If

        If ModDataConfigVariables.S_VerticalSpeed Then
            Ligne = Ligne & ";VerticalSpeed"
        End If

        If ModDataConfigVariables.S_Voltage Then
            Ligne = Ligne & ";Voltage"
        End If

        ' For example, with Current and Voltage checked, this returns ";Current;Voltage".
        Return Ligne

    End Function


End Module
