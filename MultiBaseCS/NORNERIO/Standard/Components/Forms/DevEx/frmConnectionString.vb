Imports Npgsql

Namespace NORNERIO.Standard.Components.Forms.DevEx
    ''' <summary>Asks for server, port, database, user and password and makes a PostgreSQL connection string of them.</summary>
    Public Class frmConnectionString
        Inherits Form

        ''' <summary>
        ''' These are Friend so other code in the assembly can prefill the boxes before the dialog
        ''' is shown.
        ''' </summary>
        Friend ReadOnly txtServer As New TextBox With {.Text = "localhost", .Name = "txtServer"}
        Friend ReadOnly txtPort As New TextBox With {.Text = "5432", .Name = "txtPort"}
        Friend ReadOnly txtDataBase As New TextBox With {.Name = "txtDataBase"}
        Friend ReadOnly txtUser As New TextBox With {.Name = "txtUser"}
        Friend ReadOnly txtPassword As New TextBox With {.UseSystemPasswordChar = True, .Name = "txtPassword"}

        Public Sub New()
            Text = "Datenbankverbindung festlegen"
            Dim table As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(8)}
            ' Each pair adds a label and then its box, so the two-column table puts them side by
            ' side, one row per field.
            For Each row As Tuple(Of String, TextBox) In {Tuple.Create("Server:", txtServer), Tuple.Create("Port:", txtPort),
                                                           Tuple.Create("Datenbank:", txtDataBase), Tuple.Create("Benutzer:", txtUser),
                                                           Tuple.Create("Kennwort:", txtPassword)}
                table.Controls.Add(New Label With {.Text = row.Item1, .AutoSize = True, .Anchor = AnchorStyles.Left})
                row.Item2.Width = 220
                table.Controls.Add(row.Item2)
            Next
            Controls.Add(table)
            ' The button panel is added after the table, so it sits behind it in the z-order,
            ' docks at the bottom first and leaves the rest to the table.
            AddOKCancel(Me)
            ClientSize = New Size(340, 210)
        End Sub

        Public ReadOnly Property ConnectionString As String
            Get
                ' An empty database name gives "" instead of a connection string.
                If txtDataBase.Text.Trim() = "" Then Return ""
                ' The builder quotes values that contain separators; the password is not trimmed,
                ' so leading or trailing spaces stay part of it.
                Dim b As New NpgsqlConnectionStringBuilder With {.Host = txtServer.Text.Trim(), .Database = txtDataBase.Text.Trim(),
                                                                 .Username = txtUser.Text.Trim(), .Password = txtPassword.Text}
                ' With the port box empty the builder's default port applies; text that is not a
                ' number makes CInt throw.
                If txtPort.Text.Trim() <> "" Then b.Port = CInt(txtPort.Text.Trim())
                Return b.ConnectionString
            End Get
        End Property
    End Class
End Namespace
