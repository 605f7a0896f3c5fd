Namespace NORNERIO.MultiBaseCS.BaseClasses
    ''' <summary>A species of tblArten, read by its ID_Art.</summary>
    Public Class clsArt
        ''' <summary>
        ''' The ID is set before the query, so an ID with no row still gives an object with that ID
        ''' and all five names "".
        ''' </summary>
        Public Property ID_Art As Integer
        Public Property Art_Deutsch As String = ""
        Public Property Art_Wissenschaftlich As String = ""
        Public Property Art_Wissenschaftlich_Autor As String = ""
        Public Property Art_Subgenus As String = ""
        Public Property Art_Subgenus_Autor As String = ""

        Public Sub New(App As clsApplication, ID_Art As Integer)
            Me.ID_Art = ID_Art
            ' GetDataTable binds ID_Art to @p0 as a parameter. With no row the loop never runs and
            ' the defaults "" stay; should several rows come back, the last one's values win.
            For Each Row As DataRow In App.Database.GetDataTable("SELECT Art_Deutsch, Art_Wissenschaftlich, Art_Wissenschaftlich_Autor, Art_Subgenus, Art_Subgenus_Autor " &
                                                                 "FROM tblArten WHERE ID_Art = @p0", ID_Art).Rows
                ' Each column is handed to NZ with "" as its fallback and then turned into text.
                Art_Deutsch = Standard.Components.NZ(Row("Art_Deutsch"), "").ToString()
                Art_Wissenschaftlich = Standard.Components.NZ(Row("Art_Wissenschaftlich"), "").ToString()
                Art_Wissenschaftlich_Autor = Standard.Components.NZ(Row("Art_Wissenschaftlich_Autor"), "").ToString()
                Art_Subgenus = Standard.Components.NZ(Row("Art_Subgenus"), "").ToString()
                Art_Subgenus_Autor = Standard.Components.NZ(Row("Art_Subgenus_Autor"), "").ToString()
            Next
        End Sub
    End Class

    ''' <summary>A place and its details (storing comes with the places module).</summary>
    Public Class clsOrt
        Public Property Application As clsApplication
        ''' <summary>
        ''' The constructor sets it; it is never empty afterwards.
        ''' </summary>
        Public Property GUID_Ort As String
        Public Property GUID_Parent As String = ""
        Public Property GUID_Import As String = ""
        Public Property Ortsbezeichnung As String = ""
        Public Property Synonyme As String = ""
        Public Property Nummer As String = ""
        Public Property ID_Ort_FFH_BfN As String = ""
        Public Property ID_Ort_FFH_Land As String = ""
        Public Property ID_LRT_FFH_BfN As Integer
        Public Property ID_LageFFHGebiet As Integer
        Public Property Flag_FFHZeitraum_5 As Boolean
        Public Property Geometry As NetTopologySuite.Geometries.Geometry
        ''' <summary>
        ''' ReadOnly fixes the list object only; its contents grow through Mapping_ID_Ortstyp_Add.
        ''' </summary>
        Public ReadOnly Property Ortstypen As New List(Of Integer)
        Public ReadOnly Property Details As New clsDetails

        Public Sub New(Application As clsApplication, GUID_Ort As String, IsReadOnly As Boolean)
            Me.Application = Application
            ' In VB a Nothing string equals "", so both Nothing and "" get a fresh GUID, and any
            ' other text is kept as given.
            Me.GUID_Ort = If(GUID_Ort = "", Guid.NewGuid().ToString(), GUID_Ort)
        End Sub

        ''' <summary>Places the point at X, Y in the coordinate system EPSG.</summary>
        Public Sub SetNewOrt(X As Double, Y As Double, EPSG As Integer, Geometry As NetTopologySuite.Geometries.Geometry)
            ' A given Geometry is taken as it is, and X, Y and EPSG are then ignored. A point is
            ' built only when Geometry is Nothing: SetNewOrt(10, 20, 4326, Nothing) yields POINT
            ' (10 20) with SRID 4326.
            Me.Geometry = If(Geometry, New NetTopologySuite.Geometries.Point(X, Y) With {.SRID = EPSG})
        End Sub

        Public Sub Mapping_ID_Ortstyp_Add(ID_Ortstyp As Integer)
            ' A type already listed is skipped, so each ID appears once, in order of first
            ' addition.
            If Not Ortstypen.Contains(ID_Ortstyp) Then Ortstypen.Add(ID_Ortstyp)
        End Sub

        Public Sub Store()
        End Sub
    End Class

    ''' <summary>The detail values of a place, by column.</summary>
    Public Class clsDetails
        ''' <summary>
        ''' One value per column: a column is either present with its text or absent.
        ''' </summary>
        Private ReadOnly _Values As New Dictionary(Of clsEnums.eDetailColumns, String)
        Public Sub Add(Column As clsEnums.eDetailColumns, Value As String, ID As Integer)
            ' Assigning through the indexer adds the column or overwrites its old value, so adding
            ' a column twice keeps the later value and throws nothing.
            _Values(Column) = Value
        End Sub
        Public Sub Delete(Column As clsEnums.eDetailColumns)
            ' Removing a column that is not there does nothing: Remove returns False without
            ' throwing.
            _Values.Remove(Column)
        End Sub
    End Class

    ''' <summary>An FFH assessment of a place (tblFFHBewertungen): of a habitat type or of a species, in a year.</summary>
    Public Class clsFFHLRTBewertung
        Public Property Application As clsApplication
        Public Property GUID_Bewertung As String
        Public Property ID_KBSLRT As Integer
        Public Property ID_LRT As Integer
        ''' <summary>The species assessed, where the assessment is of a species (0: of the habitat type ID_LRT).</summary>
        Public Property ID_Art As Integer
        Public Property GUID_Import As String = ""
        Public Property GUID_Ort As String = ""
        Public Property Jahr As Integer
        Public Property Bewertung As Integer
        Public Property Bewertung_Gutachterlich As Integer
        Public Property Gutachterlich_Begruendung As String = ""
        Public Property Wert_String As String = ""
        Public Property Wert As String
            Get
                ' Wert is a second name for Wert_String. Reading or writing either one touches the
                ' same value, which Store writes to the column Wert.
                Return Wert_String
            End Get
            Set(value As String)
                Wert_String = value
            End Set
        End Property
        Public Property Wert_Double As Double
        Public Property Wert_Long As Long
        Public ReadOnly Property Arten As New List(Of Integer)

        Public Sub New(Application As clsApplication, GUID_Bewertung As String)
            Me.Application = Application
            ' As in clsOrt, Nothing or "" gets a new GUID. That GUID is the key Store upserts on
            ' and RealodData reads by.
            Me.GUID_Bewertung = If(GUID_Bewertung = "", Guid.NewGuid().ToString(), GUID_Bewertung)
        End Sub

        Public Sub Mapping_Arten_Add(ID_LRTArt As Integer)
            ' Keeps Arten free of duplicates, in order of first addition.
            If Not Arten.Contains(ID_LRTArt) Then Arten.Add(ID_LRTArt)
        End Sub

        ''' <summary>Stores the assessment, new or changed.</summary>
        Public Sub Store()
            ' An upsert keyed on GUID_Bewertung: the first Store inserts, and later ones update
            ' the same row. Zero IDs and grades and an empty GUID_Import become Nothing, which
            ' CreateCommand sends as DBNull, so 0 is stored as NULL. CObj gives each If an Object
            ' type; with an Integer type, Nothing would turn back into 0. Jahr is written as it
            ' is, even 0. The update sets every column but GUID_Import, so the import GUID of the
            ' first insert stays.
            Application.Database.Execute("INSERT INTO tblFFHBewertungen (GUID_Bewertung, GUID_Ort, ID_LRT, ID_Art, ID_KBSLRT, Jahr, Bewertung, Bewertung_Gutachterlich, " &
                "Gutachterlich_Begruendung, Wert, GUID_Import) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10) ON CONFLICT (GUID_Bewertung) DO UPDATE SET " &
                "GUID_Ort = @p1, ID_LRT = @p2, ID_Art = @p3, ID_KBSLRT = @p4, Jahr = @p5, Bewertung = @p6, Bewertung_Gutachterlich = @p7, Gutachterlich_Begruendung = @p8, Wert = @p9",
                GUID_Bewertung, GUID_Ort, If(ID_LRT = 0, Nothing, CObj(ID_LRT)), If(ID_Art = 0, Nothing, CObj(ID_Art)), If(ID_KBSLRT = 0, Nothing, CObj(ID_KBSLRT)), Jahr,
                If(Bewertung = 0, Nothing, CObj(Bewertung)), If(Bewertung_Gutachterlich = 0, Nothing, CObj(Bewertung_Gutachterlich)), Gutachterlich_Begruendung, Wert_String,
                If(GUID_Import = "", Nothing, GUID_Import))
        End Sub

        ''' <summary>Reads the stored assessment again.</summary>
        Public Sub RealodData()
            ' Reads by GUID_Bewertung; with no row the object stays unchanged. ID_KBSLRT and
            ' GUID_Import are not read back, so they keep their values in memory.
            For Each Row As DataRow In Application.Database.GetDataTable("SELECT * FROM tblFFHBewertungen WHERE GUID_Bewertung = @p0", GUID_Bewertung).Rows
                GUID_Ort = Row("GUID_Ort").ToString()
                ' NZ gets 0 as the fallback here, the counterpart of Store writing 0 as NULL.
                ID_LRT = CInt(Standard.Components.NZ(Row("ID_LRT"), 0))
                ID_Art = CInt(Standard.Components.NZ(Row("ID_Art"), 0))
                ' Jahr is converted with no fallback, so the row must hold a year for CInt to
                ' succeed.
                Jahr = CInt(Row("Jahr"))
                Bewertung = CInt(Standard.Components.NZ(Row("Bewertung"), 0))
                Bewertung_Gutachterlich = CInt(Standard.Components.NZ(Row("Bewertung_Gutachterlich"), 0))
                Gutachterlich_Begruendung = Standard.Components.NZ(Row("Gutachterlich_Begruendung"), "").ToString()
                ' The column Wert goes back into Wert_String, which the Wert property also
                ' returns.
                Wert_String = Standard.Components.NZ(Row("Wert"), "").ToString()
            Next
        End Sub
    End Class

    ''' <summary>An item of the FFH habitat assessment scheme.</summary>
    Public Class clsFFHKBSLRTItem
        Public Property ID_KBSLRT As Integer
        Public Property ID_LRT As Integer
        Public Property ID_LRTArtenliste As Integer
        Public Property ID_DataType As Integer

        Public Sub New(Application As clsApplication, ID_KBSLRT As Integer)
            ' Only the ID is set; ID_LRT, ID_LRTArtenliste and ID_DataType stay 0 until assigned.
            Me.ID_KBSLRT = ID_KBSLRT
        End Sub
    End Class
End Namespace
