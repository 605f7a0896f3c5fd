Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.Forms
    ''' <summary>The module configuration: which modules the navigation bar shows; OK keeps the choice.</summary>
    Public Class frmModulkonfiguration
        Inherits Form
        Private ReadOnly _Module As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True, .Name = "lstModule"}
        Private ReadOnly _Settings As clsOptionen.clsAddInSettings
        Private ReadOnly _Properties As Reflection.PropertyInfo()

        Public Sub New(Settings As clsOptionen.clsAddInSettings)
            _Settings = Settings
            ' Every public property of the settings type becomes one entry, in the order this
            ' array holds. OnFormClosed writes the values back by the same index, so items and
            ' properties must stay aligned.
            _Properties = Settings.GetType().GetProperties()
            Text = "Modulauswahl anpassen"
            Width = 320
            Height = 360
            StartPosition = FormStartPosition.CenterParent
            For Each p In _Properties
                ' The entry shows the property name without "IsShowModul_" and is checked when the
                ' property's value is True.
                _Module.Items.Add(p.Name.Replace("IsShowModul_", ""), CBool(p.GetValue(Settings)))
            Next
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            Controls.AddRange({_Module, ok})
            AcceptButton = ok
        End Sub

        Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
            ' Only OK writes the choices back and stores them; closing the form any other way
            ' leaves the settings as they were.
            If DialogResult = DialogResult.OK Then
                For i As Integer = 0 To _Properties.Length - 1
                    _Properties(i).SetValue(_Settings, _Module.GetItemChecked(i))
                Next
                _Settings.Store()
            End If
            MyBase.OnFormClosed(e)
        End Sub
    End Class
End Namespace
