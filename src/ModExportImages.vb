' Renders the enabled flight-log series as a line chart and saves it as a PNG file. ExportImage
' sizes the chart from FindMax and FindMin, which read the precomputed GPSPointMax and GPSPointMin
' records. It then calls ImageLegende, which builds the legend bitmap row by row through
' AddLegende, and draws a grid, a zero axis and one polyline per enabled S_ flag from GPSTous
' before saving. The bitmaps, pen, brush and fonts are module-level and shared, so drawing code
' sets colour and width before relying on them. DrawImageT is a separate helper that draws a
' scaled image with a colour key.
Imports System.Drawing.Imaging

Module ModExportImages

    'GFX
    Private ImTableau As Bitmap
    Private ImLegende As Image

    ''' <summary>
    ''' Transparency key used by DrawImageT when CouleurT is False; it is private and this module
    ''' never reassigns it, so both branches of DrawImageT key the same colour.
    ''' </summary>
    Private ColorTransparence As Color = Color.Transparent
    ''' <summary>
    ''' Shared attributes object; DrawImageT overwrites its colour key on every call, so a key set
    ''' by one call never carries over to the next.
    ''' </summary>
    Private g_ImageAttribute As ImageAttributes = New ImageAttributes

    Private LePen As New Pen(Color.Black)  ' Nous permet de tracer un trait noir de 1 pixel de large.
    ''' <summary>
    ''' Shared brush, recoloured before each use: white for backgrounds, black for labels.
    ''' </summary>
    Private DrawBrush As SolidBrush = New SolidBrush(Color.Black)
    ''' <summary>
    ''' The 8-point font is for grid value labels; the 10-point DrawFont2 below is for legend text
    ''' and also sets the legend row pitch.
    ''' </summary>
    Private DrawFont As Font = New Font("Microsoft Sans Serif", 8, (FontStyle.Bold))
    Private DrawFont2 As Font = New Font("Microsoft Sans Serif", 10, (FontStyle.Bold))

    'Export Image
    Public Sub ExportImage(ByVal GPS() As StrucPointGPS)
        'Nous allons prendre chaque GPS.Alti et le mettre dans un tablau qui sera l'image
        Dim I As Integer
        ' Only GPS(0).time is read from the parameter, to name the file, so GPS must hold at least
        ' one element; every plotted value comes from GPSTous.
        Dim LaGFX As Graphics

        'largeur d'un point
        Dim LargeurUn As Integer = 5
        ' FindMax never returns below 0 and FindMin never above 0, so yMax is at least 10 and yMin
        ' at most -10; the 10-unit pad keeps extreme values off the image edge.
        Dim yMax As Integer = FindMax() + 10
        Dim yMin As Integer = FindMin() - 10

        'Largeur du tableau (Nombre de points)
        Dim LargeurTableau As Integer = GPSTous.Length * LargeurUn + (LargeurUn * 10)
        Dim HauteurTableau As Integer
        ' The height is kept symmetric about zero, so value 0 sits at row HauteurTableau / 2.
        ' Example: yMax 130 and yMin -40 give a height of 260, with zero at row 130.
        If yMax > -yMin Then
            HauteurTableau = (yMax * 2)
        Else
            HauteurTableau = (-yMin * 2)
        End If
        ' Provisional start column; it is recomputed once the label width is known.
        Dim DecalX As Integer = LargeurUn * 5
        'Legende
        Call ImageLegende()
        ' The width is 5 px per point plus 50, then the legend. Example: 100 points give 550 plus
        ' the legend width.
        LargeurTableau = LargeurTableau + ImLegende.Width
        ' ImageLegende must already have run because its bitmap size feeds both dimensions; the
        ' chart is made at least as tall as the legend, which is drawn at the top right, so the
        ' legend is never clipped.
        If HauteurTableau < ImLegende.Height Then HauteurTableau = ImLegende.Height

        ' Dispose the previous chart before replacing it, so its GDI+ memory is released.
        If ImTableau IsNot Nothing Then
            ImTableau.Dispose()
        End If

        'le tableau
        ImTableau = New Bitmap(LargeurTableau, HauteurTableau)
        LaGFX = Graphics.FromImage(ImTableau)

        'Ajout d'un fond blanc
        DrawBrush.Color = Color.White
        LaGFX.FillRectangle(DrawBrush, 0, 0, ImTableau.Width, ImTableau.Height)

        'Ajout de la legende
        LaGFX.DrawImage(ImLegende, ImTableau.Width - ImLegende.Width, 0)

        'Marquages
        Dim xPas As Integer = CInt(10 * (Fix(HauteurTableau / 100)))
        ' Grid spacing is 10 units per full 100 pixels of height: a height of 260 gives 10 *
        ' Fix(2.6) = 20. Heights under 100 give 0, and a For loop stepping by 0 would never end,
        ' so 10 is used instead.
        If xPas = 0 Then xPas = 10
        DrawBrush.Color = Color.Black
        ' Reset the shared pen to 1 pixel: AddLegende, run inside ImageLegende above, left it 4
        ' pixels wide.
        LePen.Width = 1
        LePen.Color = Color_Line
        ' The width of the text 2000 reserves the label column on the left; grid lines start after
        ' it, so a wider label would run into the lines.
        Dim TaillePt As SizeF = LaGFX.MeasureString("2000", DrawFont)

        For I = CInt(-(xPas * Fix(CInt(HauteurTableau / 2) / xPas))) To CInt(xPas * Fix((CInt(HauteurTableau / 2) / xPas))) Step xPas
            LaGFX.DrawLine(LePen, LargeurUn + TaillePt.Width, (CInt(HauteurTableau / 2) - I), (ImTableau.Width - (LargeurUn + ImLegende.Width)), CInt(HauteurTableau / 2) - I)
            LaGFX.DrawString(Format(I, "0"), DrawFont, DrawBrush, LargeurUn, CInt(HauteurTableau / 2) - (I + (TaillePt.Height / 2)))
        Next
        ' The zero axis is drawn after the grid, at 2 pixels, so it stays on top; the pen stays 2
        ' pixels wide for every series line below.
        LePen.Width = 2
        LePen.Color = Color_Line
        LaGFX.DrawLine(LePen, LargeurUn + TaillePt.Width, CInt(HauteurTableau / 2), (ImTableau.Width - (LargeurUn + ImLegende.Width)), CInt(HauteurTableau / 2))

        ' Series start just right of the label column: 2 * 5 plus the label width.
        DecalX = CInt(LargeurUn * 2 + TaillePt.Width)

        'Dessin des barres 
        For I = 0 To (GPSTous.Length - 2)

            If S_Altimeter = True Then
                LePen.Color = Color_Altimeter
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).Altimeter, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).Altimeter)
            End If
            If S_Capacity = True Then
                LePen.Color = Color_Capacity
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).Capacity, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).Capacity)
            End If
            If S_Compass = True Then
                LePen.Color = Color_Compass
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).Compass, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).Compass)
            End If
            If S_Course = True Then
                LePen.Color = Color_Course
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).Course, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).Course)
            End If
            ' Current, ele, NickAngle, RollAngle, sat and Voltage are multiplied by 10 here and in
            ' FindMax and FindMin alike, so the computed height still contains them; a Voltage of
            ' 12.6 is plotted 126 pixels above the axis.
            If S_Current = True Then
                LePen.Color = Color_Current
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - CInt(GPSTous(I).Current * 10), DecalX + LargeurUn, CInt(HauteurTableau / 2) - CInt(GPSTous(I + 1).Current * 10))
            End If
            If S_ele = True Then
                LePen.Color = Color_Ele
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - CInt(GPSTous(I).ele * 10), DecalX + LargeurUn, CInt(HauteurTableau / 2) - CInt(GPSTous(I + 1).ele * 10))
            End If
            ' One flag draws three lines, X, Y and Z, each in its own colour, in the same order
            ' the legend lists them.
            If S_GPSSticks = True Then
                LePen.Color = Color_GPSSticksX
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).GPSSticksX, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).GPSSticksX)
                LePen.Color = Color_GPSSticksY
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).GPSSticksY, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).GPSSticksY)
                LePen.Color = Color_GPSSticksZ
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).GPSSticksZ, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).GPSSticksZ)
            End If
            ' GroundSpeed and TargetDistance pass through CInt before the subtraction; CInt rounds
            ' halves to even, so 2.5 plots at 2.
            If S_GroundSpeed = True Then
                LePen.Color = Color_GroundSpeed
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - CInt(GPSTous(I).GroundSpeed), DecalX + LargeurUn, CInt(HauteurTableau / 2) - CInt(GPSTous(I + 1).GroundSpeed))
            End If
            If S_NickAngle = True Then
                LePen.Color = Color_NickAngle
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).NickAngle * 10, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).NickAngle * 10)
            End If
            If S_RCQuality = True Then
                LePen.Color = Color_RCQuality
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).RCQuality, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).RCQuality)
            End If
            If S_RCRSSI = True Then
                LePen.Color = Color_RCRSSI
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).RCRSSI, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).RCRSSI)
            End If
            If S_RCSticks = True Then
                LePen.Color = Color_RCSticksX
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).RCSticksX, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).RCSticksX)
                LePen.Color = Color_RCSticksY
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).RCSticksY, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).RCSticksY)
                LePen.Color = Color_RCSticksZ
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).RCSticksZ, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).RCSticksZ)
            End If
            If S_RollAngle = True Then
                LePen.Color = Color_RollAngle
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).RollAngle * 10, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).RollAngle * 10)
            End If
            If S_sat = True Then
                LePen.Color = Color_Sat
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).sat * 10, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).sat * 10)
            End If
            If S_TargetBearing = True Then
                LePen.Color = Color_TargetBearing
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).TargetBearing, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).TargetBearing)
            End If
            If S_TargetDistance = True Then
                LePen.Color = Color_TargetDistance
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - CInt(GPSTous(I).TargetDistance), DecalX + LargeurUn, CInt(HauteurTableau / 2) - CInt(GPSTous(I + 1).TargetDistance))
            End If
            If S_Variometer = True Then
                LePen.Color = Color_Variometer
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).Variometer, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).Variometer)
            End If
            If S_VerticalSpeed = True Then
                LePen.Color = Color_VerticalSpeed
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - GPSTous(I).VerticalSpeed, DecalX + LargeurUn, CInt(HauteurTableau / 2) - GPSTous(I + 1).VerticalSpeed)
            End If
            If S_Voltage = True Then
                LePen.Color = Color_Voltage
                LaGFX.DrawLine(LePen, DecalX, CInt(HauteurTableau / 2) - CInt(GPSTous(I).Voltage * 10), DecalX + LargeurUn, CInt(HauteurTableau / 2) - CInt(GPSTous(I + 1).Voltage * 10))
            End If

            ' Advance one point width; after the loop DecalX is the right end of the last segment.
            DecalX = DecalX + LargeurUn
        Next

        'enregistement de l'image.
        FichierImage = DestinationPath & "\" & GPS(0).time.Replace(":", "") & ".png"
        ' The file is named after the first point's time with colons removed, so 12:34:56 becomes
        ' 123456.png in DestinationPath, and two exports with the same start time use the same
        ' name. The Graphics is disposed before Save, so all drawing on the bitmap is complete.
        LaGFX.Dispose()
        ' Backslashes, including the one joined above, become the platform separator, so the path
        ' also works where the separator is a forward slash.
        ImTableau.Save(FichierImage.Replace("\", IO.Path.DirectorySeparatorChar), ImageFormat.Png)

    End Sub

    ''' <summary>
    ''' Builds ImLegende in two passes. A throwaway 100 by 100 bitmap only supplies a Graphics to
    ''' measure the whole legend text; the real bitmap is then sized from that measurement and the
    ''' logo. The labels measured here and the rows drawn below must name the same series, in the
    ''' same order, under the same flags, or the rows will overflow the bitmap or leave empty space.
    ''' </summary>
    Private Sub ImageLegende()
        If ImLegende IsNot Nothing Then
            ImLegende.Dispose()
        End If
        Dim LargeurImage As Integer = 100
        Dim HauteurImage As Integer = 100
        ImLegende = New Bitmap(LargeurImage, HauteurImage)
        Dim LaGFX As Graphics = Graphics.FromImage(ImLegende)
        Dim Ypos As Integer

        'Ajout d'un fond blanc
        DrawBrush.Color = Color.White
        LaGFX.FillRectangle(DrawBrush, 0, 0, ImLegende.Width, ImLegende.Height)

        ' The measured text mirrors the drawn rows: the title, an empty line, then one line per
        ' enabled series.
        Dim LeTexte As String = Trad("Legende")
        LeTexte = LeTexte & RetourLigne

        If S_Altimeter = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Altimetre")
        End If
        If S_Capacity = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Capacité")
        End If
        If S_Compass = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Bossole")
        End If
        If S_Course = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Course")
        End If
        If S_Current = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Courrant")
        End If
        If S_ele = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Elevation")
        End If
        If S_GPSSticks = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Joysticks GPS X")
            LeTexte = LeTexte & RetourLigne & Trad("Joysticks GPS Y")
            LeTexte = LeTexte & RetourLigne & Trad("Joysticks GPS Z")
        End If
        If S_GroundSpeed = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Vitesse Sol")
        End If
        If S_NickAngle = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Angle Tangage")
        End If
        If S_RCQuality = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Qualité RC")
        End If
        If S_RCRSSI = True Then
            LeTexte = LeTexte & RetourLigne & Trad("RCRSSI")
        End If
        If S_RCSticks = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Joysticks RC X")
            LeTexte = LeTexte & RetourLigne & Trad("Joysticks RC Y")
            LeTexte = LeTexte & RetourLigne & Trad("Joysticks RC Z")
        End If
        If S_RollAngle = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Angle Roulis")
        End If
        If S_sat = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Sat")
        End If
        If S_TargetBearing = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Axe Cible")
        End If
        If S_TargetDistance = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Distance Cible")
        End If
        If S_Variometer = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Vario (Pression)")
        End If
        If S_VerticalSpeed = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Vitesse Verticale")
        End If
        If S_Voltage = True Then
            LeTexte = LeTexte & RetourLigne & Trad("Voltage")
        End If

        'Calcul de la taille de tout le texte
        Dim Taille As SizeF = LaGFX.MeasureString(LeTexte, DrawFont2)
        ' Dispose this Graphics before the bitmap it draws on is replaced.
        LaGFX.Dispose()

        'La taille de limage
        LargeurImage = CInt(Taille.Width + 30)
        'Hauteur de l'image
        HauteurImage = CInt(Taille.Height + 20 + ImMKGPXExportLogo.Height + 5)

        ' The size is the text plus 30 pixels wide and the text plus 20, the logo height and 5
        ' tall, widened to the logo if needed. Example: 80 by 150 text and a 120 by 40 logo give a
        ' width of 110, raised to 120, and a height of 215.
        If LargeurImage < ImMKGPXExportLogo.Width Then LargeurImage = ImMKGPXExportLogo.Width

        ' Dispose the measuring bitmap before replacing it with the correctly sized one.
        If ImLegende IsNot Nothing Then
            ImLegende.Dispose()
        End If

        ImLegende = New Bitmap(LargeurImage, HauteurImage)
        LaGFX = Graphics.FromImage(ImLegende)

        'Ajout d'un fond blanc
        DrawBrush.Color = Color.White
        LaGFX.FillRectangle(DrawBrush, 0, 0, ImLegende.Width, ImLegende.Height)

        ' Two lines are measured so that half the height is one line pitch; that pitch is the step
        ' between rows below.
        LeTexte = "1 Ligne" & RetourLigne & "1 Ligne"
        'Calcul de la taille de tout le texte
        Taille = LaGFX.MeasureString(LeTexte, DrawFont2)


        ' Rows start 10 pixels down; the title and the spacer row use white, so their swatches
        ' vanish on the white background.
        Ypos = 10
        'Ajout du texte de la légende
        AddLegende(LaGFX, Trad("Legende"), Color.White, Ypos)
        Ypos = CInt(Ypos + Taille.Height / 2)
        ' An empty label only advances one row, separating the title from the series rows.
        AddLegende(LaGFX, "", Color.White, Ypos)
        Ypos = CInt(Ypos + Taille.Height / 2)

        If S_Altimeter = True Then
            AddLegende(LaGFX, Trad("Altimetre"), Color_Altimeter, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_Capacity = True Then
            AddLegende(LaGFX, Trad("Capacité"), Color_Capacity, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_Compass = True Then
            AddLegende(LaGFX, Trad("Bossole"), Color_Compass, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_Course = True Then
            AddLegende(LaGFX, Trad("Course"), Color_Course, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_Current = True Then
            AddLegende(LaGFX, Trad("Courrant"), Color_Current, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_ele = True Then
            AddLegende(LaGFX, Trad("Elevation"), Color_Ele, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_GPSSticks = True Then
            AddLegende(LaGFX, Trad("Joysticks GPS X"), Color_GPSSticksX, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
            AddLegende(LaGFX, Trad("Joysticks GPS Y"), Color_GPSSticksY, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
            AddLegende(LaGFX, Trad("Joysticks GPS Z"), Color_GPSSticksZ, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_GroundSpeed = True Then
            AddLegende(LaGFX, Trad("Vitesse Sol"), Color_GroundSpeed, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_NickAngle = True Then
            AddLegende(LaGFX, Trad("Angle Tangage"), Color_NickAngle, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_RCQuality = True Then
            AddLegende(LaGFX, Trad("Qualité RC"), Color_RCQuality, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_RCRSSI = True Then
            AddLegende(LaGFX, Trad("RCRSSI"), Color_RCRSSI, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_RCSticks = True Then
            AddLegende(LaGFX, Trad("Joysticks RC X"), Color_RCSticksX, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
            AddLegende(LaGFX, Trad("Joysticks RC Y"), Color_RCSticksY, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
            AddLegende(LaGFX, Trad("Joysticks RC Z"), Color_RCSticksZ, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_RollAngle = True Then
            AddLegende(LaGFX, Trad("Angle Roulis"), Color_RollAngle, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_sat = True Then
            AddLegende(LaGFX, Trad("Sat"), Color_Sat, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_TargetBearing = True Then
            AddLegende(LaGFX, Trad("Axe Cible"), Color_TargetBearing, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_TargetDistance = True Then
            AddLegende(LaGFX, Trad("Distance Cible"), Color_TargetDistance, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_Variometer = True Then
            AddLegende(LaGFX, Trad("Vario (Pression)"), Color_Variometer, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_VerticalSpeed = True Then
            AddLegende(LaGFX, Trad("Vitesse Verticale"), Color_VerticalSpeed, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If
        If S_Voltage = True Then
            AddLegende(LaGFX, Trad("Voltage"), Color_Voltage, Ypos)
            Ypos = CInt(Ypos + Taille.Height / 2)
        End If

        ' The logo is centred horizontally, 2 pixels above the bottom edge, in the space reserved
        ' when its height was added to the legend height.
        LaGFX.DrawImage(ImMKGPXExportLogo, CInt(ImLegende.Width / 2 - ImMKGPXExportLogo.Width / 2), HauteurImage - ImMKGPXExportLogo.Height - 2)

        LaGFX.Dispose()

    End Sub

    ''' <summary>
    ''' Draws one legend row centred on PosY: a swatch 4 pixels thick from x 5 to 15, then the text
    ''' from x 20, raised by half its height. It leaves the shared pen 4 pixels wide and recoloured,
    ''' so later drawing must set width and colour again.
    ''' </summary>
    Private Sub AddLegende(ByRef LeGFX As Graphics, ByVal LeTexte As String, ByVal Couleur As Color, ByVal PosY As Integer)
        ' The text is measured only so it can be centred vertically on the swatch.
        Dim Taille As SizeF = LeGFX.MeasureString(LeTexte, DrawFont2)
        LePen.Color = Couleur
        LePen.Width = 4
        LeGFX.DrawLine(LePen, 5, PosY, 15, PosY)
        DrawBrush.Color = Color.Black
        LeGFX.DrawString(LeTexte, DrawFont2, DrawBrush, 20, PosY - (Taille.Height / 2))

    End Sub

    'Dessin d'une image en ne prenant pas en compte le transparent
    Public Sub DrawImageT(ByVal Destination As Graphics, ByVal Image As Image, ByVal PosX As Integer, ByVal PosY As Integer, Optional ByVal Diviseur As Integer = 1, Optional ByVal CouleurT As Boolean = False)

        ' Draws Image at PosX, PosY, shrunk by the integer Diviseur, leaving out pixels of the key
        ' colour. The shared attributes object is re-keyed on every call before use.
        If CouleurT = True Then
            g_ImageAttribute.SetColorKey(Color.Transparent, Color.Transparent)
        Else
            g_ImageAttribute.SetColorKey(ColorTransparence, ColorTransparence)
        End If


        Dim Rect As Rectangle

        Rect.X = PosX
        Rect.Y = PosY
        ' Sizes use floating-point division, then CInt rounding to even: a 101-pixel image with
        ' Diviseur 2 becomes 50 pixels. A Diviseur of 0 gives an infinite quotient, and CInt
        ' throws here, outside the Try.
        Rect.Width = CInt(Image.Width / (Diviseur))   'Largeur de l'image a afficher
        Rect.Height = CInt(Image.Height / (Diviseur)) 'Hauteur de l'image a afficher

        ' Any exception from drawing is caught and ignored, so the caller gets no signal that a
        ' draw failed.
        Try
            ' The source rectangle is the whole image and the destination is the reduced
            ' rectangle, so GDI+ does the scaling here.
            Destination.DrawImage(Image, Rect, 0, 0, Image.Width, Image.Height, GraphicsUnit.Pixel, g_ImageAttribute)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Returns the largest plotted value over the enabled series, read from the precomputed maxima
    ''' in GPSPointMax with the same times-10 scaling as the drawing. MaybeMax starts at 0, so the
    ''' result is never negative and is 0 when no flag is set. Example: enabled Altimeter max 120
    ''' and Voltage max 12.6 give max(0, 120, 126) = 126, which ExportImage pads to 136.
    ''' </summary>
    Private Function FindMax() As Integer
        'MaybeMax = Fonctions pour vérifier si une valeur par rapport a sa valeur max
        Dim MaybeMax As Integer

        If S_Altimeter = True Then
            If MaybeMax < GPSPointMax.Altimeter Then MaybeMax = GPSPointMax.Altimeter
        End If
        If S_Capacity = True Then
            If MaybeMax < GPSPointMax.Capacity Then MaybeMax = GPSPointMax.Capacity
        End If
        If S_Compass = True Then
            If MaybeMax < GPSPointMax.Compass Then MaybeMax = GPSPointMax.Compass
        End If
        If S_Course = True Then
            If MaybeMax < GPSPointMax.Course Then MaybeMax = GPSPointMax.Course
        End If
        If S_Current = True Then
            ' The comparison uses the unrounded product but the stored value is rounded with CInt,
            ' the same way ExportImage rounds these points when plotting.
            If MaybeMax < GPSPointMax.Current * 10 Then MaybeMax = CInt(GPSPointMax.Current * 10)
        End If
        If S_ele = True Then
            If MaybeMax < GPSPointMax.ele * 10 Then MaybeMax = CInt(GPSPointMax.ele * 10)
        End If
        If S_GPSSticks = True Then
            If MaybeMax < GPSPointMax.GPSSticksX Then MaybeMax = GPSPointMax.GPSSticksX
            If MaybeMax < GPSPointMax.GPSSticksY Then MaybeMax = GPSPointMax.GPSSticksY
            If MaybeMax < GPSPointMax.GPSSticksZ Then MaybeMax = GPSPointMax.GPSSticksZ
        End If
        If S_GroundSpeed = True Then
            If MaybeMax < GPSPointMax.GroundSpeed Then MaybeMax = CInt(GPSPointMax.GroundSpeed)
        End If
        If S_NickAngle = True Then
            If MaybeMax < GPSPointMax.NickAngle * 10 Then MaybeMax = GPSPointMax.NickAngle * 10
        End If
        If S_RCQuality = True Then
            If MaybeMax < GPSPointMax.RCQuality Then MaybeMax = GPSPointMax.RCQuality
        End If
        If S_RCRSSI = True Then
            If MaybeMax < GPSPointMax.RCRSSI Then MaybeMax = GPSPointMax.RCRSSI
        End If
        If S_RCSticks = True Then
            If MaybeMax < GPSPointMax.RCSticksX Then MaybeMax = GPSPointMax.RCSticksX
            If MaybeMax < GPSPointMax.RCSticksY Then MaybeMax = GPSPointMax.RCSticksY
            If MaybeMax < GPSPointMax.RCSticksZ Then MaybeMax = GPSPointMax.RCSticksZ
        End If
        If S_RollAngle = True Then
            If MaybeMax < GPSPointMax.RollAngle * 10 Then MaybeMax = GPSPointMax.RollAngle * 10
        End If
        If S_sat = True Then
            If MaybeMax < GPSPointMax.sat * 10 Then MaybeMax = GPSPointMax.sat * 10
        End If
        If S_TargetBearing = True Then
            If MaybeMax < GPSPointMax.TargetBearing Then MaybeMax = GPSPointMax.TargetBearing
        End If
        If S_TargetDistance = True Then
            If MaybeMax < GPSPointMax.TargetDistance Then MaybeMax = CInt(GPSPointMax.TargetDistance)
        End If
        If S_Variometer = True Then
            If MaybeMax < GPSPointMax.Variometer Then MaybeMax = GPSPointMax.Variometer
        End If
        If S_VerticalSpeed = True Then
            If MaybeMax < GPSPointMax.VerticalSpeed Then MaybeMax = GPSPointMax.VerticalSpeed
        End If
        If S_Voltage = True Then
            If MaybeMax < GPSPointMax.Voltage * 10 Then MaybeMax = CInt(GPSPointMax.Voltage * 10)
        End If

        FindMax = MaybeMax

    End Function

    ''' <summary>
    ''' Mirrors FindMax over GPSPointMin: MaybeMin starts at 0, so the result is never positive.
    ''' Example: enabled Altimeter min -35 and Variometer min -60 give -60, which ExportImage pads
    ''' to -70; with a yMax of 136, the larger side wins and the height becomes 272.
    ''' </summary>
    Private Function FindMin() As Integer
        'MaybeMin = Fonctions pour vérifier si une valeur par rapport a sa valeur min
        Dim MaybeMin As Integer

        If S_Altimeter = True Then
            If MaybeMin > GPSPointMin.Altimeter Then MaybeMin = GPSPointMin.Altimeter
        End If
        If S_Capacity = True Then
            If MaybeMin > GPSPointMin.Capacity Then MaybeMin = GPSPointMin.Capacity
        End If
        If S_Compass = True Then
            If MaybeMin > GPSPointMin.Compass Then MaybeMin = GPSPointMin.Compass
        End If
        If S_Course = True Then
            If MaybeMin > GPSPointMin.Course Then MaybeMin = GPSPointMin.Course
        End If
        If S_Current = True Then
            ' As in FindMax, the comparison uses the raw product and the stored value is rounded
            ' with CInt, matching the rounding used when these points are plotted.
            If MaybeMin > GPSPointMin.Current * 10 Then MaybeMin = CInt(GPSPointMin.Current * 10)
        End If
        If S_ele = True Then
            If MaybeMin > GPSPointMin.ele * 10 Then MaybeMin = CInt(GPSPointMin.ele * 10)
        End If
        If S_GPSSticks = True Then
            If MaybeMin > GPSPointMin.GPSSticksX Then MaybeMin = GPSPointMin.GPSSticksX
            If MaybeMin > GPSPointMin.GPSSticksY Then MaybeMin = GPSPointMin.GPSSticksY
            If MaybeMin > GPSPointMin.GPSSticksZ Then MaybeMin = GPSPointMin.GPSSticksZ
        End If
        If S_GroundSpeed = True Then
            If MaybeMin > GPSPointMin.GroundSpeed Then MaybeMin = CInt(GPSPointMin.GroundSpeed)
        End If
        If S_NickAngle = True Then
            If MaybeMin > GPSPointMin.NickAngle * 10 Then MaybeMin = GPSPointMin.NickAngle * 10
        End If
        If S_RCQuality = True Then
            If MaybeMin > GPSPointMin.RCQuality Then MaybeMin = GPSPointMin.RCQuality
        End If
        If S_RCRSSI = True Then
            If MaybeMin > GPSPointMin.RCRSSI Then MaybeMin = GPSPointMin.RCRSSI
        End If
        If S_RCSticks = True Then
            If MaybeMin > GPSPointMin.RCSticksX Then MaybeMin = GPSPointMin.RCSticksX
            If MaybeMin > GPSPointMin.RCSticksY Then MaybeMin = GPSPointMin.RCSticksY
            If MaybeMin > GPSPointMin.RCSticksZ Then MaybeMin = GPSPointMin.RCSticksZ
        End If
        If S_RollAngle = True Then
            If MaybeMin > GPSPointMin.RollAngle * 10 Then MaybeMin = GPSPointMin.RollAngle * 10
        End If
        If S_sat = True Then
            If MaybeMin > GPSPointMin.sat * 10 Then MaybeMin = GPSPointMin.sat * 10
        End If
        If S_TargetBearing = True Then
            If MaybeMin > GPSPointMin.TargetBearing Then MaybeMin = GPSPointMin.TargetBearing
        End If
        If S_TargetDistance = True Then
            If MaybeMin > GPSPointMin.TargetDistance Then MaybeMin = CInt(GPSPointMin.TargetDistance)
        End If
        If S_Variometer = True Then
            If MaybeMin > GPSPointMin.Variometer Then MaybeMin = GPSPointMin.Variometer
        End If
        If S_VerticalSpeed = True Then
            If MaybeMin > GPSPointMin.VerticalSpeed Then MaybeMin = GPSPointMin.VerticalSpeed
        End If
        If S_Voltage = True Then
            If MaybeMin > GPSPointMin.Voltage * 10 Then MaybeMin = CInt(GPSPointMin.Voltage * 10)
        End If

        FindMin = MaybeMin

    End Function

End Module
