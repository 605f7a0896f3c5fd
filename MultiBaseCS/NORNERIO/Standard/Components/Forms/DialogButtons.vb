Namespace NORNERIO.Standard.Components.Forms
    Friend Module DialogButtons
        ''' <summary>Gives a dialog its fixed frame and the OK and Abbrechen buttons at the bottom.</summary>
        Friend Sub AddOKCancel(Dialog As Form)
            Dialog.FormBorderStyle = FormBorderStyle.FixedDialog
            Dialog.StartPosition = FormStartPosition.CenterParent
            Dialog.MinimizeBox = False
            Dialog.MaximizeBox = False
            ' A button with a DialogResult closes a modal dialog with that result when clicked, so
            ' the dialogs need no click handlers.
            Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Name = "btnOK"}
            Dim btnCancel As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel, .Name = "btnCancel"}
            ' With RightToLeft flow, Abbrechen, added first, sits at the right edge and OK to its
            ' left.
            Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 34}
            buttons.Controls.AddRange({btnCancel, btnOK})
            Dialog.Controls.Add(buttons)
            ' Enter presses OK and Esc presses Abbrechen.
            Dialog.AcceptButton = btnOK
            Dialog.CancelButton = btnCancel
        End Sub
    End Module
End Namespace
