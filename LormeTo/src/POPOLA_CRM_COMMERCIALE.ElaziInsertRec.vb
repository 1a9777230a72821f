' Cleans one raw company record (name, address, phones, tax codes, email, sector, size, dates) and
' then inserts it into CRM_COMMERCIALE or updates the row that already has the same cleaned fiscal
' code. The cleanup runs in a fixed order because later steps read earlier results. Country
' decides how zip, province, phone, VAT and fiscal code are treated. The final fiscal code is the
' lookup key. The function returns False only when it rejects the record before the lookup;
' database write failures are reported through Messaggio and still return True.
Option Strict Off
Option Explicit On

Imports System.IO.IsolatedStorage
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows
Imports System.Threading.SynchronizationContext
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports ClsB_Base

Partial Public Module POPOLA_CRM_COMMERCIALE


    ''' <summary>
    ''' Every W parameter is a raw imported value that is rewritten in place. FromCSV only changes
    ''' how Italian fax numbers are prefixed. WData is used both as the insertion date and as the
    ''' stamp added to DataModif.
    ''' </summary>
    Private Function ELAZI_InsertRec(ByVal WRagsoc As String, ByVal WIndi As String, ByVal wzip As String, ByVal WComune As String, ByVal WProv As String, ByVal WStato As String, ByVal Wtel As String, ByVal Wfax As String, ByVal WPartitaIVA As String, ByVal WcodFis As String, ByVal WEmail As String, ByVal WReferente As String, ByVal WSkype As String, ByVal WWeb As String, ByVal WSedeLegale As String, ByVal WSettore As String, ByVal WDescrAtt As String, ByVal WDimensioni As String, ByVal WNote As String, ByVal WFonte As String, ByVal WData As Date, ByVal WPEC As String, ByVal WCodIdFattEl As String, Optional FromCSV As Boolean = False) As Boolean
        Dim jDB As Object
        Dim sSQL As String
        ' Removes one opening quote or double quote, and the closing one only when an opening one
        ' was removed, so "'ACME'" becomes "ACME".
        If Mid(WRagsoc, 1, 1) = "'" Or Mid(WRagsoc, 1, 1) = Chr(34) Then
            WRagsoc = Mid(WRagsoc, 2)
            If Right(WRagsoc, 1) = "'" Or Right(WRagsoc, 1) = Chr(34) Then WRagsoc = Mid(WRagsoc, 1, Len(WRagsoc) - 1)
        End If
        ' Then keeps removing leading spaces, asterisks, underscores and quotes, so " *_ACME"
        ' becomes "ACME".
        Do While Mid(WRagsoc, 1, 1) = " " Or Mid(WRagsoc, 1, 1) = "*" Or Mid(WRagsoc, 1, 1) = "_" Or Mid(WRagsoc, 1, 1) = "'" Or Mid(WRagsoc, 1, 1) = Chr(34)
            WRagsoc = Mid(WRagsoc, 2)
        Loop
        ' A name that starts with CONDOMINIO, in any case, rejects the record before any database
        ' work.
        If UCase(Mid(WRagsoc, 1, 10)) = "CONDOMINIO" Then Return False
        Dim i As Integer = InStr(UCase(WRagsoc), " TEL. ")
        ' Cuts the name at an embedded phone note and keeps the space before it: "ACME SRL TEL.
        ' 0212" gives i=9 and "ACME SRL ".
        If i > 0 Then WRagsoc = Mid(WRagsoc, 1, i)
        ' A code that is blank or numeric zero, such as "00000000000", counts as missing. Both
        ' codes are cleared only when both are missing.
        If (Trim(WcodFis) = "" Or (IsNumeric(WcodFis) AndAlso Conv(WcodFis, VariantType.Long, "") = 0)) And (Trim(WPartitaIVA) = "" Or (IsNumeric(WPartitaIVA) AndAlso Conv(WPartitaIVA, VariantType.Long, "") = 0)) Then
            WcodFis = ""
            WPartitaIVA = ""
        End If
        If Conv(WPartitaIVA, VariantType.String, "") = "" Then
            ' An 11-character fiscal code is reused as the VAT number when no VAT number was
            ' given.
            If WcodFis.Length = 11 Then WPartitaIVA = WcodFis
        End If
        ' A record needs a VAT number or an email. This check comes before the connection is
        ' opened, so rejected rows cost no database work.
        If WPartitaIVA = "" And WEmail = "" Then Return False
        jDB = ApriConnection(ELAZI_CS)
        WRagsoc = Mid(WRagsoc, 1, 60)
        WIndi = Mid(WIndi, 1, 60)
        If Conv(wzip, VariantType.String, "") = "00000" Then wzip = ""
        If WStato <> "" Or Mid(UCase(WStato), 1, 3) <> "ITA" Then
            ' A zip whose Integer conversion through Conv yields 0 is cleared here.
            If Conv(wzip, VariantType.Integer, "") = 0 Then wzip = ""
        End If
        If wzip = "" Then
            If WStato = "" Then
                ' With no zip and no country, a leading postcode is split off the town: "20100
                ' MILANO" has a space at position 6 and a numeric first five characters, so it
                ' gives zip "20100" and town "MILANO".
                If Mid(WComune, 6, 1) = " " Then
                    If Conv(Mid(WComune, 1, 5), VariantType.Integer, "") > 0 Then
                        wzip = Mid(WComune, 1, 5)
                        WComune = Mid(WComune, 7)
                    End If
                End If
            End If
        End If

        wzip = Mid(wzip, 1, 10)


        If UCase(WProv) = "ROMA" Then WProv = "RM"
        ' A province longer than two characters (after ROMA becomes RM) is appended to the town
        ' and cleared. For example, town "ROBBIATE" with province "LECCO" becomes "ROBBIATE LECCO"
        ' with no province.
        If WProv.Length > 2 Then
            WComune = WComune + " " + WProv
            WProv = ""
        End If

        WComune = Conv(WComune, VariantType.String, "UCASE")
        ' Any uppercased town that starts with "MILANO " collapses to MILANO/MI. This also absorbs
        ' a province text appended just above.
        If Mid(WComune, 1, 7) = "MILANO " Then
            WComune = "MILANO"
            WProv = "MI"
        End If

        If WProv = "" Then
            Dim Z1, Z2 As String
            Z1 = InStr(WComune, "(")
            Z2 = InStr(WComune, ")")
            ' A two-letter province in parentheses is extracted: "SESTO (MI)" has Z1=7 and Z2=10,
            ' and 7+3=10, so the province is "MI" and the town is "SESTO " with its trailing
            ' space.
            If Z1 + 3 = Z2 Then
                WProv = Mid(WComune, Z1 + 1, 2)
                WComune = Mid(WComune, 1, Z1 - 1)
            End If
        End If

        ' The town is truncated only after all the province handling, so any text appended there
        ' is cut too.
        WComune = Mid(WComune, 1, 30)

        WProv = Conv(WProv, VariantType.String, "UCASE")
        WProv = Mid(WProv, 1, 2)
        ' For a foreign country the province is folded into the town. "ITA" and "I T A" prefixes
        ' both count as Italy.
        If WStato <> "" And Mid(UCase(WStato), 1, 3) <> "ITA" And Mid(UCase(WStato), 1, 5) <> "I T A" Then
            If WProv <> "" Then
                WComune = WComune + " " + WProv
                WProv = ""
            End If
        End If

        WStato = Conv(WStato, VariantType.String, "UCASE")
        ' Italy variants clear Stato, so from here on an empty Stato means an Italian address.
        If Mid(UCase(WStato), 1, 3) = "ITA" Then WStato = ""
        If Mid(UCase(WStato), 1, 5) = "I T A" Then WStato = ""

        WStato = Mid(WStato, 1, 20)

        If WStato = "" Then
            ' Italian records missing a zip or province take them from RicercaComuneItaliano, but
            ' only when it returns a town name, and never overwrite values already present.
            If WProv = "" Or wzip = "" Then
                Dim Ris As Global_ComuniItaliani = RicercaComuneItaliano(WComune, 2, False)
                If Ris.NomeComune <> "" Then
                    If wzip = "" Then wzip = Ris.CodCAP
                    If WProv = "" Then WProv = Ris.Provincia
                End If
            End If
        End If

        ' Splits a combined phone field when no fax was given: in "02 1234 FAX 02 5678", i=8, so
        ' the fax becomes "02 5678" and the phone becomes "02 1234 ".
        i = InStr(UCase(Wtel), " FAX ")
        If i > 0 And Conv(Wfax, VariantType.String, "") = "" Then
            Wfax = Mid(Wtel, i + 5)
            Wtel = Mid(Wtel, 1, i)
        End If

        ' Phone values shorter than 5 characters are discarded as noise.
        If Wtel.Length < 5 Then
            Wtel = ""
        Else
            If WStato = "" Then
                If FromCSV Then
                    Select Case Mid(Wtel, 1, 1)
                        Case "1", "2", "4", "5", "6", "7", "8", "9"
                            ' OK
                        Case Else
                    End Select
                End If
            End If
        End If
        Wtel = Mid(Wtel, 1, 30)

        ' Fax values shorter than 5 characters are discarded as well.
        If Wfax.Length < 5 Then
            Wfax = ""
        Else
            If WStato = "" Then
                If FromCSV Then
                    Select Case Mid(Wfax, 1, 1)
                        Case "2", "4", "5", "6", "7", "8", "9"
                            ' Italian CSV fax numbers starting with 2 or 4–9 get a leading zero,
                            ' so "21234567" becomes "021234567". The 15-character cut happens
                            ' after this, so the prefix counts toward the length.
                            Wfax = "0" + Wfax
                        Case Else
                            ' Ok
                    End Select
                End If
            End If
        End If

        Wfax = Mid(Wfax, 1, 15)

        WPartitaIVA = UCase(WPartitaIVA)
        ' The VAT number is uppercased, then an "IT" prefix is dropped, then one leading space.
        If Mid(WPartitaIVA, 1, 2) = "IT" Then WPartitaIVA = Mid(WPartitaIVA, 3)
        If Mid(WPartitaIVA, 1, 1) = " " Then WPartitaIVA = Mid(WPartitaIVA, 2)
        ' Italian VAT numbers are left-padded with zeros to 11 characters, so "1234567" becomes
        ' "00001234567". Empty values stay empty, and longer values are unchanged.
        If WStato = "" Then
            Do
                If Len(WPartitaIVA) = 0 Then Exit Do
                If Len(WPartitaIVA) > 10 Then Exit Do
                WPartitaIVA = "0" + WPartitaIVA
            Loop
        End If
        WPartitaIVA = Mid(WPartitaIVA, 1, 15)

        WcodFis = UCase(WcodFis)
        ' The same "IT" prefix removal applies to the fiscal code, and a value starting with
        ' "NULL" is treated as empty.
        If Mid(WcodFis, 1, 2) = "IT" Then WcodFis = Mid(WcodFis, 3)
        If Mid(WcodFis, 1, 4) = "NULL" Then WcodFis = ""
        ' When the fiscal code is contained in the VAT number, the full VAT number becomes the
        ' key.
        If InStr(WPartitaIVA, WcodFis) > 0 Then WcodFis = WPartitaIVA
        ' The fallback order is fiscal code, then VAT number, then "?" followed by the name.
        ' Because of this, the lookup key is never empty.
        If Conv(WcodFis, VariantType.String, "") = "" Then WcodFis = WPartitaIVA
        If Conv(WcodFis, VariantType.String, "") = "" Then WcodFis = "?" + WRagsoc
        If Mid(WcodFis, 1, 1) = " " Then WcodFis = Mid(WcodFis, 2)
        ' Separators are stripped after the fallback, so "?ACME S.R.L." becomes "?ACMESRL".
        WcodFis = WcodFis.Replace(" ", "")
        WcodFis = WcodFis.Replace("'", "")
        WcodFis = WcodFis.Replace(".", "")
        WcodFis = WcodFis.Replace("-", "")

        ' For foreign records the key gets a two-letter country prefix, unless it already starts
        ' with that prefix. The Nazioni lookup is tried first.
        If WStato <> "" And Mid(UCase(WStato), 1, 3) <> "ITA" Then
            Dim oNazione As New Nazioni(WStato)
            If oNazione.Exist Then
                Dim sigla As String = Conv(oNazione.Sigla_Int2, VariantType.Empty, "")
                If Mid(UCase(sigla), 1, 2) <> Mid(UCase(WcodFis), 1, 2) Then
                    WcodFis = Mid(UCase(sigla), 1, 2) + WcodFis
                End If
            Else
                Dim siglaNaz As String = ""
                ' When Nazioni finds nothing, Italian and alternate country names are mapped to a
                ' fixed English name and code. Stato is rewritten too, so the stored country
                ' follows this table.
                Select Case UCase(WStato)
                    Case "CINA"
                        WStato = "CHINA" : siglaNaz = "CN"
                    Case "CROAZIA"
                        WStato = "CROATIA" : siglaNaz = "HR"
                    Case "DANIMARCA"
                        WStato = "DENMARK" : siglaNaz = "DK"
                    Case "FRANCIA"
                        WStato = "FRANCE" : siglaNaz = "FR"
                    Case "GERMANIA"
                        WStato = "GERMANY" : siglaNaz = "DE"
                    Case "GRECIA"
                        WStato = "GREECE" : siglaNaz = "EL"
                    Case "GIAPPONE"
                        WStato = "JAPAN" : siglaNaz = "JP"
                    Case "INGHILTERRA", "GRAN BRETAGNA", "SCOZIA", "GALLES"
                        WStato = "ENGLAND" : siglaNaz = "GB"
                    Case "IRLANDA"
                        WStato = "IRELAND" : siglaNaz = "IE"
                    Case "ISRAELE"
                        WStato = "ISRAEL" : siglaNaz = "IL"
                    Case "OLANDA", "PAESI BASSI", "HOLLAND"
                        WStato = "NETHERLAND" : siglaNaz = "NL"
                    Case "POLONIA"
                        WStato = "POLAND" : siglaNaz = "PL"
                    Case "PORTOGALLO"
                        WStato = "PORTUGAL" : siglaNaz = "PT"
                    Case "SAN MARINO", "REP. SAN MARINO"
                        WStato = "REP SAN MARINO" : siglaNaz = "SM"
                    Case "SPAGNA", "ESPANA"
                        WStato = "SPAIN" : siglaNaz = "ES"
                    Case "SVEZIA"
                        WStato = "SWEDEN" : siglaNaz = "SE"
                    Case "SVIZZERA", "SWISSE"
                        WStato = "SWITZERLAND" : siglaNaz = "CH"
                    Case "TURCHIA"
                        WStato = "TURKEY" : siglaNaz = "TR"
                    Case "STATI UNITI"
                        WStato = "USA" : siglaNaz = "US"
                End Select
                ' An unknown country uses the first two letters of its name, and only when the
                ' code starts with a digit. With Stato "AUSTRIA", "123" becomes "AU123", while
                ' "U123" is left as it is.
                If siglaNaz = "" Then
                    siglaNaz = Mid(UCase(WStato), 1, 2)
                    If Mid(WcodFis, 1, 1) >= "0" And Mid(WcodFis, 1, 1) <= "9" Then
                        WcodFis = Mid(UCase(siglaNaz), 1, 2) + WcodFis
                    End If
                Else
                    If Mid(UCase(siglaNaz), 1, 2) <> Mid(UCase(WcodFis), 1, 2) Then
                        WcodFis = Mid(UCase(siglaNaz), 1, 2) + WcodFis
                    End If
                End If
            End If
        End If
        ' The 16-character cut comes after prefixing, so a prefix can push trailing characters off
        ' the key.
        WcodFis = Mid(WcodFis, 1, 16)

        ' Fiscal codes beginning with these digit runs reject the record.
        If Mid(WcodFis, 1, 9) = "123456789" Then Return False
        If Mid(WcodFis, 1, 11) = "01010101010" Then Return False

        WEmail = WEmail.Replace(" @", "@")
        WEmail = WEmail.Replace(",", ";")
        WEmail = WEmail.Replace(" ;", ";")
        WEmail = WEmail.Replace("; ", ";")
        WEmail = WEmail.Replace(" ", ";")
        WEmail = WEmail.Replace(";;", ";")
        WEmail = MergeIndirizziEMail(WEmail, "", True)
        WEmail = Mid(WEmail, 1, 150)

        ' A referent starting with "???" is cleared, and common courtesy titles are removed from
        ' the text.
        If Mid(WReferente, 1, 3) = "???" Then WReferente = ""
        WReferente = WReferente.Replace("Sig.", "")
        WReferente = WReferente.Replace("SIG.", "")
        WReferente = WReferente.Replace("Sign.", "")
        WReferente = WReferente.Replace("Mr.", "")
        WReferente = Mid(WReferente, 1, 150)

        WWeb = Mid(WWeb, 1, 90)

        If Mid(WSkype, 1, 3) = "???" Then WSkype = ""
        WSkype = Mid(WSkype, 1, 90)

        WSedeLegale = Mid(WSedeLegale, 1, 150)

        ' An e-invoice code that is blank, "0000000" or "XXXXXXX" is stored as empty.
        If WCodIdFattEl = "" Or WCodIdFattEl = "0000000" Or UCase(WCodIdFattEl) = "XXXXXXX" Then
            WCodIdFattEl = ""
        End If

        Dim LLL As Boolean = False
        ' An Italian record with no VAT number and a real 16-character fiscal code (not a "?" key)
        ' gets sector "_PR", whatever sector was passed in.
        If Conv(WStato, VariantType.String, "") = "" And Conv(WPartitaIVA, VariantType.String, "") = "" And Len(WcodFis) = 16 Then
            If Mid(WcodFis, 1, 1) <> "?" Then WSettore = "_PR"
        End If

        ' LLL marks a sector derived from the name. SetSettoreEDescrAttFromRagSoc fills the
        ' module-level _Sett and _DescrAtt values that are read right after the call. DescrAtt is
        ' replaced only when both of them are non-empty.
        If WSettore = "" Or UCase(Conv(GetCodSettore3chr(WSettore), VariantType.String, "")) = "ALT" Then
            LLL = True
            WSettore = SetSettoreEDescrAttFromRagSoc(WRagsoc, WcodFis, False)
            WSettore = Conv(GetCodSettore3chr(WSettore), VariantType.String, "")
            If Conv(SetSettoreEDescrAttFromRagSoc_Sett, VariantType.String, "") <> "" And Conv(SetSettoreEDescrAttFromRagSoc_DescrAtt, VariantType.String, "") <> "" Then
                WDescrAtt = SetSettoreEDescrAttFromRagSoc_DescrAtt
            End If
        End If

        ' The sector is kept as three uppercase characters, and MEC is stored as MET.
        WSettore = Mid(UCase(WSettore), 1, 3)
        If WSettore = "MEC" Then WSettore = "MET"

        WNote = Mid(WNote, 1, 250)

        WDescrAtt = Mid(WDescrAtt, 1, 150)

        Dim MMM As Boolean = False
        ' MMM marks a size derived from the name. Only the first character of the size is kept.
        If WDimensioni = "" Then
            MMM = True
            WDimensioni = SetDimensioniFromRagSoc(WRagsoc, WcodFis)
        End If
        WDimensioni = Mid(WDimensioni, 1, 1)


        WFonte = UCase(Mid(WFonte, 1, 5))
        ' Dates with a year before 2004 are replaced with the current time.
        If WData.Year < 2004 Then WData = Now

        ' ------ GESTIONE INSERIMENTO ------
        ' -----------------------------------------
        Dim rdb As DBReader

        ' The existing row is looked up by the fully cleaned fiscal code, so every normalization
        ' above affects which row matches.
        sSQL = "Select RagSoc,Settore,Dimensioni,Email,NoteAz,Fonte,DataModif" + " FROM CRM_COMMERCIALE" + " WHERE codFis = " + CSQL(WcodFis, ConvSQL.Stringa, False)
        rdb = New DBReader(Nothing, jDB, sSQL, False, Nothing, True)

        If rdb.Read Then
            Dim FaccioUpdate As Boolean = True
            Dim WEmailOld As String = Conv(rdb.FieldValue("Email").ToString(), VariantType.String, "")

            Dim WDataModifOld As String = Conv(rdb.FieldValue("DataModif").ToString(), VariantType.String, "")
            Dim XXFonte As String = Conv(rdb.FieldValue("Fonte").ToString(), VariantType.String, "")
            ' Rows whose stored Fonte is UGA, UGN or GZZZZ skip the general update. The only
            ' exception is a blank stored email, which can re-enable it below.
            If XXFonte = "UGA" Then FaccioUpdate = False
            If XXFonte = "UGN" Then FaccioUpdate = False
            If XXFonte = "GZZZZ" Then FaccioUpdate = False

            ' GZ rows get only a limited update: merged email, address, phone, NoteAz when it is
            ' empty, and the dates. The general update is always switched off for them, and
            ' nothing at all is written when the new email is empty.
            If XXFonte = "GZ" Then
                If WEmail <> "" Then
                    ' When the new email already appears in the stored list, the stored list is
                    ' written back unchanged. Otherwise the two lists are merged.
                    If InStr(WEmailOld, WEmail) = 0 Then
                        WEmail = MergeIndirizziEMail(WEmail, WEmailOld, True)
                        WEmail = Mid(WEmail, 1, 150)
                    Else
                        WEmail = WEmailOld
                    End If
                    Dim sSQL2 As String = "UPDATE CRM_COMMERCIALE SET Email = " + CSQL(WEmail, ConvSQL.Stringa, False)
                    If WIndi <> "" Then sSQL2 = sSQL2 + ",  Indi = " + CSQL(WIndi, ConvSQL.Stringa, False)
                    If wzip <> "" Then sSQL2 = sSQL2 + ",  zip = " + CSQL(wzip, ConvSQL.Stringa, False)
                    If WComune <> "" Then sSQL2 = sSQL2 + ",  Comune = " + CSQL(WComune, ConvSQL.Stringa, False)
                    If WProv <> "" Then sSQL2 = sSQL2 + ",  Prov = " + CSQL(WProv, ConvSQL.Stringa, False)
                    If Wtel <> "" Then sSQL2 = sSQL2 + ",  Tel = " + CSQL(Wtel, ConvSQL.Stringa, False)
                    Dim XXXNoteAz As String = Conv(rdb.FieldValue("NoteAz").ToString(), VariantType.String, "")
                    If XXXNoteAz = "" Then
                        WNote = ">" + WFonte
                        sSQL2 = sSQL2 + ",  NoteAz = " + CSQL(WNote, ConvSQL.Stringa, False)
                    End If
                    Dim XXData As String = Conv(WDataModifOld, VariantType.String, "")
                    ' DataModif is a history of date stamps. The stamp S for WData is prepended as
                    ' "S-" to the stored text unless that text already starts with S, and the
                    ' result is cut to 90 characters.
                    If ConvD_AAMMGG(WData.Date) <> Mid(XXData, 1, 6) Or XXData = "" Then XXData = Mid(ConvD_AAMMGG(WData.Date) + "-" + XXData, 1, 90)
                    sSQL2 = sSQL2 + ",  DataModif = " + CSQL(XXData, ConvSQL.Stringa, False)
                    sSQL2 = sSQL2 + ",  DataIns = " + CSQL(WData.Date, ConvSQL.Data, False)
                    sSQL2 = sSQL2 + " WHERE  codFis = " + CSQL(WcodFis, ConvSQL.Stringa, False)
                    Dim JJJ As Long = 0
                    ' A non-zero ExecuteSQL result is treated as a failure. It is only reported,
                    ' and the function still returns True.
                    JJJ = ExecuteSQL(sSQL2, Nothing, "", jDB, False, False, 0, -1, False, Nothing, "", True, False)
                    If JJJ <> 0 Then Messaggio("Saltato update " + WRagsoc, "", True, False, False)
                End If
                FaccioUpdate = False
            End If

            ' When sector or size were derived from the name, the stored values replace them.
            If LLL Then WSettore = Conv(rdb.FieldValue("Settore").ToString(), VariantType.String, "")
            If MMM Then WDimensioni = Conv(rdb.FieldValue("Dimensioni").ToString(), VariantType.String, "")
            ' For GSDGS and GFDF rows, a new email that is a PEC address and is not already stored
            ' is moved into WPEC, prepended unless already there, and dropped from the email list.
            If XXFonte = "GSDGS" Or XXFonte = "GFDF" Then
                If InStr(UCase(WEmailOld), UCase(WEmail)) = 0 And ControllaEmail_IsPEC(WEmail) Then
                    If InStr(WPEC, WEmail) = 0 Then WPEC = WEmail + " " + WPEC
                    WEmail = ""
                End If
            End If

            ' A blocked row is still updated when it has no stored email and a new one is
            ' available.
            If FaccioUpdate = False Then
                If InStr(UCase(WEmailOld), UCase(WEmail)) = 0 Then
                    If WEmailOld = "" And WEmail <> "" Then
                        FaccioUpdate = True
                    End If
                End If
            End If
            ' The update writes the union of the new and stored email lists, cut to 150
            ' characters.
            WEmail = MergeIndirizziEMail(WEmail, WEmailOld, True)
            WEmail = Mid(WEmail, 1, 150)

            ' -------------------
            If FaccioUpdate Then
                ' Ragsoc, Stato, Fonte, DataModif and DataIns are always written. Every other
                ' column is written only when non-empty, so blank input never erases stored data.
                ' Stato is the exception and can be overwritten with an empty value.
                Dim sSQL01 As String = "UPDATE CRM_COMMERCIALE Set Ragsoc = " + CSQL(WRagsoc, ConvSQL.Stringa, False)
                If WIndi <> "" Then sSQL01 = sSQL01 + ",  Indi = " + CSQL(WIndi, ConvSQL.Stringa, False)
                If wzip <> "" Then sSQL01 = sSQL01 + ",  zip = " + CSQL(wzip, ConvSQL.Stringa, False)
                If WComune <> "" Then sSQL01 = sSQL01 + ",  Comune = " + CSQL(WComune, ConvSQL.Stringa, False)
                If WProv <> "" Then sSQL01 = sSQL01 + ",  Prov = " + CSQL(WProv, ConvSQL.Stringa, False)
                sSQL01 = sSQL01 + ",  Stato = " + CSQL(WStato, ConvSQL.Stringa, False)
                If Wtel <> "" Then sSQL01 = sSQL01 + ",  Tel = " + CSQL(Wtel, ConvSQL.Stringa, False)
                If Wfax <> "" Then sSQL01 = sSQL01 + ",  Fax = " + CSQL(Wfax, ConvSQL.Stringa, False)
                If WPartitaIVA <> "" Then sSQL01 = sSQL01 + ",  PartitaIVA = " + CSQL(WPartitaIVA, ConvSQL.Stringa, False)
                If WEmail <> "" Then sSQL01 = sSQL01 + ",  Email = " + CSQL(WEmail, ConvSQL.Stringa, False)
                If WReferente <> "" Then sSQL01 = sSQL01 + ",  Referente = " + CSQL(WReferente, ConvSQL.Stringa, False)
                If WSkype <> "" Then sSQL01 = sSQL01 + ",  Skype = " + CSQL(WSkype, ConvSQL.Stringa, False)
                If WWeb <> "" Then sSQL01 = sSQL01 + ",  Web = " + CSQL(WWeb, ConvSQL.Stringa, False)
                If WSedeLegale <> "" Then sSQL01 = sSQL01 + ",  SedeLegale = " + CSQL(WSedeLegale, ConvSQL.Stringa, False)

                ' When no note was supplied and NoteAz is empty, the note records the previous
                ' source: stored "ABC" with incoming "XYZ" gives ">ABC ".
                If Conv(WNote, VariantType.String, "") = "" Then
                    Dim XXXNoteAz As String = Conv(rdb.FieldValue("NoteAz").ToString(), VariantType.String, "")
                    Dim XXFonteRec As String = Conv(rdb.FieldValue("Fonte").ToString(), VariantType.String, "")
                    If XXXNoteAz = "" Then
                        If XXFonteRec <> WFonte Then WNote = ">" + XXFonteRec + " " + WNote
                    End If
                End If
                If WNote <> "" Then sSQL01 = sSQL01 + ",  NoteAz = " + CSQL(WNote, ConvSQL.Stringa, False)
                If WPEC <> "" Then sSQL01 = sSQL01 + ",  PEC = " + CSQL(WPEC, ConvSQL.Stringa, False)
                If WCodIdFattEl <> "" Then sSQL01 = sSQL01 + ",  CodIDFattEl = " + CSQL(WCodIdFattEl, ConvSQL.Stringa, False)
                sSQL01 = sSQL01 + ",  Fonte = " + CSQL(WFonte, ConvSQL.Stringa, False)

                Dim XXData As String = Conv(WDataModifOld, VariantType.String, "")
                If ConvD_AAMMGG(WData.Date) <> Mid(XXData, 1, 6) Or XXData = "" Then XXData = Mid(ConvD_AAMMGG(WData.Date) + "-" + XXData, 1, 90)
                sSQL01 = sSQL01 + ",  DataModif = " + CSQL(XXData, ConvSQL.Stringa, False)
                sSQL01 = sSQL01 + ",  DataIns = " + CSQL(WData.Date, ConvSQL.Data, False)
                sSQL01 = sSQL01 + " WHERE  codFis = " + CSQL(WcodFis, ConvSQL.Stringa, False)
                Dim JJJ As Long = 0
                JJJ = ExecuteSQL(sSQL01, Nothing, "", jDB, False, False, 0, -1, False, Nothing, "", True, False)
                If JJJ <> 0 Then Messaggio("Saltato update " + WRagsoc, "", True, False, False)
            End If

        Else
            Dim RagSoc As String = Conv(rdb.FieldValue("RagSoc"), VariantType.String, "")
            ' The new row gets every cleaned field plus fixed defaults: an empty Blob,
            ' NegaConsenso False, Priority 3 and an empty DataModif, with DataIns set to the WData
            ' date.
            Dim sSQL02 As String = "INSERT INTO CRM_COMMERCIALE " + "(Ragsoc,Indi,zip,Comune,Prov,Stato,Tel,Fax,PartitaIVA,CodFis,Email,Referente,Skype,Web,SedeLegale,NoteAz,Settore,DescrAtt,Dimensioni,Fonte,PEC,CodIDFattEl,Blob,NegaConsenso,Priority,DataModif,DataIns)" + " VALUES ("
            sSQL02 = sSQL02 + ConvertSQL(WRagsoc, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WIndi, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(wzip, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WComune, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WProv, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WStato, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(Wtel, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(Wfax, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WPartitaIVA, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WcodFis, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WEmail, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WReferente, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WSkype, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WWeb, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WSedeLegale, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WNote, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WSettore, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WDescrAtt, "System.String", False) + ", "

            sSQL02 = sSQL02 + ConvertSQL(WDimensioni, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WFonte, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WPEC, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WCodIdFattEl, "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL("", "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(False, "System.Boolean", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(3, "System.Integer", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL("", "System.String", False) + ", "
            sSQL02 = sSQL02 + ConvertSQL(WData.Date, "System.DateTime", False) + ") "
            Dim JJJ As Long = 0
            JJJ = ExecuteSQL(sSQL02, Nothing, "", jDB, False, False, 0, -1, False, Nothing, "", True, False)
            ' An insert failure is shown with a translated message and the company name, and the
            ' function still returns True.
            If JJJ <> 0 Then Messaggio(Traduci("Inserimento Non riuscito", GlobalLanguage.Corrente, True, True, False) + " : " + WRagsoc, "", True, False, False)
        End If
        ' The reader opened for the lookup is closed on both the update and the insert paths
        ' before returning.
        rdb.Close()
        rdb = Nothing
        Return True
    End Function


End Module
