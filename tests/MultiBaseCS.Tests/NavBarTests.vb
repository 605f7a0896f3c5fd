Imports DevExpress.XtraNavBar
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.UserControls
Imports NUnit.Framework

<TestFixture, Apartment(Threading.ApartmentState.STA), NonParallelizable>
Public Class NavBarTests
    Private _Control As NavBarControl
    Private _NavBar As MultiBaseCS.DevEx.NavBar

    <SetUp>
    Public Sub SetUp()
        TestDatabase.WriteINI()
        _Control = New NavBarControl
        _NavBar = New MultiBaseCS.DevEx.NavBar(_Control) With {.Application = New clsApplication}
        _NavBar.Create_ModulPages()
    End Sub

    <Test>
    Public Sub CreateModulPages_OneGroupPerModule_SelectedPageFollowsGroup()
        Dim groups = _Control.Groups.Cast(Of NavBarGroup)().ToList()
        Assert.That(groups.Select(Function(g) CInt(g.Tag)), [Is].Unique)
        Assert.That(groups.Where(Function(g) g.Visible).Select(Function(g) g.Caption), Does.Contain("Browser").And.Contain("Eingabe").And.Contain("Liste"))
        _NavBar.SelectedPage = ShortcutBar.eModule.Karte
        Assert.That(_NavBar.SelectedPage, [Is].EqualTo(ShortcutBar.eModule.Karte))
        Assert.That(_Control.ActiveGroup.Caption, [Is].EqualTo("Karte"))
    End Sub

    <Test>
    Public Sub Favourite_Click_NavigatesToItsAddress()
        Dim urls As New List(Of String)
        AddHandler _NavBar.NavigateURL, Sub(url) urls.Add(url)
        Dim browser = _Control.Groups(CInt(ShortcutBar.eModule.Browser).ToString).ControlContainer.Controls.OfType(Of NavBarBrowser)().Single()
        For Each name As String In {"HyperlinkLabelControl1", "HyperlinkLabelControl2"}
            Dim link = DialogAnswers.AllControls(browser).First(Function(c) c.Name = name)
            GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(link, {EventArgs.Empty})
        Next
        Assert.That(urls, [Is].EqualTo({_NavBar.Application.System.URLBrowserPage, MultiBaseCS.DevEx.NavBar.cBrowserLink_MultiBaseCS}))
    End Sub
End Class
