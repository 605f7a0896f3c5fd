Imports System.ComponentModel

Namespace NORNERIO.MultiBaseCS.BaseClasses
    ''' <summary>
    ''' Nests the program's enums in one class, so other code names them as clsEnums.eX, as clsUser
    ''' does with eUserGroup and clsDetails with eDetailColumns. GetEnumDescription at the end
    ''' serves all of them.
    ''' </summary>
    Public Class clsEnums
        ''' <summary>
        ''' Command numbers of the ribbon buttons; each is the Id of its button. The module entries carry the
        ''' numbers of the module menu (551-577); each favourite link shares the number of the address it opens.
        ''' </summary>
        Public Enum eMenuConstants
            ''' <summary>
            ''' Values 1 to 10 are the top-level menus and the reference combo boxes. The aliases
            ''' further down share an Id with an earlier name and add no new number.
            ''' </summary>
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
            ''' <summary>
            ''' An alias: WelcomeHTML and mnuHerzlichWillkommen are both 1001, so either name
            ''' matches the same button, while ToString of 1001 yields only one of the two names.
            ''' </summary>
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
            MultiBaseCSCloud = 1007
            OptionsAccess = 1008
            ''' <summary>
            ''' The browser's reload, back and forward buttons take 1021 to 1023.
            ''' </summary>
            Browser_Reload = 1021
            Browser_GoBack = 1022
            Browser_GoForward = 1023
            ''' <summary>
            ''' The module menu runs from 551 to 577. 562 has no member, and 570 and 571 belong to
            ''' _Anpassenneu and _Separator_Referenzpflege further down.
            ''' </summary>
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
            ''' <summary>
            ''' The database and user commands take 500 to 515; 504, 507 and 509 have no member.
            ''' </summary>
            Datenbank_Wechseln = 500
            Benutzer_Wechseln = 501
            Kennwort_Aendern = 502
            Benutzerverwaltung = 503
            Optionen = 505
            Datenbank_Sichern = 506
            Datenbank_Verkleinern = 508
            Datenbank_Neu = 510
            Datenbank_Neu_LocalDB = 511
            Datenbank_Initialisieren = 512
            Hilfe = 513
            Support_TeamViewer = 514
            Support_RustDesk = 515
            ''' <summary>
            ''' 550 shows the module selection. The underscore names after it are aliases of the
            ''' Menu_ entries, e.g. _Liste = Menu_Liste = 558, so comparing either name with an Id
            ''' gives the same result.
            ''' </summary>
            _Modulauswahl_Anzeigen = 550
            _Browser = Menu_Startseite
            _Explorer = Menu_Explorer
            _Stammdaten = Menu_Stammdaten
            _Orte_Und_Gebiete = Menu_OrteUndGebiete
            _Eingabe = Menu_Eingabe
            Kartenexport = Menu_Kartenexport
            _Gruppenansicht = Menu_Gruppe
            _Liste = Menu_Liste
            _Karte = Menu_Karte
            _Auswertung = Menu_KATIS
            _Etikettendruck = Menu_Etikettendruck
            _WebTileKarte = Menu_WebTileKarte
            _BatBase = Menu_BatBase_Table
            _BirdBase = Menu_BirdBase_Table
            _Extensions = Menu_Erweiterungen
            _MonitoringWolf = Menu_KartenMonitoringWolf
            _FFHMonitoring = Menu_FFHMonitoring
            _Referenzpflege = Menu_Referenzlistenpflege
            ''' <summary>
            ''' These two hold their own numbers, 570 and 571, inside the module range, with no
            ''' Menu_ name.
            ''' </summary>
            _Anpassenneu = 570
            _Region = Menu_Regionen
            Filemanager = Menu_Dateimanager
            Briefe = Menu_Briefe
            _Importe = Menu_Importe
            _KorrekturElemente = Menu_Korrekturliste
            _Fischkataster = Menu_KartenFischkataster
            _Separator_Referenzpflege = 571
            ''' <summary>
            ''' Each mNNN member's value is the number in its name; 594 has no member.
            ''' </summary>
            m590 = 590
            m591 = 591
            m592 = 592
            m593 = 593
            m595 = 595
            m596 = 596
            ''' <summary>
            ''' The tool and window commands from 117 to 183 are not declared in numeric order.
            ''' Declaration order has no effect on an enum's values, so each member keeps exactly
            ''' the number written beside it.
            ''' </summary>
            Tool_IdSuche = 117
            frmKarte = 122
            cmdViewModeFilter = 124
            frmOrteUndGebiete_Filter = 125
            cmdClassVVK = 155
            Stammdaten_Tiere = 160
            Einstellungen = 161
            DublettenHinzufügen = 162
            Etikett_Hinzufügen = 163
            ExportAssistent = 164
            ImportAssistent = 165
            ReportAssist = 166
            Log = 167
            Tool_GUID_Suche = 168
            Tool_Ringnummern_Suche = 169
            LISTE_FILTER = 170
            Importe_Gemischt = 171
            cmdViewModeReportFilter = 172
            cmdViewModeReportFilterArea = 173
            cmdViewModeReportFilterData = 174
            cmdReportFilter_ShowReportFilterRow = 175
            cmdReportFilter_ResetReportFliterData = 176
            cmdReportFilter_ShowSQLFilterText = 177
            BU_Zurueck = 178
            BB9510 = 180
            MB_BIEValidator = 181
            MB_Localizer = 182
            MB_LocImpOrt = 183
            Eingabe_Speichern = 2201
            Eingabe_Abbrechen = 2202
            Eingabe_Duplizieren = 2203
            Eingabe_Rueckgaengig = 2204
            Eingabe_Loeschen = 2205
            Eingabe_Aktualisieren = 2206
            Eingabe_OrteUndGebiete = 2207
            Map_ShowOccurrencePoint = 2208
            Eingabe_Zusatzfelder = 2209
            ''' <summary>
            ''' Zusatzfelder_Erstes and Zusatzfelder_Letztes are the ends of a span of six numbers,
            ''' 30401 to 30406, with no members named between them.
            ''' </summary>
            Zusatzfelder_Erstes = 30401
            Zusatzfelder_Letztes = 30406
            Eingabe_Artensteckbrief = 2210
            Lesezeichen_EinAus = 2211
            Lesezeichen_AlleLoeschen = 2212
            Lesezeichen_Vorheriges = 2213
            Lesezeichen_Naechstes = 2214
            Eingabe_Kategorie_Aendern = 2227
            ''' <summary>
            ''' Sichtbarkeit_Anpassen, 30033, lies between Sichtbarkeit_Erstes (30011) and
            ''' Sichtbarkeit_Letztes (30047), so testing a value against both ends also takes in
            ''' Anpassen.
            ''' </summary>
            Sichtbarkeit_Erstes = 30011
            Sichtbarkeit_Anpassen = 30033
            Sichtbarkeit_Letztes = 30047
            ''' <summary>
            ''' Erhalten_Alle, 30823, is 23 above Erhalten_Erstes, 30800.
            ''' </summary>
            Erhalten_Erstes = 30800
            Erhalten_Alle = 30823
            Eingabe_Schreibschutz = 2226
            ''' <summary>
            ''' The four moves are numbered first, previous, next, last as 2250 to 2253. eNavigation
            ''' below numbers its moves on its own (Up 1, GoTo_First 3), so the two are not
            ''' interchangeable.
            ''' </summary>
            Navigation_Erste = 2250
            Navigation_Vorher = 2251
            Navigation_Naechste = 2252
            Navigation_Letzte = 2253
            ''' <summary>
            ''' Subtracting 30300 from these gives 1 and 7, the values of NachArt and
            ''' NachDeutschenName_W in eArtDisplayModus.
            ''' </summary>
            Artenauswahl_NachArt = 30301
            Artenauswahl_NachDeutschenName_W = 30307
            frmTools_BeringungsObs_Karten_Auswahl = 2215
            Map_FileBased = 2217
            Map_WebTileServer_EPSG3857 = 2219
            Map_WMS_MapServer = 2220
            Map_FactoryReset = 2221
            Map_ReferenceSystem = 2223
            CONTROL_SEARCHBOX = 2225
            ''' <summary>
            ''' Within 3102 to 3126, the Stammdaten_, ring and cmdVVK_ members each hold their own
            ''' numbers; 3112 and 3124 have no member.
            ''' </summary>
            Stammdaten_Neu = 3102
            Stammdaten_Bearbeiten = 3103
            Stammdaten_Loeschen = 3104
            Stammdaten_Anzeigen = 3105
            Stammdaten_Ausblenden = 3106
            Stammdaten_Spaltenkonfiguration = 3107
            Stammdaten_Spaltenbreiten = 3108
            Stammdaten_Excel = 3109
            Stammdaten_XML = 3110
            Stammdaten_Artensteckbrief = 3111
            Stammdaten_Literaturzitate = 3113
            Stammdaten_Weitergabe_Export = 3125
            Stammdaten_Weitergabe_Import = 3126
            Ringe_Anlegen = 3119
            Ringausgabe_Oeffnen = 3120
            Ringliste_Anzeigen = 3121
            Ringbestand_Oeffnen = 3122
            Ringbestand_Zentrale = 3123
            Artensuche_Saeugetiere = 3211
            Artensuche_Pilze = 3217
            cmdVVK_ShowReportFilterRow = 3114
            cmdVVK_ResetReportFliterData = 3115
            cmdVVK_ResetFilter = 3116
            cmdVVK_ShowSQLFilterText = 3117
            cmdVVK_OpenFilterAssistent = 3118
            ''' <summary>
            ''' The place commands take 4001 to 4025, declared partly out of order:
            ''' Orte_Zusatzfelder (4006) comes further down, and 4012, 4020 and 4021 have no member.
            ''' </summary>
            Ort_Neu = 4001
            Ort_Bearbeiten = 4002
            Ort_Loeschen = 4003
            Ort_InKarte = 4004
            Ort_Suchen = 4005
            cmdResetFilter = 4007
            Orte_Aktualisieren = 4008
            Orte_AlsListe = 4010
            Orte_AlsBaum = 4011
            cmdOpenFilterAssistent = 4009
            cmdShowReportFilterRow = 4013
            cmdResetReportFliterData = 4014
            cmdShowSQLFilterText = 4015
            Orte_Spaltenkonfiguration = 4016
            Orte_Spaltenbreiten = 4017
            Orte_OrdnerZuerst = 4019
            Orte_Biberrevierkarte = 4018
            ''' <summary>
            ''' Regions have 4201 to 4206, one number each.
            ''' </summary>
            Regionen_Details = 4201
            Regionen_Neu = 4202
            Regionen_Bearbeiten = 4203
            Regionen_Loeschen = 4204
            Regionen_Suchen = 4205
            Regionen_Aktualisieren = 4206
            Orte_Zusatzfelder = 4006
            ''' <summary>
            ''' Orte_Zusatzfelder_Erstes and Orte_Zusatzfelder_Letztes span five numbers, 30902 to
            ''' 30906.
            ''' </summary>
            Orte_Zusatzfelder_Erstes = 30902
            Orte_Zusatzfelder_Letztes = 30906
            ''' <summary>
            ''' Between Keiner (4022) and Flaeche (4025), the numbers 4023 and 4024 have no member.
            ''' </summary>
            Orte_Geometrietyp_Keiner = 4022
            Orte_Geometrietyp_Flaeche = 4025
            ''' <summary>
            ''' Eleven colour commands, 5001 to 5011, one per colour.
            ''' </summary>
            FPM_Farbe_Rot = 5001
            FPM_Farbe_Schwarz = 5002
            FPM_Farbe_Gelb = 5003
            FPM_Farbe_Grau = 5004
            FPM_Farbe_Violett = 5005
            FPM_Farbe_Gruen = 5006
            FPM_Farbe_Blau = 5007
            FPM_Farbe_Gelbgruen = 5008
            FPM_Farbe_Natur = 5009
            FPM_Farbe_Hellgruen = 5010
            FPM_Farbe_Pistazin = 5011
            ''' <summary>
            ''' Each map's grid commands form their own block of a hundred: TKM 5101, MQM 5201, ACM
            ''' 5301, KM 5401. Within a block the numbers count up from 1.
            ''' </summary>
            TKM_Rasterfeinheit_10m = 5101
            TKM_Rasterfeinheit_10m_UserBased = 5102
            TKM_Rasterfeinheit_50m = 5103
            TKM_Rasterfeinheit_50m_UserBased = 5104
            MQM_Rasterfeinheit_10m = 5201
            MQM_Rasterfeinheit_50m = 5202
            MQM_Rasterfeinheit_100 = 5203
            ACM_Rasterfeinheit_10m = 5301
            ACM_Rasterfeinheit_50m = 5302
            ACM_Rasterfeinheit_100 = 5303
            ACM_Rasterfeinheit_Punktlayer = 5304
            ''' <summary>
            ''' KM's seven commands, 5401 to 5407, name the same widths as the seven Raster members
            ''' of eToleranz_Fundpunktkarte, 20 to 150 m, in the same order.
            ''' </summary>
            KM_Rasterfeinheit_20m = 5401
            KM_Rasterfeinheit_40m = 5402
            KM_Rasterfeinheit_60m = 5403
            KM_Rasterfeinheit_80m = 5404
            KM_Rasterfeinheit_100m = 5405
            KM_Rasterfeinheit_120m = 5406
            KM_Rasterfeinheit_150m = 5407
            ''' <summary>
            ''' Seventeen members in a row, each valued at the number in its name.
            ''' </summary>
            m20001 = 20001
            m20002 = 20002
            m20003 = 20003
            m20004 = 20004
            m20005 = 20005
            m20006 = 20006
            m20007 = 20007
            m20008 = 20008
            m20009 = 20009
            m20010 = 20010
            m20011 = 20011
            m20012 = 20012
            m20013 = 20013
            m20014 = 20014
            m20015 = 20015
            m20016 = 20016
            m20017 = 20017
            ''' <summary>
            ''' The block 9001 to 9010 holds the configuration, connection, database transfer,
            ''' licence and help commands, one number each.
            ''' </summary>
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
            ''' <summary>
            ''' Topics 1 to 21 are numbered in a row; Eingabe jumps to 41, and 22 to 40 have no
            ''' member.
            ''' </summary>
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
            ''' <summary>
            ''' The plain types lie below 10: 1, 2, 3 and 5, with no member at 4.
            ''' </summary>
            Home = 1
            Ehrenamt_Artenschutz = 2
            BirdBase = 3
            Kataster_Online = 5
            ''' <summary>
            ''' range_Advanced and range_Professional mark boundaries. Light shares 10 with
            ''' range_Advanced, and 11 and 12 lie below 20, so Profi_Artenschutz (12) is at least
            ''' range_Advanced but less than range_Professional. A new type must be numbered inside
            ''' the right range.
            ''' </summary>
            range_Advanced = 10
            Light = range_Advanced
            Professional = 11
            Profi_Artenschutz = 12
            range_Professional = 20
            ''' <summary>
            ''' Multi_Base_CS, 21, is the only type above range_Professional; MultiBaseCS is an
            ''' alias of it.
            ''' </summary>
            Multi_Base_CS = 21
            MultiBaseCS = Multi_Base_CS
        End Enum

        Public Enum eAppEdition
            ''' <summary>
            ''' As in eAppType, MultiBaseCS is an alias of Multi_Base_CS, but here its value is 1,
            ''' not 21, so values of the two enums cannot stand in for each other.
            ''' </summary>
            Multi_Base_CS = 1
            MultiBaseCS = Multi_Base_CS
            MultiMapCS = 2
            Profi_Artenschutz = 3
            ConAllOO = 4
            BIRDBASE_FORM = 5
            Demo = 6
            Viewer = 7
        End Enum

        Public Enum eUserGroup
            ''' <summary>
            ''' clsUser.HasRights lets every group but Anwender through, and clsUser.Load takes
            ''' Anwender when tblBenutzer gives no group. Load casts the stored integer as it is, so
            ''' a number outside 1 to 3 becomes a value with no name.
            ''' </summary>
            <Description("Administrator")> Administrator = 1
            <Description("Gruppenleiter")> Gruppenleiter = 2
            <Description("Anwender")> Anwender = 3
        End Enum

        Public Enum eNavigation
            ''' <summary>
            ''' GoTo_Position, 0, is the default value of an eNavigation field.
            ''' </summary>
            GoTo_Position = 0
            Up = 1
            Down = 2
            GoTo_First = 3
            GoTo_Last = 4
        End Enum

        Public Enum eAddInType
            ''' <summary>
            ''' None, 0, is the default of an eAddInType field; GetEnumDescription gives its text
            ''' "Keine".
            ''' </summary>
            <Description("Keine")> None = 0
            <Description("Monitoring Wolf")> Monitoring_Wolf = 1
            <Description("Fischkataster")> Fischkataster = 2
            <Description("BatBase")> BatBase = 3
            <Description("BirdBase")> BirdBase = 4
            <Description("Fischkataster Aufnahme")> FischkatasterAufnahme = 5
            <Description("Fischkataster Beobachtung")> FischkatasterBeobachtung = 6
            <Description("Knallfrosch Tierbeobachtung")> Knalfroschtierbeobachtung = 7
            <Description("Knallfrosch Laichzeitenkarte")> Knallfroschlaichzeitenkarte = 8
            <Description("Monitoring Abschuss")> MonitoringAbschuss = 9
            <Description("Monitoring alle Artnachweise")> MonitoringAlleArtnachweise = 10
            <Description("Monitoring Datenpool")> MonitoringDatenpool = 11
            <Description("Monitoring Details")> MonitoringDetails = 12
            <Description("Monitoring sonstige Nachweise")> MonitoringKindofOther = 13
            <Description("Monitoring Meldeportal")> MonitoringMeldeportal = 14
            <Description("Monitoring Nestdaten")> MonitoringNestdaten = 15
            <Description("Monitoring Revierinformationen")> MonitoringRevierInfo = 16
            <Description("Monitoring Rissinformationen")> MonitoringRissinformationen = 17
            <Description("Monitoring Rudel")> MonitoringRudel = 18
            <Description("Monitoring Sonderarten")> MonitoringSonderarten = 19
            <Description("Monitoring Terminauswertung")> MonitoringTerminauswertung = 20
            <Description("Monitoring Totfund")> MonitoringTotfund = 21
        End Enum

        Public Enum eDataSourceMode
            ''' <summary>
            ''' Aliases share values: FilterItems and Filter are both 1, and
            ''' ListeAusgewaehlteEintraege and AktuelleListe are both 2, so there are four distinct
            ''' modes, 0 to 3.
            ''' </summary>
            Standard = 0
            FilterItems = 1
            Filter = 1
            ListeAusgewaehlteEintraege = 2
            AktuelleListe = 2
            KompletteTabelle = 3
        End Enum

        Public Enum eOrteDisplayType
            ''' <summary>
            ''' Orte_Liste is an alias of List, 0, the default value.
            ''' </summary>
            List = 0
            Treelist = 1
            Orte_Liste = List
        End Enum

        Public Enum eArtDisplayModus
            ''' <summary>
            ''' The descriptions are the texts GetEnumDescription returns for each mode.
            ''' </summary>
            <Description("Art")> NachArt = 1
            <Description("Name (V), Art (W)")> NachName_V_Art_W = 2
            <Description("Name (W), Art (V)")> NachName_W_Art_V = 3
            <Description("Art, Name (V)")> NachArt_Name_V = 4
            <Description("Art, Name (W)")> NachArt_Name_W = 5
            <Description("Deutscher Name (V)")> NachDeutschenName_V = 6
            <Description("Deutscher Name (W)")> NachDeutschenName_W = 7
            ''' <summary>
            ''' wissenschaftlicherName and DeutscherName are aliases of NachArt (1) and
            ''' NachDeutschenName_V (6), with no description of their own. They add no numbers, so 8
            ''' to 10 follow straight after 7.
            ''' </summary>
            wissenschaftlicherName = NachArt
            DeutscherName = NachDeutschenName_V
            <Description("Art mit Autor")> wissenschaftlicherName_Autor = 8
            <Description("Art mit Untergattung")> wissenschaftlicherName_Subgenus = 9
            <Description("Art mit Untergattung und Autor")> wissenschaftlicherName_Subgenus_Autor = 10
        End Enum

        Public Enum eKategorie
            ''' <summary>
            ''' Alle, -1, lies below NONE, 0, the default value. Reptilien is an alias of Amphibien
            ''' (1), whose description "Amphibien / Reptilien" names both.
            ''' </summary>
            <Description("Alle")> Alle = -1
            <Description("Keine")> NONE = 0
            <Description("Amphibien / Reptilien")> Amphibien = 1
            Reptilien = Amphibien
            <Description("Fische")> Fische = 2
            <Description("Vögel")> Voegel = 3
            <Description("Säugetiere")> Saeugetiere = 4
            <Description("Wirbellose")> Wirbellose = 5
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
            FFHBw = 7
            Bewegungsdaten = 8
        End Enum

        Public Enum eExportTypes
            ''' <summary>
            ''' Numbered 1 to 31 in a row. ohneVorgabe, 0, is declared last but is the default value
            ''' of an eExportTypes field.
            ''' </summary>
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
            LinearProj_Oekokartierung = 31
            ohneVorgabe = 0
        End Enum

        Public Enum eDataStatus
            ''' <summary>
            ''' Active, 0, is the default value of an eDataStatus field.
            ''' </summary>
            Active = 0
            Deleted = 1
            Recyclebin = 2
            NotFound = 3
        End Enum

        ''' <summary>How exactly a find spot was located.</summary>
        Public Enum eToleranz
            NoTolerance = 0
        End Enum

        ''' <summary>How the points of a map are gathered: each point, or one per grid cell of the given width.</summary>
        Public Enum eToleranz_Fundpunktkarte
            NaheFundpunkte = 0
            ''' <summary>
            ''' The values of the Fein, Grob and Raster members are the grid width in metres, e.g.
            ''' Raster60m = 60. NaheFundpunkte (0) and ClusterPoints (1) are not widths, so their
            ''' value cannot be read as a size.
            ''' </summary>
            ClusterPoints = 1
            Fein10m = 10
            Raster20m = 20
            Raster40m = 40
            Grob50m = 50
            Raster60m = 60
            Raster80m = 80
            Raster100m = 100
            Raster120m = 120
            Raster150m = 150
        End Enum

        ''' <summary>What the points of a map show: the find spots, their period, certainty or count, or a mapping grid.</summary>
        Public Enum eMapType
            Time = 1
            TimeUserRef = 2
            Quality = 3
            Count = 4
            Kartierkarte = 5
        End Enum

        ''' <summary>Colours of the pie charts on maps.</summary>
        Public Enum eTortendiagrammColor
            schwarz = 0
            multiBase = 1
        End Enum

        Public Enum eReferenzArtEditMode
            Artenkombis = 1
        End Enum

        ''' <summary>The kind of value an FFH assessment criterion takes.</summary>
        Public Enum eFFHDataType
            ''' <summary>
            ''' Double, Long and Date are in brackets because they are VB keywords; the members are
            ''' still named Double, Long and Date.
            ''' </summary>
            [Double] = 1
            Percent = 2
            Temp = 3
            [Long] = 4
            Length = 5
            Area = 6
            [Date] = 7
            RangeDouble = 8
            Text = 9
            DateBool = 10
            IntegerList = 11
        End Enum

        Public Enum eDetailColumns
            ''' <summary>
            ''' The keys of clsDetails, which holds at most one value per column.
            ''' </summary>
            Verschwunden = 1
            VerlustzeitpunktFFH_BfN = 2
            VorgaengerID_FFH_BfN = 3
        End Enum

        Public Enum eKBSLRTGruppe
            Bemerkungen = 1
            Gebietsgroesse = 2
            Kartierungen = 3
        End Enum

        Public Enum eSubSystems
            ClpBW = 1
        End Enum

        Public Enum eBioGeogrRegion
            Alpin_boreale = 1
        End Enum

        Public Enum eFilterEntity
            Beobachter = 1
        End Enum

        Public Enum eMapTypes
            Google = 1
            OStreetMap = 2
            DeLorme = 3
        End Enum

        Public Enum eUserRights
            ''' <summary>
            ''' clsUser.HasRights puts the name into its message, e.g. Backup gives "(Backup)". Its
            ''' decision depends only on the user group, not on which right is asked for.
            ''' </summary>
            ExportObs = 1
            Backup = 2
            ArtListen_ExportHerausgabeassistent = 3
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
            Komplett = 1
        End Enum

        Public Enum eInterfaceTableType
            TableView = 0
            Beobachtungen = 1
            Daten = 2
        End Enum

        Public Enum eMasterData
            ''' <summary>
            ''' Numbered from 0; each description matches its name, except SQLFunctions, whose text
            ''' is "SQL-Funktionen".
            ''' </summary>
            <Description("Netze")> Netze = 0
            <Description("Artnamen")> Artnamen = 1
            <Description("Artenbaum")> Artenbaum = 2
            <Description("Biotope")> Biotope = 3
            <Description("SQL-Funktionen")> SQLFunctions = 4
            <Description("Beobachter")> Beobachter = 5
            <Description("Benutzer")> Benutzer = 6
        End Enum

        ''' <summary>The text of an enum value's Description attribute, else its name.</summary>
        Public Shared Function GetEnumDescription(Value As [Enum]) As String
            ' ToString gives a member's name or, for a number with no member, its digits: an
            ' eAppType field never set gives "0". GetField then finds nothing, and the function
            ' returns "".
            Dim field As Reflection.FieldInfo = Value.GetType().GetField(Value.ToString())
            If field Is Nothing Then Return ""
            ' Without a Description attribute the name itself is returned: eMenuConstants.Log
            ' gives "Log", while eKategorie.Voegel gives "Vögel".
            Dim attr = DirectCast(Attribute.GetCustomAttribute(field, GetType(DescriptionAttribute)), DescriptionAttribute)
            Return If(attr Is Nothing, Value.ToString(), attr.Description)
        End Function
    End Class
End Namespace

Namespace NORNERIO.MultiBaseCS.Interfaces
    ''' <summary>
    ''' A second class of the same name. Inside NORNERIO.MultiBaseCS.BaseClasses, the name clsEnums
    ''' resolves to the BaseClasses class, so code there must qualify this one with its namespace.
    ''' </summary>
    Public Class clsEnums
        Public Enum eImportResult
            ''' <summary>
            ''' OK, 0, is the default value of an eImportResult field.
            ''' </summary>
            OK = 0
            Canceled = 1
            Failed = 2
        End Enum

        Public Enum eTypeInsectis
            Species = 0
        End Enum
    End Class
End Namespace
