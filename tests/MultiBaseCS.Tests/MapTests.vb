Imports NORNERIO.MultiBaseCS.UserControls
Imports NUnit.Framework
Imports Menu = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants

''' <summary>The maps Karte, WebTile-Karte and Kartenexport, and the find spot of the input.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class MapTests
    Private _Con As String
    Private _Form As MultiBaseCS.frmMain
    ' The observation with coordinates.
    Private Const A As String = "6f1c2d3e-4b5a-4c6d-8e7f-1a2b3c4d5e6f"

    <SetUp>
    Public Sub SetUp()
        _Con = TestDatabase.CreateMultiBaseCS("mbcs_map_test")
        Using con As New Npgsql.NpgsqlConnection(_Con)
            con.Open()
            ' Species 7 is in category 4, and place 'p' is a closed triangle; one observation has
            ' X/Y and 'b' has none, which gives the status text "1 Beobachtungen ohne Koordinaten"
            ' below.
            Using cmd As New Npgsql.NpgsqlCommand("INSERT INTO tblArten (ID_Art, ID_Kategorie, Art_Wissenschaftlich) VALUES (7, 4, 'Myotis myotis'); " &
                "INSERT INTO tblGeometrie (GUID_Ort, Ortsbezeichnung, Geometrie) VALUES ('p', 'Auwald', 'POLYGON((12.3 51.33, 12.36 51.33, 12.36 51.36, 12.3 51.33))'); " &
                "INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art, X, Y) VALUES ('" & A & "', 4, 7, 12.33, 51.34); " &
                "INSERT INTO tblDaten (GUID_Daten, ID_Kategorie, ID_Art) VALUES ('b', 4, 7)", con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & _Con)
        _Form = OpenMainWindow()
    End Sub

    <TearDown>
    Public Sub TearDown()
        _Form.Dispose()
    End Sub

    Private Sub Click(Id As Integer)
        _Form.RibbonControl.Items.First(Function(i) i.Id = Id).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Clicks the nav bar's link "Beobachtungen zeichnen" of the map module shown.</summary>
    Private Sub DrawObservations(LinkName As String)
        ' Each map module has such a link; a suffix with the module's number tells them apart, and
        ' the Visible filter picks the link of the module shown.
        Dim link = DialogAnswers.AllControls(_Form).OfType(Of LinkLabel)().First(Function(l) l.Name = "NavBarItem_" & LinkName AndAlso l.Visible)
        ' OnLinkClicked is protected, so the click is raised by reflection with the label's first
        ' link.
        GetType(LinkLabel).GetMethod("OnLinkClicked", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(link, {New LinkLabelLinkClickedEventArgs(link.Links(0))})
        Application.DoEvents()
    End Sub

    Private Function View(Of T As ctlMapModul)() As ctlMapView
        ' Single fails when the panel holds no map of type T or holds more than one; the parent's
        ' visibility confirms that this module is the one shown.
        Dim map As T = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of T)().Single()
        Assert.That(map.Parent.Visible, [Is].True)
        Return map.Controls.OfType(Of ctlMapView)().Single()
    End Function

    Private Shared Sub Mouse(Map As ctlMapView, Method As String, At As PointF)
        ' CInt rounds half to even, so 10.5 becomes the pixel 10; the event carries the left
        ' button and one click.
        GetType(Control).GetMethod(Method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Map, {New MouseEventArgs(MouseButtons.Left, 1, CInt(At.X), CInt(At.Y), 0)})
    End Sub

    <Test>
    Public Sub Karte_DrawsTheObservationsAtTheirProjectedPositions_AndAClickOpensOne()
        Click(Menu.Menu_Liste)
        DrawObservations("BeobachtungenZeichnen")
        Dim map = View(Of OverViewMap)()
        Assert.That(map.Items.Select(Function(i) i.Key), [Is].EqualTo({A}))
        Assert.That(map.Title, [Is].EqualTo("Myotis myotis"), "the caption names the species drawn")
        Assert.That(map.StatusText, Does.Contain("1 Beobachtungen ohne Koordinaten"))

        ' The coordinates are given as longitude/latitude and are passed to the projection from
        ' EPSG:4326 to EPSG:25832 before MapToScreen turns them into the pixel where the point
        ' should appear.
        Dim x As Double = 12.33, y As Double = 51.34
        Assert.That(New NORNERIO.Standard.GIS.clsProjection().ProjectPoint(x, y, 4326, 25832), [Is].True)
        Dim spot As PointF = map.MapToScreen(x, y)
        ' The map is rendered into an off-screen bitmap the size of the control, so the colour at
        ' the point's pixel can be read directly.
        Using image As New Bitmap(map.Width, map.Height), g As Graphics = Graphics.FromImage(image)
            map.Render(g)
            Assert.That(image.GetPixel(CInt(spot.X), CInt(spot.Y)).ToArgb(), [Is].EqualTo(Color.Black.ToArgb()), "the point in the layer's colour")
        End Using
        ' The colour choices are the drop-down of the last entry in the layer list's context menu,
        ' keyed by the enum member's name.
        Dim colours = DirectCast(map.Parent.Controls.OfType(Of MapLayers)().Single().Controls("lstLayer").ContextMenuStrip.Items.Cast(Of ToolStripItem)().Last(), ToolStripMenuItem).DropDown
        colours.Items(Menu.FPM_Farbe_Blau.ToString()).PerformClick()
        Using image As New Bitmap(map.Width, map.Height), g As Graphics = Graphics.FromImage(image)
            map.Render(g)
            Assert.That(image.GetPixel(CInt(spot.X), CInt(spot.Y)).ToArgb(), [Is].EqualTo(Color.Blue.ToArgb()), "the colour chosen in the layer's menu")
        End Using

        ' A press and release at the point's pixel must open that observation in the input
        ' control.
        Mouse(map, "OnMouseDown", spot)
        Mouse(map, "OnMouseUp", spot)
        Application.DoEvents()
        Assert.That(DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of ctlEingabe)().Single().GUID_Daten, [Is].EqualTo(A))
    End Sub

    <Test>
    Public Sub WebTileKarte_ShowsThePlaceChosenInOrteUndGebiete_AndZoomsToALayer()
        Click(Menu.Menu_Liste)
        Click(Menu.Menu_OrteUndGebiete)
        Click(Menu.Ort_InKarte)
        Dim map = View(Of GMapMap)()
        Assert.That(map.EPSG, [Is].EqualTo(3857))
        Assert.That(map.Items.Single().Caption, [Is].EqualTo("Auwald"))

        DrawObservations("BeobachtungenZeichnen" & CInt(ShortcutBar.eModule.WebTileKarte))
        ' Every map module has its own lstLayer, so the list is taken whose grandparent, the
        ' module, is visible.
        Dim layers = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of ListBox)().Single(Function(l) l.Name = "lstLayer" AndAlso l.Parent.Parent.Visible)
        Assert.That(layers.Items, [Is].EquivalentTo({"Orte und Gebiete", "Beobachtungen"}))
        layers.SelectedItem = "Beobachtungen"
        ' The first context menu entry zooms to the selected layer; around a single point, a 1 km
        ' margin on each side gives an extent 2000 wide.
        layers.ContextMenuStrip.Items(0).PerformClick()
        Assert.That(map.Extent.Width, [Is].EqualTo(2000).Within(1), "a single point with a margin of 1 km")

        Dim point As NetTopologySuite.Geometries.Coordinate = map.Items.First(Function(i) i.Key = A).Geometry.Coordinate
        ' No answers are given here; the DialogAnswers only records the text of the message the
        ' click shows.
        Using answers As New DialogAnswers()
            Mouse(map, "OnMouseDown", map.MapToScreen(point.X, point.Y))
            Mouse(map, "OnMouseUp", map.MapToScreen(point.X, point.Y))
            Application.DoEvents()
            Assert.That(answers.Texts, [Is].EqualTo({" [Form: Karte]"}), "a click on a point shows its find spot")
        End Using
    End Sub

    <Test>
    Public Sub Kartenexport_WritesTheMapWithItsPointsToAnImageFile()
        Click(Menu.Menu_Liste)
        Click(Menu.Menu_Kartenexport)
        DrawObservations("BeobachtungenZeichnen" & CInt(ShortcutBar.eModule.Kartenexport))
        ' A fresh GUID as the name keeps runs from colliding on the same temp file.
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString() & ".png")
        Using New DialogAnswers(DialogAnswers.SaveAs(file))
            DirectCast(DialogAnswers.AllControls(_Form.PanelControlModule).First(Function(c) c.Name = "cmdKartespeichern"), Button).PerformClick()
        End Using
        Dim map = View(Of ctlExportMap)()
        ' The pixel of the first item is worked out after the save, from the map view of the
        ' module shown.
        Dim spot As PointF = map.MapToScreen(map.Items(0).Geometry.Coordinate.X, map.Items(0).Geometry.Coordinate.Y)
        Try
            Using image As New Bitmap(file)
                ' The finally block deletes the file even when this assertion fails.
                Assert.That(image.GetPixel(CInt(spot.X), CInt(spot.Y)).ToArgb(), [Is].Not.EqualTo(Color.White.ToArgb()), "the point on the blank map")
            End Using
        Finally
            ' Mono's file dialogs hang when closed while they make thumbnails of the images in their folder.
            IO.File.Delete(file)
        End Try
    End Sub

    <Test>
    Public Sub UnknownCoordinateSystem_DrawsNothingAndSaysSo()
        Click(Menu.Menu_Liste)
        DrawObservations("BeobachtungenZeichnen")
        Dim karte = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of OverViewMap)().Single()
        ' An EPSG code that the projection does not know must leave the map empty and name the
        ' code in the status text.
        karte.EPSG = 99999
        karte.RefreshMap(False)
        Dim map = View(Of OverViewMap)()
        Assert.That(map.Items, [Is].Empty)
        Assert.That(map.StatusText, Does.Contain("EPSG:99999 ist nicht bekannt"))
    End Sub

    <Test>
    Public Sub FundortAnzeigen_PutsThePointSetInTheMapIntoTheInput()
        Click(Menu.Menu_Eingabe)
        Click(Menu.Navigation_Erste)
        ' The dialog opened by the command gets its coordinates typed in and is confirmed with OK
        ' before the command returns.
        Using New DialogAnswers(Sub(f)
                                    DirectCast(DialogAnswers.AllControls(f).First(Function(c) c.Name = "numX"), NumericUpDown).Value = 12.5D
                                    DirectCast(DialogAnswers.AllControls(f).First(Function(c) c.Name = "numY"), NumericUpDown).Value = 51.5D
                                    DialogAnswers.Click("OK")(f)
                                End Sub)
            Click(Menu.Map_ShowOccurrencePoint)
        End Using
        Click(Menu.Eingabe_Speichern)
        Using con As New Npgsql.NpgsqlConnection(_Con)
            con.Open()
            ' Concatenating the columns returns text, so the stored values are compared as "12.5
            ' 51.5"; the query expects the first record reached by the navigation to be the
            ' observation with coordinates.
            Using cmd As New Npgsql.NpgsqlCommand("SELECT X || ' ' || Y FROM tblDaten WHERE GUID_Daten = '" & A & "'", con)
                Assert.That(cmd.ExecuteScalar(), [Is].EqualTo("12.5 51.5"))
            End Using
        End Using
    End Sub

    <Test>
    Public Sub Biberrevierkarte_PutsTheTerritoryAndItsObservationsOnTheExportMap()
        Using con As New Npgsql.NpgsqlConnection(_Con)
            con.Open()
            ' There is no WHERE clause, so both observations are assigned to the territory; only
            ' the one with coordinates may appear on the map, next to the territory itself.
            Using cmd As New Npgsql.NpgsqlCommand("UPDATE tblDaten SET GUID_Ort = 'p'", con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Click(Menu.Menu_OrteUndGebiete)
        Click(Menu.Orte_Biberrevierkarte)
        Dim map = View(Of ctlExportMap)()
        Assert.That(map.Title, [Is].EqualTo("Biberrevierkarte: Auwald"))
        Assert.That(map.Items.Select(Function(i) i.Key), [Is].EquivalentTo({"p", A}), "the territory and the observation with coordinates")
    End Sub
End Class
