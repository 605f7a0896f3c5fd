Public Class NavBarEingabe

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
