Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.Components

Namespace NORNERIO.MultiBaseCS.BaseClasses
    ''' <summary>The running program: its version, settings file, system helpers and shared objects.</summary>
    Public Class clsApplication
        Public ReadOnly Property Version As New clsVersion
        Public ReadOnly Property System As New clsSystem
        Public ReadOnly Property NetObjects As New clsNetObjects
    End Class

    Public Class clsNetObjects
        Public ReadOnly Property Registry As New clsRegistry
        Public ReadOnly Property Access As New clsAccess
    End Class

    Public Class clsVersion
        Public Property Version_Major As Integer
        Public Property Version_Minor As Integer
        Public Property Version_Build As Integer
        Public Property AppTitle As String = "MultiBaseCS"

        Public ReadOnly Property Version As String
            Get
                Return Version_Major & "." & Version_Minor & "." & Version_Build
            End Get
        End Property

        ''' <summary>The settings file of the user: MultiBaseCS.ini in the ApplicationData folder.</summary>
        Public ReadOnly Property INIFile As String
            Get
                Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MultiBaseCS", "MultiBaseCS.ini")
            End Get
        End Property

        Public ReadOnly Property INIFileData As clsINIFileData
            Get
                Return New clsINIFileData(INIFile)
            End Get
        End Property
    End Class

    ''' <summary>The entries of the settings file, read as key=value lines; sections and ';' comments are skipped.</summary>
    Public Class clsINIFileData
        Private ReadOnly _Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(FileName As String)
            If Not IO.File.Exists(FileName) Then Exit Sub
            For Each line As String In IO.File.ReadAllLines(FileName)
                Dim iPos As Integer = line.IndexOf("="c)
                If line.TrimStart().StartsWith(";") OrElse iPos < 1 Then Continue For
                _Values(line.Substring(0, iPos).Trim()) = line.Substring(iPos + 1).Trim()
            Next
        End Sub

        Public Function GetValue(Key As String) As String
            Dim Value As String = ""
            _Values.TryGetValue(Key, Value)
            Return If(Value, "")
        End Function

        Public ReadOnly Property Default_ConnectionString_License As String
            Get
                Return GetValue("Default_ConnectionString_License")
            End Get
        End Property

        ''' <summary>Address of the licence server.</summary>
        Public ReadOnly Property LicenseServerURL As String
            Get
                Return GetValue("LicenseServerURL")
            End Get
        End Property
    End Class

    Public Class clsSystem
        Public Property HelpPathWeb As String = "https://hilfe.example/server/"

        ''' <summary>The address of the online help page of a topic.</summary>
        Public Function GetHelpURL(HelpContext As clsEnums.eHelpContext, Topic As String) As String
            Return HelpPathWeb & "?context=" & CInt(HelpContext) & If(Topic <> "", "&topic=" & Uri.EscapeDataString(Topic), "")
        End Function

        ''' <summary>Opens the online help of a topic in the system's browser (xdg-open under Linux).</summary>
        Public Sub ShowHelp(HelpContext As clsEnums.eHelpContext, Topic As String)
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                Process.Start("xdg-open", """" & GetHelpURL(HelpContext, Topic) & """")
            Else
                Process.Start(GetHelpURL(HelpContext, Topic))
            End If
        End Sub
    End Class
End Namespace
