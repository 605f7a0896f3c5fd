Imports DevExpress.XtraBars
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls
Imports NORNERIO.Standard.BaseClasses
Imports Npgsql
Imports NUnit.Framework
Imports Menu = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants

''' <summary>
''' STA is needed for the WinForms and DevExpress controls and their modal dialogs; tests run one at
''' a time because each one rewrites the same INI entry and opens a full main window.
''' </summary>
<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class MainWindowTests
    Private _Con As String
    Private _Form As MultiBaseCS.frmMain

    <SetUp>
    Public Sub SetUp()
        ' The INI must hold this test's connection string before OpenMainWindow runs, so that the
        ' window connects to this database when it starts.
        _Con = TestDatabase.CreateMultiBaseCS("mbcs_main_test")
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & _Con)
        _Form = OpenMainWindow()
    End Sub

    <TearDown>
    Public Sub TearDown()
        _Form.Dispose()
    End Sub

    Private Function Item(Id As Integer) As BarItem
        ' Ribbon items are looked up by Id, and the enum values passed in (menu commands, states,
        ' skin styles) serve as those ids; First throws when no item matches, which fails the test
        ' at once.
        Return _Form.RibbonControl.Items.First(Function(i) i.Id = Id)
    End Function

    Private Sub SelectInNavBar(Modul As ShortcutBar.eModule)
        ' Nav bar groups are buttons named NavBarGroup_ plus the module's numeric value; DoEvents
        ' lets the messages queued by the click run before the caller asserts.
        DirectCast(DialogAnswers.AllControls(_Form).First(Function(c) c.Name = "NavBarGroup_" & CInt(Modul)), Button).PerformClick()
        Application.DoEvents()
    End Sub

    Private Function ShownModule() As String
        ' Single throws unless exactly one child of the module panel is visible, so this also
        ' checks that a switch hides the previous module.
        Dim panel As Control = _Form.PanelControlModule.Controls.Cast(Of Control)().Single(Function(c) c.Visible)
        Return DialogAnswers.AllControls(panel).First(Function(c) c.Name = "ModulName").Text
    End Function

    Private Function StatusBarText() As String
        ' The visible status bar texts are joined with " | " so that callers can check several
        ' parts with Contain, in any order.
        Return String.Join(" | ", _Form.RibbonStatusBar.Controls.Cast(Of Control)().Where(Function(c) c.Visible).Select(Function(c) c.Text))
    End Function

    Private Function VisiblePages() As IEnumerable(Of String)
        Return _Form.RibbonControl.Pages.Where(Function(p) p.Visible).Select(Function(p) p.Text)
    End Function

    <Test>
    Public Sub Start_ShowsStartPageWithRibbonAppMenuNavBarAndStatusBar()
        ' EqualTo compares the whole sequence, so exactly one page may be visible at start.
        Assert.That(VisiblePages(), [Is].EqualTo({"Browser"}))
        Assert.That(_Form.RibbonControl.ApplicationButtonDropDownControl.ItemLinks.Select(Function(l) l.Item.Caption), Does.Contain("Datenbank wechseln"))
        Dim groups = DialogAnswers.AllControls(_Form).Where(Function(c) c.Name.StartsWith("NavBarGroup_") AndAlso c.Visible).Select(Function(c) c.Text)
        Assert.That(groups, Does.Contain("Browser").And.Contain("Eingabe").And.Contain("Liste").And.Not.Contain("Explorer"))
        Assert.That(StatusBarText(), Does.Contain("Version 4.0.0"))
    End Sub

    <Test>
    Public Sub NavBarAndModuleMenu_SwitchPanelTabsAndStatusBar()
        SelectInNavBar(ShortcutBar.eModule.Eingabe)
        Assert.That(ShownModule(), [Is].EqualTo("Eingabe"))
        Assert.That(VisiblePages(), [Is].EqualTo({"Eingabe"}))
        Assert.That(StatusBarText(), Does.Contain("PostgreSQL").And.Contain("Datenbank: mbcs_main_test").And.Contain("postgres (Anwender)"))

        ' An empty file in the user profile gives the explorer a known entry; the explorer is
        ' expected to list that folder.
        IO.File.WriteAllText(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Beobachtungen.txt"), "")
        Item(Menu.Menu_Explorer).PerformClick()
        Application.DoEvents()
        Dim files = DialogAnswers.AllControls(_Form.PanelControlModule).OfType(Of ListView)().Single()
        Assert.That(files.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text), Does.Contain("Beobachtungen.txt"))
    End Sub

    <Test>
    Public Sub KeysReachTheWindowAfterANavBarSwitch_AndARibbonShortcutPressesItsEntry()
        ' The group button gets the focus before the click, so the check below shows that some
        ' control of the window still holds the focus after the switch; otherwise keys would not
        ' reach the window.
        Dim Group As Button = DialogAnswers.AllControls(_Form).OfType(Of Button)().First(Function(c) c.Name = "NavBarGroup_" & CInt(ShortcutBar.eModule.Eingabe))
        Group.Focus()
        SelectInNavBar(ShortcutBar.eModule.Eingabe)
        Assert.That(DialogAnswers.AllControls(_Form).Any(Function(c) c.Focused), "the focus stays in the window")
        ' OnKeyDown is protected, so it is invoked by reflection on the form; Ctrl+L must switch
        ' to the list module.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(_Form, {New KeyEventArgs(Keys.L Or Keys.Control)})
        Application.DoEvents()
        Assert.That(ShownModule(), [Is].EqualTo("Liste"))
    End Sub

    <Test>
    Public Sub BundeslandMenu_SetsTheStateTheStatusBarShows()
        SelectInNavBar(ShortcutBar.eModule.Eingabe)
        Using New DialogAnswers(DialogAnswers.Click("OK"))
            Item(NORNERIO.Standard.BaseClasses.Enums.eBundeslaender.Bayern).PerformClick()
        End Using
        Assert.That(StatusBarText(), Does.Contain("Bayern"), "at once")
    End Sub

    <Test>
    Public Sub StyleMenu_SwitchesTheSkinAndKeepsIt()
        Item(NORNERIO.Standard.DevEx.clsRibbon.eStyles.Office2019Black).PerformClick()
        Assert.That(DevExpress.LookAndFeel.UserLookAndFeel.Default.SkinName, [Is].EqualTo("Office 2019 Black"))
        ' The style is stored as the enum's integer written as text, and is read back here with an
        ' empty default.
        Assert.That(New clsRegistry().GetSetting(clsRegistry.eRegistryType.HKEY_CURRENT_USER, "Software\melrevik GmbH\MultiBaseCS\Settings", "RibbonStyle", ""),
                    [Is].EqualTo(CStr(CInt(NORNERIO.Standard.DevEx.clsRibbon.eStyles.Office2019Black))))
    End Sub

    <Test>
    Public Sub ErrorDialog_LogsTheErrorAndTheStatusBarShowsIt()
        ' ShowErrorMessage works through the shared mdlMain.frmMain, so it is pointed at this
        ' window and reset afterwards so that later tests do not reach a disposed form.
        MultiBaseCS.mdlMain.frmMain = _Form
        ' Two answers are given in turn, Nein and then OK, and Texts records each dialog's text;
        ' the first one must carry the exception's message.
        Using answers As New DialogAnswers(DialogAnswers.Click("Nein"), DialogAnswers.Click("OK"))
            Try
                Throw New InvalidOperationException("Testfehler im Modul")
            Catch ex As Exception
                MultiBaseCS.mdlMain.ShowErrorMessage(ex)
            End Try
            ' A double click on the error item of the status bar shows the details.
            GetType(BarItem).GetMethod("PerformDoubleClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(_Form.RibbonStatusBar.ItemLinks.Cast(Of BarItemLink)().Last().Item, Nothing)
            Assert.That(answers.Texts, Has.Count.EqualTo(2))
            Assert.That(answers.Texts(0), Does.Contain("Testfehler im Modul"))
            Assert.That(_Form.Application.System.SystemErrors, Does.Contain("Testfehler im Modul"))
        End Using
        Using conn As New NpgsqlConnection(_Con)
            conn.Open()
            Using cmd As New NpgsqlCommand("SELECT Meldung FROM tblFehlerprotokoll", conn)
                Assert.That(cmd.ExecuteScalar(), [Is].EqualTo("Testfehler im Modul"))
            End Using
        End Using

        ' An error of the window's thread after which the user does not want to go on ends the program.
        Using New DialogAnswers(DialogAnswers.Click("Nein"))
            ' The private shared handler is called with no sender; answering Nein must close the
            ' window, which shows as the form no longer being visible.
            GetType(MultiBaseCS.mdlMain).GetMethod("OnThreadException", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).Invoke(Nothing, {Nothing, New Threading.ThreadExceptionEventArgs(New InvalidOperationException("Testfehler"))})
            Application.DoEvents()
        End Using
        MultiBaseCS.mdlMain.frmMain = Nothing
        Assert.That(_Form.Visible, [Is].False)
    End Sub
End Class
