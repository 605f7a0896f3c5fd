' Ensures that a LocalDB database named MultiBaseCS_Standard exists and holds a table named
' MultiBaseCS, while a wait bar is shown. It first sets the current Windows user's login language
' to german. A registered database whose .mdf file is gone is dropped, and the database is created
' if absent. The table is then created if missing. After each create, it polls for up to 21 rounds
' of about 4.4 seconds and returns False if the object never appears.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports Microsoft.SqlServer.Management.Smo

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    Private Function CheckAndCreateStandardDataBase() As Boolean

        Try
            ShowWaitBar("Verbindung mit der MultiBaseCS Datenbank wird hergestellt...")
            Dim DBT As Database
            Dim cSM As New Microsoft.SqlServer.Management.Smo.Server("(LocalDB)\MSSQLLocalDB")
            ' Login names are compared trimmed and case-insensitively against the current Windows
            ' account name.
            For scntr = 0 To cSM.Logins.Count - 1
                If cSM.Logins(scntr).Name.Trim.ToLower = System.Security.Principal.WindowsIdentity.GetCurrent.Name.ToString.Trim.ToLower Then
                    cSM.Logins(scntr).Language = "german"
                    cSM.Logins(scntr).Alter()
                End If
            Next
            Dim StrMDBDBPath As String = _App.Version.LocalDBPath
            ' Removes a trailing backslash so the path joins with a single separator, e.g.
            ' "C:\Data\" gives "C:\Data\MultiBaseCS_Standard.mdf".
            If StrMDBDBPath.EndsWith("\") Then
                StrMDBDBPath = StrMDBDBPath.Substring(0, StrMDBDBPath.Length - 1)
            End If
            If cSM.Databases.Contains("MultiBaseCS_Standard") = True Then
                'Datei selbst nicht vorhanden wurde gelöscht
                If System.IO.File.Exists(StrMDBDBPath & "\" & "MultiBaseCS_Standard" & ".mdf") = False Then
                    Try
                        cSM.Databases("MultiBaseCS_Standard").Drop()
                    Catch ex As Exception
                    End Try
                    cSM.Alter()
                    cSM.Databases.Refresh()

                End If
            End If
            DBT = New Database(cSM, "MultiBaseCS_Standard")
            If cSM.Databases.Contains("MultiBaseCS_Standard") = False Then
                With DBT
                    .DatabaseOptions.AutoShrink = False
                    .DatabaseOptions.RecoveryModel = RecoveryModel.Simple
                    .FileGroups.Add(New FileGroup(DBT, "PRIMARY"))
                    ' Uses one PRIMARY filegroup with one data file under the local path, growing
                    ' in 10240 KB steps.
                    .FileGroups(0).Files.Add(New DataFile(DBT.FileGroups(0), "MultiBaseCS_Standard", StrMDBDBPath & "\" & "MultiBaseCS_Standard" & ".mdf"))
                    .FileGroups(0).Files(0).GrowthType = FileGrowthType.KB
                    .FileGroups(0).Files(0).Growth = 1024 * 10

                    .Create()
                End With

                Dim cnt2 As Integer = 0
                Do
                    cnt2 = cnt2 + 1
                    If cSM.Databases.Contains("MultiBaseCS_Standard") = True Then Exit Do
                    ' Eleven 400 ms sleeps make about 4.4 seconds per round, with DoEvents keeping
                    ' the form responsive.
                    For inz = 0 To 10
                        System.Windows.Forms.Application.DoEvents()
                        System.Threading.Thread.Sleep(400)
                    Next
                    If cSM.Databases.Contains("MultiBaseCS_Standard") = True Then Exit Do
                    ' The check fails once cnt2 reaches 21, so the wait lasts about 92 seconds at
                    ' most.
                    If cnt2 > 20 Then Return False
                Loop

            End If
            If cSM.Databases.Contains("MultiBaseCS_Standard") = True Then
                DBT = cSM.Databases("MultiBaseCS_Standard")
                DBT.Tables.Refresh()
                ' An existing table counts as done; its columns are not checked.
                If DBT.Tables.Contains("MultiBaseCS") = True Then Return True
                Dim EigBaseTable As Table = New Table(DBT, "MultiBaseCS")

                Dim EigBaseColID As Column
                EigBaseColID = New Column(EigBaseTable, "ID", Microsoft.SqlServer.Management.Smo.DataType.Int)
                EigBaseTable.Columns.Add(EigBaseColID)
                EigBaseTable.Create()


                Dim cnt As Integer = 0
                Do
                    cnt = cnt + 1
                    DBT.Alter()
                    DBT.Tables.Refresh()
                    If DBT.Tables.Contains("MultiBaseCS") = True Then Exit Do
                    For inz = 0 To 10
                        System.Windows.Forms.Application.DoEvents()
                        System.Threading.Thread.Sleep(400)
                    Next
                    DBT.Alter()
                    DBT.Tables.Refresh()
                    If DBT.Tables.Contains("MultiBaseCS") = True Then Exit Do
                    ' Uses the same 21-round limit as the database wait above.
                    If cnt > 20 Then Return False

                Loop
                Return True
            End If
            Return False
        Catch ex As Exception
            ' Any SMO or IO error is shown to the user and reported as False.
            ShowErrorMessage(ex, "")
            Return False
        Finally
            CloseWaitBar()
        End Try
    End Function

End Class
