Imports ProjNet.CoordinateSystems
Imports ProjNet.CoordinateSystems.Transformations

Namespace NORNERIO.Standard.GIS
    ''' <summary>Converts coordinates between the coordinate systems of clsCoordinateSystems (ProjNET).</summary>
    Public Class clsProjection
        ''' <summary>
        ''' The GRS 1980 ellipsoid is given as its semi-major axis in metres and its inverse
        ''' flattening, and is spliced into the ETRS89 WKT.
        ''' </summary>
        Private Const cGRS80 As String = "SPHEROID[""GRS 1980"",6378137,298.257222101]"
        ''' <summary>
        ''' The seven zero TOWGS84 parameters tell ProjNet there is no datum shift between ETRS89
        ''' and WGS 84.
        ''' </summary>
        Private Const cETRS89 As String = "GEOGCS[""ETRS89"",DATUM[""ETRS89""," & cGRS80 & ",TOWGS84[0,0,0,0,0,0,0]],PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433]]"
        ''' <summary>
        ''' DHDN lies on the Bessel 1841 ellipsoid. Its TOWGS84 block is the seven-parameter shift
        ''' that ProjNet applies when converting to or from WGS 84-based systems.
        ''' </summary>
        Private Const cDHDN As String = "GEOGCS[""DHDN"",DATUM[""Deutsches_Hauptdreiecksnetz"",SPHEROID[""Bessel 1841"",6377397.155,299.1528128],TOWGS84[598.1,73.7,418.2,0.202,0.045,-2.455,6.7]],PRIMEM[""Greenwich"",0],UNIT[""degree"",0.0174532925199433]]"

        ''' <summary>
        ''' This builds Transverse Mercator WKT around a geographic WKT. The numbers are formatted
        ''' with the invariant culture so that a German locale cannot write a decimal comma;
        ''' "0,9996" in place of 0.9996 would break the WKT.
        ''' </summary>
        Private Shared Function TransverseMercator(Name As String, GeogCS As String, CentralMeridian As Double, Scale As Double, FalseEasting As Double) As String
            Return "PROJCS[""" & Name & """," & GeogCS & ",PROJECTION[""Transverse_Mercator""],PARAMETER[""latitude_of_origin"",0],PARAMETER[""central_meridian""," &
                   CentralMeridian.ToString(Globalization.CultureInfo.InvariantCulture) & "],PARAMETER[""scale_factor""," & Scale.ToString(Globalization.CultureInfo.InvariantCulture) &
                   "],PARAMETER[""false_easting""," & FalseEasting.ToString(Globalization.CultureInfo.InvariantCulture) & "],PARAMETER[""false_northing"",0],UNIT[""metre"",1]]"
        End Function

        ''' <summary>The coordinate system of an EPSG code, or Nothing where it is not known.</summary>
        Private Shared Function CoordinateSystem(EPSG As Integer) As CoordinateSystem
            ' A new factory is made on every call, so each call parses the WKT again and returns a
            ' fresh object. WGS 84 and Web Mercator are the exceptions, because they come from
            ' ProjNet's predefined instances.
            Dim factory As New CoordinateSystemFactory
            Select Case EPSG
                Case clsCoordinateSystems.eKnownEPSGSystems.WGS84 : Return GeographicCoordinateSystem.WGS84
                Case clsCoordinateSystems.eKnownEPSGSystems.WGS84_Pseudo_Mercator : Return ProjectedCoordinateSystem.WebMercator
                Case clsCoordinateSystems.eKnownEPSGSystems.ETRS89 : Return factory.CreateFromWkt(cETRS89)
                ' Both UTM zones use a scale of 0.9996 and a false easting of 500 000 m. Only the
                ' central meridian differs: 9° for zone 32 and 15° for zone 33.
                Case clsCoordinateSystems.eKnownEPSGSystems.ETRS89_UTM32N : Return factory.CreateFromWkt(TransverseMercator("ETRS89 / UTM zone 32N", cETRS89, 9, 0.9996, 500000))
                Case clsCoordinateSystems.eKnownEPSGSystems.ETRS89_UTM33N : Return factory.CreateFromWkt(TransverseMercator("ETRS89 / UTM zone 33N", cETRS89, 15, 0.9996, 500000))
                ' Gauss-Krüger zone n has a central meridian of 3·n degrees, a scale of 1 and a
                ' false easting of n·1 000 000 + 500 000 m. For example, zone 3 has 9° and 3 500
                ' 000.
                Case clsCoordinateSystems.eKnownEPSGSystems.DHDN_GK2 : Return factory.CreateFromWkt(TransverseMercator("DHDN / GK zone 2", cDHDN, 6, 1, 2500000))
                Case clsCoordinateSystems.eKnownEPSGSystems.DHDN_GK3 : Return factory.CreateFromWkt(TransverseMercator("DHDN / GK zone 3", cDHDN, 9, 1, 3500000))
                Case clsCoordinateSystems.eKnownEPSGSystems.DHDN_GK4 : Return factory.CreateFromWkt(TransverseMercator("DHDN / GK zone 4", cDHDN, 12, 1, 4500000))
                Case clsCoordinateSystems.eKnownEPSGSystems.ETRS89_LAEA
                    ' LAEA Europe is centred at 52° N, 10° E, with a false easting of 4 321 000 m
                    ' and a false northing of 3 210 000 m.
                    Return factory.CreateFromWkt("PROJCS[""ETRS89 / LAEA Europe""," & cETRS89 & ",PROJECTION[""Lambert_Azimuthal_Equal_Area""],PARAMETER[""latitude_of_center"",52]," &
                                                 "PARAMETER[""longitude_of_center"",10],PARAMETER[""false_easting"",4321000],PARAMETER[""false_northing"",3210000],UNIT[""metre"",1]]")
            End Select
            ' Codes outside the cases, including 0, return Nothing, and Transformation passes that
            ' on.
            Return Nothing
        End Function

        ''' <summary>
        ''' Both systems are rebuilt on every call. If either code is unknown, the result is Nothing
        ''' rather than an exception, and both projection methods turn that into False.
        ''' </summary>
        Public Shared Function Transformation(FromEPSG As Integer, ToEPSG As Integer) As ICoordinateTransformation
            Dim source As CoordinateSystem = CoordinateSystem(FromEPSG)
            Dim target As CoordinateSystem = CoordinateSystem(ToEPSG)
            If source Is Nothing OrElse target Is Nothing Then Return Nothing
            Return New CoordinateTransformationFactory().CreateFromCoordinateSystems(source, target)
        End Function

        ''' <summary>
        ''' Converts a point in place: to whole metres in a projected system, to 8 decimals in degrees. False
        ''' where either system is unknown or the conversion fails.
        ''' </summary>
        Public Function ProjectPoint(ByRef X As Double, ByRef Y As Double, FromEPSG As Integer, ToEPSG As Integer) As Boolean
            Try
                Dim transform As ICoordinateTransformation = Transformation(FromEPSG, ToEPSG)
                If transform Is Nothing Then Return False
                ' X and Y travel as one two-element array. For a geographic system ProjNet takes
                ' and returns longitude first and latitude second.
                Dim result As Double() = transform.MathTransform.Transform(New Double() {X, Y})
                ' The precision follows the target system: 8 decimals for degrees, whole metres
                ' for projected systems. For example, 3512345.678 becomes 3512346. Exact halves
                ' round to even, so 2.5 becomes 2.
                Dim digits As Integer = If(TypeOf transform.TargetCS Is GeographicCoordinateSystem, 8, 0)
                X = Math.Round(result(0), digits)
                Y = Math.Round(result(1), digits)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>Converts every coordinate of a geometry in place.</summary>
        Public Function ProjectGeometry(ByRef Geometry As NetTopologySuite.Geometries.Geometry, FromEPSG As Integer, ToEPSG As Integer) As Boolean
            ' Unlike ProjectPoint, this method has no Try, so a failing transform throws to the
            ' caller. The coordinates are also not rounded.
            Dim transform As ICoordinateTransformation = Transformation(FromEPSG, ToEPSG)
            If transform Is Nothing OrElse Geometry Is Nothing Then Return False
            ' The deep copy is transformed and then replaces the caller's reference. Other
            ' references to the original geometry keep its old coordinates.
            Geometry = Geometry.Copy()
            ' Only X and Y are sent through the transform; any Z value stays as it was.
            For Each c As NetTopologySuite.Geometries.Coordinate In Geometry.Coordinates
                Dim result As Double() = transform.MathTransform.Transform(New Double() {c.X, c.Y})
                c.X = result(0)
                c.Y = result(1)
            Next
            ' This tells NTS to drop cached values such as the envelope, which would otherwise
            ' still hold the extent from before the transformation.
            Geometry.GeometryChanged()
            Return True
        End Function
    End Class

    ''' <summary>One cell of a map grid: its name and its outline.</summary>
    Public Class clsRasterItem
        Public Property Name As String = ""
        ''' <summary>
        ''' The polygon is a closed rectangle in the units of the extent it was built from: degrees
        ''' for TK25 sheets and EPSG:3035 metres for LAEA cells.
        ''' </summary>
        Public Property Polygon As NetTopologySuite.Geometries.Geometry
    End Class

    ''' <summary>
    ''' The two map grids: TK25 sheets (10' of longitude by 6' of latitude, rows counted from 55°54' N, columns
    ''' from 5°50' E; number = row * 100 + column) and the 1-km cells of the ETRS89-LAEA grid (EPSG:3035; number
    ''' "1" &amp; kilometres east &amp; kilometres north).
    ''' </summary>
    Public Class clsRasterFunctions
        Private Const cTK25Top As Double = 55.9
        Private Const cTK25Left As Double = 35 / 6
        Private Const cTK25Height As Double = 0.1
        Private Const cTK25Width As Double = 1 / 6

        Public Shared Function GetTK25Num(X As Double, Y As Double) As Integer
            ' Rows count down from the top edge and columns right from the left edge, both
            ' starting at 1. Rounding to 9 decimals before Floor absorbs floating-point error: for
            ' Y = 51.0, (55.9 − 51)/0.1 comes out as 48.999…, which would fall to row 49 instead
            ' of 50. For X = 9.0 the column is floor(19) + 1 = 20, giving 5020.
            Dim row As Integer = CInt(Math.Floor(Math.Round((cTK25Top - Y) / cTK25Height, 9))) + 1
            Dim column As Integer = CInt(Math.Floor(Math.Round((X - cTK25Left) / cTK25Width, 9))) + 1
            Return row * 100 + column
        End Function

        Public Shared Function GetTK25Extent(TKNum As Integer) As DotSpatial.Data.Extent
            ' This reverses GetTK25Num. For 5020, row = 50 and column = 20, so maxY = 55.9 −
            ' 49·0.1 = 51.0 and minX = 35/6 + 19/6 = 9.0. The extent is then 9.0–9.1667 E by
            ' 50.9–51.0 N.
            Dim row As Integer = TKNum \ 100
            Dim column As Integer = TKNum Mod 100
            Dim maxY As Double = Math.Round(cTK25Top - (row - 1) * cTK25Height, 10)
            Dim minX As Double = Math.Round(cTK25Left + (column - 1) * cTK25Width, 10)
            Return New DotSpatial.Data.Extent(minX, Math.Round(maxY - cTK25Height, 10), minX + cTK25Width, maxY)
        End Function

        Public Shared Function GetLAEA1Num(X As Double, Y As Double) As Integer
            ' Floor truncates to whole kilometres before CInt, which would otherwise round. For
            ' example, X = 4321500 and Y = 3210999 give "1" & "4321" & "3210" = 143213210.
            Return CInt("1" & CInt(Math.Floor(X / 1000)).ToString() & CInt(Math.Floor(Y / 1000)).ToString())
        End Function

        Public Shared Function GetLAEA1Extent(LAEA1Num As Integer) As DotSpatial.Data.Extent
            ' The leading "1" is dropped and the remaining digits are split in half. For example,
            ' 143213210 becomes east 4321 km and north 3210 km, so the cell runs from 4 321 000 to
            ' 4 322 000 and from 3 210 000 to 3 211 000. With an odd number of digits, the
            ' northern half takes the extra digit.
            Dim digits As String = LAEA1Num.ToString().Substring(1)
            Dim east As Double = CDbl(digits.Substring(0, digits.Length \ 2)) * 1000
            Dim north As Double = CDbl(digits.Substring(digits.Length \ 2)) * 1000
            Return New DotSpatial.Data.Extent(east, north, east + 1000, north + 1000)
        End Function

        Public Shared Function GetRasterItemTKOrLAEA(Name As String, Extent As DotSpatial.Data.Extent, IsLAEA As Boolean) As clsRasterItem
            Dim factory As New NetTopologySuite.Geometries.GeometryFactory
            ' The ring has five points, with the first repeated at the end, because an NTS linear
            ' ring must be closed. It runs counter-clockwise from the lower-left corner.
            Dim ring As NetTopologySuite.Geometries.Coordinate() = {
                New NetTopologySuite.Geometries.Coordinate(Extent.MinX, Extent.MinY), New NetTopologySuite.Geometries.Coordinate(Extent.MaxX, Extent.MinY),
                New NetTopologySuite.Geometries.Coordinate(Extent.MaxX, Extent.MaxY), New NetTopologySuite.Geometries.Coordinate(Extent.MinX, Extent.MaxY),
                New NetTopologySuite.Geometries.Coordinate(Extent.MinX, Extent.MinY)}
            ' The prefix marks the grid in the name, for example "TK25 5020" or "LAEA1 143213210".
            Return New clsRasterItem With {.Name = If(IsLAEA, "LAEA1 ", "TK25 ") & Name, .Polygon = factory.CreatePolygon(ring)}
        End Function
    End Class
End Namespace
