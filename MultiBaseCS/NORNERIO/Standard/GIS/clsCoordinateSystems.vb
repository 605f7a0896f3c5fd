Namespace NORNERIO.Standard.GIS
    ''' <summary>The coordinate reference systems the program knows, by EPSG code.</summary>
    Public Class clsCoordinateSystems
        ''' <summary>
        ''' Each value is the EPSG code itself, so a member converts directly to the integer that
        ''' GetName, FromEPSG and the projection code expect. UNBEKANNT is 0, which no known system
        ''' uses.
        ''' </summary>
        Public Enum eKnownEPSGSystems As Integer
            UNBEKANNT = 0
            ETRS89_LAEA = 3035
            WGS84_Pseudo_Mercator = 3857
            ETRS89 = 4258
            WGS84 = 4326
            ETRS89_UTM32N = 25832
            ETRS89_UTM33N = 25833
            DHDN_GK2 = 31466
            DHDN_GK3 = 31467
            DHDN_GK4 = 31468
        End Enum

        ''' <summary>
        ''' The integer is matched against the enum members, and each known code gets a fixed
        ''' display label ending in its EPSG code.
        ''' </summary>
        Public Function GetName(EPSG As Integer) As String
            Select Case EPSG
                Case eKnownEPSGSystems.ETRS89_LAEA : Return "ETRS89 / LAEA Europe (EPSG:3035)"
                Case eKnownEPSGSystems.WGS84_Pseudo_Mercator : Return "WGS 84 / Pseudo-Mercator (EPSG:3857)"
                Case eKnownEPSGSystems.ETRS89 : Return "ETRS89 geographisch (EPSG:4258)"
                Case eKnownEPSGSystems.WGS84 : Return "WGS 84 geographisch (EPSG:4326)"
                Case eKnownEPSGSystems.ETRS89_UTM32N : Return "ETRS89 / UTM Zone 32N (EPSG:25832)"
                Case eKnownEPSGSystems.ETRS89_UTM33N : Return "ETRS89 / UTM Zone 33N (EPSG:25833)"
                Case eKnownEPSGSystems.DHDN_GK2 : Return "DHDN / Gauß-Krüger Zone 2 (EPSG:31466)"
                Case eKnownEPSGSystems.DHDN_GK3 : Return "DHDN / Gauß-Krüger Zone 3 (EPSG:31467)"
                Case eKnownEPSGSystems.DHDN_GK4 : Return "DHDN / Gauß-Krüger Zone 4 (EPSG:31468)"
            End Select
            ' A code with no case gets a generic label. This includes 0, since UNBEKANNT has no
            ' case. For example, 2056 yields "Unbekannt (EPSG:2056)".
            Return "Unbekannt (EPSG:" & EPSG & ")"
        End Function
    End Class
End Namespace

Namespace NORNERIO.Standard.GIS
    ''' <summary>One coordinate reference system; Name stays blank for a code the program does not know.</summary>
    Public Class clsCoordinateSystem
        Public Property EPSG As Integer
        Public Property Name As String = ""

        Public Sub FromEPSG(EPSG As Integer)
            Me.EPSG = EPSG
            ' Name is filled only when the code is an enum member and is not 0. So 0 and unknown
            ' codes leave it blank, even though GetName would still give them a label.
            Name = If([Enum].IsDefined(GetType(clsCoordinateSystems.eKnownEPSGSystems), EPSG) AndAlso EPSG <> 0, New clsCoordinateSystems().GetName(EPSG), "")
        End Sub
    End Class
End Namespace
