' Fills in each observer's GUID_Region in tblBeobachter from the country typed into the Bemerkung
' note, in a single pass with no return value. The method reads the distinct notes and strips the
' "Land:" prefix. It maps each upper-cased text through a fixed table of spellings to one standard
' country name, then looks up that name's GUID_Region in tblRegionen. It writes that value back
' with an UPDATE matched on the stripped note. SQL text is chosen per DBMS: PostgreSQL and Oracle
' compare upper-cased text, other systems compare the text as stored. Notes that map to no name,
' or to a name with no region row, are skipped, and a message box follows the loop.
Imports ComponentFactory.Krypton.Toolkit
Imports NORNERIO.Standard.Components
Imports NORNERIO.Standard.BaseClasses
Imports NORNERIO.Standard.BaseClasses.Enums

Partial Public Class frmMain
    Inherits DevExpress.XtraBars.Ribbon.RibbonForm

    ''' <summary>
    ''' Sets each observer's country region from the free-text note in Bemerkung. Every distinct
    ''' note is mapped to a standard country name, that name is looked up in tblRegionen, and the
    ''' region is written to every observer whose note, without its "Land:" prefix, is the note's
    ''' text. Matching rows lose any GUID_Region they already had.
    ''' </summary>
    Private Sub SetLaenderCodeZentrale()
        Dim ds As DataSet
        ' Each distinct note text gives one row. Two notes that differ only in case or in the
        ' "Land:" prefix come back as separate rows, and each is mapped and updated on its own;
        ' with upper-cased comparison the second UPDATE just writes the same GUID again.
        Select Case _App.Database.DBMS
            Case eDBMS.PostgreSQL
                ' Unlike the other variant, this one keeps empty notes. An empty note still
                ' changes nothing, because it falls to Case Else below. Casting to NVARCHAR(100)
                ' cuts notes to 100 characters; no country name is that long.
                ds = _App.Database.GetDataset("SELECT DISTINCT(CAST(Bemerkung AS NVARCHAR(100))) AS Bemerkung FROM tblBeobachter WHERE NOT Bemerkung IS NULL")
            Case Else
                ' Here empty notes are dropped by NOT LIKE '' before they reach the loop.
                ds = _App.Database.GetDataset("SELECT DISTINCT(CAST(Bemerkung AS NVARCHAR(100))) AS Bemerkung FROM tblBeobachter WHERE NOT Bemerkung IS NULL AND NOT Bemerkung LIKE ''")
        End Select

        Dim landneu As String
        Dim landalt As String
        Dim guidregion As String

        ' If GetDataset returns Nothing the loop is skipped and only the final message appears;
        ' otherwise only the first table of the result is read.
        If Not ds Is Nothing Then
            For Each dr As DataRow In ds.Tables(0).Rows
                ' The note is trimmed here and again once the prefix is gone. " Land: Polen -
                ' Poland " first becomes "Land: Polen - Poland", then " Polen - Poland", and the
                ' second Trim leaves "Polen - Poland". That is the same text the UPDATE builds in
                ' SQL with TRIM around REPLACE.
                landalt = Nz(dr.Item("Bemerkung"), "").ToString.Trim
                ' Removes every "Land:" prefix (this is case-sensitive). The UPDATE compares the notes
                ' without it, so notes with and without the prefix both match.
                landalt = landalt.Replace("Land:", "").Trim
                landneu = ""
                ' Every label must be upper case, either typed so or produced by .ToUpper, because
                ' it is compared with the upper-cased note. Labels are tried top to bottom and the
                ' first match wins, so a new spelling has to go above any earlier label with the
                ' same text. Labels written as "text".ToUpper are evaluated when the Select runs,
                ' with the same culture as the note, so they compare the same way as typed labels.
                Select Case landalt.ToUpper
                    ' Example: the note "Land: Ägypten - Egypt" arrives as "Ägypten - Egypt",
                    ' upper-cases to "ÄGYPTEN - EGYPT" and yields "Ägypten".
                    Case "ÄGYPTEN - EGYPT"
                        landneu = "Ägypten"
                    Case "ALBANIEN - ALBANIA"
                        landneu = "Albanien"
                    Case "ALGERIEN - ALGERIA"
                        landneu = "Algerien"
                    Case "ANGOLA"
                        landneu = "Angola"
                    Case "ARGENTINIEN - ARGENTINA"
                        landneu = "Argentinien"
                    Case "AUSTRALIEN - AUSTRALIA"
                        landneu = "Australien"
                    Case "BELGIEN - BELGIUM"
                        landneu = "Belgien"
                    Case "BRASILIEN - BRAZIL"
                        landneu = "Brasilien"
                    Case "BULGARIEN - BULGARIA"
                        landneu = "Bulgarien"
                    Case "CHINA"
                        landneu = "China"
                    Case "DÄNEMARK - DENMARK"
                        landneu = "Dänemark"
                    Case "DEUTSCHLAND"
                        landneu = "Deutschland"
                    Case "ESTLAND - ESTONIA"
                        landneu = "Estland"
                    Case "FINNLAND - FINLAND"
                        landneu = "Finnland"
                    Case "FRANKREICH"
                        landneu = "Frankreich"
                    ' Several spellings of one country, with or without the English name, map to
                    ' one standard name. Each spelling still needs its own entry and gets its own
                    ' UPDATE, because the match is on the whole note text, not a prefix or
                    ' substring.
                    Case "FRANKREICH - FRANCE"
                        landneu = "Frankreich"
                    Case "GHANA"
                        landneu = "Ghana"
                    Case "GRIECHENLAND - GREECE"
                        landneu = "Griechenland"
                    Case "GROSSBRITANNIEN - GREAT BRITAIN"
                        landneu = "Großbritannien"
                    Case "GROSSBRITANNIEN - GREAT BRITAI"
                        landneu = "Großbritannien"
                    ' A label that maps to an empty name is treated below like an unknown note, so
                    ' observers with that note keep their current GUID_Region.
                    Case "HONG KONG"
                        landneu = ""
                    Case "INDIEN - INDIA"
                        landneu = "Indien"
                    Case "IRAK - IRAQ"
                        landneu = "Irak"
                    Case "IRAN"
                        landneu = "Iran"
                    Case "ISLAND - ICELAND"
                        landneu = "Island"
                    Case "ISRAEL"
                        landneu = "Israel"
                    Case "ITALIEN - ITALY"
                        landneu = "Italien"
                    Case "JAPAN"
                        landneu = "Japan"
                    Case "KASACHSTAN - KAZAKHSTAN"
                        landneu = "Kasachstan"
                    Case "KENIA - KENYA"
                        landneu = "Kenia"
                    Case "KROATIEN - CROATIA"
                        landneu = "Kroatien"
                    Case "LETTLAND - LATVIA"
                        landneu = "Lettland"
                    Case "LIBANON - LEBANON"
                        landneu = "Libanon"
                    Case "LITAUEN - LITHANIA"
                        landneu = "Litauen"
                    Case "LITAUEN - LITHUANIA"
                        landneu = "Litauen"
                    Case "MALTA"
                        landneu = "Malta"
                    Case "MAROKKO - MOROCCO"
                        landneu = "Marokko"
                    Case "MAURETANIEN - MAURITANIA"
                        landneu = "Mauretanien"
                    Case "MAZEDONIEN - MACEDONIA"
                        landneu = "Mazedonien"
                    Case "MONGOLEI - MONGOLIA"
                        landneu = "Mongolei"
                    Case "NIEDERLANDE - THE NETHERLANDS"
                        landneu = "Niederlande"
                    Case "NIGERIA"
                        landneu = "Nigeria"
                    Case "NORWEGEN - NORWAY"
                        landneu = "Norwegen"
                    Case "ÖSTERREICH"
                        landneu = "Österreich"
                    Case "PAKISTAN"
                        landneu = "Pakistan"
                    Case "POLEN - POLAND"
                        landneu = "Polen"
                    Case "PORTUGAL"
                        landneu = "Portugal"
                    Case "RUMÄNIEN - ROMANIA"
                        landneu = "Rumänien"
                    Case "RUSSLAND - RUSSIA"
                        landneu = "Russland"
                    Case "SAMBIA - ZAMBIA"
                        landneu = "Sambia"
                    Case "SAUDI-ARABIEN - SAUDI ARABIA"
                        landneu = "Saudi-Arabien"
                    Case "SCHWEDEN - SWEDEN"
                        landneu = "Schweden"
                    Case "SCHWEIZ - SWITZERLAND"
                        landneu = "Schweiz"
                    Case "SERBIEN - SERBIA"
                        landneu = "Serbien"
                    Case "SLOWAKEI - SLOVAKIA"
                        landneu = ""
                    Case "SLOWENIEN - SLOVENIA"
                        landneu = "Slowenien"
                    Case "SPANIEN - SPAIN"
                        landneu = "Spanien"
                    Case "SÜDAFRIKA - SOUTH AFRICA"
                        landneu = "Südafrika"
                    Case "SÜDKOREA - SOUTH KOREA"
                        landneu = ""
                    Case "TSCHECHIEN - CZECH REPUBLIC"
                        landneu = "Tschechien"
                    Case "TUNESIEN - TUNISIA"
                        landneu = "Tunesien"
                    Case "TURKEI - TURKEY"
                        landneu = "Türkei"
                    Case "UKRAINE"
                        landneu = "Ukraine"
                    Case "UNGARN - HUNGARY"
                        landneu = "Ungarn"
                    Case "URUGUAY"
                        landneu = "Uruguay"
                    Case "USA"
                        ' The target text becomes the LIKE pattern on tblRegionen.Region, so it
                        ' has to be written as that region's stored name. The later label
                        ' "Vereinigte Staaten von Amerika" maps to the same long form.
                        landneu = "Usa (Ohne Alaska, Hawaii, Puerto Rico)"
                    Case "WEISSRUSSLAND - BELARUS"
                        landneu = "Weißrußland"
                    Case "ZAIRE"
                        landneu = ""
                    Case "ZYPERN - CYPRUS"
                        landneu = "Zypern"
                    ' The labels from here on add forms with only one country name, a repeated
                    ' name such as "Mali - Mali", or a slash instead of a dash. Each form needs
                    ' its own entry since only exact text matches.
                    Case "Algerien".ToUpper
                        landneu = "Algerien"
                    Case "Algerien - Algerie".ToUpper
                        landneu = "Algerien"
                    Case "BELGIEN -BELGIUM"
                        landneu = "Belgien"
                    Case "Czech Republic".ToUpper
                        landneu = "Tschechien"
                    Case "Elfenbeinküste".ToUpper
                        landneu = "Elfenbeinküste"
                    Case "ELFENBEINKÜSTE - CÔTE D'IVOIRE"
                        landneu = "Elfenbeinküste"
                    Case "GABUN - GABON".ToUpper
                        landneu = "Gabun"
                    Case "GAMBIA"
                        landneu = "Gambia"
                    Case "gambia - Gambia".ToUpper
                        landneu = "Gambia"
                    Case "GREAT BRITAIN"
                        landneu = "Großbritannien"
                    Case "GUINEA"
                        landneu = "Guinea"
                    Case "GUINEA-BISSAU"
                        landneu = "Guinea-Bissau"
                    Case "Guinea-Bissau - Guinea-Bissau".ToUpper
                        landneu = "Guinea-Bissau"
                    Case "HONG KONG"
                        landneu = ""
                    Case "IRLAND - IRELAND"
                        landneu = "Irland"
                    Case "ITALIEN".ToUpper
                        landneu = "Italien"
                    Case "KONGO - CONGO"
                        landneu = "Kongo (Brazzaville)"
                    Case "KOREA"
                        landneu = "Korea-Süd"
                    Case "KUBA - CUBA"
                        landneu = "Kuba"
                    Case "Lesotho - Lesotho".ToUpper
                        landneu = "Lesotho"
                    Case "Liberia - Liberia".ToUpper
                        landneu = "Liberia"
                    Case "LUXEMBURG"
                        landneu = "Luxemburg"
                    Case "Luxemburg - Luxembourg".ToUpper
                        landneu = "Luxemburg"
                    Case "Mali".ToUpper
                        landneu = "Mali"
                    Case "Mali - Mali".ToUpper
                        landneu = "Mali"
                    Case "Marokko".ToUpper
                        landneu = "Marokko"
                    Case "MAURETANIEN"
                        landneu = "Mauretanien"
                    Case "MAURETANIEN - MAURETANIA"
                        landneu = "Mauretanien"
                    Case "MauRETANIEN - MAURITANIA"
                        landneu = "Mauretanien"
                    Case "NAMIBIA"
                        landneu = "Namibia"
                    Case "Namibia - Namibia".ToUpper
                        landneu = "Namibia"
                    Case "NIEDERLANDE"
                        landneu = "Niederlande"
                    Case "NIEDERLANDE - NETHERLANDS"
                        landneu = "Niederlande"
                    Case "NIEDERLANDE / NETHERLANDS"
                        landneu = "Niederlande"
                    Case "NORDIRLAND - NORTHERN IRELAND"
                        ' Northern Ireland notes go to the Großbritannien region, so those
                        ' observers get the same GUID_Region as British ones.
                        landneu = "Großbritannien"
                    Case "Polen".ToUpper
                        landneu = "Polen"
                    Case "Russia".ToUpper
                        landneu = "Russland"
                    Case "SAMBIA / ZAMBIA"
                        landneu = "Sambia"
                    Case "Schweden".ToUpper
                        landneu = "Schweden"
                    Case "Schweiz".ToUpper
                        landneu = "Schweiz"
                    Case "Senegal".ToUpper
                        landneu = "Senegal"
                    Case "Serbien - Republic of Serbia".ToUpper
                        landneu = "Serbien"
                    Case "Sierra Leone".ToUpper
                        landneu = "Sierra Leone"
                    Case "SIMBABWE - ZIMBABWE"
                        landneu = "Simbabwe"
                    Case "Slovenia".ToUpper
                        landneu = "Slowenien"
                    Case "SLOWAKEI - SLOVAKIA"
                        landneu = ""
                    Case "Slowakische Republik - Slovak Republic".ToUpper
                        landneu = "Slowakische Republik"
                    Case "Spanien".ToUpper
                        landneu = "Spanien"
                    Case "Südafrika".ToUpper
                        landneu = "Südafrika"
                    Case "Sudan".ToUpper
                        landneu = "Sudan"
                    Case "Sudan - Sudan".ToUpper
                        landneu = "Sudan"
                    Case "SÜDKOREA - SOUTH KOREA"
                        landneu = "Südkorea"
                    Case "Sweden".ToUpper
                        landneu = "Schweden"
                    Case "Syrien - Syria".ToUpper
                        landneu = "Syrien"
                    Case "TANSANIA - TANZANIA"
                        landneu = "Tansania"
                    Case "Tansania - Tanzanya".ToUpper
                        landneu = "Tansania"
                    Case "Tschad - Chad".ToUpper
                        landneu = "Tschad"
                    Case "TSCHECHIEN"
                        landneu = "Tschechien"
                    Case "Tunesien - Tunesia".ToUpper
                        landneu = "Tunesien"
                    Case "TÜRKEI - TURKEY"
                        landneu = "Türkei"
                    Case "UK".ToUpper
                        landneu = "Großbritannien"
                    Case "Ungarn - Hungaria".ToUpper
                        landneu = "Ungarn"
                    Case "Venezuela".ToUpper
                        landneu = "Venezuela"
                    Case "VEREINIGTE ARABISCHE EMIRATE - UNITED ARAB EMIRATES"
                        landneu = "Vereinigte Arabische Emirate"
                    Case "Vereinigte Staaten von Amerika".ToUpper
                        landneu = "Usa (Ohne Alaska, Hawaii, Puerto Rico)"
                    ' Any other note, including the empty notes the PostgreSQL query lets through,
                    ' gives an empty name.
                    Case Else
                        landneu = ""
                End Select

                ' An empty name leaves the observers with this note unchanged, and nothing records
                ' that the note was not mapped.
                If landneu = "" Then

                Else
                    ' The region is looked up by name, only among rows with Flag_Deleted 0 and
                    ' ID_Regiontyp 2. landneu goes into the quoted pattern as it is. Every value
                    ' it can hold is one of the literal names above, and none contains a quote, %
                    ' or _, so the pattern matches only that name.
                    Select Case _App.Database.DBMS
                        Case eDBMS.PostgreSQL
                            ' PostgreSQL and Oracle send the same text, with UPPER on both sides,
                            ' so "Polen" also finds a region stored as "POLEN".
                            guidregion = Nz(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "GUID_Region", "tblRegionen", "Flag_Deleted=0 AND UPPER(Region) LIKE UPPER('" & landneu & "') AND ID_Regiontyp=2", 0, Nothing, True), "").ToString
                        Case eDBMS.Oracle
                            guidregion = Nz(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "GUID_Region", "tblRegionen", "Flag_Deleted=0 AND UPPER(Region) LIKE UPPER('" & landneu & "') AND ID_Regiontyp=2", 0, Nothing, True), "").ToString
                        Case Else
                            ' Other systems compare Region with the name as written, and any case
                            ' folding is left to the database's comparison rules.
                            guidregion = Nz(_App.NetObjects.Access.DLookup(_App.Database.OLEDBConnection, "GUID_Region", "tblRegionen", "Flag_Deleted=0 AND Region LIKE '" & landneu & "' AND ID_Regiontyp = 2", 0, Nothing, True), "").ToString
                    End Select

                    ' When no region row is found the observers stay as they are, exactly as for
                    ' an unmapped note.
                    If guidregion = "" Then
                    Else
                        ' Single quotes in the GUID and the note are doubled, so a note such as
                        ' "Elfenbeinküste - Côte d'Ivoire" still forms a valid string literal. The
                        ' WHERE clause rebuilds landalt in SQL from the stored Bemerkung, so it
                        ' must strip "Land:" and trim the same way the code above does, or no rows
                        ' will match.
                        Select Case _App.Database.DBMS
                            Case eDBMS.PostgreSQL
                                ' The match is on the whole note without its "Land:" prefix, so a
                                ' short spelling such as "Korea" does not reach the observers of a
                                ' longer note that contains it.
                                _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "UPDATE tblBeobachter SET GUID_Region = '" & guidregion.Replace("'", "''") & "' WHERE UPPER(TRIM(REPLACE(Bemerkung, 'Land:', ''))) = UPPER('" & landalt.Replace("'", "''") & "')", 0, Nothing, True)
                            Case eDBMS.Oracle
                                ' Because this is the PostgreSQL statement, notes differing from
                                ' landalt only in case are updated too. For example, "polen -
                                ' poland" and "POLEN - POLAND" both get the region found for
                                ' "Polen".
                                _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "UPDATE tblBeobachter SET GUID_Region = '" & guidregion.Replace("'", "''") & "' WHERE UPPER(TRIM(REPLACE(Bemerkung, 'Land:', ''))) = UPPER('" & landalt.Replace("'", "''") & "')", 0, Nothing, True)
                            Case Else
                                ' Neither side is wrapped in UPPER here, and trimming is written
                                ' as LTRIM(RTRIM(...)). Whether notes that differ only in case
                                ' match depends on the database's comparison rules.
                                _App.NetObjects.Access.Execute(_App.Database.OLEDBConnection, "UPDATE tblBeobachter SET GUID_Region = '" & guidregion.Replace("'", "''") & "' WHERE LTRIM(RTRIM(REPLACE(Bemerkung, 'Land:', ''))) = '" & landalt.Replace("'", "''") & "'", 0, Nothing, True)
                        End Select
                    End If
                End If
            Next
        End If
        ' The message is shown once after the loop. It also appears when the query returned
        ' nothing or no observer changed, and it gives no count.
        MessageBox.Show("Fertig")
    End Sub

End Class
