' Stand-in for the managed TaskDialog wrapper (namespace Microsoft.Samples), which cannot be had here:
' a plain WinForms dialog with the texts, icon and buttons, returning the button pressed.
Namespace Microsoft.Samples
    Public Enum TaskDialogIcon
        None = 0
        Shield = &HFFFC
        Information = &HFFFD
        [Error] = &HFFFE
        Warning = &HFFFF
    End Enum

    <Flags>
    Public Enum TaskDialogCommonButtons
        None = 0
        Ok = 1
        Yes = 2
        No = 4
        Cancel = 8
        Retry = 16
        Close = 32
    End Enum

    Public Class TaskDialog
        Public Const IDOK As Integer = 1
        Public Const IDCANCEL As Integer = 2
        Public Const IDRETRY As Integer = 4
        Public Const IDYES As Integer = 6
        Public Const IDNO As Integer = 7
        Public Const IDCLOSE As Integer = 8

        Public Property WindowTitle As String = ""
        Public Property MainInstruction As String = ""
        Public Property Content As String = ""
        Public Property ExpandedInformation As String = ""
        Public Property Footer As String = ""
        Public Property MainIcon As TaskDialogIcon
        Public Property FooterIcon As TaskDialogIcon
        Public Property CommonButtons As TaskDialogCommonButtons = TaskDialogCommonButtons.Ok
        Public Property Width As Integer

        ''' <summary>Shows the dialog modally and returns the ID of the button pressed (IDCANCEL when closed).</summary>
        Public Function Show(owner As IWin32Window) As Integer
            Using f As New Form With {.Text = WindowTitle, .FormBorderStyle = FormBorderStyle.FixedDialog, .MinimizeBox = False,
                                      .MaximizeBox = False, .StartPosition = FormStartPosition.CenterParent, .ShowInTaskbar = False,
                                      .Width = Math.Max(380, Width * 2), .Name = "TaskDialog"}
                Dim flow As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False,
                                                      .AutoScroll = True, .Padding = New Padding(10)}
                Dim textWidth As Integer = f.ClientSize.Width - 30
                Dim icon As Image = IconImage(MainIcon)
                If icon IsNot Nothing Then flow.Controls.Add(New PictureBox With {.Image = icon, .SizeMode = PictureBoxSizeMode.AutoSize})
                flow.Controls.Add(New Label With {.Text = MainInstruction, .Font = New Font(f.Font, FontStyle.Bold), .AutoSize = True,
                                                  .MaximumSize = New Size(textWidth, 0), .Padding = New Padding(0, 4, 0, 8), .Name = "MainInstruction"})
                If Content <> "" Then flow.Controls.Add(New Label With {.Text = Content, .AutoSize = True, .MaximumSize = New Size(textWidth, 0), .Name = "Content"})
                If ExpandedInformation <> "" Then
                    Dim details As New TextBox With {.Text = ExpandedInformation.Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf), .Multiline = True,
                                                     .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Width = textWidth, .Height = 120,
                                                     .Visible = False, .Name = "ExpandedInformation"}
                    Dim toggle As New LinkLabel With {.Text = "Details einblenden", .AutoSize = True}
                    AddHandler toggle.LinkClicked, Sub()
                                                       details.Visible = Not details.Visible
                                                       toggle.Text = If(details.Visible, "Details ausblenden", "Details einblenden")
                                                   End Sub
                    flow.Controls.Add(toggle)
                    flow.Controls.Add(details)
                End If
                ' The footer is shown as grey text only, and FooterIcon is never drawn in this
                ' stub, whereas the Windows task dialog shows that icon beside the footer.
                If Footer <> "" Then flow.Controls.Add(New Label With {.Text = Footer, .AutoSize = True, .MaximumSize = New Size(textWidth, 0),
                                                                       .ForeColor = SystemColors.GrayText, .Name = "Footer"})
                Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 40}
                Dim result As Integer = IDCANCEL
                For Each b As Tuple(Of TaskDialogCommonButtons, String, Integer) In {
                        Tuple.Create(TaskDialogCommonButtons.Close, "Schließen", IDCLOSE), Tuple.Create(TaskDialogCommonButtons.Cancel, "Abbrechen", IDCANCEL),
                        Tuple.Create(TaskDialogCommonButtons.Retry, "Wiederholen", IDRETRY), Tuple.Create(TaskDialogCommonButtons.No, "Nein", IDNO),
                        Tuple.Create(TaskDialogCommonButtons.Yes, "Ja", IDYES), Tuple.Create(TaskDialogCommonButtons.Ok, "OK", IDOK)}
                    If (CommonButtons And b.Item1) = 0 Then Continue For
                    Dim id As Integer = b.Item3
                    Dim btn As New Button With {.Text = b.Item2, .Name = "btn" & b.Item1.ToString()}
                    AddHandler btn.Click, Sub()
                                              result = id
                                              f.Close()
                                          End Sub
                    buttons.Controls.Add(btn)
                    f.AcceptButton = btn
                Next
                f.Controls.Add(flow)
                f.Controls.Add(buttons)
                f.Height = Math.Min(600, flow.PreferredSize.Height + 100)
                f.ShowDialog(owner)
                Return result
            End Using
        End Function

        Private Shared Function IconImage(icon As TaskDialogIcon) As Image
            Select Case icon
                Case TaskDialogIcon.Warning : Return SystemIcons.Warning.ToBitmap()
                Case TaskDialogIcon.Information : Return SystemIcons.Information.ToBitmap()
                Case TaskDialogIcon.Error : Return SystemIcons.Error.ToBitmap()
                Case TaskDialogIcon.Shield : Return SystemIcons.Shield.ToBitmap()
            End Select
            Return Nothing
        End Function
    End Class
End Namespace
