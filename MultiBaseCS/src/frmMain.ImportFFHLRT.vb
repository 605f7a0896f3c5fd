' Imports habitat-type (LRT) monitoring data from a fixed Access export into the application's
' database in three passes that share one import record and the dictionary Dic_Orte. It first
' checks three parameter-table columns, builds a species-code mapping from the application's
' database, and stores an import record whose GUID_Import is stamped on every location and rating
' written afterwards. The first pass finds or creates one location per area, updates its FFH
' position and detail values, stores remark and area-size ratings, and records each area's BfN ID
' with its location GUID in Dic_Orte. The second and third passes find locations only through
' Dic_Orte: the second joins survey dates per area into one rating, and the third stores one
' rating per parameter row with species and runs the rating check. Flag_Commit is set only after
' all three passes, and any exception in between is shown in a message box.
Imports System.Data.SqlTypes
Imports System.Data.OleDb
Imports DevExpress.XtraNavBar
Imports ComponentFactory.Krypton.Toolkit
Imports NORNERIO.MultiBaseCS.Assistents
Imports NORNERIO.MultiBaseCS.BaseClasses
Imports NORNERIO.Standard.Components.clsGlobalFunctions


Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm


    ''' <summary>
    ''' Takes no arguments and returns nothing; the source file, table names and parent location are
    ''' fixed below, and the only feedback is through message boxes.
    ''' </summary>
    Private Sub Ext_FFHBW_ImportDataLRT()

        Dim Database_File As String = ""
        Dim Table_Parameter As String = ""
        Dim Table_LRT As String = ""
        Dim Table_LRT_Gebiet As String = ""
        Dim Table_LRT_Kartierg As String = ""
        Dim Table_LRT_Kartierdat As String = ""
        Dim Table_LRT_Arten As String = ""
        Dim GUID_Ort_ParentBFNDE As String = ""

        Database_File = "D:\Temp\BaWÜ_LRT-Monitoringdaten_Berichtszeitraum5_ORACLE_Export.mdb"
        Table_Parameter = "BFN_LRT_AUSGABE_PARAMETERDATEN"
        Table_LRT = "BFN_LRT_AUSGABE_JAHRESDATEN"
        Table_LRT_Gebiet = "BFN_LRT_DATEN_LRT"
        Table_LRT_Kartierg = "BFN_REF_UNTERSFL_LRT" ' Zu LRT_Gebiet
        Table_LRT_Kartierdat = "BFN_LRT_DATEN_LRT_KARTIERDAT"
        Table_LRT_Arten = "BFN_LRT_DATEN_LRT_ARTEN"
        ' Parent GUID given to every location this import creates; existing locations keep their
        ' parent.
        GUID_Ort_ParentBFNDE = "{38065D0E-249A-4B99-A067-E5035BC4A852}"

        ' The connection object returned here is passed to every Access helper call below, and the
        ' file is never reopened.
        Dim LRTDB As Object = _App.NetObjects.Access.ConnectDataBase_File(Database_File, "", False, False)


        ' Only these three columns of the parameter table are checked before anything is written;
        ' a missing column anywhere else is only found once the passes read it inside the Try.
        If _App.NetObjects.Access.ExistField(LRTDB, Table_Parameter, "ID_Bewertung", Nothing) = False Then
            _App.ShowMsgBox_Error("Das Feld [ID_Bewertung] ist nicht vorhanden.")
            Exit Sub
        End If
        If _App.NetObjects.Access.ExistField(LRTDB, Table_Parameter, "ID_KBSLRT", Nothing) = False Then
            _App.ShowMsgBox_Error("Das Feld [ID_KBSLRT] ist nicht vorhanden.")
            Exit Sub
        End If
        If _App.NetObjects.Access.ExistField(LRTDB, Table_Parameter, "ID_LRT", Nothing) = False Then
            _App.ShowMsgBox_Error("Das Feld [ID_LRT] ist nicht vorhanden.")
            Exit Sub
        End If

        ' Maps a subsystem species key to its BfN code, both trimmed and uppercased; if a key
        ' occurs twice, the first row wins. The third pass uses this to turn a source species key
        ' into a BfN code.
        Dim Dic_ArtenMappingBawue As New Dictionary(Of String, String)
        ' The subsystem filter is the enum value concatenated into the join condition, so only
        ' mappings of that subsystem are loaded.
        Dim DT_Arten As DataTable = _App.Database.GetDataset("SELECT tblArtenIDMapping.ID_Art_SubSystem AS ID_Art_SubSystem, tblArten.BfN_Code AS BfN_Code FROM tblArtenIDMapping INNER JOIN tblArten ON tblArtenIDMapping.ID_Art = tblArten.ID_Art and tblArtenIDMapping.ID_SubSystem =" & clsEnums.eSubSystems.ClpBW).Tables(0)
        For Each DR_Art As DataRow In DT_Arten.Rows
            If Not Dic_ArtenMappingBawue.ContainsKey(NZ(DR_Art("ID_Art_SubSystem"), "").ToString.Trim.ToUpper) Then
                Dic_ArtenMappingBawue.Add(NZ(DR_Art("ID_Art_SubSystem"), "").ToString.Trim.ToUpper, NZ(DR_Art("BfN_Code"), "").ToString.Trim.ToUpper)
            End If
        Next

        ' Declared outside the Try so the species table can be disposed and replaced for each
        ' parameter row in the third pass.
        Dim ID_LRT As Integer
        Dim DT_LRTARten As DataTable = Nothing
        Try
            ' The import record is stored before any data, so its GUID_Import exists to tag each
            ' location and rating; Flag_Commit stays unset until the end.
            Dim ImportBW As New NORNERIO.MultiBaseCS.Interfaces.clsImport(_App)
            With ImportBW
                .FileName = Database_File
                .ID_Importtyp = clsEnums.eImportTypes.FFHBw
                .DateImport = Now
                .Store()
            End With


            ' Ordered by LRT then ID. When one area appears in several rows, each row still
            ' updates the location, but only the first row stores its ratings.
            Dim DS_Param As DataSet = _App.NetObjects.Access.GetDataSet(LRTDB, "SELECT * FROM " & Table_LRT & " ORDER BY LRT, ID", 0, False, Nothing, True, 0)
            Dim DR_Param As DataRow
            Dim DS_Kartierg As DataSet
            Dim ID_LRT_Mapping As String
            Dim LRT_Gebiet_ID As String
            Dim Bemerkungen As String = ""
            Dim ID_KBSLRT As Integer
            Dim LRT_Flaeche_Tool As Integer = 0
            Dim LRT_Gebiet_ID_BfN As String = ""
            Dim Ersatzflaeche_ID As String = ""
            Dim GUID_Ort As String = ""
            Dim Dic_Orte As New Dictionary(Of String, String)
            Dim ID_Bewertung_Parameter As Integer
            Dim Bewertung As clsFFHLRTBewertung


            Dim LRT_Gebiet As String = ""
            Dim LRT_Gebiet_X As Integer
            Dim LRT_Gebiet_Y As Integer
            Dim LRT_Gebiet_Err As Integer
            Dim LRT_Gebiet_Lage As Integer

            ' Created once before the first pass but used only by the second pass, where it
            ' collects the dates of one area at a time.
            Dim TextBuilder_Kartierung As New System.Text.StringBuilder
            For Each DR_Param In DS_Param.Tables(0).Rows
                ' Reset for each row so a failed lookup cannot leave the previous row's area ID or
                ' size in place.
                LRT_Gebiet_ID_BfN = ""
                LRT_Flaeche_Tool = 0

                ' Asterisks are removed before the code lookup, so a source code such as '6510*'
                ' is looked up as '6510'.
                LRT_Gebiet = NZ(DR_Param("LRT"), "").ToString.Replace("*", "") ' Gibt es noch Subtypen *1, *2 usw.?
                ' A code not found in tblFFHLRT gives 0 and stops the whole import; the import
                ' record is then never flagged as committed.
                ID_LRT = NZ(_App.Database.DLookup("ID_LRT", "tblFFHLRT", "CodeFFH='" & LRT_Gebiet.Trim.Replace("'", "''") & "'"), 0)
                If ID_LRT = 0 Then
                    MsgBox("ERROR")
                    Exit Sub
                End If
                ID_LRT_Mapping = NZ(DR_Param("ID"), "") ' Eindeutige ID bei BfN
                LRT_Gebiet_ID = NZ(DR_Param("Landes-ID"), "") ' Referenz zum LRT-Gebiet in BFN_LRT_DATEN_LRT!
                Bemerkungen = NZ(DR_Param("Bemerkungen"), "").ToString.Trim

                ' Both lookups use the area's Landes-ID in the area table; a missing match gives
                ' an empty BfN ID and a size of 0.
                LRT_Gebiet_ID_BfN = NZ(_App.NetObjects.Access.DLookup(LRTDB, "ID", Table_LRT_Gebiet, "[Landes-ID]='" & LRT_Gebiet_ID.Replace("'", "''") & "'", 0, Nothing, True), "")
                LRT_Flaeche_Tool = CInt(NZ(_App.NetObjects.Access.DLookup(LRTDB, "LRTGroesse", Table_LRT_Gebiet, "[Landes-ID]='" & LRT_Gebiet_ID.Replace("'", "''") & "'", 0, Nothing, True), 0))

                ' Areas without a row in the survey-area table are skipped entirely, so they get
                ' no location and no Dic_Orte entry; the third pass stops the import if a
                ' parameter row points at such an area.
                DS_Kartierg = _App.NetObjects.Access.GetDataSet(LRTDB, "SELECT * FROM " & Table_LRT_Kartierg & " WHERE ID='" & LRT_Gebiet_ID_BfN.Replace("'", "''") & "'", 0, False, Nothing, False, 0)

                If DS_Kartierg Is Nothing OrElse DS_Kartierg.Tables.Count = 0 OrElse DS_Kartierg.Tables(0).Rows.Count = 0 Then
                    Continue For
                Else
                    ' Only the first matching survey-area row is read, and a null value becomes 0,
                    ' which later means no coordinates and no extinction flag.
                    LRT_Gebiet_X = NZ(DS_Kartierg.Tables(0).Rows(0)("GK-Rechtswert"), 0)
                    LRT_Gebiet_Y = NZ(DS_Kartierg.Tables(0).Rows(0)("GK-Hochwert"), 0)
                    LRT_Gebiet_Err = NZ(DS_Kartierg.Tables(0).Rows(0)("Erloschen"), 0)
                    LRT_Gebiet_Lage = NZ(DS_Kartierg.Tables(0).Rows(0)("Lage"), 0)

                    ' An existing location is matched by its BfN ID in tblGeometrie; an empty
                    ' result means a new location is created.
                    GUID_Ort = NZ(_App.Database.DLookup("GUID_Ort", "tblGeometrie", "ID_Ort_FFH_BfN='" & LRT_Gebiet_ID_BfN.Replace("'", "''") & "'"), "").ToString

                    If LRT_Gebiet_Err > 0 Then
                    End If


                    Dim Ort As clsOrt
                    Dim Ortsbezug As String

                    Dim FlaecheLiegtGanz As Boolean 'Ortsbezug
                    ' A new location is stored, given its location type and stored again, and only
                    ' then is its GUID_Ort read for the ratings and Dic_Orte.
                    If GUID_Ort.Trim = "" Then
                        Ort = New clsOrt(_App, "", False)
                        With Ort
                            .GUID_Parent = GUID_Ort_ParentBFNDE
                            .Ortsbezeichnung = LRT_Gebiet_ID_BfN
                            .Synonyme = ID_LRT_Mapping
                            .Nummer = LRT_Gebiet_ID
                            .ID_Ort_FFH_BfN = LRT_Gebiet_ID_BfN ' Eindeutige ID (FFH)
                            .ID_Ort_FFH_Land = LRT_Gebiet_ID
                            .GUID_Import = ImportBW.GUID_Import
                            .ID_LRT_FFH_BfN = ID_LRT
                            .Flag_FFHZeitraum_5 = True
                            ' A location is placed only when both coordinates are positive;
                            ' otherwise it is stored without a position.
                            If LRT_Gebiet_X > 0 AndAlso LRT_Gebiet_Y > 0 Then
                                .SetNewOrt(LRT_Gebiet_X, LRT_Gebiet_Y, 25832, Nothing) ' 25832 = utmzone 32n
                            End If
                            .Store()
                        End With
                        Ort.Mapping_ID_Ortstyp_Add(14) '14 = FFHLRT-Gebiet
                        Ort.Store()
                        GUID_Ort = Ort.GUID_Ort
                    Else
                        ' An existing location is loaded without changing its name, IDs or
                        ' position; only its FFH position and details below are updated.
                        Ort = New clsOrt(_App, GUID_Ort, False)
                    End If
                    ' Matching ignores case and surrounding spaces; the three known phrases give
                    ' 1, 2 or 3, and any other text leaves ID_LageFFHGebiet unchanged.
                    Ortsbezug = NZ(DR_Param("Ortsbezug"), "").ToString.Trim.ToUpper
                    FlaecheLiegtGanz = Ortsbezug = "Fläche liegt ganz innerhalb FFH-Gebiet".ToUpper
                    If FlaecheLiegtGanz Then
                        Ort.ID_LageFFHGebiet = 1
                    Else
                        If Ortsbezug = "Fläche liegt teilweise innerhalb FFH-Gebiet".ToUpper Then
                            Ort.ID_LageFFHGebiet = 2
                        Else
                            If Ortsbezug = "Fläche liegt außerhalb FFH-Gebiet".ToUpper Then
                                Ort.ID_LageFFHGebiet = 3
                            End If
                        End If
                    End If
                    Ort.Store()

                    ' The detail is added when the extinction flag is nonzero and deleted
                    ' otherwise, so a re-import also removes a flag that has since been cleared.
                    If LRT_Gebiet_Err <> 0 Then
                        Ort.Details.Add(clsEnums.eDetailColumns.Verschwunden, "1", 0)
                    Else
                        Ort.Details.Delete(clsEnums.eDetailColumns.Verschwunden)
                    End If

                    ' IsDate and CDate parse with the current culture; the date is stored as
                    ' dd.MM.yyyy, and a value that does not parse deletes the detail.
                    If IsDate(NZ(DS_Kartierg.Tables(0).Rows(0)("Verlustzeitpunkt"), "")) Then
                        Ort.Details.Add(clsEnums.eDetailColumns.VerlustzeitpunktFFH_BfN, CDate(NZ(DS_Kartierg.Tables(0).Rows(0)("Verlustzeitpunkt"), "")).ToString("dd.MM.yyyy"), 0)
                    Else
                        Ort.Details.Delete(clsEnums.eDetailColumns.VerlustzeitpunktFFH_BfN)
                    End If



                    ' The replacement area is resolved in two steps: the yearly row's ID gives its
                    ' Landes-ID in the same table, which then gives the BfN ID in the area table.
                    ' An empty result at any step writes nothing.
                    Ersatzflaeche_ID = NZ(DR_Param("Ersatzfläche"), "").ToString.Trim
                    If Not Ersatzflaeche_ID.Trim = "" Then

                        Ersatzflaeche_ID = _App.NetObjects.Access.DLookup(LRTDB, "[Landes-ID]", Table_LRT, "ID='" & Ersatzflaeche_ID.Trim.Replace("'", "''") & "'", 0, Nothing, True)
                        If Not Ersatzflaeche_ID.Trim = "" Then
                            Ersatzflaeche_ID = _App.NetObjects.Access.DLookup(LRTDB, "ID", Table_LRT_Gebiet, "[Landes-ID]='" & Ersatzflaeche_ID.Replace("'", "''") & "'", 0, Nothing, True)
                            If Not Ersatzflaeche_ID.Trim = "" Then
                                Ort.Details.Add(clsEnums.eDetailColumns.VorgaengerID_FFH_BfN, Ersatzflaeche_ID.Trim.ToUpper, 0)
                            End If
                        End If
                    End If

                    ' The duplicate check comes after the location updates, so repeated rows for
                    ' one area still update the location but add no second set of ratings.
                    If Dic_Orte.ContainsKey(LRT_Gebiet_ID_BfN) Then
                        Continue For
                    Else
                        Dic_Orte.Add(LRT_Gebiet_ID_BfN, GUID_Ort)
                    End If

                    ' Remarks become a text rating of the remarks group; the year is 2023 for
                    ' every rating stored in this pass.
                    If Bemerkungen.Trim <> "" Then
                        Bewertung = New clsFFHLRTBewertung(_App, "")
                        With Bewertung
                            .ID_KBSLRT = _App.NetObjects.Functions.GetIDKBSLRT(clsEnums.eKBSLRTGruppe.Bemerkungen)
                            .ID_LRT = ID_LRT
                            .GUID_Import = ImportBW.GUID_Import
                            .GUID_Ort = GUID_Ort
                            .Wert_String = Bemerkungen.Trim
                            .Jahr = 2023
                            .Store()
                        End With
                    End If

                    ' The area size is stored only when positive, so a missing or zero size writes
                    ' no rating.
                    If LRT_Flaeche_Tool > 0 Then
                        Bewertung = New clsFFHLRTBewertung(_App, "")
                        With Bewertung
                            .ID_KBSLRT = _App.NetObjects.Functions.GetIDKBSLRT(clsEnums.eKBSLRTGruppe.Gebietsgroesse)
                            .ID_LRT = ID_LRT
                            .GUID_Import = ImportBW.GUID_Import
                            .GUID_Ort = GUID_Ort
                            .Wert_Double = LRT_Flaeche_Tool
                            .Jahr = 2023
                            .Store()
                        End With
                    End If
                End If
            Next

            ' Starting empty means the first survey row stores nothing and only starts the first
            ' group.
            LRT_Gebiet_ID_BfN = ""
            ' Kartierungen bei Fläche:
            DS_Kartierg = _App.NetObjects.Access.GetDataSet(LRTDB, "SELECT * FROM " & Table_LRT_Kartierdat & " WHERE Berichtszeitraum=5 ORDER BY ID,KartierDat", 0, False, Nothing, True, 0)
            For Each DR As DataRow In DS_Kartierg.Tables(0).Rows
                ' On an ID change the previous group is stored first, while GUID_Ort and ID_LRT
                ' still hold the previous area's values; they are reassigned only after that.
                If NZ(DR.Item("ID"), "") <> LRT_Gebiet_ID_BfN Then
                    If Not LRT_Gebiet_ID_BfN.Trim = "" Then
                        Bewertung = New clsFFHLRTBewertung(_App, "")
                        With Bewertung
                            .ID_KBSLRT = _App.NetObjects.Functions.GetIDKBSLRT(clsEnums.eKBSLRTGruppe.Kartierungen)
                            .ID_LRT = ID_LRT
                            .GUID_Import = ImportBW.GUID_Import
                            .GUID_Ort = GUID_Ort
                            .Wert_String = TextBuilder_Kartierung.ToString
                            .Jahr = 2023
                            .Store()
                        End With
                    End If

                    TextBuilder_Kartierung.Clear()

                    LRT_Gebiet_ID_BfN = NZ(DR.Item("ID"), "")
                    ' For an area missing from Dic_Orte the ID goes back to empty, so each of its
                    ' rows repeats this branch, stores nothing and collects no dates.
                    If Not Dic_Orte.ContainsKey(LRT_Gebiet_ID_BfN) Then
                        LRT_Gebiet_ID_BfN = ""
                        Continue For
                    Else
                        GUID_Ort = Dic_Orte(LRT_Gebiet_ID_BfN)
                        ' The LRT ID comes from the location's stored LRT rather than from the
                        ' yearly data.
                        ID_LRT = NZ(_App.Database.DLookup("ID_LRT_FFH_BfN", "tblGeometrie", "GUID_Ort=" & FormatGUID(GUID_Ort, _App.Database.OLEDBConnection, ",", True)), 0)
                    End If
                End If
                ' A date already in the text is not added again, so several rows on the same day
                ' give one entry, and dates are joined with ", ".
                If Not TextBuilder_Kartierung.ToString.Contains(CDate(NZ(DR.Item("KartierDat"), "")).ToString("dd.MM.yyyy")) Then
                    If TextBuilder_Kartierung.Length > 0 Then
                        TextBuilder_Kartierung.Append(", ")
                    End If
                    TextBuilder_Kartierung.Append(CDate(NZ(DR.Item("KartierDat"), "")).ToString("dd.MM.yyyy"))
                End If
            Next
            ' The last area's dates are stored after the loop, because no later ID change triggers
            ' that write.
            If Not LRT_Gebiet_ID_BfN.Trim = "" Then
                Bewertung = New clsFFHLRTBewertung(_App, "")
                With Bewertung
                    .ID_KBSLRT = _App.NetObjects.Functions.GetIDKBSLRT(clsEnums.eKBSLRTGruppe.Kartierungen)
                    .ID_LRT = ID_LRT
                    .GUID_Import = ImportBW.GUID_Import
                    .GUID_Ort = GUID_Ort
                    .Wert_String = TextBuilder_Kartierung.ToString
                    .Jahr = 2023
                    .Store()
                End With
            End If

            ' Only rows with either an expert rating or its reasoning are read; rows with neither
            ' produce no rating.
            DS_Param = _App.NetObjects.Access.GetDataSet(LRTDB, "SELECT * FROM " & Table_Parameter & " WHERE (NOT [Einzelbewertung Parameter] IS NULL OR NOT [Begründung Einzelbewertung] IS NULL) ORDER BY ID_LRT, ID_KBSLRT", 0, False, Nothing, True, 0)
            For Each DR_Param In DS_Param.Tables(0).Rows
                ID_LRT = NZ(DR_Param("ID_LRT"), 0)
                ID_KBSLRT = NZ(DR_Param("ID_KBSLRT"), 0)
                ID_LRT_Mapping = NZ(DR_Param("ID"), "") ' Eindeutige ID bei BfN
                ID_Bewertung_Parameter = NZ(DR_Param("ID Bewertungsparameter"), 0)
                ' Rows without a criterion ID are skipped before any lookup.
                If ID_KBSLRT = 0 Then
                    Continue For
                End If
                ' The location is found through the yearly table: the row's ID gives its
                ' Landes-ID, which gives the BfN ID used as the Dic_Orte key.
                DS_Kartierg = _App.NetObjects.Access.GetDataSet(LRTDB, "SELECT * FROM " & Table_LRT & " WHERE ID='" & ID_LRT_Mapping.Replace("'", "''") & "'", 0, False, Nothing, True, 0)
                LRT_Gebiet_ID = NZ(DS_Kartierg.Tables(0).Rows(0)("Landes-ID"), "")
                LRT_Gebiet_ID_BfN = _App.NetObjects.Access.DLookup(LRTDB, "ID", Table_LRT_Gebiet, "[Landes-ID]='" & LRT_Gebiet_ID.Replace("'", "''") & "'", 0, Nothing, True)
                ' A parameter row whose area was not imported in the first pass stops the import.
                If Not Dic_Orte.ContainsKey(LRT_Gebiet_ID_BfN) Then
                    MsgBox("ERROR")
                    Exit Sub
                Else
                    GUID_Ort = Dic_Orte(LRT_Gebiet_ID_BfN)
                End If
                Bewertung = New clsFFHLRTBewertung(_App, "")
                With Bewertung
                    .ID_KBSLRT = ID_KBSLRT
                    .ID_LRT = ID_LRT
                    .GUID_Import = ImportBW.GUID_Import
                    .GUID_Ort = GUID_Ort
                    ' The reasoning text is written both as the value and as the expert reasoning.
                    .Wert = NZ(DR_Param("Begründung Einzelbewertung"), "")
                    .Gutachterlich_Begruendung = NZ(DR_Param("Begründung Einzelbewertung"), "")
                End With

                ' Period 5 maps to 2023 and period 6 to 2029; rows of any other period are skipped
                ' before anything is stored.
                Select Case NZ(DR_Param("Berichtszeitraum"), 0)
                    Case 5
                        Bewertung.Jahr = 2023
                    Case 6
                        Bewertung.Jahr = 2029
                    Case Else
                        Continue For
                End Select

                ' Letters A, B and C become 1, 2 and 3 for both the expert and the automatic
                ' rating; any other text leaves the rating unset.
                Select Case NZ(DR_Param("Einzelbewertung Parameter"), "").ToString.Trim.ToUpper
                    Case "A"
                        Bewertung.Bewertung_Gutachterlich = 1
                    Case "B"
                        Bewertung.Bewertung_Gutachterlich = 2
                    Case "C"
                        Bewertung.Bewertung_Gutachterlich = 3
                End Select
                Select Case NZ(DR_Param("automatisierte Einzelbewertung"), "").ToString.Trim.ToUpper
                    Case "A"
                        Bewertung.Bewertung = 1
                    Case "B"
                        Bewertung.Bewertung = 2
                    Case "C"
                        Bewertung.Bewertung = 3
                End Select

                ' The criterion's data type decides which value field gets the measured value, and
                ' only a value that passes IsNumber is written; DateBool and IntegerList criteria
                ' take none.
                Dim kbsitem As New clsFFHKBSLRTItem(_App, ID_KBSLRT)
                Select Case kbsitem.ID_DataType
                    Case clsEnums.eFFHDataType.Double, clsEnums.eFFHDataType.Percent, clsEnums.eFFHDataType.Temp
                        If NORNERIO.Standard.Components.clsGlobalFunctions.IsNumber(NZ(DR_Param("Messwert Parameter"), "")) Then
                            Bewertung.Wert_Double = NZ(DR_Param("Messwert Parameter"), "")
                        End If
                    Case clsEnums.eFFHDataType.Long, clsEnums.eFFHDataType.Length, clsEnums.eFFHDataType.Area
                        If NORNERIO.Standard.Components.clsGlobalFunctions.IsNumber(NZ(DR_Param("Messwert Parameter"), "")) Then
                            Bewertung.Wert_Long = NZ(DR_Param("Messwert Parameter"), "")
                        End If
                    Case clsEnums.eFFHDataType.Date, clsEnums.eFFHDataType.RangeDouble, clsEnums.eFFHDataType.Text
                        If NORNERIO.Standard.Components.clsGlobalFunctions.IsNumber(NZ(DR_Param("Messwert Parameter"), "")) Then
                            Bewertung.Wert_Double = NZ(DR_Param("Messwert Parameter"), "")
                        End If
                    Case clsEnums.eFFHDataType.DateBool
                    Case clsEnums.eFFHDataType.IntegerList
                End Select

                ' Species are mapped only when the criterion has a species list and the row names
                ' a parameter; the previous species table is disposed before the next one is
                ' loaded.
                If kbsitem.ID_LRTArtenliste > 0 AndAlso ID_Bewertung_Parameter > 0 Then
                    If Not DT_LRTARten Is Nothing Then
                        DT_LRTARten.Dispose()
                        DT_LRTARten = Nothing
                    End If
                    ' Loads the allowed species for this criterion's LRT and species list, for
                    ' Baden-Württemberg, the given region and the rating year.
                    DT_LRTARten = Application.NetObjects.Functions.GetFFHLRTArten(Application, kbsitem.ID_LRT, kbsitem.ID_LRTArtenliste, Bewertung.Jahr, NORNERIO.Standard.BaseClasses.Enums.eBundeslaender.Baden_Württemberg, clsEnums.eBioGeogrRegion.Alpin_boreale, "")

                    ' Reads the source species recorded for this area and parameter in period 5.
                    Dim DSArten As DataSet = _App.NetObjects.Access.GetDataSet(LRTDB, "SELECT * FROM " & Table_LRT_Arten & " WHERE Berichtszeitraum=5 AND ID='" & LRT_Gebiet_ID_BfN.Replace("'", "''") & "' AND Param_ID=" & ID_Bewertung_Parameter, 0, False, Nothing, True, 0)
                    Dim DRArten As DataRow
                    Dim TaxID As String
                    Dim TaxTyp As String
                    For Each DRArten In DSArten.Tables(0).Rows
                        TaxID = NZ(DRArten("Art"), "")
                        TaxTyp = NZ(DRArten("TaxTyp"), "")
                        ' The species key copies the source padding: a three-letter type gives
                        ' 'ABC _123', a two-letter type gives 'AB   _123', and any other length
                        ' gets no padding.
                        Select Case TaxTyp.Trim.Length
                            Case 3
                                TaxTyp = TaxTyp.Trim.ToUpper & " _" & TaxID.Trim.ToUpper
                            Case 2
                                TaxTyp = TaxTyp.Trim.ToUpper & "   _" & TaxID.Trim.ToUpper
                            Case Else
                                TaxTyp = TaxTyp.Trim.ToUpper & "_" & TaxID.Trim.ToUpper
                        End Select
                        ' A key with no mapping is used unchanged as the BfN code.
                        If Dic_ArtenMappingBawue.ContainsKey(TaxTyp) Then
                            TaxTyp = Dic_ArtenMappingBawue(TaxTyp)
                        End If

                        ' Only the first matching species row is mapped; a code that is not in the
                        ' allowed list is skipped.
                        Dim rowsFound() As DataRow = DT_LRTARten.Select("BfN_Code='" & TaxTyp.Replace("'", "''") & "'")
                        If rowsFound.Length > 0 Then
                            Bewertung.Mapping_Arten_Add(NZ(rowsFound(0)("ID_LRTArt"), 0))
                        End If
                    Next
                End If

                Bewertung.Store()
                Application.NetObjects.Functions.CheckFFHLRTBewertungen(Application, ID_LRT, GUID_Ort, Bewertung.Jahr, NORNERIO.Standard.BaseClasses.Enums.eBundeslaender.Baden_Württemberg, True)
                Bewertung.RealodData()
                ' CheckFFHLRTBewertungen works on the stored rows, so Store must come first, and
                ' RealodData then pulls in the recalculated automatic rating. An expert rating
                ' equal to the automatic one is cleared along with its reasoning. Only a differing
                ' expert rating is kept, e.g. expert B (2) against automatic C (3); a reasoning
                ' without an expert rating is kept too.
                If Bewertung.Bewertung_Gutachterlich <> 0 AndAlso Bewertung.Bewertung_Gutachterlich = Bewertung.Bewertung Then
                    Bewertung.Bewertung_Gutachterlich = 0
                    Bewertung.Gutachterlich_Begruendung = ""
                    Bewertung.Store()
                End If
            Next


            ' The import is marked as committed only after all three passes finish without an
            ' exception or an early exit.
            ImportBW.Flag_Commit = True
            ImportBW.Store()
            MsgBox("Fertig")

        Catch ex As Exception
            ' Any exception ends the import with just its message, and Flag_Commit stays unset.
            MsgBox(ex.Message)
        End Try

    End Sub

End Class
