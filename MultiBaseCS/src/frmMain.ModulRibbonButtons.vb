' Builds a "Modulauswahl" ribbon group on a module's ribbon tab, with one large drop-down button
' that opens a context menu listing the application's modules. The context menu is created lazily
' on the first call and kept in the form field _ContextMenuModulauswahl, and every later call
' reuses that same instance. Each menu item and the ribbon button pass an eMenuConstants value and
' route clicks to Menu_Clicked. The method maps a ShortcutBar.eModule value to the matching tag
' and tab, then adds the group only if that tab does not already hold a group with the same tag.
' Calling it twice for one module therefore still leaves just one group on the tab.
Imports DevExpress.XtraBars

Imports ComponentFactory.Krypton.Toolkit
Imports ComponentFactory.Krypton.Navigator
Imports ComponentFactory.Krypton.Workspace
Imports ComponentFactory.Krypton.Ribbon
Imports ComponentFactory.Krypton.Docking
Imports ComponentFactory.Krypton.Navigator.Localisation
Imports ComponentFactory.Krypton.Ribbon.Localisation
Imports ComponentFactory.Krypton.Workspace.Localisation
Imports ComponentFactory.Krypton.Navigator.FormInterface
Imports ComponentFactory.Krypton.Workspace.FormInterface

Imports ComponentFactory.Krypton.Docking.Enums
Imports ComponentFactory.Krypton.Docking.Events
Imports ComponentFactory.Krypton.Docking.StateCollection
Imports System.IO, System.Text

Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.UserControls

Imports NORNERIO.MultiBaseCS.Assistents

Partial Public Class frmMain

