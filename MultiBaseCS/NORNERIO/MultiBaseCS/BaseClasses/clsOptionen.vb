Namespace NORNERIO.MultiBaseCS.BaseClasses
    ''' <summary>The program's options: what the administrator allows, which modules are shown, how data is viewed.</summary>
    Public Class clsOptionen
        ''' <summary>
        ''' Each settings group is created once with its owner, and these references never change;
        ''' callers change the groups' properties instead. Creating the groups reads the registry:
        ''' the view settings read EPSG and the add-in settings read every module flag.
        ''' </summary>
        Public ReadOnly Property Options As New clsOptions
        Public ReadOnly Property AdminSettings As New clsAdminSettings
        Public ReadOnly Property ViewSettings As New clsViewSettings
        Public ReadOnly Property AppSettings As New clsAppSettings
        Public ReadOnly Property MapViewSettings As New clsMapViewSettings
        Public ReadOnly Property AddInSettings As New clsAddInSettings
        Public ReadOnly Property LocalizationSettings As New clsLocalizationSettings

        Public Class clsOptions
            Public Property IsOpenDataBaseWithWriteProtection As Boolean
            ''' <summary>Records per background job of an export.</summary>
            Public Property WorkerItem_SplitterRows As Integer = 50000
            Public Property ArtDisplayModus As clsEnums.eArtDisplayModus = clsEnums.eArtDisplayModus.NachArt
            ''' <summary>The biotope list in use and its version; blank where none is chosen.</summary>
            Public Property Biotopliste_Name As String = ""
            Public Property Biotopliste_Version As String = ""
        End Class

        ''' <summary>What the database administrator switches off.</summary>
        Public Class clsAdminSettings
            ''' <summary>
            ''' Every flag starts False, so each module is allowed and the server name and browser
            ''' connection stay on until a value is set here.
            ''' </summary>
            Public Property IsNoShowServerName As Boolean
            Public Property IsNoBrowserConnection As Boolean
            Public Property ExcludeModul_Explorer As Boolean
            Public Property ExcludeModul_RaeumlicheEinheiten As Boolean
            Public Property ExcludeModul_BilderUndDokumente As Boolean
            Public Property ExcludeModul_Korrekturliste As Boolean
            Public Property ExcludeModul_BatBase As Boolean
            Public Property ExcludeModul_Karte As Boolean
            Public Property ExcludeModul_Kartenexport As Boolean
            Public Property ExcludeModul_Etikettendruck As Boolean
            Public Property ExcludeModul_Erweiterungen As Boolean
            Public Property ExcludeModul_Fischkataster As Boolean
            Public Property ExcludeModul_MonitoringWolf As Boolean
            Public Property ExcludeModul_FFHMonitoring As Boolean
            Public Property ExcludeModul_Referenzlistenpflege As Boolean
        End Class

        Public Class clsViewSettings
            Public Property IsExcludeAddInData As Boolean
            ''' <summary>
            ''' These are the starting values of the Krypton palette and the DevExpress skin;
            ''' neither is loaded from or saved to the registry by this class.
            ''' </summary>
            Public Property VisualTheme As ComponentFactory.Krypton.Toolkit.PaletteModeManager = ComponentFactory.Krypton.Toolkit.PaletteModeManager.Office2010Blue
            Public Property DevExSkinStyle As New DevExpress.LookAndFeel.SkinStyle("Office 2019 Colorful")
            ''' <summary>The coordinate system in which coordinates are shown; kept for the next start by Store.</summary>
            Public Property EPSG As Integer = CInt(New NORNERIO.Standard.BaseClasses.clsRegistry().Get34uAppSetting("MultiBaseCS", "Settings", "EPSG", "4326"))

            ''' <summary>
            ''' Writes only EPSG, under the same key the EPSG initializer reads, with "4326" as that
            ''' read's fallback. The value travels as decimal text: 25832 is saved as "25832", and
            ''' CInt turns it back into 25832 on the next start. The other view settings are not
            ''' saved by this call.
            ''' </summary>
            Public Sub Store()
                Call New NORNERIO.Standard.BaseClasses.clsRegistry().Save34uAppSetting("MultiBaseCS", "Settings", "EPSG", CStr(EPSG))
            End Sub
        End Class

        Public Class clsAppSettings
            Public Property IsShowTK25Gitter As Boolean
        End Class

        Public Class clsMapViewSettings
            ''' <summary>
            ''' This is a plain integer that starts at 0. Nothing in this class loads or saves it,
            ''' unlike the enum MapType of the localization settings.
            ''' </summary>
            Public Property MapType As Integer
            ''' <summary>Whether a map takes the name of its layer as its caption.</summary>
            Public Property IsAutoMapCaption As Boolean = True
            Public Property MapDiagramColor As NORNERIO.Standard.RessourcenFiles.eFundpunkte = NORNERIO.Standard.RessourcenFiles.eFundpunkte.kreisSchwarz
            ''' <summary>The periods of a period map: up to Jahr_1, to Jahr_2, to Jahr_3 and later; each with its colour and point size (0 = no year).</summary>
            Public Property Zeitraum_Jahr_1 As Integer = 1990
            Public Property Zeitraum_Jahr_2 As Integer = 2000
            Public Property Zeitraum_Jahr_3 As Integer = 2010
            Public Property Zeitraum_Color_0 As NORNERIO.Standard.RessourcenFiles.eFundpunkte = NORNERIO.Standard.RessourcenFiles.eFundpunkte.IconGrau
            Public Property Zeitraum_Color_1 As NORNERIO.Standard.RessourcenFiles.eFundpunkte = NORNERIO.Standard.RessourcenFiles.eFundpunkte.IconGelb
            Public Property Zeitraum_Color_2 As NORNERIO.Standard.RessourcenFiles.eFundpunkte = NORNERIO.Standard.RessourcenFiles.eFundpunkte.IconGruen
            Public Property Zeitraum_Color_3 As NORNERIO.Standard.RessourcenFiles.eFundpunkte = NORNERIO.Standard.RessourcenFiles.eFundpunkte.IconBlau
            Public Property Zeitraum_Color_4 As NORNERIO.Standard.RessourcenFiles.eFundpunkte = NORNERIO.Standard.RessourcenFiles.eFundpunkte.IconRot
            Public Property Zeitraum_PointSize_0 As Integer = 8
            Public Property Zeitraum_PointSize_1 As Integer = 8
            Public Property Zeitraum_PointSize_2 As Integer = 8
            Public Property Zeitraum_PointSize_3 As Integer = 8
            Public Property Zeitraum_PointSize_4 As Integer = 8
        End Class

        ''' <summary>Which modules the nav bar shows.</summary>
        Public Class clsAddInSettings
            ''' <summary>
            ''' These True defaults become the registry fallbacks in the constructor, so a module
            ''' with no stored value is shown.
            ''' </summary>
            Public Property IsShowModul_OrteUndGebiete As Boolean = True
            Public Property IsShowModul_Eingabe As Boolean = True
            Public Property IsShowModul_Gruppenansicht As Boolean = True
            Public Property IsShowModul_Karte As Boolean = True
            Public Property IsShowModul_WebTileKarte As Boolean = True
            Public Property IsShowModul_BatBase As Boolean = True
            Public Property IsShowModul_Erweiterungen As Boolean = True
            Public Property IsShowModul_MonitoringWolf As Boolean = True
            Public Property IsShowModul_Fischkataster As Boolean = True
            Public Property IsShowModul_Monitoring As Boolean = True
            Public Property IsShowModul_TaxaPflege As Boolean = True

            ''' <summary>The choice kept for the next start (registry, Settings\Module).</summary>
            Public Sub New()
                ' Property initializers run before this body, so p.GetValue(Me) yields True and
                ' CStr gives "True" as the fallback. A flag becomes True only when the stored text
                ' equals CStr(True). With no key, the fallback "True" keeps the module shown; with
                ' "False" stored, it is hidden. SetValue hands a Boolean to every public property
                ' that reflection finds, so any property added to this class must be a Boolean.
                Dim Registry As New NORNERIO.Standard.BaseClasses.clsRegistry
                For Each p In [GetType]().GetProperties()
                    p.SetValue(Me, Registry.Get34uAppSetting("MultiBaseCS", "Settings\Module", p.Name, CStr(p.GetValue(Me))) = CStr(True))
                Next
            End Sub

            ''' <summary>
            ''' Writes each public property under its own name as "True" or "False", which is the
            ''' same key set the constructor reads. A change made in the program survives a restart
            ''' only if this is called.
            ''' </summary>
            Public Sub Store()
                Dim Registry As New NORNERIO.Standard.BaseClasses.clsRegistry
                For Each p In [GetType]().GetProperties()
                    Registry.Save34uAppSetting("MultiBaseCS", "Settings\Module", p.Name, CStr(p.GetValue(Me)))
                Next
            End Sub
        End Class

        ''' <summary>Where the user works: the map type of the map dialogs.</summary>
        Public Class clsLocalizationSettings
            ''' <summary>
            ''' The default OStreetMap applies to each new instance, because this class never reads
            ''' the stored value back.
            ''' </summary>
            Public Property MapType As clsEnums.eMapTypes = clsEnums.eMapTypes.OStreetMap

            Public Sub Store()
                ' CInt makes the saved text the enum's number: a member whose value is 3 is stored
                ' as "3".
                Call New NORNERIO.Standard.BaseClasses.clsRegistry().Save34uAppSetting("MultiBaseCS", "Settings", "MapType", CStr(CInt(MapType)))
            End Sub
        End Class
    End Class
End Namespace
