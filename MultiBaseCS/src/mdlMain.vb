' Starts the application on a German culture, attaches process-wide exception handlers and opens
' the main form, whose instance is kept in a module field. Both handlers route into
' ShowErrorMessage. It builds a cause text from the inner-exception messages and a condensed call
' list from all stack traces. It then asks in a task dialog whether to continue and logs the error
' through the main form. If building the report fails, a plain message box is shown and the
' function returns False.
Imports System.Diagnostics
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports NORNERIO.Standard.Components
Imports Syncfusion.Licensing
Imports Microsoft.Samples

Module mdlMain


  ''' <summary>
  ''' Assigned in Main before the message loop starts. If an error occurs earlier it is still
  ''' Nothing, and ShowErrorMessage then skips the cursor reset and the log.
  ''' </summary>
  Public frmMain As frmMain


  Sub Main()

    ' Only the startup thread gets this culture, and it is set before any form is created.
    Dim ci As New System.Globalization.CultureInfo("de-DE")

    System.Threading.Thread.CurrentThread.CurrentCulture = ci
    System.Threading.Thread.CurrentThread.CurrentUICulture = ci

    SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY")

    Application.EnableVisualStyles()
    Application.SetCompatibleTextRenderingDefault(False)

    ' The handlers are attached before frmMain is constructed and the loop starts, so exceptions
    ' during construction are already routed to the dialog.
    ConfigureGlobalExceptionHandlers()
    frmMain = New frmMain
    Application.Run(frmMain)

  End Sub

  Public Sub ConfigureGlobalExceptionHandlers()
    AddHandler Application.ThreadException, AddressOf OnThreadException
    AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnDomainUnhandledException
  End Sub

  Private Sub OnThreadException(ByVal sender As Object, ByVal e As ThreadExceptionEventArgs)
    'Behandlung von UIThread Exceptions
    ' The program ends when the user does not want it to continue.
    If ShowErrorMessage(e.Exception) Then Application.Exit()
  End Sub

  Private Sub OnDomainUnhandledException(ByVal sender As Object, ByVal e As UnhandledExceptionEventArgs)
    'Behandlung von Non-UIThread Exceptions
    Dim exc As Exception = TryCast(e.ExceptionObject, Exception)
    If exc IsNot Nothing Then
      ' The dialog answer is ignored here, so this path never ends the program from code.
      ShowErrorMessage(exc)
    End If
  End Sub


  Public Function ShowErrorMessage(ByRef exc As Exception) As Boolean

    Dim sUr As String = ""
    Dim sSt As String = ""
    Dim sbUr As New StringBuilder
    Dim sbAu As New StringBuilder
    Dim fertig As Boolean = False
    Dim innerexc As Exception = exc
    Dim fehlerliste As New List(Of String)
    Dim stackarray As String()
    Dim laststack As String = ""


    Try
      ' The method and class where the exception was thrown.
      Dim mth As String = If(exc.TargetSite?.Name, "")
      Dim kls As String = If(exc.TargetSite?.ReflectedType?.FullName, "")
      ' An exception that was never thrown has no StackTrace and adds nothing here.
      sbAu.Append(exc.StackTrace)
      ' Walks the InnerException chain. Each inner message is added once, and is skipped if the
      ' text already contains it. Each inner stack trace is put in front, so the buffer ends up
      ' with the innermost trace first and the outermost last.
      Do While Not fertig

        If innerexc IsNot Nothing Then
          If innerexc.InnerException IsNot Nothing Then
            If Not sbUr.ToString.Contains(innerexc.InnerException.Message) Then
              If sbUr.Length > 0 Then
                sbUr.Append(vbNewLine)
              End If
              sbUr.Append(innerexc.InnerException.Message)
            End If
            If sbAu.Length > 0 Then
              sbAu.Insert(0, vbNewLine)
            End If
            sbAu.Insert(0, innerexc.InnerException.StackTrace)
            innerexc = innerexc.InnerException
          Else
            Exit Do
          End If
        Else
          Exit Do
        End If
      Loop

      If sbUr.Length > 0 Then
        sUr = "Ursache" & ":" & vbNewLine & sbUr.ToString
      End If

      If sbAu.Length > 0 Then
        ' Reading the lines backwards lists frames from the outermost caller down to the throwing
        ' method. For example, "   bei Foo.Bar(Int32 x)" becomes "Foo.Bar": character 0 is
        ' dropped, the text before the bracket is trimmed and "bei " is removed. Lines without a
        ' bracket after position 0 are skipped, and a frame equal to the previous one is listed
        ' only once.
        stackarray = Split(sbAu.ToString, vbNewLine)
        sbAu.Clear()
        For x As Integer = stackarray.GetUpperBound(0) To stackarray.GetLowerBound(0) Step -1
          Dim klammer As Integer = stackarray(x).IndexOf("(")
          If klammer > 0 Then
            Dim thisStack As String = stackarray(x).ToString.Substring(1, klammer - 1).Trim
            If thisStack.StartsWith("bei ") Then
              thisStack = thisStack.Substring(4).Trim
            End If
            If laststack <> thisStack Then
              If sbAu.Length > 0 Then
                sbAu.Append(vbNewLine)
              End If
              sbAu.Append(thisStack)
            End If
            laststack = thisStack
          End If
        Next
      End If
      If sbAu.Length > 0 Then
        sSt = "Aufrufliste" & ": " & vbNewLine & sbAu.ToString
      End If


      ' Clears any wait cursor so the dialog can be used.
      If frmMain IsNot Nothing Then
        frmMain.UseWaitCursor = False
        frmMain.Cursor = Cursors.Default
      End If
      Dim ergbut As Integer = clsGlobalFunctions.ShowTaskDialog(frmMain, "MultiBaseCS", exc.Message & vbNewLine & vbNewLine & "Möchten Sie die Programmausführung fortsetzen?",
                          TaskDialogIcon.Warning, sUr, TaskDialogCommonButtons.Yes Or TaskDialogCommonButtons.No, sSt, 270,
                          "Falls Sie den Fehler nicht selber eingrenzen können, geben Sie bitte diese Informationen an den Anwender-Support weiter.",
                          TaskDialogIcon.Information)
      ' Before the main window exists there is no application to keep the log.
      frmMain?.Application.AddErrorLog(exc.Message, kls, mth, sbUr.ToString, sbAu.ToString, "", 0, False)

      ' Returns True (end the program) for any dialog result other than 6 (Yes, continue) and
      ' False for 6.
      If ergbut <> 6 Then
        Return True
      Else
        Return False
      End If

    Catch ex As Exception
      ' The error is still shown where its report cannot be built.
      MessageBox.Show(exc.Message, "MultiBaseCS", MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Try

  End Function


End Module
