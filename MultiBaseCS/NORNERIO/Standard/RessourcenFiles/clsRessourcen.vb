Namespace NORNERIO.Standard.RessourcenFiles
    ''' <summary>
    ''' Members take implicit values 0, 1, 2 and so on in declaration order. Inserting or reordering
    ''' a member therefore shifts the number of every later member, so any icon stored as a number
    ''' would then point to a different one.
    ''' </summary>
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
        Export_GIS
        Ladevorgang_weiß
        Lupe_weiß
        Modul_Badge
        Modul_Batbase
        Modul_Birdbase
        Modul_Briefumschlag
        Modul_Browser
        Modul_Device
        Modul_Eingabe
        Modul_Ellipsis
        Modul_Etiketten
        Modul_Explorer
        Modul_Formulartabelle
        Modul_Fortschritt
        Modul_GPS
        Modul_Gebiete
        Modul_GruppentabelleNeu
        Modul_Icon126
        Modul_Icon1337
        Modul_Icon1900
        Modul_Icon483
        Modul_Importe
        Modul_Karte
        Modul_Korrekturliste
        Modul_MonitoringLupe
        Modul_Orte
        Modul_Schere
        Modul_Stammdaten
        Navbar_Art
        Navbar_BatBase
        Navbar_BirdBase
        Navbar_Briefe
        Navbar_Browser
        Navbar_Eingabe
        Navbar_Etiketten
        Navbar_Explorer
        Navbar_Extensions
        Navbar_Fischkataster
        Navbar_Fledermaus
        Navbar_Foto
        Navbar_Fotoapparat
        Navbar_Gruppen
        Navbar_ImportBewegungsdaten
        Navbar_Importe
        Navbar_Karte
        Navbar_Liste
        Navbar_OrteUndGebiete
        Navbar_RaeumlicheEinheiten
        Navbar_Referenzlisten
        Navbar_Report
        Navbar_Wolf
        Portal_ImportFrei
        Progress
        Schloss_geschlossen
        ServerStatus
        Settings
        _168
        add_column
        application_form
        application_side_list
        arrow_next16
        arrow_previous16
        arrow_redo
        arrow_refresh
        arrow_undo
        autofilter
        bat
        bird
        book_edit
        bookmark_add_18
        bookmark_cancel_18
        bug_error
        cancel02_16x16
        chart_bar
        cloud
        computer
        computer_connect
        container
        control
        control_110_blue_16x16
        control_end_blue_16x
        data_go_16x16
        database_add
        database_delete
        database_gear
        database_save
        delete_new_18
        disk_16x16
        document_list
        documents
        editlist_32x32
        email
        excel16x16
        eye14
        filter3_16x16
        fish
        flower
        folder_document
        folder_exp16
        folder_explore
        funnel3_16x16
        globe6
        group
        help
        hide_column
        image16x16
        layers
        listview_32x32
        map
        map_add16x16
        map_fln
        map_go
        map_pin2
        new_page_16
        new_page_7
        notebook_add2_16x16
        page1_edit
        page_edit16
        page_edit16_2
        paper_text_image16x16
        plugin
        printer
        qube_blue16
        redo
        search16x16
        system_lock2_32
        table_go_18
        table_multiple
        table_sql_view
        textfield16x16
        undo_16x16
        user_comment
        user_man_Accessories
        wolf
        world_line
        world_link
        world_pin
        world_polygon
        xml_document_16x16
        Auswertung
        Brief
        Browser
        Edit
        Einstellungen
        Export
        Extension
        Eyefind
        Fehler
        Filter2
        Fisch
        Fledermaus
        Folder
        Globus
        Gruppenansicht
        Import
        Karte
        Label
        Left
        Liste
        Package
        Region
        Shape
        Shortcut_Bar
        Stammdaten
        Tool
        WebTileWorld
        en_Geo
        imgBC_Document_Filter_Icon
        imgFilter
        imgFilterArea
        imgFilterDelete
        imgReportFilterData
        imgReportFilterDataReset
        ''' <summary>
        ''' Because weltweit is the last member, a new icon added after it takes the next value
        ''' without moving any existing one.
        ''' </summary>
        weltweit
    End Enum

    ''' <summary>
    ''' This enum numbers its own members from 0, independently of eIcons16. Names that appear in
    ''' both, such as Settings or help, are separate members with their own values. The enum type of
    ''' an argument decides which GetImage overload runs, and with it the image size.
    ''' </summary>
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
        Mal_Alle_Tier_Liste
        Settings
        add_column
        arrow_next32
        arrow_previous32
        arrow_redo
        arrow_refresh
        arrow_undo
        bookmark_add_32
        bookmark_cancel_18
        cancel02_32x32
        category_add_32
        cloud
        columnwidth
        computer
        computer_connect
        container2
        control_110_16x16
        control_32x32
        control_end_16x
        data_go_32x32
        database_add
        database_delete
        database_gear
        database_save
        delete_new_18
        disk_32x32
        document_list2
        documents
        editlist_32x32
        eye14
        filter1_32x32
        filter2_32x32
        folder_document
        folder_exp32
        funnel2_32x32
        funnel3_32x32
        globe6
        help
        hide_column
        listview_32x322
        map1
        map_add32x32
        map_fln
        map_pin2
        nationalpark_32
        new_page_32
        new_page_7
        notebook_add2_32x32
        page1_edit
        page_copy2_32
        page_edit16
        page_edit16_2
        qube_blue32
        quick_start
        redo
        search16x16
        system_lock2_32
        table_excel
        table_go
        table_sql_view
        textfield32x32
        undo_32x32
        user_comment
        user_man_Accessories
        xml_document_32x32
        Flaeche
        Shortcut_Bar
        imgCSFilter
        imgFilter
        imgFilterAssistent
        imgFilterReset
        imgFilterResetReportFilterData
        imgFilterShowReportFilterData
        ''' <summary>
        ''' A new member appended here keeps the values of all existing members unchanged.
        ''' </summary>
        weltweit
    End Enum

    ''' <summary>Colours of the observation points on maps.</summary>
    Public Enum eFundpunkte
        ''' <summary>
        ''' The values are explicit, so the members can be reordered without changing any value. A
        ''' new colour must take the next free number, 13, and must not reuse one.
        ''' </summary>
        IconRot = 0
        IconSchwarz = 1
        IconGelb = 2
        IconGrau = 3
        IconViolett = 4
        IconGruen = 5
        IconBlau = 6
        IconGelbgruen = 7
        IconNatur = 8
        IconHellgruen = 9
        IconPistazin = 10
        kreisSchwarz = 11
        kreisWeiss = 12
    End Enum

    ''' <summary>
    ''' The program's icons. The image files are not part of the sources; each icon is a blank
    ''' placeholder of its size.
    ''' </summary>

    Public Class clsRessourcen
        ''' <summary>
        ''' The overload is chosen at compile time from the argument's enum type. Any eIcons16
        ''' member therefore yields 16×16, whatever size its name suggests, including
        ''' editlist_32x32.
        ''' </summary>
        Public Function GetImage(icon As eIcons16) As Image
            ' A new Bitmap is created on every call, so no two calls share an object. The caller
            ' owns the image and should dispose of it, since a Bitmap holds GDI+ resources until
            ' Dispose.
            Return New Bitmap(16, 16)
        End Function

        ''' <summary>
        ''' Any eIcons32 member yields 32×32, including names such as search16x16 or
        ''' control_110_16x16.
        ''' </summary>
        Public Function GetImage(icon As eIcons32) As Image
            Return New Bitmap(32, 32)
        End Function
    End Class
End Namespace
