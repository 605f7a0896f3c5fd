' Builds the ribbon group of filter commands for one of three views, chosen by a menu-constant
' tag, and attaches it to the ribbon tab of that view. A first Select Case creates the group and
' its caption. A second adds the report-filter buttons, which depend on the app edition and app
' type in _App.Version. A third adds the filter-row, SQL and assistant buttons for the other two
' tags. A last one puts the group on Tab_Liste, Tab_OrteUndGebiete or Tab_Stammdaten. Every button
' passes its own eMenuConstants value and Menu_Clicked as handler, so all clicks reach one
' dispatcher that tells them apart by constant.
Option Compare Binary
Imports ComponentFactory.Krypton.Ribbon
Imports ComponentFactory.Krypton.Toolbar
Imports ComponentFactory.Krypton.Docking
Imports ComponentFactory.Krypton.Navigator
Imports ComponentFactory.Krypton.Workspace
Imports ComponentFactory.Krypton.Toolkit

Imports MultiBaseCS.frmMain
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.WindowsAPICodePack.Shell
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.MapProviders
Imports GMap.NET.ObjectModel
Imports NORNERIO
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Interfaces
Imports clsEnums = NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports NORNERIO.MultiBaseCS.Assistents.clsFilter
Imports NORNERIO.MultiBaseCS.Tables.clsEnums


Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


