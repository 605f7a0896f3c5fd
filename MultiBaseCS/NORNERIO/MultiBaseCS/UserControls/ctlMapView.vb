Imports NetTopologySuite.Geometries
Imports NORNERIO.Standard.GIS

Namespace NORNERIO.MultiBaseCS.UserControls
    ''' <summary>
    ''' The drawing of a map: points and outlines given in WGS 84 (EPSG:4326), projected into the map's
    ''' coordinate system (EPSG) and drawn on a blank background, with zoom (mouse wheel) and pan (drag).
    ''' </summary>
    Public Class ctlMapView
        Inherits Control

        ''' <summary>One thing drawn: an observation's point or a place's outline, in the map's coordinates.</summary>
        Public Class clsMapItem
            ''' <summary>
            ''' Key is what an ItemClicked handler receives to identify the observation or place.
            ''' </summary>
            Public Property Key As String = ""
            Public Property Caption As String = ""
            Public Property Geometry As Geometry
            Public Property Color As Color = Color.Black
            ''' <summary>
            ''' For a point, Size is the dot's diameter in pixels and also its click radius, which
            ''' is at least 6 px.
            ''' </summary>
            Public Property Size As Integer = 10
        End Class

        Public Event ItemClicked(Item As clsMapItem)
        ''' <summary>
        ''' X and Y are the click position transformed back into EPSG:4326.
        ''' </summary>
        Public Event MapClicked(X As Double, Y As Double)

        ''' <summary>
        ''' Until SetEPSG is called, AddItem prepares the transformation for 4326 itself.
        ''' </summary>
        Private _EPSG As Integer = 4326
        ''' <summary>
        ''' Both transformations stay Nothing until SetEPSG. A missing _ToMap stops AddItem; a
        ''' missing _ToWGS84 turns off the grid and MapClicked.
        ''' </summary>
        Private _ToMap As ProjNet.CoordinateSystems.Transformations.ICoordinateTransformation
        Private _ToWGS84 As ProjNet.CoordinateSystems.Transformations.ICoordinateTransformation
        Private _DragFrom As Drawing.Point
        ''' <summary>
        ''' _Dragged is reset on each mouse down and set once the mouse moves 3 px, so that
        ''' releasing the button after a pan is not taken as a click.
        ''' </summary>
        Private _Dragged As Boolean
        Public ReadOnly Property Items As New List(Of clsMapItem)
        ''' <summary>
        ''' Extent is the visible part of the map, in map coordinates. The Envelope arguments are
        ''' (minX, maxX, minY, maxY), so the default is the whole world in degrees.
        ''' </summary>
        Public Property Extent As New Envelope(-180, 180, -90, 90)
        Public Property Title As String = ""
        Public Property StatusText As String = ""
        ''' <summary>Draws the grid of the topographic map sheets (TK25: 10' by 6').</summary>
        Public Property ShowGrid As Boolean
        ''' <summary>Whether a click inside an outline, away from the points, is a click on its item.</summary>
        Public Property AreasClickable As Boolean

        Public Sub New()
            ' Double buffering keeps the repeated repaints during a drag or zoom from flickering.
            DoubleBuffered = True
            BackColor = Color.White
            Dock = DockStyle.Fill
            Name = "MapView"
        End Sub

        ''' <summary>The coordinate system of the map; False where it is not known (nothing can be drawn then).</summary>
        Public Function SetEPSG(EPSG As Integer) As Boolean
            _EPSG = EPSG
            ' Items already added keep the coordinates of the system they were projected into;
            ' only later AddItem calls use the new system.
            _ToMap = clsProjection.Transformation(4326, EPSG)
            _ToWGS84 = clsProjection.Transformation(EPSG, 4326)
            Return _ToMap IsNot Nothing
        End Function

        Public ReadOnly Property EPSG As Integer
            Get
                Return _EPSG
            End Get
        End Property

        ''' <summary>Adds a geometry given in WGS 84; False where it cannot be projected into the map's system.</summary>
        Public Function AddItem(Key As String, Caption As String, Geometry As Geometry, Color As Color, Size As Integer) As Boolean
            If _ToMap Is Nothing AndAlso Not SetEPSG(_EPSG) Then Return False
            ' The coordinates are overwritten in place, so the copy leaves the caller's geometry
            ' in WGS 84.
            Geometry = Geometry.Copy()
            For Each c As Coordinate In Geometry.Coordinates
                ' Each coordinate is transformed on its own as an (X, Y) pair; any Z value is not
                ' passed on.
                Dim Result As Double() = _ToMap.MathTransform.Transform(New Double() {c.X, c.Y})
                c.X = Result(0)
                c.Y = Result(1)
            Next
            ' GeometryChanged drops the cached envelope, so EnvelopeInternal and Centroid describe
            ' the projected coordinates.
            Geometry.GeometryChanged()
            Items.Add(New clsMapItem With {.Key = Key, .Caption = Caption, .Geometry = Geometry, .Color = Color, .Size = Size})
            Return True
        End Function

        ''' <summary>Shows all items (or those given), with a margin; a single point gets a window of 2 km.</summary>
        Public Sub ZoomToItems(Optional Selection As IEnumerable(Of clsMapItem) = Nothing)
            Dim Env As New Envelope
            For Each Item In If(Selection, Items)
                Env.ExpandToInclude(Item.Geometry.EnvelopeInternal)
            Next
            ' With no items, the envelope stays null and the view is left as it was.
            If Env.IsNull Then Exit Sub
            ' The margin is 10% of the longer side, but at least 0.01 in the degree systems 4326
            ' and 4258 and 1000 units otherwise. Example: a single point has width 0, so it gets a
            ' margin of 1000 on each side, a 2000-unit window; a 5000 by 3000 box gets a margin of
            ' 500.
            Dim Margin As Double = Math.Max(Math.Max(Env.Width, Env.Height) * 0.1, If(_EPSG = 4326 OrElse _EPSG = 4258, 0.01, 1000))
            Env.ExpandBy(Margin)
            Extent = Env
            Invalidate()
        End Sub

        Private ReadOnly Property Scale As Double
            Get
                ' One scale serves both axes, so shapes are not stretched; the smaller ratio makes
                ' the whole extent fit. Example: an 800 by 600 control showing a 4000 by 2000
                ' extent gives min(0.2, 0.3) = 0.2 px per unit.
                Return Math.Min(Math.Max(Width, 1) / Extent.Width, Math.Max(Height, 1) / Extent.Height)
            End Get
        End Property

        ''' <summary>Where a point of the map's coordinate system lies on the control.</summary>
        Public Function MapToScreen(X As Double, Y As Double) As PointF
            Dim Center As Coordinate = Extent.Centre
            ' Screen Y grows downward and map Y upward, hence the minus; the extent's centre lands
            ' on the control's centre.
            Return New PointF(CSng(Width / 2 + (X - Center.X) * Scale), CSng(Height / 2 - (Y - Center.Y) * Scale))
        End Function

        Public Function ScreenToMap(Location As Drawing.Point) As Coordinate
            Dim Center As Coordinate = Extent.Centre
            ' This inverts MapToScreen exactly, so a point converted there and back returns to
            ' where it started.
            Return New Coordinate(Center.X + (Location.X - Width / 2) / Scale, Center.Y - (Location.Y - Height / 2) / Scale)
        End Function

        ''' <summary>
        ''' The point item drawn at the location (the nearest within its size); else, where AreasClickable, the smallest
        ''' outline holding the location; else Nothing.
        ''' </summary>
        Public Function ItemAt(Location As Drawing.Point) As clsMapItem
            Dim Best As clsMapItem = Nothing
            Dim BestDistance As Double = Double.MaxValue
            For Each Item In Items.Where(Function(i) TypeOf i.Geometry Is NetTopologySuite.Geometries.Point)
                Dim p As PointF = MapToScreen(Item.Geometry.Coordinate.X, Item.Geometry.Coordinate.Y)
                Dim Distance As Double = Math.Sqrt((p.X - Location.X) ^ 2 + (p.Y - Location.Y) ^ 2)
                ' The hit radius is the item's Size, but at least 6 px; of all dots within reach,
                ' the nearest wins. Example: with Size 10, a click 8 px from the centre still
                ' hits.
                If Distance <= Math.Max(Item.Size, 6) AndAlso Distance < BestDistance Then
                    Best = Item
                    BestDistance = Distance
                End If
            Next
            ' A point under the cursor always wins over an outline.
            If Best IsNot Nothing OrElse Not AreasClickable Then Return Best
            Dim Spot As New NetTopologySuite.Geometries.Point(ScreenToMap(Location))
            ' Containment is tested in map coordinates. Ordering by area picks the innermost of
            ' nested outlines, such as a site inside a larger area.
            Return Items.Where(Function(i) TypeOf i.Geometry Is Polygon OrElse TypeOf i.Geometry Is MultiPolygon).
                Where(Function(i) i.Geometry.Contains(Spot)).OrderBy(Function(i) i.Geometry.Area).FirstOrDefault()
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Render(e.Graphics)
        End Sub

        ''' <summary>Draws the grid, the outlines, the points, the title and the status line.</summary>
        Public Sub Render(g As Graphics)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            ' The grid is drawn first, so outlines and points cover it.
            If ShowGrid AndAlso _ToWGS84 IsNot Nothing Then DrawGrid(g)
            For Each Item In Items.Where(Function(i) Not TypeOf i.Geometry Is NetTopologySuite.Geometries.Point)
                For Each Part As Geometry In Enumerable.Range(0, Item.Geometry.NumGeometries).Select(Function(n) Item.Geometry.GetGeometryN(n))
                    ' Only the exterior ring of a polygon is drawn, so holes are filled over;
                    ' other parts use all their coordinates.
                    Dim Line As PointF() = If(TypeOf Part Is Polygon, CType(Part, Polygon).ExteriorRing.Coordinates, Part.Coordinates).Select(Function(c) MapToScreen(c.X, c.Y)).ToArray()
                    Using Pen As New Pen(Item.Color, 2)
                        If TypeOf Part Is Polygon Then
                            ' An alpha of 60 out of 255 keeps the fill translucent, so the grid
                            ' and overlapping outlines stay visible.
                            Using Fill As New SolidBrush(Color.FromArgb(60, Item.Color))
                                g.FillPolygon(Fill, Line)
                            End Using
                            g.DrawPolygon(Pen, Line)
                        ElseIf Line.Length > 1 Then
                            g.DrawLines(Pen, Line)
                        End If
                    End Using
                Next
                ' The caption sits at the centroid of the whole geometry, not of each part.
                Dim Label As PointF = MapToScreen(Item.Geometry.Centroid.X, Item.Geometry.Centroid.Y)
                g.DrawString(Item.Caption, Font, Brushes.DimGray, Label)
            Next
            ' Points are drawn after all outlines, so they stay on top and can be seen.
            For Each Item In Items.Where(Function(i) TypeOf i.Geometry Is NetTopologySuite.Geometries.Point)
                Dim p As PointF = MapToScreen(Item.Geometry.Coordinate.X, Item.Geometry.Coordinate.Y)
                Dim Box As New RectangleF(p.X - Item.Size / 2.0F, p.Y - Item.Size / 2.0F, Item.Size, Item.Size)
                Using Fill As New SolidBrush(Item.Color)
                    g.FillEllipse(Fill, Box)
                End Using
                ' A black dot gets a white ring and every other colour a black one, so the dot
                ' stands out.
                g.DrawEllipse(If(Item.Color = Color.Black, Pens.White, Pens.Black), Box)
            Next
            If Title <> "" Then g.DrawString(Title, New Font(Font.FontFamily, 14, FontStyle.Bold), Brushes.Black, 10, 10)
            Using Small As New Font(Font.FontFamily, 8)
                g.DrawString("EPSG:" & _EPSG & If(StatusText <> "", " - " & StatusText, ""), Small, Brushes.DimGray, 6, Height - 18)
            End Using
        End Sub

        ''' <summary>The sheet lines of the TK25 (every 10' of longitude, every 6' of latitude) within the view.</summary>
        Private Sub DrawGrid(g As Graphics)
            ' All four corners are transformed, because a rectangle in a projected system is not a
            ' rectangle in degrees; the minimum and maximum over the four bound the grid.
            Dim Corners As Double()() = {New Double() {Extent.MinX, Extent.MinY}, New Double() {Extent.MaxX, Extent.MaxY}, New Double() {Extent.MinX, Extent.MaxY}, New Double() {Extent.MaxX, Extent.MinY}}
            Dim Geo As Double()()
            Try
                Geo = Corners.Select(Function(c) _ToWGS84.MathTransform.Transform(c)).ToArray()
            Catch ex As Exception
                ' If the corners cannot be transformed, for instance when they lie outside the
                ' system's valid area, no grid is drawn.
                Exit Sub
            End Try
            ' The start is floored to the 10' (1/6 degree) longitude lines and the 6' (0.1 degree)
            ' latitude lines. Example: longitude 7.27 gives floor(43.62) / 6 = 43 / 6 ≈ 7.1667;
            ' latitude 50.93 gives 50.9.
            Dim MinLon As Double = Math.Floor(Geo.Min(Function(c) c(0)) * 6) / 6, MaxLon As Double = Geo.Max(Function(c) c(0))
            Dim MinLat As Double = Math.Floor(Geo.Min(Function(c) c(1)) * 10) / 10, MaxLat As Double = Geo.Max(Function(c) c(1))
            ' When more than 200 lines would be needed in either direction, no grid is drawn.
            If (MaxLon - MinLon) * 6 > 200 OrElse (MaxLat - MinLat) * 10 > 200 Then Exit Sub
            For Lon As Double = MinLon To MaxLon + 1 / 6 Step 1 / 6
                ' Each line gets 11 points, so after projection it can bend instead of being a
                ' straight chord. Lines run one step past the maximum so that they reach beyond
                ' the view's edge.
                DrawGeoLine(g, Enumerable.Range(0, 11).Select(Function(i) New Double() {Lon, MinLat + (MaxLat - MinLat + 0.1) * i / 10}))
            Next
            For Lat As Double = MinLat To MaxLat + 0.1 Step 0.1
                DrawGeoLine(g, Enumerable.Range(0, 11).Select(Function(i) New Double() {MinLon + (MaxLon - MinLon + 1 / 6) * i / 10, Lat}))
            Next
        End Sub

        Private Sub DrawGeoLine(g As Graphics, Points As IEnumerable(Of Double()))
            ' Grid points go from degrees to the map's system and then to screen pixels, the same
            ' path items take through AddItem and MapToScreen.
            Dim Line As PointF() = Points.Select(Function(c) _ToMap.MathTransform.Transform(c)).Select(Function(c) MapToScreen(c(0), c(1))).ToArray()
            g.DrawLines(Pens.LightSteelBlue, Line)
        End Sub

        ''' <summary>Writes the map as an image (PNG, or JPEG/BMP by the file's extension) of the control's size.</summary>
        Public Sub SaveImage(FileName As String)
            Using Image As New Bitmap(Math.Max(Width, 400), Math.Max(Height, 300)), g As Graphics = Graphics.FromImage(Image)
                Dim OldSize As Size = Size
                ' Render takes its centre, scale and status line position from the control's Width
                ' and Height, so the control is enlarged to the bitmap for the duration and then
                ' restored.
                If Width < 400 OrElse Height < 300 Then Size = Image.Size
                g.Clear(BackColor)
                Render(g)
                Size = OldSize
                ' The extension is compared in lower case; anything other than .jpg, .jpeg or .bmp
                ' is saved as PNG.
                Select Case IO.Path.GetExtension(FileName).ToLower()
                    Case ".jpg", ".jpeg" : Image.Save(FileName, Imaging.ImageFormat.Jpeg)
                    Case ".bmp" : Image.Save(FileName, Imaging.ImageFormat.Bmp)
                    Case Else : Image.Save(FileName, Imaging.ImageFormat.Png)
                End Select
            End Using
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            Dim Anchor As Coordinate = ScreenToMap(e.Location)
            Dim Factor As Double = If(e.Delta > 0, 0.8, 1.25)
            ' Each edge is scaled toward the map point under the cursor, so that point stays
            ' still. Wheel up uses 0.8 and zooms in; wheel down uses 1.25 and zooms out. Since 0.8
            ' × 1.25 = 1, one step in and one step out return to the same view.
            Extent = New Envelope(Anchor.X + (Extent.MinX - Anchor.X) * Factor, Anchor.X + (Extent.MaxX - Anchor.X) * Factor,
                                  Anchor.Y + (Extent.MinY - Anchor.Y) * Factor, Anchor.Y + (Extent.MaxY - Anchor.Y) * Factor)
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            ' Taking focus lets the mouse wheel events reach this control.
            Focus()
            _DragFrom = e.Location
            _Dragged = False
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            ' Only the left button pans. A move of less than 3 px in both directions is ignored
            ' until a drag has started; after that, every move pans.
            If e.Button <> MouseButtons.Left OrElse (Math.Abs(e.X - _DragFrom.X) < 3 AndAlso Math.Abs(e.Y - _DragFrom.Y) < 3 AndAlso Not _Dragged) Then Exit Sub
            _Dragged = True
            ' The pixel movement is turned into map units, with Y inverted. Example: dragging 50
            ' px to the right at scale 0.2 shifts the extent by -250, so the content follows the
            ' cursor.
            Dim Shift As New Coordinate((_DragFrom.X - e.X) / Scale, (e.Y - _DragFrom.Y) / Scale)
            Extent = New Envelope(Extent.MinX + Shift.X, Extent.MaxX + Shift.X, Extent.MinY + Shift.Y, Extent.MaxY + Shift.Y)
            ' The start point moves along with the drag, so each step pans only by the distance
            ' since the last move.
            _DragFrom = e.Location
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If _Dragged OrElse e.Button <> MouseButtons.Left Then Exit Sub
            Dim Item As clsMapItem = ItemAt(e.Location)
            If Item IsNot Nothing Then
                RaiseEvent ItemClicked(Item)
            Else
                Dim Spot As Coordinate = ScreenToMap(e.Location)
                ' Without a transformation back to WGS 84, a click on empty map raises nothing.
                If _ToWGS84 Is Nothing Then Exit Sub
                Dim Geo As Double() = _ToWGS84.MathTransform.Transform(New Double() {Spot.X, Spot.Y})
                RaiseEvent MapClicked(Geo(0), Geo(1))
            End If
        End Sub
    End Class
End Namespace
