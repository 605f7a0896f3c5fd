' Stand-in for GMap.NET, which is not to be had here (and tile servers cannot be reached): the provider type
' that the program keeps as the chosen map source.
Namespace GMap.NET.MapProviders
    Public MustInherit Class GMapProvider
        Public MustOverride ReadOnly Property Name As String
    End Class
End Namespace
