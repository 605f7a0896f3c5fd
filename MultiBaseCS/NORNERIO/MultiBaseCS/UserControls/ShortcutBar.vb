Imports System.ComponentModel

Namespace NORNERIO.MultiBaseCS.UserControls
    ''' <summary>The module bar: holds the list of the program's modules.</summary>
    Public Class ShortcutBar
        ''' <summary>
        ''' One value per module. The files name several modules in more than one way; each other name is
        ''' an alias with the same value. A value is also the number in the module's panel and nav bar group.
        ''' </summary>
        Public Enum eModule
            ''' <summary>
            ''' The value -1 lies outside the module numbers 1 to 32, and no member has the value 0,
            ''' so an eModule left at its default of 0 matches no name here.
            ''' </summary>
            <Description("Keines")> none = -1
            ''' <summary>
            ''' Aliases are the same value, not separate members: Undefined = none is True, and in a
            ''' Select Case a second branch for another alias of one value is never reached.
            ''' </summary>
            Undefined = none
            Null = none
            ''' <summary>
            ''' Einstellungen also has the value -1, so it compares equal to none and to every other
            ''' alias of it.
            ''' </summary>
            Einstellungen = none
            ''' <summary>
            ''' The main values run without gaps from 1 to 32. A new module needs a value not yet
            ''' used, because reusing a number makes the new name an alias of that module.
            ''' </summary>
            <Description("Browser")> Browser = 1
            Startseite = Browser
            <Description("Explorer")> Explorer = 2
            <Description("Eingabe")> Eingabe = 3
            ''' <summary>
            ''' Fledermaus takes 3 from Eingabe, not 7 from BatBase, so Fledermaus = BatBase is
            ''' False.
            ''' </summary>
            Fledermaus = Eingabe
            Suchfenster = Eingabe
            <Description("Gruppenansicht")> Gruppenansicht = 4
            Gruppe = Gruppenansicht
            Gruppenfunde = Gruppenansicht
            Gruppen = Gruppenansicht
            <Description("Liste")> Liste = 5
            Beobachtungen = Liste
            mObservations = Liste
            Movebank = Liste
            <Description("Karte")> Karte = 6
            OverviewMap = Karte
            Fundortkarte = Karte
            Fundpunkte = Karte
            <Description("BatBase")> BatBase = 7
            FledermausMonitoring = BatBase
            <Description("BirdBase")> BirdBase = 8
            BiologischeDatenbank = BirdBase
            BioDat = BirdBase
            VoeBa = BirdBase
            <Description("Stammdaten")> Stammdaten = 9
            mMasterdata = Stammdaten
            Suche = Stammdaten
            Biotopsuche = Stammdaten
            ''' <summary>
            ''' A description can differ from its member name, as here with spaces, so the name
            ''' alone does not give the text shown.
            ''' </summary>
            <Description("Orte und Gebiete")> OrteUndGebiete = 10
            OrteGebiete = OrteUndGebiete
            Fundortsuche = OrteUndGebiete
            <Description("FFH-Monitoring")> FFH_Monitoring = 11
            FFHMonitoring = FFH_Monitoring
            <Description("WebTile-Karte")> WebTileKarte = 12
            WebTile = WebTileKarte
            <Description("Erweiterungen")> Erweiterungen = 13
            Zusatzmodule = Erweiterungen
            Extensions = Erweiterungen
            <Description("Etikettendruck")> Etikettendruck = 14
            Etiketten = Etikettendruck
            <Description("Auswertung")> Auswertungen = 15
            Auswertung = Auswertungen
            <Description("Monitoring Wolf")> MonitoringWolf = 16
            <Description("Fischkataster")> Fischkataster = 17
            <Description("Referenzlistenpflege")> Referenzlistenpflege = 18
            ReferenzPflege = Referenzlistenpflege
            Artenschlüssel = Referenzlistenpflege
            <Description("Räumliche Einheiten")> Raeumliche_Einheiten = 19
            Regionen = Raeumliche_Einheiten
            <Description("Bilder und Dokumente")> Bilder_und_Dokumente = 20
            Dateimanager = Bilder_und_Dokumente
            FileManager = Bilder_und_Dokumente
            Dateiverwaltung = Bilder_und_Dokumente
            <Description("Briefe")> Briefe = 21
            <Description("Importe")> Importe = 22
            Import = Importe
            Datenaustausch = Importe
            <Description("Import Bewegungsdaten")> Import_Bewegungsdaten = 23
            ''' <summary>
            ''' ImportBirdBase is 23, the value of Import_Bewegungsdaten, not the 8 of BirdBase.
            ''' </summary>
            ImportÖffentlich = Import_Bewegungsdaten
            ImportBirdBase = Import_Bewegungsdaten
            <Description("Kartenexport")> Kartenexport = 24
            ExportKarte = Kartenexport
            ExportMap = Kartenexport
            <Description("Korrekturliste")> Korrekturliste = 25
            KorrekturElemente = Korrekturliste
            <Description("Fortschritt")> Progress = 26
            ExportLogUserControl = Progress
            ProgressBar = Progress
            <Description("Dieses Programm")> DiesesProgramm = 27
            <Description("Support")> Support = 28
            <Description("Analyse Wolf")> AnalyseWolf = 29
            <Description("Eine Überlassung")> Eine_Überlassung = 30
            <Description("Erfassungstool")> Erfassungstool = 31
            <Description("Export Access")> ExportAccess = 32
        End Enum

        ''' <summary>
        ''' An alias passes the same number as its main member, so GetEnumDescription(Fundortkarte)
        ''' hands the value 6 to clsEnums exactly as GetEnumDescription(Karte) does.
        ''' </summary>
        Public Shared Function GetEnumDescription(Modul As eModule) As String
            Return BaseClasses.clsEnums.GetEnumDescription(Modul)
        End Function
    End Class
End Namespace
