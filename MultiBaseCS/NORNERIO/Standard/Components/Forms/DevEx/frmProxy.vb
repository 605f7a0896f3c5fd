Imports System.Net

Namespace NORNERIO.Standard.Components.Forms.DevEx
    ''' <summary>Shows and edits the proxy used for the licence-server calls; Nothing means no proxy.</summary>
    Public Class frmProxy
        Inherits Form

        Friend ReadOnly chkUseProxy As New CheckBox With {.Text = "Proxy-Server verwenden", .AutoSize = True, .Name = "chkUseProxy"}
        Friend ReadOnly txtAddress As New TextBox With {.Width = 260, .Name = "txtAddress"}

        Public Sub New()
            Text = "Proxy-Einstellungen"
            Dim flow As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .Padding = New Padding(8)}
            flow.Controls.AddRange({chkUseProxy, New Label With {.Text = "Adresse (z. B. http://proxy:8080):", .AutoSize = True}, txtAddress})
            Controls.Add(flow)
            AddOKCancel(Me)
            ClientSize = New Size(300, 150)
        End Sub

        Public Property Proxy As WebProxy
            Get
                ' An unchecked box and a blank address both give Nothing, which stands for no
                ' proxy.
                If Not chkUseProxy.Checked OrElse txtAddress.Text.Trim() = "" Then Return Nothing
                ' Only the address is used, parsed as a URI; no credentials or bypass list are
                ' set.
                Return New WebProxy(txtAddress.Text.Trim())
            End Get
            Set(value As WebProxy)
                chkUseProxy.Checked = value IsNot Nothing
                txtAddress.Text = If(value?.Address?.ToString(), "")
            End Set
        End Property
    End Class
End Namespace