#Region "Botschaft"

  ''' <summary>
  ''' Creates one filter group per call. A tag outside the three handled constants adds nothing to
  ''' the ribbon. Calling it twice with the same tag adds a second group to the same tab.
  ''' </summary>
  Private Sub Ribbon_AddGroupFilter(Tag As Object)

    Dim Control As New Standard.Components.clsControls
    ' Helper that creates the group and each button; every button in this method is made through
    ' it and handed to the triple given as its first argument.
    Dim Ribbon As New Standard.KryptonEx.clsRibbon

    Dim Item1 As KryptonRibbonGroupButton
    Dim Group As KryptonRibbonGroup
    ' One variable holds every triple in turn. Each block assigns a New triple before filling it,
    ' so a triple already added to Group keeps its buttons when the variable is reused.
    Dim GroupTriple1 As KryptonRibbonGroupTriple

    ' Chooses the caption; cmdViewModeReportFilter and cmdClassVVK both get "Filteransicht", while
    ' cmdViewModeFilter gets "Filter". The tag itself is passed as the group's key constant.
    Select Case Tag

      Case clsEnums.eMenuConstants.cmdViewModeReportFilter
        Group = Ribbon.Control_Create_KryptonRibbonGroup(clsEnums.eMenuConstants.cmdViewModeReportFilter, "Filteransicht", "", True, _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgFilter), True, False)

      Case clsEnums.eMenuConstants.cmdViewModeFilter
        Group = Ribbon.Control_Create_KryptonRibbonGroup(clsEnums.eMenuConstants.cmdViewModeFilter, "Filter", "", True, _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgFilter), True, False)

      Case clsEnums.eMenuConstants.cmdClassVVK
        Group = Ribbon.Control_Create_KryptonRibbonGroup(clsEnums.eMenuConstants.cmdClassVVK, "Filteransicht", "", True, _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgFilter), True, False)

      ' Leaving here is required: for any other tag Group is still Nothing, and setting
      ' AllowCollapsed on it below would throw.
      Case Else
        Exit Sub

    End Select

    Group.AllowCollapsed = True

    ' Only the report-filter tag gets buttons in this block. Three triples are possible: filter
    ' area, filter row for Kataster_Online, and SQL plus filter row for every other app type.
    Select Case Tag

      Case clsEnums.eMenuConstants.cmdViewModeReportFilter

        ' The Demo edition gets the filter-area button with cmdViewModeReportFilterArea whatever
        ' the app type. Other editions get the same caption and icons with
        ' cmdViewModeReportFilterData, but only when the app type is not Kataster_Online.
        If _App.Version.AppEdition = clsEnums.eAppEdition.Demo Then

          GroupTriple1 = New KryptonRibbonGroupTriple
          ' Minimum and maximum both Large keep the single button at full size when the ribbon
          ' narrows.
          GroupTriple1.MaximumSize = GroupItemSize.Large
          GroupTriple1.MinimumSize = GroupItemSize.Large

          'Filter
          Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "Filter-", "Bereich", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgFilter), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgFilterArea), clsEnums.eMenuConstants.cmdViewModeReportFilterArea, GroupButtonType.Check, "Filterbereich", "Zeigt den Filter im Bereich der Liste an.", 0, True, True, AddressOf Menu_Clicked)
          Group.Items.Add(GroupTriple1)

        Else

          If _App.Version.AppType <> eAppType.Kataster_Online Then

            GroupTriple1 = New KryptonRibbonGroupTriple
            GroupTriple1.MaximumSize = GroupItemSize.Large
            GroupTriple1.MinimumSize = GroupItemSize.Large

            'Filter
            Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "Filter-", "Bereich", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgFilter), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgFilterArea), clsEnums.eMenuConstants.cmdViewModeReportFilterData, GroupButtonType.Check, "Filterbereich", "Zeigt den Filter im Bereich der Liste an.", 0, True, True, AddressOf Menu_Clicked)
            Group.Items.Add(GroupTriple1)

          End If

        End If

        ' Kataster_Online uses the same cmdReportFilter_ commands as the non-online branch below;
        ' only its tooltip wording differs. This triple is not tied to the edition, so a Demo
        ' Kataster_Online build gets both the area triple and this one.
        If _App.Version.AppType = eAppType.Kataster_Online Then

          'Filterzeile
          GroupTriple1 = New KryptonRibbonGroupTriple
          ' Medium minimum with Large maximum lets this triple shrink to medium buttons when the
          ' tab runs out of width.
          GroupTriple1.MinimumSize = GroupItemSize.Medium
          GroupTriple1.MaximumSize = GroupItemSize.Large

          'anzeigen
          Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "Filterzeile", "anzeigen", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgFilterShowReportFilterData), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgReportFilterData), clsEnums.eMenuConstants.cmdReportFilter_ShowReportFilterRow, GroupButtonType.Check, "Filterzeile anzeigen/ausblenden", "Die Filterzeile wird nur angezeigt, wenn alle Beobachtungen" & vbNewLine & "des aktiven Filters in der Liste angezeigt werden.", 0, True, True, AddressOf Menu_Clicked)
          'löschen
          Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "Filterzeile", "löschen", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgFilterResetReportFilterData), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgReportFilterDataReset), clsEnums.eMenuConstants.cmdReportFilter_ResetReportFliterData, GroupButtonType.Push, "Filterzeile löschen", "Löscht alle Einträge aus der Filterzeile und aktualisiert die Liste.", 0, True, False, AddressOf Menu_Clicked)
          Group.Items.Add(GroupTriple1)

        End If

        ' Example: a Demo edition that is not Kataster_Online gets a triple holding only the
        ' SQL-Filter toggle, plus the area triple from above. A full edition gets SQL-Filter, show
        ' row and clear row together in one triple.
        If _App.Version.AppType <> eAppType.Kataster_Online Then

          GroupTriple1 = New KryptonRibbonGroupTriple
          GroupTriple1.MinimumSize = GroupItemSize.Medium
          GroupTriple1.MaximumSize = GroupItemSize.Large

          'SQL-Filter
          Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "SQL-Filter", "", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgCSFilter), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgBC_Document_Filter_Icon), clsEnums.eMenuConstants.cmdReportFilter_ShowSQLFilterText, GroupButtonType.Check, "Benutzerdefinierter Filter", "Eingabefeld zum Erstellen von benutzerdefinierten " & vbNewLine & "SQL-Statements anzeigen/ausblenden", 0, True, True, AddressOf Menu_Clicked)

          'Filterzeile
          If _App.Version.AppEdition <> clsEnums.eAppEdition.Demo Then

            'anzeigen
            Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "Filterzeile", "anzeigen", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgFilterShowReportFilterData), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgReportFilterData), clsEnums.eMenuConstants.cmdReportFilter_ShowReportFilterRow, GroupButtonType.Check, "Filterzeile", "Filterzeile der Liste anzeigen/ausblenden" & vbNewLine & "Die Filterzeile wird nur angezeigt, wenn alle Datensätze" & vbNewLine & "des aktiven Filters in der Listenansicht angezeigt werden.", 0, True, True, AddressOf Menu_Clicked)
            'löschen
            Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "Filterzeile", "löschen", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgFilterResetReportFilterData), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgReportFilterDataReset), clsEnums.eMenuConstants.cmdReportFilter_ResetReportFliterData, GroupButtonType.Push, "Filterzeile löschen", "Löscht alle Einträge aus der Filterzeile und aktualisiert die Liste.", 0, True, False, AddressOf Menu_Clicked)

          End If

          Group.Items.Add(GroupTriple1)

        End If

    End Select

    ' A fresh Medium-only triple, filled in the cmdViewModeFilter case below. The cmdClassVVK case
    ' makes its own, and the report-filter tag matches no case here, so for that tag this triple
    ' is never added to Group.
    GroupTriple1 = New KryptonRibbonGroupTriple
    GroupTriple1.MinimumSize = GroupItemSize.Medium
    GroupTriple1.MaximumSize = GroupItemSize.Medium

    Select Case Tag

      ' Places-and-areas view: a medium triple with show row, clear row and the SQL toggle, then a
      ' large triple with the assistant and filter reset. These use the unprefixed
      ' cmdShow/cmdReset constants.
      Case clsEnums.eMenuConstants.cmdViewModeFilter

        Dim SmallVisible As Boolean = False

        'Filterzeile
        'anzeigen
        Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "Filterzeile", "anzeigen", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgFilterShowReportFilterData), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgReportFilterData), clsEnums.eMenuConstants.cmdShowReportFilterRow, GroupButtonType.Check, "Filterzeile", "Filterzeile der Liste anzeigen/ausblenden", 0, True, True, AddressOf Menu_Clicked)
        'löschen
        Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "Filterzeile", "löschen", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgFilterResetReportFilterData), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgReportFilterDataReset), clsEnums.eMenuConstants.cmdResetReportFliterData, GroupButtonType.Push, "Filterzeile löschen", "Löscht alle Einträge aus der Filterzeile " & vbNewLine & "und aktualisiert die Liste.", 0, True, False, AddressOf Menu_Clicked)

        'SQL-Filter
        Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "SQL-Filter", "", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgCSFilter), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgBC_Document_Filter_Icon), clsEnums.eMenuConstants.cmdShowSQLFilterText, GroupButtonType.Check, "Benutzerdefinierter Filter", "Eingabefeld zum Erstellen von benutzerdefinierten " & vbNewLine & "SQL-Statements anzeigen/ausblenden", 0, True, True, AddressOf Menu_Clicked)

        Group.Items.Add(GroupTriple1)

        ' Minimum and maximum both Large keep these two buttons at full size. The assistant button
        ' passes Nothing where the other buttons pass a 16-pixel icon.
        GroupTriple1 = New KryptonRibbonGroupTriple
        GroupTriple1.MinimumSize = GroupItemSize.Large
        GroupTriple1.MaximumSize = GroupItemSize.Large

        'Filter-Assistent
        Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "Filter-", "Assistent", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgFilterAssistent), Nothing, clsEnums.eMenuConstants.cmdOpenFilterAssistent, GroupButtonType.Push, "Filter-Assistent", "Öffnet den Filter-Assistenten.", 0, True, True, AddressOf Menu_Clicked)
        SmallVisible = True

        ' Push button with cmdResetFilter; its tooltip says it removes the current filter and
        ' shows the list unfiltered, unlike the row reset, which clears only the filter-row
        ' entries.
        Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "Filter", "entfernen", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgFilterReset), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgFilterDelete), clsEnums.eMenuConstants.cmdResetFilter, GroupButtonType.Push, "Filter entfernen", "Entfernt den aktuellen Filter und " & vbNewLine & "zeigt die Liste ungefiltert an.", 0, True, False, AddressOf Menu_Clicked)

        Group.Items.Add(GroupTriple1)

      ' Same layout as cmdViewModeFilter but with cmdVVK_ constants, so Menu_Clicked can tell
      ' these buttons apart from the identically captioned ones of the other view. The ribbon
      ' helper is called with identical captions for both views.
      Case clsEnums.eMenuConstants.cmdClassVVK
        'Filterzeile
        GroupTriple1 = New KryptonRibbonGroupTriple
        GroupTriple1.MinimumSize = GroupItemSize.Medium
        GroupTriple1.MaximumSize = GroupItemSize.Medium

        Dim SmallVisible As Boolean = False

        'anzeigen
        Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "Filterzeile", "anzeigen", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgFilterShowReportFilterData), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgReportFilterData), clsEnums.eMenuConstants.cmdVVK_ShowReportFilterRow, GroupButtonType.Check, "Filterzeile", "Filterzeile der Liste anzeigen/ausblenden", 0, True, True, AddressOf Menu_Clicked)
        'löschen
        Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "Filterzeile", "löschen", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgFilterResetReportFilterData), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgReportFilterDataReset), clsEnums.eMenuConstants.cmdVVK_ResetReportFliterData, GroupButtonType.Push, "Filterzeile löschen", "Löscht alle Einträge aus der Filterzeile und aktualisiert die Liste.", 0, True, True, AddressOf Menu_Clicked)

        'SQL-Filter
        Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "SQL-Filter", "", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgCSFilter), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgBC_Document_Filter_Icon), clsEnums.eMenuConstants.cmdVVK_ShowSQLFilterText, GroupButtonType.Check, "Benutzerdefinierter Filter", "Eingabefeld zum Erstellen von benutzerdefinierten " & vbNewLine & "SQL-Statements anzeigen/ausblenden", 0, True, True, AddressOf Menu_Clicked)

        Group.Items.Add(GroupTriple1)

        ' Second triple of the VVK group, again fixed at Large for the assistant and filter-reset
        ' buttons.
        GroupTriple1 = New KryptonRibbonGroupTriple
        GroupTriple1.MinimumSize = GroupItemSize.Large
        GroupTriple1.MaximumSize = GroupItemSize.Large

        'Filter-Assistent
        Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "Filter-", "Assistent", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgFilterAssistent), Nothing, clsEnums.eMenuConstants.cmdVVK_OpenFilterAssistent, GroupButtonType.Push, "Filter-Assistent", "Startet den Filter-Assistenten.", 0, True, True, AddressOf Menu_Clicked)
        SmallVisible = True

        Ribbon.Control_Create_KryptonRibbonGroupButton(GroupTriple1, "Filter", "entfernen", _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons32.imgFilterReset), _App.NetObjects.RessourcenFiles.GetImage(Standard.RessourcenFiles.eIcons16.imgFilterDelete), clsEnums.eMenuConstants.cmdVVK_ResetFilter, GroupButtonType.Push, "Filter entfernen", "Entfernt den aktuellen Filter und " & vbNewLine & "zeigt die Liste ungefiltert an.", 0, True, False, AddressOf Menu_Clicked)

        Group.Items.Add(GroupTriple1)
    End Select

    Select Case Tag
      Case clsEnums.eMenuConstants.cmdViewModeReportFilter
        ' Added only when at least one triple was put in. By the branches above, every combination
        ' of edition and app type adds at least one: Demo adds the area triple, a full non-online
        ' edition adds the area triple, and a full Kataster_Online edition adds the filter-row
        ' triple.
        If Group.Items.Count > 0 Then Tab_Liste.Groups.Add(Group)
      Case clsEnums.eMenuConstants.cmdViewModeFilter
        ' Added to the places-and-areas tab with Visible set to False, so the group stays hidden
        ' until something sets Visible to True.
        Group.Visible = False
        Tab_OrteUndGebiete.Groups.Add(Group)
      Case clsEnums.eMenuConstants.cmdClassVVK
        ' The VVK group always has two triples and goes onto the master-data tab unconditionally.
        Tab_Stammdaten.Groups.Add(Group)
    End Select

  End Sub




#End Region

End Class
