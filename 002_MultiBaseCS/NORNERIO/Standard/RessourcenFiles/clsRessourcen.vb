Namespace NORNERIO.Standard.RessourcenFiles
    Public Enum eIcons16
        Leeseportal
        Dokumentenbroschüren
        Datenbank
        Werkzeug
        Blatt
        Eingabe
        Schlüssel__2_
        WWWZugriff
        Hilfe
    End Enum

    Public Enum eIcons32
        Plus
        Papierstapel
        crystal_clear_app_database
        SortierenNachNummer
        GeschuetzteDatenbank
        Netzwerk_Datenserver
        Zwei_Files_An_Datenserver_Verbunden
        OrdnerBehebung
        Bücher
    End Enum

    ''' <summary>
    ''' The program's icons. The image files are not part of the sources; each icon is a blank
    ''' placeholder of its size.
    ''' </summary>
    Public Class clsRessourcen
        Public Function GetImage(icon As eIcons16) As Image
            Return New Bitmap(16, 16)
        End Function

        Public Function GetImage(icon As eIcons32) As Image
            Return New Bitmap(32, 32)
        End Function
    End Class
End Namespace
