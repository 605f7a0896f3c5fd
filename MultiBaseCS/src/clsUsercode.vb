' Two separate routines live here. CreateBeobachtungen reads places from the application database
' that have tblDaten rows for one hard-coded year but none for the next. It opens one import
' record, stores one new observation per place linked to that import, and commits the import after
' the loop. DetectForms scans the types in every loaded assembly for Form and UserControl
' subclasses and creates an instance of each. It writes one row per type, per nested control and
' per menu item into tblControls over its own SQL Server connection, sharing _Count for row IDs
' and _WasHabeIchSchon for de-duplication across all writers.
Imports System.Data.SqlClient
Imports NORNERIO.MultiBaseCS.BaseClasses

Public Class clsUsercode

    ''' <summary>
    ''' Running row ID for tblControls. Every writer increments it before inserting, so the first
    ''' row after a reset gets ID 1.
    ''' </summary>
    Private _Count As Integer = 0
    ''' <summary>
    ''' Upper-cased keys of rows already written: full type names for summary rows, and
    ''' "ParentForm.CONTROLNAME" for control rows. A repeated key makes the writer return without
    ''' inserting and without touching _Count. The list is never cleared, so keys persist across
    ''' calls on the same instance.
    ''' </summary>
    Private _WasHabeIchSchon As New List(Of String)
    ''' <summary>
    ''' Upper-cased full type names of containers whose direct children are written but whose deeper
    ''' descendants are not visited. Lookups compare against GetType.FullName.ToUpper, which is why
    ''' entries are upper-cased.
    ''' </summary>
    Private _HierBinIchFertig As New List(Of String)
    ''' <summary>
    ''' Scratch accumulator for CountControls. Callers set it to 0 right before each count and read
    ''' it right after.
    ''' </summary>
    Dim _AnzahlControls As Integer = 0
    ''' <summary>
    ''' Stores the import first with Flag_Commit False so that its GUID_Import can be copied onto
    ''' each observation. It stores the import again with True only after every observation has been
    ''' stored, so an exception in the loop leaves the import uncommitted. When GetDataSet returns
    ''' Nothing, nothing is shown or stored. Example: three returned places give a progress range of
    ''' 0..3, three Store calls and the message "Es wurden 3 Beobachtungen erfolgreich angelegt."
    ''' </summary>
    Public Sub CreateBeobachtungen(Application As clsApplication)

        ' Only non-deleted geometries are selected. Only the GUID_Ort column is used below;
        ' Ortsbezeichnung is fetched but not read.
        Dim dsWo As DataSet = Application.NetObjects.Access.GetDataSet(Application.Database.OLEDBConnection,
                                            "SELECT tblGeometrie.GUID_Ort, Ortsbezeichnung " &
                                            "FROM tblGeometrie " &
                                            "WHERE tblGeometrie.Flag_Deleted=0 AND tblGeometrie.GUID_Ort IN " &
                                                "(SELECT GUID_Ort FROM tblDaten " &
                                                    "WHERE Jahr = 2018) AND NOT tblGeometrie.GUID_Ort IN " &
                                            "(SELECT GUID_Ort FROM tblDaten " &
                                                    "WHERE Jahr = 2019)")

        Dim WoBe As clsBeobachtung
        Dim AnzahlObj As Integer = 0

        ' The progress window is created before the Nothing check, but it is only shown inside it.
        Dim fqBar As New NORNERIO.Standard.Components.Forms.frmProgress(False, "Beobachtungen anlegen")
        If dsWo IsNot Nothing Then

            With fqBar ' Die Eigenschaften des Formularfeldes werden zugewiesen. 
                .AllowCancel = False
                .Title = Application.Version.AppTitle
                .MinValue = 0
                ' The range equals the row count, matching exactly one PerformStep per row in the
                ' loop below.
                .MaxValue = dsWo.Tables(0).Rows.Count
                .Value = 0
                .Increment = 1
                .InfoText = "Beobachtungen werden erstellt... Bitte warten..."

                .Show(Application.System.MainWindow) 'Das Fortschrittfenster wird gestartet.
                .Refresh()
            End With
            ' Lets the window paint before the blocking inserts begin.
            System.Windows.Forms.Application.DoEvents()

            ' One import record groups the whole batch, so every observation created in this run
            ' shares one GUID_Import.
            Dim import As New clsImport(Application)
            With import
                .ID_Importtyp = clsEnums.eImportTypes.CSV
                .Aktenzeichen = ""
                .DateImport = Now
                .GUID_User = Application.User.GUID_User
                .ID_Vorgang = 0
                .Flag_Commit = False
                .FileName = Nothing
                .Store()
            End With
            For Each iDataRow As DataRow In dsWo.Tables(0).Rows
                fqBar.PerformStep() ' Der Fortschrittsbalken steigt im Fortschrittsfenster um 1 an.

                ' Each observation gets a fresh random GUID. The year and the three IDs are the
                ' same for every row; only the place varies.
                WoBe = New clsBeobachtung(Application, Guid.NewGuid.ToString)
                WoBe.Jahr = 2019
                WoBe.ID_Art = 304
                WoBe.ID_Reproduktion = 9
                WoBe.ID_AddIn = 6
                WoBe.Set_GUID_Ort(iDataRow("GUID_Ort").ToString)
                WoBe.Merkmal = "Beobachtung durch Prozedur erstellt!"

                WoBe.GUID_Import = import.GUID_Import
                WoBe.Store()
                AnzahlObj += 1
                Console.WriteLine(AnzahlObj.ToString)
                ' Keeps the window responsive. Because AllowCancel is False, the user cannot stop
                ' the loop.
                System.Windows.Forms.Application.DoEvents()
            Next

            If fqBar IsNot Nothing Then fqBar.CloseProgress()
            ' Committing after the loop marks the batch as complete. This runs after the progress
            ' window has already closed.
            import.Flag_Commit = True
            import.Store()

            MessageBox.Show("Es wurden " & AnzahlObj & " Beobachtungen erfolgreich angelegt.", Application.Version.AppTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Each candidate type is instantiated through a parameterless constructor, or else through one
    ''' taking only clsApplication. For each instance, a summary row with the recursive child count
    ''' is written, then the child control rows, and for forms also the menu items. Types with
    ''' neither constructor get a row with AnzahlControls -1. A failing parameterless constructor
    ''' skips the type with no row at all.
    ''' </summary>
    Public Sub DetectForms(Application As clsApplication)

        ' Rows go to a fixed SQL Server database using Windows authentication, separate from the
        ' application's own connection.
        Dim connectionString As String = "Server=dbhost.example\MultiBaseCS;Database=MultiBaseCS_Home;Integrated Security=True;"

        ' Each call appends these entries again. Duplicates are harmless because only Contains is
        ' used.
        _HierBinIchFertig.Add("NORNERIO.Standard.Controls.Eingabe".ToUpper)
        _HierBinIchFertig.Add("NORNERIO.Standard.Controls.FormFooter".ToUpper)
        _HierBinIchFertig.Add("NORNERIO.Standard.Controls.FilterTextBox".ToUpper)

        _HierBinIchFertig.Add("NORNERIO.MultiBaseCS.UserControls.Anzahl".ToUpper)

        _HierBinIchFertig.Add("NORNERIO.Standard.GIS.Combo_EPSG".ToUpper)

        _HierBinIchFertig.Add("Krypton.Toolkit.KryptonTextBox".ToUpper)
        _HierBinIchFertig.Add("Krypton.Toolkit.KryptonComboBox".ToUpper)
        _HierBinIchFertig.Add("Krypton.Toolkit.KryptonListBox".ToUpper)
        _HierBinIchFertig.Add("Krypton.Toolkit.KryptonMaskedTextBox".ToUpper)
        _HierBinIchFertig.Add("Krypton.Toolkit.KryptonCheckedListBox".ToUpper)
        _HierBinIchFertig.Add("Krypton.Toolkit.KryptonRichTextBox".ToUpper)

        ' IDs restart at 1 on every call, but _WasHabeIchSchon keeps its keys. A second call on
        ' the same instance therefore skips every row already written in the first.
        _Count = 0
        Using connection As New SqlClient.SqlConnection(connectionString)
            connection.Open()

            Dim command As New SqlClient.SqlCommand()

            For Each asm As Reflection.Assembly In AppDomain.CurrentDomain.GetAssemblies()

                ' Only ReflectionTypeLoadException is caught here. An assembly whose GetTypes
                ' fails is skipped as a whole, with a console note.
                Try
                    Dim types As Type() = asm.GetTypes()
                    For Each formType As Type In types
                        ' UserControl derives from Control, so those types reach only the second
                        ' branch. Form types reach both branches.
                        If formType.IsSubclassOf(GetType(Form)) OrElse formType.IsSubclassOf(GetType(UserControl)) Then
                            Dim assemblyName As String = asm.GetName().Name
                            Dim formName As String = ""
                            Dim AccessibleRole As String = ""
                            Dim AccessibleDescription As String = ""
                            Dim AccessibleDefaultActionDescription As String = ""
                            Dim Tag As String = ""
                            Dim Type2 As String = ""
                            If formType.IsSubclassOf(GetType(Form)) Then
                                ' The parameterless constructor is tried first. Parameter records
                                ' which constructor was found, so that Invoke gets the matching
                                ' argument list.
                                Dim ConstructorInfo As Reflection.ConstructorInfo = formType.GetConstructor(System.Type.EmptyTypes)
                                Dim Parameter As Boolean
                                Dim ObjectData As Form = Nothing

                                Parameter = False
                                If ConstructorInfo Is Nothing Then
                                    ConstructorInfo = formType.GetConstructor(New Type() {GetType(clsApplication)})
                                    Parameter = True
                                End If
                                If ConstructorInfo IsNot Nothing Then
                                    If Parameter Then
                                        ObjectData = CType(ConstructorInfo.Invoke(New Object() {Application}), Form)
                                    Else
                                        Try
                                            ObjectData = CType(ConstructorInfo.Invoke(Nothing), Form)
                                        Catch ex As Exception
                                            Continue For
                                        End Try
                                    End If
                                    ' GetLastPart returns its input unchanged, so Type holds the
                                    ' full name of the direct base type, e.g.
                                    ' "System.Windows.Forms.Form".
                                    Type2 = GetLastPart(formType.BaseType.ToString)
                                    ' The null-conditional operators plus If(..., "") ensure each
                                    ' accessibility value reaches the database as an empty string
                                    ' rather than Nothing.
                                    formName = If(ObjectData?.AccessibleName, "")
                                    AccessibleRole = If(ObjectData?.AccessibleRole.ToString, "")
                                    AccessibleDescription = If(ObjectData?.AccessibleDescription, "")
                                    AccessibleDefaultActionDescription = If(ObjectData?.AccessibleDefaultActionDescription, "")
                                    Tag = If(ObjectData?.Tag?.ToString, "")
                                Else
                                    ' Type2 is still empty at this point, so the row gets no type
                                    ' name and -1 instead of a control count.
                                    formName = "Keinen Standardkonstruktor"
                                    WriteFormToDatabase(connection, _Count, Type2, formType.FullName, asm.GetName().Name, formName, AccessibleRole, AccessibleDescription, AccessibleDefaultActionDescription, Tag, -1)
                                    Continue For
                                End If
                                ' The field accumulates across recursion, so it must be zeroed
                                ' right before each count.
                                _AnzahlControls = 0
                                CountControls(ObjectData)
                                WriteFormToDatabase(connection, _Count, Type2, formType.FullName, asm.GetName().Name, formName, AccessibleRole, AccessibleDescription, AccessibleDefaultActionDescription, Tag, _AnzahlControls)

                                ' Child rows are written after the summary row, so their IDs are
                                ' higher than the form's ID.
                                ProcessControls(connection, ObjectData)
                                ProcessMenuItems(connection, ObjectData)
                                ' Errors from Dispose are swallowed so the scan continues with the
                                ' next type.
                                Try
                                    ObjectData.Dispose()
                                Catch ex As Exception
                                End Try
                            End If
                            ' Form also derives from Control, so a form is built a second time
                            ' here. Its summary row is then dropped by the full-name duplicate
                            ' check, and each child row is dropped when its "ParentForm.NAME" key
                            ' already exists. Menu items are not revisited here.
                            If formType.IsSubclassOf(GetType(Control)) Then
                                Dim ConstructorInfo As Reflection.ConstructorInfo = formType.GetConstructor(System.Type.EmptyTypes)
                                Dim Parameter As Boolean
                                Dim ObjectData As Control = Nothing

                                Parameter = False
                                If ConstructorInfo Is Nothing Then
                                    ConstructorInfo = formType.GetConstructor(New Type() {GetType(clsApplication)})
                                    Parameter = True
                                End If
                                If ConstructorInfo IsNot Nothing Then
                                    If Parameter Then
                                        ObjectData = CType(ConstructorInfo.Invoke(New Object() {Application}), Control)
                                    Else
                                        Try
                                            ObjectData = CType(ConstructorInfo.Invoke(Nothing), Control)
                                        Catch ex As Exception
                                            Continue For
                                        End Try
                                    End If
                                    Type2 = GetLastPart(formType.BaseType.ToString)
                                    formName = If(ObjectData?.AccessibleName, "")
                                    AccessibleRole = If(ObjectData?.AccessibleRole.ToString, "")
                                    AccessibleDescription = If(ObjectData?.AccessibleDescription, "")
                                    AccessibleDefaultActionDescription = If(ObjectData?.AccessibleDefaultActionDescription, "")
                                    Tag = If(ObjectData?.Tag?.ToString, "")
                                Else
                                    formName = "Keinen Standardkonstruktor"
                                    WriteFormToDatabase(connection, _Count, Type2, formType.FullName, asm.GetName().Name, formName, AccessibleRole, AccessibleDescription, AccessibleDefaultActionDescription, Tag, -1)
                                    Continue For
                                End If
                                _AnzahlControls = 0
                                CountControls(ObjectData)

                                WriteFormToDatabase(connection, _Count, Type2, formType.FullName, asm.GetName().Name, formName, AccessibleRole, AccessibleDescription, AccessibleDefaultActionDescription, Tag, _AnzahlControls)
                                ProcessControls(connection, ObjectData)
                                Try
                                    ObjectData.Dispose()
                                Catch ex As Exception
                                End Try
                            End If
                            ' Reached only by types that were not left early through Continue For.
                            Console.WriteLine(formType.FullName)
                        End If
                    Next
                Catch ex As Reflection.ReflectionTypeLoadException
                    Console.WriteLine(String.Format("Fehler beim Laden von Typen aus Assembly: {0}", asm.GetName().Name))
                End Try
            Next
        End Using

    End Sub
    ''' <summary>
    ''' Returns the string unchanged. Both callers therefore store full type names.
    ''' </summary>
    Public Function GetLastPart(inputString As String) As String
        Return inputString
    End Function
    ''' <summary>
    ''' The ID argument is ignored; the row ID comes from _Count, incremented just before the
    ''' insert. Example: with _Count at 4, this row gets ID 5, and the next writer starts from 5. A
    ''' skipped duplicate leaves _Count unchanged.
    ''' </summary>
    Private Sub WriteFormToDatabase(connection As SqlConnection, ID As Integer, Type As String, formName As String, assemblyName As String, accessibleName As String, accessibleRole As String, accessibleDescription As String, accessibleDefaultActionDescription As String, Tag As String, AnzahlControls As Integer)

        ' The key is the upper-cased full type name, kept in the same list as the control keys.
        If _WasHabeIchSchon.Contains(formName.ToUpper) Then Exit Sub
        _WasHabeIchSchon.Add(formName.ToUpper)

        Dim query As String = "INSERT INTO tblControls (ID, Type, FormName, AssemblyName, AccessibleName, AccessibleRole, AccessibleDescription, AccessibleDefaultActionDescription, Tag, AnzahlControls) VALUES (@ID, @Type, @FormName, @AssemblyName, @AccessibleName, @AccessibleRole, @AccessibleDescription, @AccessibleDefaultActionDescription, @Tag, @AnzahlControls)"

        _Count += 1
        Using command As New SqlCommand(query, connection)
            command.Parameters.AddWithValue("@ID", _Count)
            command.Parameters.AddWithValue("@Type", Type)
            command.Parameters.AddWithValue("@FormName", formName)
            command.Parameters.AddWithValue("@AssemblyName", assemblyName)
            command.Parameters.AddWithValue("@AccessibleName", If(accessibleName, ""))
            command.Parameters.AddWithValue("@AccessibleRole", If(accessibleRole, ""))
            command.Parameters.AddWithValue("@AccessibleDescription", If(accessibleDescription, ""))
            command.Parameters.AddWithValue("@AccessibleDefaultActionDescription", If(accessibleDefaultActionDescription, ""))
            ' Unlike the other text fields, Tag gets no null fallback here; callers pass a string
            ' they initialized to "".
            command.Parameters.AddWithValue("@Tag", Tag)
            command.Parameters.AddWithValue("@AnzahlControls", AnzahlControls)

            command.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Writes every child of parent, then recurses into children that have their own children. The
    ''' exclusion test looks at parent's type, not the child's. For a listed container, its direct
    ''' children are written but nothing below them is visited.
    ''' </summary>
    Private Sub ProcessControls(connection As SqlConnection, parent As Control)

        For Each ctrl As Control In parent.Controls
            WriteControlToDatabase(connection, ctrl)
            If _HierBinIchFertig.Contains(parent.GetType.FullName.ToUpper) Then
            Else
                If ctrl.HasChildren Then
                    ProcessControls(connection, ctrl)
                End If
            End If
        Next


    End Sub
    ''' <summary>
    ''' Follows the same traversal and exclusion rule as ProcessControls. The count therefore
    ''' includes controls whose rows are later dropped as duplicates.
    ''' </summary>
    Private Sub CountControls(parent As Control)

        For Each ctrl As Control In parent.Controls
            _AnzahlControls += 1
            If _HierBinIchFertig.Contains(parent.GetType.FullName.ToUpper) Then
            Else
                If ctrl.HasChildren Then
                    CountControls(ctrl)
                End If
            End If
        Next


    End Sub

    ''' <summary>
    ''' When FindForm yields no name, this climbs through the parent chain: first the direct parent,
    ''' then up to four more ancestors. It stops at the first one whose ToString starts with the
    ''' prefix tested below and is not the Eingabe control. Example: a TextBox in a Panel inside a
    ''' custom user control. The Panel's ToString fails the prefix test, so the climb moves on to
    ''' the user control and stops there.
    ''' </summary>
    Private Sub WriteControlToDatabase(connection As SqlConnection, ctl As Control)
        Dim query As String = "INSERT INTO tblControls (ID, Type, FormName, AssemblyName, ParentForm, AccessibleName, AccessibleRole, AccessibleDescription, AccessibleDefaultActionDescription, Tag) VALUES (@ID, @Type, @FormName, @AssemblyName, @ParentForm, @AccessibleName, @AccessibleRole, @AccessibleDescription, @AccessibleDefaultActionDescription, @Tag)"
        ' FindForm returns Nothing for a control not placed on a form, as with a standalone
        ' UserControl instance. Then ?.Name yields Nothing, which VB's = treats as equal to "".
        Dim ParentForm As String = ctl.FindForm?.Name
        Dim ParentControl As Control
        If ParentForm = "" Then
            ParentControl = ctl.Parent
            ' Control.ToString starts with the control's full type name, so the prefix test
            ' effectively checks the type's namespace.
            ParentForm = ParentControl.ToString
            If ParentForm.StartsWith("NORNERIO.") = False Or ParentForm = "NORNERIO.Standard.Controls.Eingabe" Then
                If ParentControl IsNot Nothing Then
                    ParentControl = ParentControl.Parent
                    If ParentControl IsNot Nothing Then
                        ParentForm = ParentControl.ToString
                    End If
                End If
            End If
            ' The same climb step repeated. When an ancestor is Nothing, ParentForm keeps the last
            ' value found.
            If ParentForm.StartsWith("NORNERIO.") = False Or ParentForm = "NORNERIO.Standard.Controls.Eingabe" Then
                If ParentControl IsNot Nothing Then
                    ParentControl = ParentControl.Parent
                    If ParentControl IsNot Nothing Then
                        ParentForm = ParentControl.ToString
                    End If
                End If
            End If
            If ParentForm.StartsWith("NORNERIO.") = False Or ParentForm = "NORNERIO.Standard.Controls.Eingabe" Then
                If ParentControl IsNot Nothing Then
                    ParentControl = ParentControl.Parent
                    If ParentControl IsNot Nothing Then
                        ParentForm = ParentControl.ToString
                    End If
                End If
            End If
            If ParentForm.StartsWith("NORNERIO.") = False Or ParentForm = "NORNERIO.Standard.Controls.Eingabe" Then
                If ParentControl IsNot Nothing Then
                    ParentControl = ParentControl.Parent
                    If ParentControl IsNot Nothing Then
                        ParentForm = ParentControl.ToString
                    End If
                End If
            End If
        End If

        ' The key joins the resolved ParentForm as it is with the upper-cased control name, e.g.
        ' "MyForm.TXTNAME". Two same-named controls under the same resolved parent produce only
        ' one row.
        If _WasHabeIchSchon.Contains(String.Format("{0}.{1}", ParentForm, ctl.Name.ToUpper)) Then Exit Sub
        _WasHabeIchSchon.Add(String.Format("{0}.{1}", ParentForm, ctl.Name.ToUpper))
        _Count += 1
        Using command As New SqlCommand(query, connection)
            command.Parameters.AddWithValue("@ID", _Count)
            command.Parameters.AddWithValue("@Type", GetLastPart(ctl.GetType.FullName))
            command.Parameters.AddWithValue("@FormName", ctl.Name)
            ' Control rows leave AssemblyName empty and do not fill AnzahlControls.
            command.Parameters.AddWithValue("@AssemblyName", "")
            command.Parameters.AddWithValue("@ParentForm", ParentForm)
            command.Parameters.AddWithValue("@AccessibleName", If(ctl.AccessibleName, ""))
            command.Parameters.AddWithValue("@AccessibleRole", If(ctl?.AccessibleRole.ToString, ""))
            command.Parameters.AddWithValue("@AccessibleDescription", If(ctl?.AccessibleDescription, ""))
            command.Parameters.AddWithValue("@AccessibleDefaultActionDescription", If(ctl?.AccessibleDefaultActionDescription, ""))
            command.Parameters.AddWithValue("@Tag", If(ctl?.Tag?.ToString, ""))

            command.ExecuteNonQuery()
        End Using
    End Sub
    ''' <summary>
    ''' Menu rows carry the form's Name as parent. The main menu strip is walked first, then the
    ''' context menus of all nested controls. The form's own ContextMenuStrip is not visited,
    ''' because only entries of Controls are checked.
    ''' </summary>
    Private Sub ProcessMenuItems(connection As SqlConnection, frm As Form)

        If frm.MainMenuStrip IsNot Nothing Then
            For Each item As ToolStripItem In frm.MainMenuStrip.Items
                ProcessMenuItem(connection, item, frm.Name)
            Next
        End If
        ProcessControlsForContextMenuStrip(connection, frm, frm.Name)

    End Sub

    ''' <summary>
    ''' Writes the item first, then recurses into the drop-down items of ToolStripMenuItem. Every
    ''' other ToolStripItem kind is treated as a leaf.
    ''' </summary>
    Private Sub ProcessMenuItem(connection As SqlConnection, item As ToolStripItem, parentForm As String)

        WriteMenuItemToDatabase(connection, item, parentForm)

        If TypeOf item Is ToolStripMenuItem Then
            Dim menuItem As ToolStripMenuItem = CType(item, ToolStripMenuItem)
            For Each subItem As ToolStripItem In menuItem.DropDownItems
                ProcessMenuItem(connection, subItem, parentForm)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Unlike ProcessControls, this walk ignores the exclusion list and descends into every control
    ''' that has children.
    ''' </summary>
    Private Sub ProcessControlsForContextMenuStrip(connection As SqlConnection, parent As Control, parentForm As String)

        For Each ctrl As Control In parent.Controls
            If ctrl.ContextMenuStrip IsNot Nothing Then
                For Each item As ToolStripItem In ctrl.ContextMenuStrip.Items
                    ProcessMenuItem(connection, item, parentForm)
                Next
            End If
            If ctrl.HasChildren Then
                ProcessControlsForContextMenuStrip(connection, ctrl, parentForm)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Menu rows bypass _WasHabeIchSchon, so every visit inserts a row. They fill only ID, Type
    ''' (the full type name), FormName (the item's Text) and ParentForm.
    ''' </summary>
    Private Sub WriteMenuItemToDatabase(connection As SqlConnection, item As ToolStripItem, parentForm As String)
        Dim query As String = "INSERT INTO tblControls (ID, Type, FormName, ParentForm) VALUES (@ID, @Type, @FormName, @ParentForm)"

        _Count += 1
        Using command As New SqlCommand(query, connection)
            command.Parameters.AddWithValue("@ID", _Count)
            command.Parameters.AddWithValue("@FormName", item.Text)
            command.Parameters.AddWithValue("@Type", item.GetType.FullName)
            command.Parameters.AddWithValue("@ParentForm", parentForm)

            command.ExecuteNonQuery()
        End Using
    End Sub


End Class
