' Exports master data, and only in the BIRDBASE_FORM edition. One routine writes every text-block
' row with a non-blank GUID to an indented UTF-8 XML file. The other copies the letter INI file to
' a path the user chooses. Both follow the same order: check the edition, check there is something
' to export, ask for a target path through the save dialog, delete any existing target, and stop
' with an error if it still exists.
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.Standard.Components
Imports DevExpress.XtraNavBar
Imports NORNERIO.MultiBaseCS.Interfaces
Imports clsEnums = NORNERIO.MultiBaseCS.BaseClasses.clsEnums
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors
Imports System.Xml

Partial Public Class frmMain
	Inherits DevExpress.XtraBars.Ribbon.RibbonForm

#Region "Private Constants"

#End Region


#Region "Textbausteine export"

	Public Sub ExportTextbausteine()

		Dim dsTemp As DataSet
		Dim sTemp As String = ""

		If Not Application.Version.AppEdition = clsEnums.eAppEdition.BIRDBASE_FORM Then
			Exit Sub
		End If

		' Sorting by ID_Brieftyp and then ID_Sort puts the XML elements in groups by letter type,
		' each group in its stored sort order.
		dsTemp = Application.Database.GetDataset("SELECT * FROM tblTextbausteine ORDER BY ID_Brieftyp, ID_Sort")


		If dsTemp.Tables(0).Rows.Count = 0 Then
			Application.ShowMsgBox_Info("Es sind keine Textbausteine für einen Export vorhanden.")
			Exit Sub
		End If

		sTemp = Application.ShowSaveFileDialog("Textbausteine exportieren", cRegistryName, "LastExportTextbausteine",
						   "Extensible Markup Language-Dateien (*.xml)|*.xml", 1, ".xml", "")


		' A blank path from the dialog counts as a cancel.
		If sTemp.Trim = "" Then Exit Sub

		' Delete errors are swallowed on purpose. The existence check below decides whether to go
		' on, so a locked file ends with the error message instead of an exception.
		Try
			If IO.File.Exists(sTemp) Then
				IO.File.Delete(sTemp)
			End If
		Catch ex As Exception
		End Try

		If IO.File.Exists(sTemp) Then
			Application.ShowMsgBox_Error("Eine bereits vorhandene Ausgabedatei konnte nicht gelöscht werden.")
			Exit Sub
		End If


		'XML-Dokument öffnen
		Using writer As New XmlTextWriter(sTemp, System.Text.Encoding.UTF8)
			With writer
				.Formatting = Formatting.Indented
				.Indentation = 4

				'XML-Dokument anlegen
				.WriteStartDocument()
				.WriteStartElement("MBCS_MasterData")
				.WriteAttributeString("xmlns:xsi", "http://www.w3.org/2001/XMLSchema-instance")
			End With

			'Übergeordneten Element bauen
			For Each org As DataRow In dsTemp.Tables(0).Rows

				' Rows with a null or blank GUID are skipped. The file can therefore hold fewer
				' Textbaustein elements than the query returned, or none at all.
				If clsGlobalFunctions.NZ(org("GUID_Textbaustein"), "").ToString.Trim = "" Then
					'Ungültige GUID überspringen.
					Continue For
				End If

				'Untergeordneten Elemente bauen
				writer.WriteStartElement("Textbaustein")

				' The GUID is written after formatting by FormatGUID_Std. It is the only element
				' that gets the extra fourth argument.
				clsGlobalFunctions.WriteXMLElement(writer, "GUID_Textbaustein", clsGlobalFunctions.FormatGUID_Std(org("GUID_Textbaustein").ToString), "")
				clsGlobalFunctions.WriteXMLElement(writer, "Bezeichnung", clsGlobalFunctions.NZ(org("Bezeichnung"), ""))
				clsGlobalFunctions.WriteXMLElement(writer, "ID_Brieftyp", clsGlobalFunctions.NZ(org("ID_Brieftyp"), 0))
				clsGlobalFunctions.WriteXMLElement(writer, "ID_Sort", clsGlobalFunctions.NZ(org("ID_Sort"), 0))
				clsGlobalFunctions.WriteXMLElement(writer, "Content_German", clsGlobalFunctions.NZ(org("Content_German"), ""))
				clsGlobalFunctions.WriteXMLElement(writer, "Content_English", clsGlobalFunctions.NZ(org("Content_English"), ""))
				clsGlobalFunctions.WriteXMLElement(writer, "Content_French", clsGlobalFunctions.NZ(org("Content_French"), ""))
				clsGlobalFunctions.WriteXMLElement(writer, "Content_Spanish", clsGlobalFunctions.NZ(org("Content_Spanish"), ""))
				' NZ turns a null flag into 0 before IIf tests it, so a null flag is written as
				' "0". Any value that converts to True is written as "1".
				clsGlobalFunctions.WriteXMLElement(writer, "Flag_Visible", IIf(clsGlobalFunctions.NZ(org("Flag_Visible"), 0), "1", "0"))
				clsGlobalFunctions.WriteXMLElement(writer, "Flag_Bold", IIf(clsGlobalFunctions.NZ(org("Flag_Bold"), 0), "1", "0"))
				clsGlobalFunctions.WriteXMLElement(writer, "Flag_Italic", IIf(clsGlobalFunctions.NZ(org("Flag_Italic"), 0), "1", "0"))
				clsGlobalFunctions.WriteXMLElement(writer, "Flag_Underline", IIf(clsGlobalFunctions.NZ(org("Flag_Underline"), 0), "1", "0"))

				writer.WriteEndElement()

			Next

			' This closes MBCS_MasterData. The file is closed when the writer is disposed at End
			' Using.
			writer.WriteEndElement()
		End Using
	End Sub


	Public Sub ExportBriefIni()
		Dim sTemp As String = ""

		If Not Application.Version.AppEdition = clsEnums.eAppEdition.BIRDBASE_FORM Then
			Exit Sub
		End If

		' Nothing is exported unless the INI file named in Application.Version exists.
		If Not IO.File.Exists(Application.Version.INIFile_BirdBase_Brief_Filename) Then
			Application.ShowMsgBox_Info("Es ist keine BirdBase_Brief.Ini Datei für einen Export vorhanden.")
			Exit Sub
		End If

		sTemp = Application.ShowSaveFileDialog("BirdBase_Brief.ini exportieren", cRegistryName, "LastExportBriefIni",
													"Ini-Dateien (*.ini)|*.ini", 1, ".ini", "BirdBase_Brief.ini")


		If sTemp.Trim = "" Then Exit Sub


		Try
			If IO.File.Exists(sTemp) Then
				IO.File.Delete(sTemp)
			End If
		Catch ex As Exception
		End Try

		If IO.File.Exists(sTemp) Then
			Application.ShowMsgBox_Error("Eine bereits vorhandene Ausgabedatei konnte nicht gelöscht werden.")
			Exit Sub
		End If

		' File.Copy here does not overwrite, so it needs the target to be absent. The
		' delete-and-check steps above make sure of that.
		IO.File.Copy(Application.Version.INIFile_BirdBase_Brief_Filename, sTemp)

	End Sub

#End Region

End Class
