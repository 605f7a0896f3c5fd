Imports DevExpress.XtraBars
Imports NORNERIO.MultiBaseCS.UserControls
Imports NUnit.Framework
Imports Menu = NORNERIO.MultiBaseCS.BaseClasses.clsEnums.eMenuConstants

''' <summary>The Browser page's commands and the module menu's own entries.</summary>
<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class BrowserAndModuleMenuTests
    Private _Form As MultiBaseCS.frmMain

    <SetUp>
    Public Sub SetUp()
        TestDatabase.WriteINI("[Datenbank]", "Default_ConnectionString=" & TestDatabase.CreateMultiBaseCS("mbcs_browser_test"))
        ' Kept in its own method so the restart test can dispose the window and open it again.
        OpenWindow()
    End Sub

    Private Sub OpenWindow()
        _Form = OpenMainWindow()
    End Sub

    <TearDown>
    Public Sub TearDown()
        _Form.Dispose()
    End Sub

    Private Sub Click(Id As Integer)
        _Form.RibbonControl.Items.First(Function(i) i.Id = Id).PerformClick()
        Application.DoEvents()
    End Sub

    Private Function Browser() As Microsoft.Web.WebView2.WinForms.WebView2
        ' Single requires exactly one WebView2 in the whole window.
        Return DialogAnswers.AllControls(_Form).OfType(Of Microsoft.Web.WebView2.WinForms.WebView2)().Single()
    End Function

    Private Function GroupShown(Modul As ShortcutBar.eModule) As Boolean
        ' A module's group is found by the name prefix plus the enum's numeric value, and counts
        ' as shown only while visible.
        Return DialogAnswers.AllControls(_Form).Any(Function(c) c.Name = "NavBarGroup_" & CInt(Modul) AndAlso c.Visible)
    End Function

    <Test>
    Public Sub CloudBackAndForward_MoveTheBrowserThroughItsPages()
        Click(Menu.MultiBaseCSCloud)
        Assert.That(Browser().Source, [Is].EqualTo(New Uri(MultiBaseCS.DevEx.NavBar.cBrowserLink_Cloud)))
        Dim first As Uri = Browser().Source
        Dim favourite As Control = DialogAnswers.AllControls(_Form).First(Function(c) c.Name = "HyperlinkLabelControl2")
        ' Control.OnClick is protected, so it is called through reflection to simulate a click on
        ' the favourite link.
        GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(favourite, {EventArgs.Empty})
        ' Going back must return to the page that was open before the link, and forward to the
        ' page the link opened.
        Click(Menu.Browser_GoBack)
        Assert.That(Browser().Source, [Is].EqualTo(first))
        Click(Menu.Browser_GoForward)
        Assert.That(Browser().Source, [Is].EqualTo(New Uri(MultiBaseCS.DevEx.NavBar.cBrowserLink_MultiBaseCS)))

        ' The address box is the ribbon combo box whose text currently holds the news address.
        Dim addressBox = DialogAnswers.AllControls(_Form.RibbonControl).OfType(Of ComboBox)().Single(Function(c) c.Text.StartsWith("https://news."))
        addressBox.Text = "news.example"
        addressBox.Focus()
        ' Simulates Enter through the protected OnKeyDown. The address was typed without a scheme,
        ' and the browser is expected to load it as https.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(addressBox, {New KeyEventArgs(Keys.Enter)})
        Application.DoEvents()
        Assert.That(Browser().Source, [Is].EqualTo(New Uri("https://news.example")))
    End Sub

    <Test>
    Public Sub ModuleMenuToggle_HidesAndShowsTheNavigationBar()
        ' The parent of a group is the navigation bar itself, whose visibility the toggle command
        ' changes.
        Dim navBar As Control = DialogAnswers.AllControls(_Form).First(Function(c) c.Name = "NavBarGroup_" & CInt(ShortcutBar.eModule.Browser)).Parent
        Click(Menu._Modulauswahl_Anzeigen)
        Assert.That(navBar.Visible, [Is].False)
        Click(Menu._Modulauswahl_Anzeigen)
        Assert.That(navBar.Visible, [Is].True)
    End Sub

    <Test>
    Public Sub ModuleConfiguration_HidesAModuleAlsoAfterARestart()
        Assert.That(GroupShown(ShortcutBar.eModule.Karte), [Is].True)
        ' The hidden module is stored in settings that survive a restart, so the Finally block
        ' shows Karte again even if an assertion fails. Otherwise later tests would start without
        ' it.
        Try
        Using New DialogAnswers(Sub(f)
                                    Dim list = DialogAnswers.AllControls(f).OfType(Of CheckedListBox)().Single()
                                    ' The entry is unchecked by its index among the list's items,
                                    ' then the dialog is confirmed.
                                    list.SetItemChecked(list.Items.IndexOf("Karte"), False)
                                    DialogAnswers.Click("OK")(f)
                                End Sub)
            Click(Menu._Anpassenneu)
        End Using
        Assert.That(GroupShown(ShortcutBar.eModule.Karte), [Is].False)

        ' Disposing and reopening the window stands for a restart, which must read the stored
        ' module settings.
        _Form.Dispose()
        OpenWindow()
        Assert.That(GroupShown(ShortcutBar.eModule.Karte), [Is].False)
        Assert.That(GroupShown(ShortcutBar.eModule.Liste), [Is].True)
        Finally
            ' Stores settings with Karte shown again, for every later test and fixture.
            Dim settings As New NORNERIO.MultiBaseCS.BaseClasses.clsOptionen.clsAddInSettings With {.IsShowModul_Karte = True}
            settings.Store()
        End Try
    End Sub
End Class
