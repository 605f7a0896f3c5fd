' Shows five hyperlink labels as a favourites panel and turns clicks and mouse movement on them
' into three public events that carry a menu constant. The constructor stores one constant in each
' label's Tag and wires every label to the same three private handlers. Each handler reads the Tag
' back from the sender and raises the matching event. Subscribers decide what each constant opens;
' this control only reports which link was used.
Imports NORNERIO.MultiBaseCS.BaseClasses

Public Class NavBarBrowser

    ''' <summary>
    ''' Tritt ein, sobald der Benutzer auf einen Link klickt
    ''' </summary>
    ''' <param name="MenuID">Die ID des Links, auf den geklickt wurde</param>
    Public Event BrowserLinkClicked(ByVal MenuID As clsEnums.eMenuConstants)

    ''' <summary>
    ''' Tritt ein, sobald der Mauszeiger ein Link "betritt"
    ''' </summary>
    ''' <param name="MenuID">Die ID des Links, auf den eingetreten wurde</param>
    Public Event BrowserLinkOver(ByVal MenuID As clsEnums.eMenuConstants)

    ''' <summary>
    ''' Tritt ein, sobald der Mauszeiger einen Link verlässt
    ''' </summary>
    ''' <param name="MenuID">Die ID des Links, auf den verlassen wurde</param>
    Public Event BrowserLinkLeave(ByVal MenuID As clsEnums.eMenuConstants)

    ''' <summary>
    '''CTor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Runs after InitializeComponent, because the group, labels and layout items set here are
        ' created there.
        Me.LayoutControlGroup1.Text = "Favoriten"

        HyperlinkLabelControl1.Text = "Herzlich willkommen"
        ' The Tag is the only link between a label and its menu constant; the handlers convert it
        ' back with CInt, so an untagged label would report 0.
        HyperlinkLabelControl1.Tag = clsEnums.eMenuConstants.WelcomeHTML
        HyperlinkLabelControl2.Text = "MultiBaseCS"
        HyperlinkLabelControl2.Tag = clsEnums.eMenuConstants.MultiBase
        HyperlinkLabelControl3.Text = "Artensteckbrief"
        HyperlinkLabelControl3.Tag = clsEnums.eMenuConstants.ArtensteckbriefTierHTML
        HyperlinkLabelControl4.Text = "Online-Hilfe"
        HyperlinkLabelControl4.Tag = clsEnums.eMenuConstants.OnlineHelpHTML
        HyperlinkLabelControl5.Text = "Beringungszentrale Hiddensee"
        HyperlinkLabelControl5.Tag = clsEnums.eMenuConstants.BirdMigrationGIF

        ' All five labels share one handler, which tells them apart by sender and Tag instead of
        ' by the subscribed event.
        AddHandler HyperlinkLabelControl1.Click, AddressOf Browser_LinkClicked
        AddHandler HyperlinkLabelControl2.Click, AddressOf Browser_LinkClicked
        AddHandler HyperlinkLabelControl3.Click, AddressOf Browser_LinkClicked
        AddHandler HyperlinkLabelControl4.Click, AddressOf Browser_LinkClicked
        AddHandler HyperlinkLabelControl5.Click, AddressOf Browser_LinkClicked

        ' MouseMove fires repeatedly while the pointer moves over a label, so BrowserLinkOver can
        ' be raised many times during one hover, not once on entry.
        AddHandler HyperlinkLabelControl1.MouseMove, AddressOf Browser_LinkOver
        AddHandler HyperlinkLabelControl2.MouseMove, AddressOf Browser_LinkOver
        AddHandler HyperlinkLabelControl3.MouseMove, AddressOf Browser_LinkOver
        AddHandler HyperlinkLabelControl4.MouseMove, AddressOf Browser_LinkOver
        AddHandler HyperlinkLabelControl5.MouseMove, AddressOf Browser_LinkOver

        ' Pairs with the MouseMove wiring so subscribers can undo whatever they did on
        ' BrowserLinkOver.
        AddHandler HyperlinkLabelControl1.MouseLeave, AddressOf Browser_LinkLeave
        AddHandler HyperlinkLabelControl2.MouseLeave, AddressOf Browser_LinkLeave
        AddHandler HyperlinkLabelControl3.MouseLeave, AddressOf Browser_LinkLeave
        AddHandler HyperlinkLabelControl4.MouseLeave, AddressOf Browser_LinkLeave
        AddHandler HyperlinkLabelControl5.MouseLeave, AddressOf Browser_LinkLeave

        ''--------------------------------------
        ''-siehe Bug #1131
        Me.LayoutControlItem1.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 5)
        ' Gives each remaining layout item the same padding as the first one, keeping the links
        ' evenly spaced.
        Me.LayoutControlItem2.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 5)
        Me.LayoutControlItem3.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 5)
        Me.LayoutControlItem4.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 5)
        Me.LayoutControlItem5.Spacing = New DevExpress.XtraLayout.Utils.Padding(0, 0, 0, 5)
        ''--------------------------------------

    End Sub

#Region "Private Methods"

    ''' <summary>
    ''' Example: clicking the third label reads its Tag, ArtensteckbriefTierHTML, and raises
    ''' BrowserLinkClicked with that value.
    ''' </summary>
    Private Sub Browser_LinkClicked(ByVal sender As Object, ByVal e As EventArgs)

        Dim lHyperLabelControl As DevExpress.XtraEditors.HyperlinkLabelControl
        ' TryCast yields Nothing for any sender that is not a hyperlink label, so no event is
        ' raised instead of an exception being thrown.
        lHyperLabelControl = TryCast(sender, DevExpress.XtraEditors.HyperlinkLabelControl)
        If Not lHyperLabelControl Is Nothing Then
            ' The Tag holds a boxed enum; CInt unboxes it and the assignment converts it back to
            ' the enum type.
            Dim lID As clsEnums.eMenuConstants = CInt(lHyperLabelControl.Tag)
            RaiseEvent BrowserLinkClicked(lID)
        End If

    End Sub

    ''' <summary>
    ''' Same lookup as the click handler, but it raises BrowserLinkOver.
    ''' </summary>
    Private Sub Browser_LinkOver(ByVal sender As Object, ByVal e As EventArgs)

        Dim lHyperLabelControl As DevExpress.XtraEditors.HyperlinkLabelControl
        lHyperLabelControl = TryCast(sender, DevExpress.XtraEditors.HyperlinkLabelControl)
        If Not lHyperLabelControl Is Nothing Then
            Dim lID As clsEnums.eMenuConstants = CInt(lHyperLabelControl.Tag)
            RaiseEvent BrowserLinkOver(lID)
        End If

    End Sub

    ''' <summary>
    ''' Same lookup again; it raises BrowserLinkLeave when the pointer leaves a label.
    ''' </summary>
    Private Sub Browser_LinkLeave(ByVal sender As Object, ByVal e As EventArgs)

        Dim lHyperLabelControl As DevExpress.XtraEditors.HyperlinkLabelControl
        lHyperLabelControl = TryCast(sender, DevExpress.XtraEditors.HyperlinkLabelControl)
        If Not lHyperLabelControl Is Nothing Then
            Dim lID As clsEnums.eMenuConstants = CInt(lHyperLabelControl.Tag)
            RaiseEvent BrowserLinkLeave(lID)
        End If

    End Sub

#End Region

End Class