#Region "--------------------- ModulRibbonButtons ---------------------"
	''' <summary>
	''' Erzeugt die RibbonButtons für Modulwechsel zu erzeugten Modulen
	''' </summary>
	''' <param name="Tag">Gewünschtes Modul in Enum eMenuConstants</param>
	Private Sub Create_ModulRibbonButtons_Modulauswahl(Optional Modul As NORNERIO.MultiBaseCS.UserControls.ShortcutBar.eModule = ShortcutBar.eModule.Null,
											Optional Tag As eMenuConstants = Nothing, Optional Tab As KryptonRibbonTab = Nothing)

		' Both helper objects are created fresh on every call. clsControls fills the context menu
		' and clsRibbon creates the ribbon button; neither keeps state between calls here.
		Dim clsControls	As New NORNERIO.Standard.Components.clsControls
		Dim clsRibbon As New NORNERIO.Standard.KryptonEx.clsRibbon

		' Group is used twice: first as the loop variable while scanning the tab's existing
		' groups, then for the newly built group.
		Dim Group As KryptonRibbonGroup
		Dim Triple As KryptonRibbonGroupTriple
		Dim Button As KryptonRibbonGroupButton

		' This block runs only while the field is Nothing, and nothing in this method resets it.
		' So the menu, including the edition checks below, is evaluated once, on the first call.
		' Every tab's drop-down button then shares that one menu.
		If _ContextMenuModulauswahl Is Nothing Then
			_ContextMenuModulauswahl = New ContextMenuStrip()

			' Each item gets a name taken from the enum's text, a display caption, the
			' eMenuConstants value, a 16-pixel icon, a tooltip, a display style, the Menu_Clicked
			' handler and a shortcut key. This first entry toggles the module chooser with F2, and
			' a separator divides it from the module entries.
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Modulauswahl_Anzeigen.ToString, "Modulauswahl anzeigen/ausblenden", eMenuConstants._Modulauswahl_Anzeigen, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Shortcut_Bar), "Zeigt die Modulauswahl an oder blendet sie aus.", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.F2)
			clsControls.AddToolStripSeparator(_ContextMenuModulauswahl)
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Browser.ToString, "Browser", eMenuConstants._Browser, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Browser), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)

			' Items inside an AppType > Light check appear only in editions ranked above Light in
			' eAppType. The test depends on the numeric order of that enum's members. The same
			' check guards Explorer, Räumliche Einheiten, Importe, Etikettendruck, Fischkataster,
			' Monitoring Wolf and the Referenzpflege section.
			If _App.Version.AppType > clsEnums.eAppType.Light Then
				clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Explorer.ToString, "Explorer", eMenuConstants._Explorer, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Package), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
			End If

			' Modifier and key flags are combined with a bitwise Or. Keys.S Or Keys.Alt yields the
			' Alt+S shortcut that the tooltip's second line spells out.
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Stammdaten.ToString, "Stammdaten", eMenuConstants._Stammdaten, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Stammdaten), "Öffnet das Modul «Stammdaten»" & vbNewLine & "Alt + S", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.S Or Keys.Alt)

			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Orte_Und_Gebiete.ToString, "Orte und Gebiete", eMenuConstants._Orte_Und_Gebiete, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Shape), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.O Or Keys.Control)

			If _App.Version.AppType > clsEnums.eAppType.Light Then
				clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Region.ToString, "Räumliche Einheiten", eMenuConstants._Region, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Region), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.R Or Keys.Control)
			End If
			' Filemanager and Briefe use eMenuConstants members without the leading underscore
			' that most other entries use, so searches by name must allow for both forms.
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants.Filemanager.ToString, "Bilder und Dokumente", eMenuConstants.Filemanager, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Folder), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
			If _App.Version.AppType > clsEnums.eAppType.Light Then
				clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Importe.ToString, "Importe", eMenuConstants._Importe, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Import), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
			End If
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants.Briefe.ToString, "Briefe", eMenuConstants.Briefe, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Brief), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Eingabe.ToString, "Eingabe", eMenuConstants._Eingabe, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Edit), "Öffnet das Modul «Eingabe»" & vbNewLine & "Strg + E", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.E Or Keys.Control)
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Gruppenansicht.ToString, "Gruppenansicht", eMenuConstants._Gruppenansicht, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Gruppenansicht), "Öffnet das Modul «Gruppenansicht»" & vbNewLine & "Strg + G", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._KorrekturElemente.ToString, "Korrekturliste", eMenuConstants._KorrekturElemente, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Fehler), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._BatBase.ToString, "BatBase", eMenuConstants._BatBase, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Fledermaus), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._BirdBase.ToString, "BirdBase", eMenuConstants._BirdBase, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Bird), "Öffnet das Modul «BirdBase»" & vbNewLine & "Strg + B", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.B Or Keys.Control)
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Liste.ToString, "Liste", eMenuConstants._Liste, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Liste), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.L Or Keys.Control)
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Karte.ToString, "Karte", eMenuConstants._Karte, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Karte), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants.Kartenexport.ToString, "Kartenexport", eMenuConstants.Kartenexport, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Export), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Auswertung.ToString, "Auswertung", eMenuConstants._Auswertung, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Auswertung), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
			If _App.Version.AppType > clsEnums.eAppType.Light Then
				clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Etikettendruck.ToString, "Etikettendruck", eMenuConstants._Etikettendruck, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Label), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
			End If
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._WebTileKarte.ToString, "WebTile-Karte", eMenuConstants._WebTileKarte, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.WebTileWorld), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Extensions.ToString, "Erweiterungen", eMenuConstants._Extensions, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Extension), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)

			If _App.Version.AppType > clsEnums.eAppType.Light Then
				clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Fischkataster.ToString, "Fischkataster", eMenuConstants._Fischkataster, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Fisch), "Öffnet das Modul «Fischkataster».", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
			End If

			If _App.Version.AppType > clsEnums.eAppType.Light Then
				clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._MonitoringWolf.ToString, "Monitoring Wolf", eMenuConstants._MonitoringWolf, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Wolf), "Öffnet das Modul «Monitoring Wolf»." & vbNewLine & "Strg + W", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.W Or Keys.Control)
			End If

			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._FFHMonitoring.ToString, "FFH-Monitoring", eMenuConstants._FFHMonitoring, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Eyefind), "Öffnet das Modul «FFH-Monitoring»." & vbNewLine & "Strg + M", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.M Or Keys.Control)

			If _App.Version.AppType > clsEnums.eAppType.Light Then
				' This separator and the Referenzlistenpflege item below it are added only in
				' editions above Light. In a Light edition the menu therefore runs straight from
				' FFH-Monitoring to the closing separator.
				clsControls.AddToolStripSeparator(_ContextMenuModulauswahl, eMenuConstants._Separator_Referenzpflege.ToString)
			End If
			If _App.Version.AppType > clsEnums.eAppType.Light Then
				clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Referenzpflege.ToString, "Referenzlistenpflege", eMenuConstants._Referenzpflege, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Tool), "", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.T Or Keys.Control)
			End If

			' An unnamed separator sets off the final configuration entry from the module list in
			' every edition.
			clsControls.AddToolStripSeparator(_ContextMenuModulauswahl, "")

			' Last entry: it opens the module configuration and, like the rest, is handled by
			' Menu_Clicked with its own eMenuConstants value.
			clsControls.AddToolStripMenuItem(_ContextMenuModulauswahl, eMenuConstants._Anpassenneu.ToString, "Modulauswahl anpassen", eMenuConstants._Anpassenneu, _App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Left), "Öffnet die Modulkonfiguration.", ToolStripItemDisplayStyle.ImageAndText, AddressOf Menu_Clicked, Keys.None)
		End If

		' A recognised Modul overrides any Tag and Tab passed in. For the default Null or an
		' unlisted module, the caller's Tag and Tab are used unchanged.
		Select Case Modul
			' Example: Modul = Karte sets Tag to _Karte and Tab to Tab_Karte, even if the caller
			' passed some other Tag or Tab.
			Case ShortcutBar.eModule.Eingabe
				Tag = eMenuConstants._Eingabe
				Tab = Tab_Eingabe
			Case ShortcutBar.eModule.Stammdaten
				Tag = eMenuConstants._Stammdaten
				Tab = Tab_Stammdaten
			Case ShortcutBar.eModule.Browser
				Tag = eMenuConstants._Browser
				Tab = Tab_Browser
			Case ShortcutBar.eModule.BatBase
				Tag = eMenuConstants._BatBase
				Tab = Tab_BatBase
			Case ShortcutBar.eModule.BirdBase
				Tag = eMenuConstants._BirdBase
				Tab = Tab_BirdBase
			Case ShortcutBar.eModule.Liste
				Tag = eMenuConstants._Liste
				Tab = Tab_Liste
			Case ShortcutBar.eModule.Karte
				Tag = eMenuConstants._Karte
				Tab = Tab_Karte
			Case ShortcutBar.eModule.Auswertung
				Tag = eMenuConstants._Auswertung
				Tab = Tab_Auswertung
			Case ShortcutBar.eModule.Extensions
				Tag = eMenuConstants._Extensions
				Tab = Tab_Erweiterungen
			Case ShortcutBar.eModule.Etikettendruck
				Tag = eMenuConstants._Etikettendruck
				Tab = Tab_Etikettendruck
			Case ShortcutBar.eModule.Explorer
				Tag = eMenuConstants._Explorer
				Tab = Tab_Explorer
			Case ShortcutBar.eModule.FFHMonitoring
				Tag = eMenuConstants._FFHMonitoring
				Tab = Tab_FFHMonitoring
			Case ShortcutBar.eModule.WebTile
				Tag = eMenuConstants._WebTileKarte
				Tab = Tab_WebTileKarte
			Case ShortcutBar.eModule.Gruppenansicht
				Tag = eMenuConstants._Gruppenansicht
				Tab = Tab_Gruppenansicht
			Case ShortcutBar.eModule.MonitoringWolf
				Tag = eMenuConstants._MonitoringWolf
				Tab = Tab_MonitoringWolf
			Case ShortcutBar.eModule.Fischkataster
				Tag = eMenuConstants._Fischkataster
				Tab = Tab_Fischkataster
			Case ShortcutBar.eModule.KorrekturElemente
				Tag = eMenuConstants._KorrekturElemente
				Tab = Tab_KorrekturElemente
			Case ShortcutBar.eModule.OrteUndGebiete
				Tag = eMenuConstants._Orte_Und_Gebiete
				Tab = Tab_OrteUndGebiete
			Case ShortcutBar.eModule.Referenzpflege
				Tag = eMenuConstants._Referenzpflege
				Tab = Tab_Referenzpflege
			Case ShortcutBar.eModule.Regionen
				Tag = eMenuConstants._Region
				Tab = Tab_Regionen
			Case ShortcutBar.eModule.Filemanager
				Tag = eMenuConstants.Filemanager
				Tab = Tab_FileManager
			Case ShortcutBar.eModule.Briefe
				Tag = eMenuConstants.Briefe
				Tab = Tab_Briefe
			Case ShortcutBar.eModule.Importe
				Tag = eMenuConstants._Importe
				Tab = Tab_Importe
			' The module and menu names differ here: ExportMap maps to the Kartenexport constant
			' and Tab_ExportMap.
			Case ShortcutBar.eModule.ExportMap
				Tag = eMenuConstants.Kartenexport
				Tab = Tab_ExportMap
		End Select

		' With the default Null module and no Tab argument, the method stops here and adds no
		' ribbon group. The shared context menu has still been built above if it did not exist
		' yet.
		If Tab Is Nothing Then Exit Sub

		For Each Group In Tab.Groups
			' Duplicate guard: if any existing group on this tab carries the same tag, nothing is
			' added. A second call for Karte finds the _Karte group from the first call and leaves
			' Tab_Karte unchanged. Groups on different tabs do not affect each other.
			If Group.Tag = Tag Then Exit Sub
		Next

		' The new group stores Tag so that the duplicate check above can recognise it on later
		' calls.
		Group = New KryptonRibbonGroup
		With Group
			.Tag = Tag
			' AllowCollapsed = False keeps this group shown at full size instead of collapsing
			' when the ribbon runs short of width. DialogBoxLauncher = False suppresses the small
			' launcher button in the group's caption.
			.AllowCollapsed = False
			.Image = Nothing
			.TextLine1 = "Modulauswahl"
			.Visible = True
			.DialogBoxLauncher = False
		End With

		' A triple with a Large minimum size keeps the button at its large size, which shows the
		' 32-pixel icon passed below.
		Triple = New KryptonRibbonGroupTriple With {.MinimumSize = GroupItemSize.Large}
		Group.Items.Add(Triple)

		' The helper places the button inside the triple. It passes the 32- and 16-pixel
		' Shortcut_Bar icons, the same tag as the group, the drop-down button type, the tooltip
		' title and text, no shortcut key, and Menu_Clicked as the click handler.
		Button = clsRibbon.Control_Create_KryptonRibbonGroupButton(Triple,
																	"Modulauswahl",
																	"",
																	_App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons32.Shortcut_Bar),
																	_App.NetObjects.RessourcenFiles.GetImage(NORNERIO.Standard.RessourcenFiles.eIcons16.Shortcut_Bar),
																	Tag,
																	GroupButtonType.DropDown,
																	"Modulauswahl",
																	"Öffnet ein Modul",
																	Keys.None,
																	True, True,
																	AddressOf Menu_Clicked)
		' The drop-down shows the shared module menu. Since one ContextMenuStrip instance is
		' attached to the button on every tab, any change to that menu shows up in all of them.
		Button.ContextMenuStrip = _ContextMenuModulauswahl

		' The group is added to the tab only after its triple and button are fully set up, so the
		' tab never holds a half-built group.
		Tab.Groups.Add(Group)

	End Sub
#End Region

End Class
