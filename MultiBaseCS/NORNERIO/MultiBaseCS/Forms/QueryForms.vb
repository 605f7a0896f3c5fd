Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.BaseClasses

Namespace NORNERIO.MultiBaseCS.Forms
    ''' <summary>Finds a species in tblArten; Selected_SystemCode is the one chosen, SearchChilds whether its lower taxa count.</summary>
    Public Class frmSearchArt
        Inherits Form
        Private ReadOnly _Suche As New TextBox With {.Dock = DockStyle.Top, .Name = "txtSuche"}
        Private ReadOnly _Liste As New ListBox With {.Dock = DockStyle.Fill, .Name = "lstArten"}
        Private ReadOnly _Childs As New CheckBox With {.Dock = DockStyle.Bottom, .Text = "Untergeordnete Taxa einschließen", .Name = "chkChilds"}
        Public Property Application As clsApplication
        Public Property MultiSelect As Boolean
        Public Property Root_SystemCode As String = ""
        ''' <summary>The category (clsEnums.eKategorie) the species are searched in; 0 for all.</summary>
        Public Property Root_Gruppe As Integer
        Public Property Kategorie_Locked As Boolean

        Public Sub New(Application As clsApplication)
            Me.Application = Application
            Text = "Art suchen"
            Width = 420
            Height = 480
            StartPosition = FormStartPosition.CenterParent
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            ' _Liste is added first, so it is docked last and fills the space that the search box,
            ' the check box and the button leave free.
            Controls.AddRange({_Liste, _Suche, _Childs, ok})
            AcceptButton = ok
            ' Every change of the search text runs the query again; the list stays empty until the
            ' text first changes or RefreshForm is called.
            AddHandler _Suche.TextChanged, Sub() RefreshForm()
        End Sub

        Public Property CanSearchChilds As Boolean
            Get
                Return _Childs.Visible
            End Get
            Set(value As Boolean)
                _Childs.Visible = value
            End Set
        End Property

        Public ReadOnly Property SearchChilds As Boolean
            Get
                ' A checked box counts only while it is visible, so hiding it through
                ' CanSearchChilds makes SearchChilds False even when it is checked.
                Return _Childs.Checked AndAlso _Childs.Visible
            End Get
        End Property

        Public ReadOnly Property Selected_SystemCode As String
            Get
                ' The list's items are DataRowViews of the query's DefaultView; with nothing
                ' selected the result is "", and a NULL SystemCode also gives "" through DBNull's
                ' text.
                Return If(TryCast(_Liste.SelectedItem, DataRowView)?("SystemCode").ToString(), "")
            End Get
        End Property

        Public ReadOnly Property Selected_ID_Art As Integer
            Get
                ' 0 stands for no selection; otherwise this is the ID_Art of the selected row
                ' view.
                Return If(TryCast(_Liste.SelectedItem, DataRowView) Is Nothing, 0, CInt(DirectCast(_Liste.SelectedItem, DataRowView)("ID_Art")))
            End Get
        End Property

        ''' <summary>Lists the species whose name holds the search text, below Root_SystemCode where one is set.</summary>
        Public Sub RefreshForm()
            ' The selection mode is set on every refresh, so a change of MultiSelect takes effect
            ' at the next refresh.
            _Liste.SelectionMode = If(MultiSelect, SelectionMode.MultiExtended, SelectionMode.One)
            _Liste.DisplayMember = "Art"
            ' @p0 matches the search text anywhere in either name, ignoring case. @p1 matches
            ' every SystemCode that begins with Root_SystemCode, so an empty root matches all and
            ' a NULL code counts as empty. A @p2 of 0 drops the category test. Where the German
            ' name is missing, joining it to text gives NULL, COALESCE turns that into '', and the
            ' scientific name is shown alone.
            _Liste.DataSource = Application.Database.GetDataTable("SELECT ID_Art AS ""ID_Art"", SystemCode, Art_Wissenschaftlich || COALESCE(' (' || Art_Deutsch || ')', '') AS Art FROM tblArten " &
                "WHERE (Art_Wissenschaftlich ILIKE @p0 OR Art_Deutsch ILIKE @p0) AND COALESCE(SystemCode, '') LIKE @p1 AND (@p2 = 0 OR ID_Kategorie = @p2) ORDER BY Art_Wissenschaftlich",
                "%" & _Suche.Text & "%", Root_SystemCode & "%", Root_Gruppe).DefaultView
        End Sub
    End Class

    ''' <summary>Takes a condition on the observations (SQL, as the list's filter takes it).</summary>
    Public Class frmEditQuery
        Inherits Form
        Private ReadOnly _Query As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .Name = "txtQuery"}
        Public Property Application As clsApplication
        Public Property FilterEntity As clsEnums.eFilterEntity
        Public Property FilterType As clsFilterFields.eFilterType

        Public Sub New(Application As clsApplication, FilterEntity As clsEnums.eFilterEntity)
            Me.Application = Application
            Me.FilterEntity = FilterEntity
            Text = "Abfrage bearbeiten"
            Width = 480
            Height = 240
            StartPosition = FormStartPosition.CenterParent
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Bottom}
            Controls.AddRange({_Query, ok})
        End Sub

        Public Sub InitForm(FilterType As clsFilterFields.eFilterType, Item As clsQueryBuilderItem, Caption As String)
            Me.FilterType = FilterType
            ' Nothing keeps the current text, and an empty caption keeps the title "Abfrage
            ' bearbeiten".
            If Item IsNot Nothing Then _Query.Text = Item.Query
            If Caption <> "" Then Text = Caption
        End Sub

        Public ReadOnly Property QueryBuilderItem As clsQueryBuilderItem
            Get
                ' Each read makes a new item from the trimmed text; the item passed to InitForm is
                ' left unchanged.
                Return New clsQueryBuilderItem With {.Query = _Query.Text.Trim()}
            End Get
        End Property
    End Class
End Namespace
