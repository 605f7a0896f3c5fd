Imports Npgsql

''' <summary>Answers the modal dialogs that a command opens: each answer is applied to the next dialog that appears.</summary>
Friend Class DialogAnswers
    Implements IDisposable

    Private ReadOnly _Timer As New Timer With {.Interval = 50}
    Private ReadOnly _Answers As New Queue(Of Action(Of Form))
    Private ReadOnly _Handled As New HashSet(Of Form)
    ''' <summary>The texts of every dialog seen, each dialog's labels joined.</summary>
    Public ReadOnly Texts As New List(Of String)

    Public Sub New(ParamArray Answers As Action(Of Form)())
        For Each a As Action(Of Form) In Answers
            _Answers.Enqueue(a)
        Next
        AddHandler _Timer.Tick, AddressOf Tick
        _Timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not f.Modal OrElse _Handled.Contains(f) OrElse Not f.Visible Then Continue For
            _Handled.Add(f)
            Texts.Add(String.Join(" | ", AllControls(f).OfType(Of Label)().Select(Function(l) l.Text)) & " [" & f.GetType().Name & ": " & f.Text & "]")
            If _Answers.Count > 0 Then _Answers.Dequeue()(f) Else f.Close()
        Next
    End Sub

    Public Shared Function AllControls(c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control)().SelectMany(Function(x) {x}.Concat(AllControls(x)))
    End Function

    ''' <summary>An answer that clicks the button with this text.</summary>
    Public Shared Function Click(ButtonText As String) As Action(Of Form)
        Return Sub(f)
                   Dim b As Button = AllControls(f).OfType(Of Button)().FirstOrDefault(Function(x) x.Text = ButtonText)
                   If b Is Nothing Then f.Close() Else b.PerformClick()
               End Sub
    End Function

    ''' <summary>An answer that fills named text boxes, then clicks OK.</summary>
    Public Shared Function Fill(ParamArray NamesAndValues As String()) As Action(Of Form)
        Return Sub(f)
                   For i As Integer = 0 To NamesAndValues.Length - 1 Step 2
                       AllControls(f).First(Function(c) c.Name = NamesAndValues(i)).Text = NamesAndValues(i + 1)
                   Next
                   Click("OK")(f)
               End Sub
    End Function

    ''' <summary>An answer that types the file name into a save or open dialog and confirms it.</summary>
    Public Shared Function SaveAs(file As String) As Action(Of Form)
        Return Sub(f)
                   AllControls(f).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = file
                   AllControls(f).OfType(Of Button)().First(Function(x) x.Text.Replace("&", "") = "Save" OrElse x.Text.Replace("&", "") = "Open").PerformClick()
               End Sub
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _Timer.Dispose()
    End Sub
End Class

Friend Module TestDatabase
    ''' <summary>The PostgreSQL server of the tests, from MULTIBASECS_TEST_PG.</summary>
    Public ReadOnly Property Server As String
        Get
            Return If(Environment.GetEnvironmentVariable("MULTIBASECS_TEST_PG"), "Host=localhost;Username=postgres;Password=postgres")
        End Get
    End Property

    ''' <summary>Makes a new empty database and returns its connection string.</summary>
    Public Function Create(Name As String) As String
        Using con As New NpgsqlConnection(Server & ";Database=postgres;Pooling=false")
            con.Open()
            Using cmd As New NpgsqlCommand("DROP DATABASE IF EXISTS " & Name & " WITH (FORCE)", con)
                cmd.ExecuteNonQuery()
            End Using
            Using cmd As New NpgsqlCommand("CREATE DATABASE " & Name, con)
                cmd.ExecuteNonQuery()
            End Using
        End Using
        Return Server & ";Database=" & Name & ";Pooling=false"
    End Function

    ''' <summary>Makes a new MultiBaseCS database from the schema in MultiBaseCS/src/Database and returns its connection string.</summary>
    Public Function CreateMultiBaseCS(Name As String) As String
        Dim con As String = Create(Name)
        Dim folder As String = IO.Path.Combine(NUnit.Framework.TestContext.CurrentContext.TestDirectory, "..", "..", "..", "..", "..", "MultiBaseCS", "src", "Database")
        Using conn As New NpgsqlConnection(con)
            conn.Open()
            For Each file As String In IO.Directory.GetFiles(folder, "*.sql").OrderBy(Function(f) f)
                Using cmd As New NpgsqlCommand(IO.File.ReadAllText(file), conn)
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
        Return con
    End Function

    ''' <summary>Writes the user's INI file.</summary>
    Public Sub WriteINI(ParamArray Lines As String())
        Dim file As String = New NORNERIO.MultiBaseCS.BaseClasses.clsApplication().Version.INIFile
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
        IO.File.WriteAllLines(file, Lines)
    End Sub

    ''' <summary>The texts of the dialogs the last OpenMainWindow answered (the licence message at start).</summary>
    Public StartMessages As New List(Of String)

    ''' <summary>Opens the main window as the program starts it; the dialogs it shows at start are closed.</summary>
    Public Function OpenMainWindow() As MultiBaseCS.frmMain
        Using answers As New DialogAnswers()
            Dim form As New MultiBaseCS.frmMain
            form.Show()
            Application.DoEvents()
            StartMessages = answers.Texts
            Return form
        End Using
    End Function
End Module
