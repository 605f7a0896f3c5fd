Public Class NavBarEingabe

    ''' <summary>A new-entry button was pressed: a new observation of the category (its number, 1 to 7).</summary>
    Public Event AddNew(ID_Kategorie As Integer)

    Private Sub cmdKategorie_Click(sender As Object, e As EventArgs) Handles cmdKategorie1.Click, cmdKategorie2.Click, cmdKategorie3.Click, cmdKategorie4.Click, cmdKategorie5.Click, cmdKategorie6.Click, cmdKategorie7.Click
        RaiseEvent AddNew(CInt(DirectCast(sender, Control).Name.Replace("cmdKategorie", "")))
    End Sub

    ''' <summary>
    ''' Overrides the designer caption "Eingabe", so it must follow InitializeComponent.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        LayoutControlGroup1.Text = "Neue Beobachtung anlegen"

    End Sub

End Class
