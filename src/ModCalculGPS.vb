''' <summary>
''' Spherical geometry between two latitude/longitude pairs given in degrees. CalcDistance returns
''' the great-circle distance from the spherical law of cosines, using an earth radius picked by the
''' unit code. Heading returns a compass bearing from the first point to the second on a flat
''' approximation, in which longitude differences are shrunk by the cosine of the mean latitude.
''' Both move latitudes above 90 down by 180 before use.
''' </summary>
Module ModCalculGPS


    Private DEG2RAD As Double = 0.017453292519943295
    Private RAD2DEG As Double = 57.29577951308232

    Public Function CalcDistance(ByVal lat1 As Double, ByVal lon1 As Double, ByVal lat2 As Double, ByVal lon2 As Double, ByVal units As Integer) As Double
        ' units passed in could be 0, 1, or 2 for miles, km, and nm

        Dim lat1Rad As Double
        Dim lat2Rad As Double
        Dim difflat As Double
        Dim difflong As Double
        Dim distance As Double

        Dim RAD(3) As Double
        RAD(0) = 3958.754 ' radius of earth in miles
        RAD(1) = 6370.997 ' radius of earth in km
        RAD(2) = 3437.865 ' radius of earth in nm

        ' Unit codes outside 0 to 2 fall back to kilometres. A latitude of 100 becomes -80.
        If units < 0 Or units > 2 Then units = 1
        If lat1 > 90 Then lat1 = lat1 - 180
        If lat2 > 90 Then lat2 = lat2 - 180

        lat1Rad = lat1 * DEG2RAD
        lat2Rad = lat2 * DEG2RAD

        difflong = Math.Abs(lon1 - lon2) * DEG2RAD
        ' For identical points rounding can leave this a hair above 1, so it is kept at 1 at most
        ' for Math.Acos, which would return NaN.
        difflat = Math.Min(1, (Math.Sin(lat1Rad) * Math.Sin(lat2Rad) + (Math.Cos(lat1Rad) * Math.Cos(lat2Rad) * Math.Cos(difflong))))

        difflat = Math.Acos(difflat) * RAD2DEG
        ' The Acos angle goes to degrees and straight back to radians, so the result is the
        ' central angle times the radius. Two points one degree apart on a meridian give about
        ' 111.19 with units 1.
        distance = difflat * Math.PI * RAD(units) / 180
        Return distance
    End Function

    Public Function Heading(ByVal lat1 As Double, ByVal lon1 As Double, ByVal lat2 As Double, ByVal lon2 As Double) As Double

        Dim lat1Rad As Double
        Dim lat2Rad As Double
        Dim difflat As Double
        Dim difflong As Double
        Dim distance As Double
        Dim angle As Double
        Dim difflat2 As Double
        Dim difflong2 As Double
        Dim AVGlat As Double
        Dim RAD(3) As Double
        Dim units As Integer
        RAD(0) = 3958.754 ' radius of earth in miles
        RAD(1) = 6370.997 ' radius of earth in km
        RAD(2) = 3437.865 ' radius of earth in nm

        units = 2
        If lat1 > 90 Then lat1 = lat1 - 180
        If lat2 > 90 Then lat2 = lat2 - 180

        lat1Rad = lat1 * DEG2RAD
        lat2Rad = lat2 * DEG2RAD

        difflong = Math.Abs(lon1 - lon2) * DEG2RAD
        difflat = (Math.Sin(lat1Rad) * Math.Sin(lat2Rad) + (Math.Cos(lat1Rad) * Math.Cos(lat2Rad) * Math.Cos(difflong)))

        difflat = Math.Acos(difflat) * RAD2DEG
        distance = difflat * Math.PI * RAD(units) / 180

        difflong2 = Math.Abs(lon1 - lon2) * DEG2RAD
        difflat2 = Math.Abs(lat1 - lat2) * DEG2RAD
        AVGlat = 0.5 * Math.Abs(lat1 + lat2) * DEG2RAD
        ' East-west difference scaled to the mean latitude, so at 60 degrees one degree of
        ' longitude counts as half a degree.
        difflong = difflong2 * Math.Cos(AVGlat)

        'Determine Heading function
        If difflat2 = 0 Then
            ' When the latitudes are equal the ratio is skipped to avoid dividing by zero, and the
            ' branches below return 90, 270 or 0 directly.
            angle = Math.Atan(0) * RAD2DEG
        Else
            angle = Math.Atan((difflong) / (difflat2)) * RAD2DEG
        End If
        ' Maps the acute angle to a 0-360 bearing by quadrant, with 0 north and 90 east. From
        ' (0,0) to (1,1) the angle is about 45 and is returned as is. From (1,0) to (0,1) the
        ' result is 180 minus that angle, about 135.
        If (lon1 - lon2) < 0 Then
            If (lat1 - lat2) < 0 Then
                Heading = angle

            End If
            If (lat1 - lat2) > 0 Then
                Heading = 180 - angle

            End If
            If (lat1 - lat2) = 0 Then
                Heading = 90

            End If
        End If
        If (lon1 - lon2) > 0 Then
            If (lat1 - lat2) < 0 Then
                Heading = 360 - angle

            End If
            If (lat1 - lat2) > 0 Then
                Heading = 180 + angle

            End If
            If (lat1 - lat2) = 0 Then
                Heading = 270

            End If
        End If

        If (lon1 - lon2) = 0 Then
            If (lat1 - lat2) < 0 Then
                Heading = 0

            End If
            If (lat1 - lat2) > 0 Then
                Heading = 180

            End If
            If (lat1 - lat2) = 0 Then
                ' Identical points give a bearing of 0.
                Heading = 0

            End If

        End If
        Return Heading
    End Function

End Module
