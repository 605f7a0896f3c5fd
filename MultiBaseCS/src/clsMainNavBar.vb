''' <summary>
''' Configures the DevExpress NavBarControl passed in and maps ShortcutBar modules to display names
''' and icons.
''' </summary>
Public Class clsMainNavBar

    ''' <summary>
    ''' The constructor stores the same control object it receives, so the layout that CreateNavBar
    ''' applies shows up on the caller's own NavBarControl.
    ''' </summary>
    Private _NavBarControl As DevExpress.XtraNavBar.NavBarControl
    ''' <summary>
    ''' This one resource instance, created with the class, serves every image lookup in
    ''' Get_ModulImage.
    ''' </summary>
    Private _Res As New NORNERIO.Standard.RessourcenFiles.clsRessourcen
    Private _App As NORNERIO.MultiBaseCS.BaseClasses.clsApplication
    Private cAppType As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eAppType

    ''' <summary>
    ''' Keeps the control reference and the application type. No layout changes happen until
    ''' CreateNavBar is called.
    ''' </summary>
    Public Sub New(ByRef NavBarControl As DevExpress.XtraNavBar.NavBarControl, AppType As NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eAppType)
        ' The control is not checked for Nothing here. A Nothing control fails only later, when
        ' CreateNavBar dereferences it inside its With block.
        _NavBarControl = NavBarControl
        cAppType = AppType
    End Sub


    ''' <summary>
    ''' Switches to NavigationPane style with an ExpandedWidth of 200 and no overflow button, then
    ''' clears all groups and items. Repeated calls therefore start from an empty bar rather than
    ''' adding duplicates.
    ''' </summary>
    Public Sub CreateNavBar()

        ' With evaluates _NavBarControl once, so every setting and both Clear calls below act on
        ' that one control instance.
        With _NavBarControl
            ' The OptionsNavPane settings that follow belong to the NavigationPane view chosen on
            ' this line.
            .PaintStyleKind = DevExpress.XtraNavBar.NavBarViewKind.NavigationPane
            ' This sets the pane's width while expanded. Collapsing the pane does not change this
            ' value.
            .OptionsNavPane.ExpandedWidth = 200
            .OptionsNavPane.ShowOverflowButton = False
            ' Get_ModulImage supplies its icons from the eIcons16 set, and this setting keeps the
            ' overflow panel on small images as well.
            .NavigationPaneOverflowPanelUseSmallImages = True

            ' Groups and Items are separate collections, so both are cleared. Clearing only Groups
            ' would leave the items from an earlier call in Items.
            .Groups.Clear()
            .Items.Clear()
        End With
    End Sub

    ''' <summary>
    ''' Returns the German display name for each module. A value without a Case returns an empty
    ''' string, so a new eModule member needs an entry here and in Get_ModulImage.
    ''' </summary>
    Private Function Get_ModulName(Modul As NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule) As String

        ' Select Case compares the enum value and returns at the first match, and each member
        ' appears only once. For example, eModule.Map returns "Karte".
        Select Case Modul
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Browser : Return "Browser"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Explorer : Return "Explorer"
            ' Display strings need not match member names. ModEingabe shows as "Eingabe", and List
            ' shows as "Liste".
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.ModEingabe : Return "Eingabe"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.GruppenAnsicht : Return "Gruppenansicht"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.List : Return "Liste"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Map : Return "Karte"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.BatBase : Return "BatBase"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.BirdBase : Return "BirdBase"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Stammdaten : Return "Stammdaten"
            ' Orte gets a longer label, "Orte und Gebiete", while Raeumliche_Einheiten has its own
            ' separate entry further down.
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Orte : Return "Orte und Gebiete"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.FFH_Monitoring : Return "FFH-Monitoring"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.WebMap : Return "WebTile-Karte"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Erweiterungen : Return "Erweiterungen"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Etikett : Return "Etikettendruck"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Auswertung : Return "Auswertung"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Wolf_Monitoring : Return "Monitoring Wolf"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Fischkataster : Return "Fischkataster"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Referenzlistenpflege : Return "Referenzlistenpflege"
            ' This literal contains "ä", so the source file's encoding must preserve it. Otherwise
            ' the label shows garbled characters.
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Raeumliche_Einheiten : Return "Räumliche Einheiten"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.BildImport : Return "Bilder und Dokumente"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Briefe : Return "Briefe"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Importe : Return "Importe"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Import_Bewegungsdaten : Return "Import Bewegungsdaten"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.KartenExport : Return "Kartenexport"
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Korrekturliste : Return "Korrekturliste"
            ' Progress is the last mapped member. Every member listed here also has a Case in
            ' Get_ModulImage.
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Progress : Return "Fortschritt"

            ' An integer cast to eModule that matches no member also ends here. For example,
            ' CType(999, eModule) yields "" rather than an exception.
            Case Else : Return ""
        End Select
    End Function
    ''' <summary>
    ''' Returns the icon for each module from the eIcons16 set. Unmapped values fall back to
    ''' Modul_Device, the same icon Erweiterungen uses, so a missing Case shows no error.
    ''' </summary>
    Private Function Get_ModulImage(Modul As NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule) As Image

        ' Each call goes to _Res.GetImage again, and nothing is cached in this class. Repeated
        ' lookups for the same module therefore repeat the resource call.
        Select Case Modul
            ' The Case order differs from Get_ModulName. Order has no effect, because each value
            ' appears only once.
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Browser : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Browser)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Explorer : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Explorer)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.ModEingabe : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Eingabe)
            ' Icon names do not follow module names. GruppenAnsicht takes Modul_GruppentabelleNeu,
            ' and List takes Modul_Formulartabelle.
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.GruppenAnsicht : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_GruppentabelleNeu)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.List : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Formulartabelle)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Map : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Karte)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.BatBase : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Batbase)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.BirdBase : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Birdbase)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Orte : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Orte)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Stammdaten : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Stammdaten)
            ' Erweiterungen shares Modul_Device with Case Else. Its icon therefore cannot be told
            ' apart from that of an unmapped module.
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Erweiterungen : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Device)
            ' WebMap takes Modul_GPS, which keeps it visually distinct from Map and its
            ' Modul_Karte icon.
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.WebMap : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_GPS)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Wolf_Monitoring : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Icon126)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Fischkataster : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Icon1337)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.FFH_Monitoring : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Icon483)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Auswertung : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Badge)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.KartenExport : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Icon1900)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Etikett : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Etiketten)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Referenzlistenpflege : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Ellipsis)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Raeumliche_Einheiten : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Gebiete)
            ' BildImport is labelled "Bilder und Dokumente" and shown with the
            ' Modul_MonitoringLupe icon.
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.BildImport : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_MonitoringLupe)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Importe : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Importe)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Briefe : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Briefumschlag)
            ' Import_Bewegungsdaten uses the Modul_Korrekturliste icon, while Korrekturliste
            ' itself uses Modul_Schere.
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Import_Bewegungsdaten : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Korrekturliste)
            ' Since Import_Bewegungsdaten already holds Modul_Korrekturliste, changing either Case
            ' means checking the other one so that both modules stay distinguishable.
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Korrekturliste : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Schere)
            Case NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule.Progress : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Fortschritt)

            ' Unlike Get_ModulName, which returns "" for an unmapped value, this branch still
            ' returns an image. A missing Case therefore shows a real icon next to an empty label.
            Case Else : Return _Res.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Modul_Device)
        End Select
    End Function


End Class
