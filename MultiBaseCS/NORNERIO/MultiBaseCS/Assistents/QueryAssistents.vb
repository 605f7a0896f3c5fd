Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.Assistents
    Public Class clsFilterFields
        Public Enum eFilterType
            Beobachtungen = 1
        End Enum
    End Class

    ''' <summary>A query built by the user: its condition on the observations.</summary>
    Public Class clsQueryBuilderItem
        Public Property Query As String = ""
    End Class

    ''' <summary>Asks for a span of dates; FilterText is the condition on the observations' date.</summary>
    Public Class frmAssiQueryDatumsbereich
        Inherits Form
        Private ReadOnly _Von As New DateTimePicker With {.Dock = DockStyle.Top, .Name = "dtpVon"}
        Private ReadOnly _Bis As New DateTimePicker With {.Dock = DockStyle.Top, .Name = "dtpBis"}
        Public Property Application As clsApplication

        Public Sub New(Application As clsApplication)
            Me.Application = Application
            Text = "Beobachtungen im Datumsbereich"
            Width = 320
            Height = 160
            StartPosition = FormStartPosition.CenterParent
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            ' WinForms docks controls from the end of the collection backwards. So ok takes the
            ' bottom first, and _Von ends up docked above _Bis: the form reads Von, Bis, OK from
            ' top to bottom.
            Controls.AddRange({_Bis, _Von, ok})
            ' Enter presses OK, and its DialogResult closes the modal dialog with OK.
            AcceptButton = ok
        End Sub

        Public ReadOnly Property FilterModus As clsBeobachtungenList.eFilterModus
            Get
                Return clsBeobachtungenList.eFilterModus.ADOFilter
            End Get
        End Property

        Public ReadOnly Property FilterText As String
            Get
                ' The two dates fill the %L places in order. .Date drops the time of day, and
                ' BETWEEN includes both ends. So 3 May to 5 May matches Datum values from 3 May
                ' 00:00 through 5 May 00:00. A Bis before Von matches nothing.
                Return Application.Database.FormatCondition("tblDaten.Datum BETWEEN %L AND %L", _Von.Value.Date, _Bis.Value.Date)
            End Get
        End Property
    End Class

End Namespace
