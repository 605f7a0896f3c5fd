Imports System.ComponentModel

Namespace NORNERIO.MultiBaseCS.BaseClasses
    Public Class clsEnums
        ''' <summary>
        ''' Command numbers of the ribbon buttons; each is the Id of its button. The module entries carry the
        ''' numbers of the module menu (551-577); each favourite link shares the number of the address it opens.
        ''' </summary>
        Public Enum eMenuConstants
            Menu_File = 1
            Menu_Help = 2
            Menu_Settings = 3
            Menu_Browser = 4
            Menu_NavBar_Position = 5
            Menu_NavBar_Zoomfaktor = 6
            Menu_Card_Template = 7
            ComboRef_Tabelle = 8
            ComboRef_Biotop_Flaechen = 9
            ComboRef_LFU_UserFields = 10
            mnuHerzlichWillkommen = 1001
            WelcomeHTML = mnuHerzlichWillkommen
            OpenHomepageMultiBaseCS = 1002
            MultiBase = OpenHomepageMultiBaseCS
            OpenWebsite = 1003
            OpenArtensteckbrief = 1004
            ArtensteckbriefTierHTML = OpenArtensteckbrief
            OpenOnlineHelp = 1005
            OnlineHelpHTML = OpenOnlineHelp
            OpenBeringungszentraleHiddensee = 1006
            BirdMigrationGIF = OpenBeringungszentraleHiddensee
            OptionsAccess = 1008
            Menu_Startseite = 551
            Menu_Explorer = 552
            Menu_Stammdaten = 553
            Menu_OrteUndGebiete = 554
            Menu_Eingabe = 555
            Menu_Kartenexport = 556
            Menu_Gruppe = 557
            Menu_Liste = 558
            Menu_Karte = 559
            Menu_KATIS = 560
            Menu_Etikettendruck = 561
            Menu_WebTileKarte = 563
            Menu_BatBase_Table = 564
            Menu_BirdBase_Table = 565
            Menu_Erweiterungen = 566
            Menu_KartenMonitoringWolf = 567
            Menu_FFHMonitoring = 568
            Menu_Referenzlistenpflege = 569
            Menu_Regionen = 572
            Menu_Dateimanager = 573
            Menu_Briefe = 574
            Menu_Importe = 575
            Menu_Korrekturliste = 576
            Menu_KartenFischkataster = 577
            cRibbon_Group_Config = 9001
            Reconnect_UDL = 9002
            Reconnect_Properties = 9003
            CreateTable = 9004
            Proxysettings = 9005
            ExportDataBase = 9006
            ImportDataBase_Web = 9007
            ImportDataBase_File = 9008
            UpdateLicense = 9009
            ShowHelp = 9010
        End Enum

        ''' <summary>Topics of the online help.</summary>
        Public Enum eHelpContext
            AllgemeinesBedienFenster_IV = 1
            Induktion = 2
            Browser = 3
            Explorer = 4
            BatBase = 5
            BirdBase = 6
            map34uAddIn = 7
            Etikettendruck = 8
            FFH_Monitoring = 9
            Gruppen = 10
            Eingabe_in_der_Karte = 11
            Ehrenamt_Liste = 12
            Profi_Liste = 13
            Monitoring_Wolf = 14
            Korrekturliste = 15
            Orte = 16
            Referenzlistenpflege = 17
            Stammdaten = 18
            WebTileKarte = 19
            Kartenexport = 20
            Tab_Orte_Gebiete = 21
            Eingabe = 41
        End Enum

        ''' <summary>Program types; the ranges divide them by edition, so their order counts.</summary>
        Public Enum eAppType
            Home = 1
            Ehrenamt_Artenschutz = 2
            BirdBase = 3
            range_Advanced = 10
            Professional = 11
            Profi_Artenschutz = 12
            range_Professional = 20
            Multi_Base_CS = 21
            MultiBaseCS = Multi_Base_CS
        End Enum

        Public Enum eAppEdition
            NotSpecified = 0
            Multi_Base_CS = 1
            MultiBaseCS = Multi_Base_CS
            MultiMapCS = 2
            Profi_Artenschutz = 3
            ConAllOO = 4
        End Enum

        Public Enum eUserGroup
            <Description("Administrator")> Administrator = 1
            <Description("Gruppenleiter")> Gruppenleiter = 2
            <Description("Anwender")> Anwender = 3
        End Enum

        Public Enum eNavigation
            GoTo_Position = 0
            GoTo_First = 1
            GoTo_Last = 2
        End Enum

        Public Enum eAddInType
            <Description("Keine")> None = 0
            <Description("Monitoring Wolf")> Monitoring_Wolf = 1
            <Description("Fischkataster")> Fischkataster = 2
        End Enum

        Public Enum eDataSourceMode
            Standard = 0
            FilterItems = 1
            ListeAusgewaehlteEintraege = 2
            KompletteTabelle = 3
        End Enum

        Public Enum eOrteDisplayType
            List = 0
            Treelist = 1
        End Enum

        Public Enum eArtDisplayModus
            <Description("Art")> NachArt = 1
            <Description("Name (V), Art (W)")> NachName_V_Art_W = 2
            <Description("Name (W), Art (V)")> NachName_W_Art_V = 3
            <Description("Art, Name (V)")> NachArt_Name_V = 4
            <Description("Art, Name (W)")> NachArt_Name_W = 5
            <Description("Deutscher Name (V)")> NachDeutschenName_V = 6
            <Description("Deutscher Name (W)")> NachDeutschenName_W = 7
        End Enum

        Public Enum eKategorie
            <Description("Keine")> NONE = 0
            <Description("Säugetiere")> Saeugetiere = 1
            <Description("Vögel")> Voegel = 2
            <Description("Reptilien")> Reptilien = 3
            <Description("Amphibien")> Amphibien = 4
            <Description("Fische")> Fische = 5
            <Description("Pflanzen")> Pflanzen = 6
            <Description("Pilze")> Pilze = 7
        End Enum

        ''' <summary>Rows of tblUserRefList (column ID_URef).</summary>
        Public Enum eUserRefListenConstant
            URef_LinkBenutzerhandbuch = 1
        End Enum

        Public Enum eCreateDataBaseType
            SQLServer = 1
            SQLServerLocalDB = 2
        End Enum

        Public Enum eImportTypes
            Import_Batlas_Artenfinder = 1
            Import_MBCS_MultiBaseCS = 2
            Import_MBCE = 3
            Import_REST_Naturgucker = 4
            Import_REST_Ornitho = 5
            Import_REST_Cloud = 6
        End Enum

        Public Enum eExportTypes
            Export_Rest_Batlas = 1
            Export_XML_MBCE = 2
            MBCS = 3
            CSV_OBS = 4
            PosEx5 = 5
            OBST_MDB = 6
            SAC_MDB = 7
            IbisMonitoring = 8
            IbisMonitoring_Patch = 9
            Excel = 10
            Excel_Anhaenge = 11
            Excel_Tabelle = 12
            Excel_Projekte = 13
            GeoDBTable = 14
            Shape_Covenio = 15
            Shape_Covenio_Anhaenge = 16
            Shape_Projekte = 17
            Alb = 18
            SQLSkript = 19
            CSV_ORNITH_BW = 20
            CSV_ORNITH_RP = 21
            Kartenausschnitt = 22
            BirdBase = 23
            TableData = 24
            DirAls = 25
            PGS_Ornith_SN = 26
            CSV_BatBase = 27
            Insectis = 28
            REST_Werbeo = 29
            XML = 30
        End Enum

        Public Enum eDataStatus
            Active = 0
            Deleted = 1
            Recyclebin = 2
            NotFound = 3
        End Enum

        ''' <summary>How exactly a find spot was located.</summary>
        Public Enum eToleranz
            NoTolerance = 0
        End Enum

        Public Enum eMapTypes
            Google = 1
            OStreetMap = 2
            DeLorme = 3
        End Enum

        Public Enum eUserRights
            ExportObs = 1
            Backup = 2
        End Enum

        ''' <summary>The jobs of the background worker.</summary>
        Public Enum eWorkerItemType
            Export_MBCS_MultiBaseCS = 1
            Export_Excel = 2
            Export_Excel_Beobachtungen = 3
            Export_shape = 4
            Export_Shape_Beobachtungen = 5
            Universal_XML = 6
        End Enum

        Public Enum eExport_XML_Beobachtungen_Type
            Beobachtungen = 0
        End Enum

        Public Enum eInterfaceTableType
            TableView = 0
            Beobachtungen = 1
            Daten = 2
        End Enum

        Public Enum eMasterData
            <Description("Netze")> Netze = 0
        End Enum

        ''' <summary>The text of an enum value's Description attribute, else its name.</summary>
        Public Shared Function GetEnumDescription(Value As [Enum]) As String
            Dim field As Reflection.FieldInfo = Value.GetType().GetField(Value.ToString())
            If field Is Nothing Then Return ""
            Dim attr = DirectCast(Attribute.GetCustomAttribute(field, GetType(DescriptionAttribute)), DescriptionAttribute)
            Return If(attr Is Nothing, Value.ToString(), attr.Description)
        End Function
    End Class
End Namespace

Namespace NORNERIO.MultiBaseCS.Interfaces
    Public Class clsEnums
        Public Enum eImportResult
            OK = 0
            Canceled = 1
            Failed = 2
        End Enum

        Public Enum eTypeInsectis
            Species = 0
        End Enum
    End Class
End Namespace
