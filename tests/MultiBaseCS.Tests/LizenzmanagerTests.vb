Imports System.Reflection
Imports DevExpress.XtraBars
Imports NUnit.Framework

<TestFixture, Apartment(Threading.ApartmentState.STA)>
Public Class LizenzmanagerTests
    <Test>
    Public Sub Start_BuildsRibbonAndReport()
        Using frm As New MultiBaseCS_Lizenzmanager.frmMain
            Dim captions = frm.RibbonControl.Items.Select(Function(i) i.Caption.Replace(vbCrLf, " ")).ToList()
            Assert.That(frm.RibbonControl.Pages.Where(Function(p) p.Visible).Count(), [Is].EqualTo(1))
            Assert.That(captions, Does.Contain("Lizenzdatenbank festlegen (UDL)"))
            Assert.That(captions, Does.Contain("Lizenz aktualisieren"))
            Assert.That(captions, Does.Contain("Design"))
            Assert.That(frm.txtDataBaseStatus.Text, Does.Contain("Lizenz-Datenbank"))
        End Using
    End Sub
End Class
