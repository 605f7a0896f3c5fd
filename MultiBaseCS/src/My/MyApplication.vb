' Shows an exception to the user, logs it, and tells the caller whether to stop. ShowErrorMessage
' walks the InnerException chain to collect the cause text and a combined stack trace, then
' shrinks that trace to a list of method names. It resets the main form's cursor and asks through
' a task dialog whether to continue. It then writes an error log entry and returns True unless the
' dialog result is 6; any exception inside the function yields False.
Imports System.Text
Imports NORNERIO.Standard.Components
Imports Microsoft.Samples

Namespace My

    Partial Friend Class MyApplication

        ''' <summary>
        ''' Zeigt eine Fehlermeldung mit Ursache und Aufrufliste an und protokolliert den Fehler
        ''' </summary>
        ''' <param name="exc">Der aufgetretene Fehler</param>
        ''' <returns>True, wenn die Programmausführung nicht fortgesetzt werden soll</returns>
        Private Function ShowErrorMessage(ByRef exc As Exception) As Boolean
            Dim st As New StackTrace()
            Dim ursache As String = ""
            Dim aufrufliste As String = ""
            Dim sbUrsache As New StringBuilder()
            Dim sbAufrufliste As New StringBuilder()
            Dim fertig As Boolean = False
            Dim aktuelleException As Exception = exc
            Dim zeilen() As String
            Dim letzteZeile As String = ""
            Try
                Dim zeile As String
                Dim antwort As Integer
                ' Frame 1 is the caller of ShowErrorMessage, so the log records where the error
                ' was reported, not where it was thrown.
                Dim methodenName As String = st.GetFrame(1).GetMethod().Name
                Dim klassenName As String = st.GetFrame(1).GetMethod().ReflectedType.FullName
                sbAufrufliste.Append(exc.StackTrace.ToString())

                ' Alle inneren Fehler einsammeln
                Do While Not fertig
                    If aktuelleException IsNot Nothing AndAlso aktuelleException.InnerException IsNot Nothing Then
                        ' The substring test skips repeated messages, and also any message already
                        ' contained in an earlier one.
                        If Not sbUrsache.ToString().Contains(aktuelleException.InnerException.Message) Then
                            If sbUrsache.Length > 0 Then sbUrsache.Append(vbCrLf)
                            sbUrsache.Append(aktuelleException.InnerException.Message)
                        End If
                        If sbAufrufliste.Length > 0 Then sbAufrufliste.Insert(0, vbCrLf)
                        sbAufrufliste.Insert(0, aktuelleException.InnerException.StackTrace)
                        aktuelleException = aktuelleException.InnerException
                    Else
                        Exit Do
                    End If
                Loop

                If sbUrsache.Length > 0 Then ursache = "Ursache:" & vbCrLf & sbUrsache.ToString()

                ' Aufrufliste auf die Methodennamen reduzieren
                If sbAufrufliste.Length > 0 Then
                    zeilen = Split(sbAufrufliste.ToString(), vbCrLf)
                    sbAufrufliste.Clear()
                    ' The loop runs from the last line to the first, so the reduced list comes out
                    ' in reverse line order.
                    For idx As Integer = zeilen.GetUpperBound(0) To zeilen.GetLowerBound(0) Step -1
                        Dim klammerPos As Integer = zeilen(idx).IndexOf("(")
                        ' Lines with no "(" or with "(" first are skipped. For "   bei A.B.C(x)"
                        ' the "(" is at 12, Substring(1, 11) trimmed gives "bei A.B.C", and the
                        ' prefix removal leaves "A.B.C".
                        If klammerPos < 1 Then Continue For
                        zeile = zeilen(idx).ToString().Substring(1, klammerPos - 1).Trim()
                        If zeile.StartsWith("bei ") Then zeile = zeile.Substring(4).Trim()
                        ' Only consecutive repeats are collapsed, because letzteZeile is updated
                        ' on every kept line.
                        If letzteZeile <> zeile Then
                            If sbAufrufliste.Length > 0 Then sbAufrufliste.Append(vbCrLf)
                            sbAufrufliste.Append(zeile)
                        End If
                        letzteZeile = zeile
                    Next
                End If

                If sbAufrufliste.Length > 0 Then aufrufliste = "Aufrufliste: " & vbCrLf & sbAufrufliste.ToString()

                ' The cursor is reset only when a main form instance already exists.
                If My.Forms.m_frmMain IsNot Nothing Then
                    My.Forms.frmMain.UseWaitCursor = False
                    My.Forms.frmMain.Cursor = Cursors.Default
                End If

                antwort = CInt(clsGlobalFunctions.ShowTaskDialog(My.Forms.frmMain, "MultiBaseCS", exc.Message & vbCrLf & vbCrLf & "Möchten Sie die Programmausführung fortsetzen?", TaskDialogIcon.Warning, ursache, TaskDialogCommonButtons.Yes Or TaskDialogCommonButtons.No, aufrufliste, 270, "Falls Sie den Fehler nicht selber eingrenzen können, geben Sie bitte diese Informationen an den Anwender-Support weiter.", TaskDialogIcon.Information))

                ' The log receives the cause and the reduced trace without the headings added for
                ' the dialog.
                My.Forms.frmMain.Application.AddErrorLog(exc.Message, klassenName, methodenName, sbUrsache.ToString(), sbAufrufliste.ToString(), "", 0, False)

                If Not antwort = 6 Then
                    Return True
                End If
                Return False
            Catch ex As Exception
                ' A failure while reporting lets the program continue.
                Return False
            End Try
        End Function

    End Class

End Namespace
