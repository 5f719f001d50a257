' Turns a place description into coordinates, and coordinates back into a place name. FindGPS
' takes the first Geocode from GetDirections, writes its latitude and longitude to the caller and
' its name to the shared NomAdresseGPS, and records the position in LatiTempo and LongiTempo.
' DonneNomGPS formats coordinates as text and runs the same lookup, skipping it when they equal
' the recorded ones. MemoryToString reads a stream into text as code page 1252.
Imports System.IO
Imports System.Text
Partial Module ModFindGPS


    ' -85.05112878 to 85.05112878
    Private Adresse As String, LatiTempo As Double, LongiTempo As Double

    Public Const MinLatitude As Double = -85.05112878
    Public Const MaxLatitude As Double = 85.05112878
    Public Const MinLongitude As Double = -180
    Public Const MaxLongitude As Double = 180

    ''' <summary>
    ''' Every failure leaves 0, 0 and an empty name. An empty result fails silently. An exception,
    ''' or an out-of-range position, also shows a message unless DemandeNom is True, and in that
    ''' case out-of-range values are kept as found.
    ''' </summary>
    Sub FindGPS(ByVal Adresse As String, ByRef Lati As Double, ByRef Longi As Double, Optional ByVal DemandeNom As Boolean = False)
        Try
            Dim CollectionGeo As ModFindGPS.Geocode()

            CollectionGeo = GetDirections(Adresse, Adresse)
            If CollectionGeo.Count > 0 Then
                Lati = CollectionGeo(0).Latitude
                Longi = CollectionGeo(0).Longitude
                NomAdresseGPS = CollectionGeo(0).NomAdresseGPS

                ' Recorded before the range check, so the cache keeps the found position even when
                ' the caller's values are then zeroed.
                LatiTempo = Lati
                LongiTempo = Longi
                If DemandeNom = False Then
                    If Lati > MaxLatitude Or Lati < MinLatitude Or Longi > MaxLongitude Or Longi < MinLongitude Then
                        Lati = 0
                        Longi = 0
                        NomAdresseGPS = ""
                        MsgBox(Trad("Adresse Introuvable") & " !", MsgBoxStyle.Exclamation)
                    End If
                End If
            Else
                Lati = 0
                Longi = 0
                NomAdresseGPS = ""
                Exit Sub
            End If
        Catch ex As Exception
            Lati = 0
            Longi = 0
            NomAdresseGPS = ""
            If DemandeNom = False Then
                MsgBox(Trad("Adresse Introuvable") & " !", MsgBoxStyle.Exclamation)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Coordinates are formatted with up to six decimals, and a decimal comma is replaced by a dot,
    ''' so 48.85 and 2.35 become "48.85 , 2.35". FindGPS receives LatiTempo and LongiTempo by
    ''' reference and overwrites them.
    ''' </summary>
    Function DonneNomGPS(ByVal LatiASK As Double, ByVal LongiASK As Double) As String
        If LatiASK <> LatiTempo Or LongiASK <> LongiTempo Then
            Adresse = Format(LatiASK, "0.######").Replace(",", ".") & " , " & Format(LongiASK, "0.######").Replace(",", ".")
            FindGPS(Adresse, LatiTempo, LongiTempo, True)
        End If
        ' Without a new lookup this returns whatever name the latest FindGPS call left.
        Return NomAdresseGPS
    End Function

    ' Represents a geocode
    Public Structure Geocode

        Public Shared ReadOnly Null As New Geocode()

        Private myLatitude As Double
        Public Property Latitude() As Double
            Get
                Return Me.myLatitude
            End Get
            Set(ByVal value As Double)
                Me.myLatitude = value
            End Set
        End Property
        Public NomAdresseGPS As String
        Private myLongitude As Double
        Public Property Longitude() As Double
            Get
                Return Me.myLongitude
            End Get
            Set(ByVal value As Double)
                Me.myLongitude = value
            End Set
        End Property

        Public Sub New(ByVal latitude As Double, ByVal longitude As Double)
            Me.myLatitude = latitude
            Me.myLongitude = longitude
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("{0}, {1}", Me.myLatitude, Me.myLongitude)
        End Function

        ''' <summary>
        ''' Equality compares only the two coordinates, exactly, and ignores NomAdresseGPS.
        ''' </summary>
        Public Shared Operator =(ByVal left As Geocode, ByVal right As Geocode) As Boolean
            If left.myLongitude <> right.myLongitude OrElse left.myLatitude <> right.myLatitude Then
                Return False
            End If

            Return True
        End Operator

        Public Shared Operator <>(ByVal left As Geocode, ByVal right As Geocode) As Boolean
            If left.myLongitude = right.myLongitude AndAlso left.myLatitude = right.myLatitude Then
                Return False
            End If

            Return True
        End Operator

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            ' An argument that is not a Geocode makes DirectCast throw InvalidCastException.
            Dim geo As Geocode = DirectCast(obj, Geocode)
            Return Me = geo
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Equal coordinates give equal sums, which keeps the hash consistent with the equality
            ' operators.
            Return Me.myLatitude.GetHashCode() + Me.myLongitude.GetHashCode()
        End Function
    End Structure

    ''' <summary>
    ''' Skips the first byte and reads the rest in chunks of at most 16384 characters. Code page
    ''' 1252 maps one byte to one character, so a 40000-byte stream is read as 16384, 16384 and 7231
    ''' characters.
    ''' </summary>
    Private Function MemoryToString(ByVal memory As System.IO.MemoryStream) As String
        Dim buffer As StringBuilder           ' holds the ascii data
        Dim encoder As Encoding = Encoding.GetEncoding(1252)
        memory.Seek(1, SeekOrigin.Begin)
        Dim size As Integer                   ' how much memory to use as a buffer (16K)
        Dim n As Integer                      ' how much data we just read

        ' read the data 16K at a time and append to the text buffer
        Dim reader As New StreamReader(memory, encoder)
        buffer = New StringBuilder
        size = 16384        ' read 16K at a time

        n = 1
        Do While n < reader.BaseStream.Length

            ' read some data into a character buffer; convert the
            ' buffer to a string; and append the string to the
            ' text buffer.

            ' make a buffer
            Dim count As Integer = If(n + size < CInt(reader.BaseStream.Length), size, CInt(reader.BaseStream.Length) - n)
            Dim current(0 To count - 1) As Char

            ' read it
            Dim nRead As Integer = reader.Read(current, 0, count)

            ' append to current text
            buffer.Append(current)

            ' mark where we are in the file
            n = n + nRead
        Loop

        Return buffer.ToString

    End Function


End Module
