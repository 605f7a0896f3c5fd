Namespace NORNERIO.Standard.Components.Forms
    ''' <summary>Sets a window to a width and height the user types; OK resizes it.</summary>
    Public Class frmFormSize
        Inherits Form

        Private ReadOnly numWidth As New NumericUpDown With {.Name = "numWidth", .Maximum = 10000, .Dock = DockStyle.Top}
        Private ReadOnly numHeight As New NumericUpDown With {.Name = "numHeight", .Maximum = 10000, .Dock = DockStyle.Top}

        Public Sub New(Target As Form)
            Text = "Fenstergröße festlegen"
            ' Starts from the target's current size.
            numWidth.Value = Target.Width
            numHeight.Value = Target.Height
            ' Top-docked controls stack from the back of the z-order, so this reversed list shows
            ' Breite, its box, Höhe and its box from top to bottom.
            Controls.AddRange({numHeight, New Label With {.Text = "Höhe", .Dock = DockStyle.Top},
                               numWidth, New Label With {.Text = "Breite", .Dock = DockStyle.Top}})
            AddOKCancel(Me)
            AddHandler FormClosed, Sub()
                                       ' Runs after the dialog has closed, and only OK resizes;
                                       ' for example, 800 and 600 make the target 800 by 600
                                       ' pixels.
                                       If DialogResult = DialogResult.OK Then Target.Size = New Size(CInt(numWidth.Value), CInt(numHeight.Value))
                                   End Sub
        End Sub
    End Class
End Namespace
