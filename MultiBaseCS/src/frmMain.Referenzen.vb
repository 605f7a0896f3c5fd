' Keeps the main form's ribbon controls in step with the reference maintenance module and opens
' two small dialogs. The category, the state, and the contents of the reference combo boxes are
' pushed to `_Referenzpflege`, which may be Nothing, so each method checks it first. Combo
' controls are looked up in `_Controls` by the string name of their menu constant. After changing
' state, the methods call `RefreshButtons` and, for the state, `RefreshStatusBar` so the ribbon
' reflects the new values.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.MultiBaseCS.Tables
Imports NORNERIO.MultiBaseCS.Forms
Imports NORNERIO.MultiBaseCS.UserControls

Partial Public Class frmMain
	Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Methoden"

	Private Sub ArtensucheReferenz(ByVal nKategorie As clsEnums.eKategorie)

		' The category is stored before `RefreshButtons` so the buttons already see the new value.
		Select Case nKategorie
			Case clsEnums.eKategorie.NONE
				_KategorieArtensucheReferenzPflege = clsEnums.eKategorie.NONE
			Case Else
				_KategorieArtensucheReferenzPflege = nKategorie
		End Select

		RefreshButtons()

		' Pending UI messages, such as the button repaint, are processed before a possibly long
		' search starts.
		System.Windows.Forms.Application.DoEvents()
		If Not _Referenzpflege Is Nothing Then

			_Referenzpflege.SearchArt(_KategorieArtensucheReferenzPflege)

		End If

	End Sub

	Private Sub ShowFixWindowsSize()

		Dim frm As NORNERIO.Standard.Components.Forms.frmFormSize = New NORNERIO.Standard.Components.Forms.frmFormSize(Me)
		' The form is centred only when the dialog returns OK; for example, a working area of 0 to
		' 1920 and a width of 1000 gives x = (1920 - 0 - 1000) / 2 = 460.
		If (frm.ShowDialog = DialogResult.OK) Then

			Dim rect = Screen.PrimaryScreen.WorkingArea
			Me.Location = New Point(CInt(rect.Left + (rect.Right - rect.Left - Me.Width) / 2), CInt(rect.Top + (rect.Bottom - rect.Top - Me.Height) / 2))

		End If
		' The dialog is disposed whatever its result.
		frm.Dispose()

	End Sub

	Private Sub SetBundesland(ByVal nBundesland As NORNERIO.Standard.BaseClasses.Enums.eBundeslaender,
		   Optional ByVal bShowMessage As Boolean = True)

		' On the reference maintenance page, only the editor's state changes; on any other page,
		' the application-wide state is set instead and may show an info message.
		Select Case _ShortcutBar.SelectedPage
			Case ShortcutBar.eModule.ReferenzPflege

				If Not _Referenzpflege Is Nothing Then
					_Referenzpflege.ID_Bundesland = nBundesland
				End If

			Case Else


				_App.System.Bundesland = nBundesland
				If bShowMessage Then
					_App.MsgBoxCheckBox(clsApplication.eMsgBoxCheckBox.Info, "")
				End If

		End Select

		RefreshButtons()
		RefreshStatusBar("")

	End Sub

	Private Sub ReloadComboReferenz()

		If Not _Referenzpflege Is Nothing Then

			Dim nEin As NORNERIO.Standard.Controls.Eingabe

			' Each combo is refilled only if its control is registered, so absent ribbon items are
			' silently skipped.
			If _Controls.ContainsKey(CType(clsEnums.eMenuConstants.ComboRef_Tabelle, clsEnums.eMenuConstants).ToString) Then

				nEin = CType(_Controls.Item(CType(clsEnums.eMenuConstants.ComboRef_Tabelle, clsEnums.eMenuConstants).ToString), NORNERIO.Standard.Controls.Eingabe)

				With nEin

					' Events stay off while clearing, adding and setting the value, so refilling
					' does not trigger selection handlers; they are switched back on at the end.
					.IsDisableEvents = True
					.Clear()
					' Value 0 is the "no selection" entry that the code below falls back to.
					.AddItem(0, "- Keine Auswahl -", "", Nothing)

					For Each t As clsTables.eTables In _Referenzpflege.ReferenzEditor.User_EditReferenceTables
						.AddItem(CType(t, Integer), _Referenzpflege.ReferenzEditor.DataBase_Tables.Table(t).Caption, "", Nothing)
					Next

					' The current table is shown only when neither a user field list nor a biotope
					' list is selected; otherwise 0 is selected.
					If _Referenzpflege.ID_UF = 0 And _Referenzpflege.ID_Biotop = 0 AndAlso Not _Referenzpflege.Table Is Nothing Then
						.Value = CStr(CInt(_Referenzpflege.Table.Table))
					Else
						.Value = CStr(0)
					End If

					.IsDisableEvents = False

				End With

				' The combo can be used only in the value-editing display mode.
				If _Referenzpflege.DisplayType = ctlReferenzEditor.eDisplayType.Manipulate_Values Then
					nEin.Enabled = True
				Else
					nEin.Enabled = False
				End If

			End If

			If _Controls.ContainsKey(CType(clsEnums.eMenuConstants.ComboRef_Biotop_Flaechen, clsEnums.eMenuConstants).ToString) Then

				nEin = CType(_Controls.Item(CType(clsEnums.eMenuConstants.ComboRef_Biotop_Flaechen, clsEnums.eMenuConstants).ToString), NORNERIO.Standard.Controls.Eingabe)

				With nEin

					.IsDisableEvents = True
					.Clear()
					.AddItem(0, "- Keine Auswahl -", "", Nothing)

					For Each t As Integer In _Referenzpflege.ReferenzEditor.User_EditBiotopLists
						.AddItem(t, _Referenzpflege.ReferenzEditor.Get_BiotopName(t), "", Nothing)
					Next

					.Value = CStr(_Referenzpflege.ID_Biotop)

					' This `Enabled` value is overridden by the display-mode check after the
					' block.
					.Enabled = True
					.IsDisableEvents = False

				End With

				If _Referenzpflege.DisplayType = ctlReferenzEditor.eDisplayType.Manipulate_Values Then
					nEin.Enabled = True
				Else
					nEin.Enabled = False
				End If

			End If

			If _Controls.ContainsKey(CType(clsEnums.eMenuConstants.ComboRef_LFU_UserFields, clsEnums.eMenuConstants).ToString) Then

				nEin = CType(_Controls.Item(CType(clsEnums.eMenuConstants.ComboRef_LFU_UserFields, clsEnums.eMenuConstants).ToString), NORNERIO.Standard.Controls.Eingabe)

				With nEin

					.IsDisableEvents = True
					.Clear()
					.AddItem(0, "- Keine Auswahl -", "", Nothing)

					For Each t As Integer In _Referenzpflege.ReferenzEditor.User_EditUserRefLists
						.AddItem(t, _Referenzpflege.ReferenzEditor.Get_UserFieldName(t), "", Nothing)
					Next

					.Value = CStr(_Referenzpflege.ID_UF)

					.Enabled = True
					.IsDisableEvents = False

				End With

				If _Referenzpflege.DisplayType = ctlReferenzEditor.eDisplayType.Manipulate_Values Then
					nEin.Enabled = True
				Else
					nEin.Enabled = False
				End If

			End If

		End If

	End Sub

	Private Sub CreateMissingSpecies()

		' The dialog receives the application object, runs modally over this form, and is disposed
		' once it closes.
		Dim frm As New frmCreateMissingSpecies

		With frm
			.Application = _App
			.ShowDialog(Me)
			.Dispose()
		End With

	End Sub

#End Region

End Class
