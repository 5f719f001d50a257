Imports System.IO
Imports System.Net
Imports System.Xml
Partial Module ModFindGPS

    ''' <summary>
    ''' Asks the Google Maps directions service for the route between the two places, in XML, and
    ''' returns one Geocode per leg, placed at the start of the leg. A reply without a leg gives an
    ''' empty array; a failed request throws to the caller.
    ''' </summary>
    Public Function GetDirections(ByVal Depart As String, ByVal Arrivee As String) As Geocode()
        Dim Url As String = "http://maps.googleapis.com/maps/api/directions/xml?origin=" & Uri.EscapeDataString(Depart) & _
                            "&destination=" & Uri.EscapeDataString(Arrivee) & "&sensor=false"
        Dim Requete As WebRequest = WebRequest.Create(Url)
        Requete.Timeout = TimeOutWeb
        If ProxyUse Then Requete.Proxy = InfoProxy()

        Dim Memoire As New MemoryStream
        Using Reponse As WebResponse = Requete.GetResponse()
            Reponse.GetResponseStream().CopyTo(Memoire)
        End Using

        ' MemoryToString starts at the second byte, so the "<" that opens the XML reply is put back.
        Dim Doc As New XmlDocument
        Doc.LoadXml("<" & MemoryToString(Memoire))

        Dim Resultat As New List(Of Geocode)
        For Each Leg As XmlNode In Doc.SelectNodes("/DirectionsResponse/route/leg")
            Dim Geo As New Geocode(CDbl2(Leg.SelectSingleNode("start_location/lat").InnerText), CDbl2(Leg.SelectSingleNode("start_location/lng").InnerText))
            Geo.NomAdresseGPS = Leg.SelectSingleNode("start_address").InnerText
            Resultat.Add(Geo)
        Next
        Return Resultat.ToArray
    End Function

End Module
