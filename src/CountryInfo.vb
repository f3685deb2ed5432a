''' <summary>
''' Holds one country's name, continent, prefixes and coordinates, all set at once by the
''' constructor.
''' </summary>
Public Class CountryInfo
    Public Property Country As String
    Public Property Continent As String
    Public Property Prefixes As List(Of String) ' Multiple prefixes per country
    Public Property Latitude As Double
    Public Property Longitude As Double

    Public Sub New(country As String, continent As String, prefixes As List(Of String), latitude As Double, longitude As Double)
        Me.Country = country
        Me.Continent = continent
        ' Keeps the caller's list reference, so later changes to that list appear here.
        Me.Prefixes = prefixes
        Me.Latitude = latitude
        Me.Longitude = longitude
    End Sub
End Class
