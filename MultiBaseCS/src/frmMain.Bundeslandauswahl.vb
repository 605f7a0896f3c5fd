' Adds a "Bundesland" ribbon group to a module's ribbon tab, with a drop-down button whose menu
' lists Germany and its sixteen states. The menu is built once, stored in
' _ContextMenuBundeslandauswahl, and the same instance is attached to every such button. The menu
' entries and the button all route clicks to Menu_Clicked with their menu constant as the
' identifier. Calling the method again for a tab that already has the group changes nothing.
Imports NORNERIO.Standard
Imports NORNERIO.Standard.Plugins
Imports NORNERIO.Standard.KryptonEx
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums
Imports NORNERIO.Standard.RessourcenFiles
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.UserControls.ShortcutBar
Imports NORNERIO.MultiBaseCS.UserControls.NavigationOption
Imports ComponentFactory.Krypton.Ribbon
Imports ComponentFactory.Krypton.Toolkit
Imports DevExpress.XtraNavBar

Partial Public Class frmMain
  Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Attributes"

    Private Bundesland As eBundeslaender


#End Region

#Region "Properties"

#End Region

#Region "Methods"

  ''' <summary>
  ''' Modul picks the tag and tab; for Null, Datenaustausch and Einstellungen the caller's Tag and
  ''' Tab arguments are used instead. With all defaults, Tab is Nothing and the method returns
  ''' without doing anything.
  ''' </summary>
  Private Sub Create_ModulRibbonButtons_Bundeslandauswahl(Optional ByVal Modul As eModule = eModule.Null, Optional ByVal Tag As clsEnums.eMenuConstants = Nothing, Optional ByVal Tab As KryptonRibbonTab = Nothing)

    Dim objGroup As KryptonRibbonGroup
    ' objControls builds the menu entries and objRibbon builds the ribbon button.
    Dim objControls As New clsControls
    Dim objRibbon As New clsRibbon

    Dim objContainer As KryptonRibbonGroupTriple
    Dim objRibbonGroupButton As KryptonRibbonGroupButton

    ' Builds the menu only on the first call, so later calls for other modules reuse the same
    ' entries instead of adding duplicates.
    If _ContextMenuBundeslandauswahl Is Nothing Then

      _ContextMenuBundeslandauswahl = New ContextMenuStrip

      With objControls

        ' The whole-country entry comes first and is set apart from the state entries by a
        ' separator. Each entry uses its constant's name as the item name and the constant itself
        ' as the identifier.
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20016.ToString, "Deutschland", clsEnums.eMenuConstants.m20016, , , , AddressOf Menu_Clicked)
        .AddToolStripSeparator(_ContextMenuBundeslandauswahl)

        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20001.ToString, "Baden-Württemberg", clsEnums.eMenuConstants.m20001, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20002.ToString, "Bayern", clsEnums.eMenuConstants.m20002, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20017.ToString, "Berlin", clsEnums.eMenuConstants.m20017, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20003.ToString, "Brandenburg", clsEnums.eMenuConstants.m20003, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20004.ToString, "Bremen", clsEnums.eMenuConstants.m20004, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20005.ToString, "Hamburg", clsEnums.eMenuConstants.m20005, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20006.ToString, "Hessen", clsEnums.eMenuConstants.m20006, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20007.ToString, "Mecklenburg-Vorpommern", clsEnums.eMenuConstants.m20007, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20008.ToString, "Niedersachsen", clsEnums.eMenuConstants.m20008, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20009.ToString, "Nordrhein-Westfalen", clsEnums.eMenuConstants.m20009, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20010.ToString, "Rheinland-Pfalz", clsEnums.eMenuConstants.m20010, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20011.ToString, "Saarland", clsEnums.eMenuConstants.m20011, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20012.ToString, "Sachsen", clsEnums.eMenuConstants.m20012, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20013.ToString, "Sachsen-Anhalt", clsEnums.eMenuConstants.m20013, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20014.ToString, "Schleswig-Holstein", clsEnums.eMenuConstants.m20014, , , , AddressOf Menu_Clicked)
        .AddToolStripMenuItem(_ContextMenuBundeslandauswahl, clsEnums.eMenuConstants.m20015.ToString, "Thüringen", clsEnums.eMenuConstants.m20015, , , , AddressOf Menu_Clicked)

      End With

    End If

    ' Each listed module overrides both Tag and Tab, so for those modules the caller's values are
    ' ignored. For example, Modul = Liste yields Tag m592 on Tab_Liste.
    Select Case Modul

      Case eModule.Eingabe
        Tag = clsEnums.eMenuConstants.m590
        Tab = Me.Tab_Eingabe

      Case eModule.Liste
        Tag = clsEnums.eMenuConstants.m592
        Tab = Me.Tab_Liste

      Case eModule.Karte
        Tag = clsEnums.eMenuConstants.m593
        Tab = Me.Tab_Karte

      Case eModule.ExportMap
        Tag = clsEnums.eMenuConstants.m596
        Tab = Me.Tab_ExportMap

      Case eModule.FFHMonitoring
        Tag = 594
        Tab = Me.Tab_FFHMonitoring

      Case eModule.Gruppenansicht
        Tag = clsEnums.eMenuConstants.m591
        Tab = Me.Tab_Gruppenansicht

      Case eModule.Referenzpflege
        Tag = clsEnums.eMenuConstants.m595
        Tab = Me.Tab_Referenzpflege

      ' These modules set nothing, so the method falls through with whatever Tag and Tab were
      ' passed in.
      Case eModule.Null

      Case eModule.Datenaustausch

      Case eModule.Einstellungen

    End Select

    ' Without a target tab there is nowhere to add the group.
    If Tab Is Nothing Then Return

    ' A group on the tab whose Tag equals this module's tag means the group was already added, so
    ' the method exits early. This keeps repeated calls from stacking identical groups.
    For Each objGroup In Tab.Groups

      If objGroup.Tag = Tag Then Return

    Next

    ' The group is tagged with the module's tag, which is what the duplicate check above looks for
    ' on later calls.
    objGroup = New KryptonRibbonGroup
    With objGroup
      .Tag = Tag
      ' AllowCollapsed = False keeps the group from collapsing, and no dialog launcher is shown.
      .AllowCollapsed = False
      .Image = Nothing
      .TextLine1 = "Bundesland"
      .Visible = True
      .DialogBoxLauncher = False

    End With

    ' The triple container is forced to large size so the button shows its 32-pixel area icon.
    objContainer = New KryptonRibbonGroupTriple
    objContainer.MinimumSize = GroupItemSize.Large

    objGroup.Items.Add(objContainer)

    ' The button gets the same Tag as its group, is a drop-down type, and raises Menu_Clicked. Its
    ' caption, tooltip title and tooltip text are fixed German strings.
    objRibbonGroupButton = objRibbon.Control_Create_KryptonRibbonGroupButton(objContainer, "Bundesland",
                                                                       "", _App.NetObjects.RessourcenFiles.GetImage(eIcons32.Flaeche),
                                                                       Nothing,
                                                                       Tag,
                                                                       GroupButtonType.DropDown, "Bundeslandauswahl", "Wählen Sie hier ein anderes Bundesland aus.",
                                                                       System.Windows.Forms.Keys.None, True, True,
                                                                       AddressOf Menu_Clicked)

    ' Links the shared menu to this button. Every tab's button points at the same ContextMenuStrip
    ' instance.
    objRibbonGroupButton.ContextMenuStrip = _ContextMenuBundeslandauswahl

    ' The group is added to the tab only after it is fully built, so the tab never holds a
    ' half-configured group.
    Tab.Groups.Add(objGroup)

  End Sub


#End Region

#Region "Windows Form Designer generated code"

#End Region

End Class
