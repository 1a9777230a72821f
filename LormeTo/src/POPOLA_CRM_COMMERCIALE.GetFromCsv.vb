' Turns ';'-separated text files into CRM contact records, one line at a time. One routine reads a
' key from each line, looks it up in CRM_COMMERCIALE over a single shared connection, and saves
' the matching row as a new Anag. The other four routines each read their own fixed column layout
' and pass the values by position to ELAZI_InsertRec. Before reading the file, each of those four
' copies ELAZI_DB over a fixed target file and sets the global COMPANY_SETTORE. Within a file, a
' failing line is reported through Messaggio and the loop moves on; a failure to read the file is
' reported once. Column access in the newest routine goes through a helper that turns column
' number 0 into an empty value.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports ClsB_Base.IO

Partial Public Module POPOLA_CRM_COMMERCIALE

    ''' <summary>
    ''' For each line, the first column is the key matched against codFis in CRM_COMMERCIALE, and
    ''' only a matching row produces a saved Anag. There is no Try here, so any exception from the
    ''' query or from Salva stops the loop and reaches the caller. Lines after the failing one are
    ''' not processed.
    ''' </summary>
    Public Sub POPOLA_DB_FromPIVA_GetCRM_COMMERCIALE(ByVal MyFile As String)

        ' A single connection is opened before the loop and shared by every DBReader created
        ' inside it. It is closed only after the last line has been processed.
        Dim connGA As Object = ApriConnection(ELAZI_CS())
        Dim Riga As String = ""
        ' The whole file is read into memory first; each array element is then treated as one
        ' line.
        Dim AR() As String = IOReadTextFile(MyFile, False)
        For Each Riga In AR

            ' An empty or blank line still yields a key, possibly empty, and its query still runs.
            ' Nothing checks the key before the lookup.
            Dim MyAlias As String = Conv(CampoMemoRigaColonna(Riga, 1, 1, ";"), VariantType.String)


            Dim MySQL As String
            ' The key goes through CSQL before it is concatenated into the query text.
            MySQL = "Select * FROM CRM_COMMERCIALE WHERE codFis = " & CSQL(MyAlias)


            Dim rec As New DBReader(Nothing, connGA, MySQL)

            ' Only the first row returned is used. Further rows with the same codFis are ignored,
            ' and a line with no match saves nothing.
            If rec.Read Then

                Dim AziendaTrovata As New Anag

                ' Column names do not match the Anag field names one for one: comune goes to Com,
                ' Stato to Naz and Tel to Telefono. A maintainer renaming either side must keep
                ' these pairs aligned.
                AziendaTrovata.DatiAnag.RagSoc = Conv(rec.FieldValue("RagSoc").ToString, VariantType.String)
                AziendaTrovata.DatiAnag.Indi = Conv(rec.FieldValue("Indi").ToString, VariantType.String)
                AziendaTrovata.DatiAnag.Zip = Conv(rec.FieldValue("zip").ToString, VariantType.String)
                AziendaTrovata.DatiAnag.Com = Conv(rec.FieldValue("comune").ToString, VariantType.String)

                AziendaTrovata.DatiAnag.Prov = Conv(rec.FieldValue("Prov").ToString, VariantType.String)
                AziendaTrovata.DatiAnag.Naz = Conv(rec.FieldValue("Stato").ToString, VariantType.String)
                AziendaTrovata.DatiAnag.Telefono = Conv(rec.FieldValue("Tel").ToString, VariantType.String)

                AziendaTrovata.PartitaIva = Conv(rec.FieldValue("PartitaIva").ToString, VariantType.String)
                AziendaTrovata.CodFiscale = Conv(rec.FieldValue("CodFis").ToString, VariantType.String)

                ' The record is saved straight away, once per matched line.
                AziendaTrovata.Salva(True)
            End If
            ' The reader is closed on every pass, matched or not, so only one reader is ever open
            ' on the shared connection.
            rec.Close()
            rec = Nothing

        Next
        connGA.Close()

    End Sub
    ''' <summary>
    ''' Column layout: 3 is NOME and gates the row, 5 is app, 7 is cognome, 6 is the address, 8 is
    ''' the company name, 4 is the e-mail, 2 is COGNOME_PLUS_NOME, 1 is USERNAME and 9 is the
    ''' category. Every other value passed to the insert is a constant or left empty.
    ''' </summary>
    Public Sub old_POPOLA_CRM_COMMERCIALE_GetFromCsv(ByVal MyFile As String)

        'old the best; file sorgente:R_DEMO_BANDA_LARGA.csv
        'file aggiornati
        '##################
        '##################
        '##################
        IOFileCopy(POPOLA_CRM_COMMERCIALE.ELAZI_DB, "C:\_DA FARE\ELENCO_IMPRESE.mdb", True)
        '##################
        '##################
        '##################
        Try
            Dim NOME As String = ""
            Dim CAMPO_APPO As String = ""
            Dim Riga As String = ""
            Dim AR() As String = IOReadTextFile(MyFile, False)
            For Each Riga In AR

                NOME = ""

                Try


                    ' A line whose third column is empty is skipped entirely, with no message.
                    NOME = Conv(CampoMemoRigaColonna(Riga, 1, 3, ";"), VariantType.String)

                    If NOME <> "" Then

                        Dim app As String = Conv(CampoMemoRigaColonna(Riga, 1, 5, ";"), VariantType.String)

                        Dim cognome As String = Conv(CampoMemoRigaColonna(Riga, 1, 7, ";"), VariantType.String)
                        Dim INDIRIZZO As String = Conv(CampoMemoRigaColonna(Riga, 1, 6, ";"), VariantType.String)
                        Dim RAGIONE_SOCIALE As String = Conv(CampoMemoRigaColonna(Riga, 1, 8, ";"), VariantType.String)

                        Dim CODICE_FISCALE As String = ""
                        Dim CSHEET As String = ""
                        Dim PROV As String = ""
                        Dim EMAIL As String = Conv(CampoMemoRigaColonna(Riga, 1, 4, ";"), VariantType.String)
                        ' An address rejected by ControllaEmail is blanked here. The same blanked
                        ' value is then also used as CELL.
                        If ControllaEmail(EMAIL) = False Then EMAIL = ""

                        Dim CELL As String = EMAIL

                        Dim NOTE As String = ""
                        Dim CITTA As String = ""

                        Dim TITOLO As String = ""
                        If TITOLO <> "" Then CITTA = CITTA + " " + TITOLO


                        Dim QUOTA_MULTICAST As String = ""
                        Dim COGNOME_PLUS_NOME As String = Conv(CampoMemoRigaColonna(Riga, 1, 2, ";"), VariantType.String)
                        Dim USERNAME As String = Conv(CampoMemoRigaColonna(Riga, 1, 1, ";"), VariantType.String)

                        Dim DATA_INSTALL As String = ""
                        If Conv(Conv(CampoMemoRigaColonna(Riga, 1, 19, ";"), VariantType.String), VariantType.Empty) <> "" Then
                        End If
                        Dim SETTORE As String = "EDI"

                        ' The global is set to "EDI" before the category remapping below. For
                        ' "IMPIANTI ELETTRICI" the local SETTORE becomes "IMP" and MERCEOLOGIA
                        ' becomes "ELETTRICI", while the global stays "EDI".
                        COMPANY_SETTORE = SETTORE
                        Dim MERCEOLOGIA As String = Conv(CampoMemoRigaColonna(Riga, 1, 9, ";"), VariantType.String)
                        Dim MERCEOLOGIA_ESCLUSIVA As String = ""
                        Dim TIPO_ATT As String = ""
                        Dim REP As String = "GZ"
                        Dim DataDiOggiMeno7 As Date
                        ' The date is three days before today, with the time part dropped.
                        DataDiOggiMeno7 = Now.AddDays(-3).Date

                        ' Only these two exact strings are remapped. Any other category value
                        ' keeps SETTORE "EDI" and is passed through unchanged.
                        If MERCEOLOGIA = "IMPIANTI ELETTRICI" Then
                            SETTORE = "IMP"
                            MERCEOLOGIA = "ELETTRICI"
                        End If
                        If MERCEOLOGIA = "IMPIANTI ANTINCENDIO" Then
                            SETTORE = "IMP"
                            MERCEOLOGIA = "ANTINCENDIO"
                        End If

                        ' Arguments are positional, and this routine's order differs from the
                        ' other three callers. Moving one value therefore changes which stored
                        ' field it lands in.
                        ELAZI_InsertRec(NOME,
app,
cognome,
INDIRIZZO,
RAGIONE_SOCIALE,
CODICE_FISCALE,
CSHEET,
PROV,
COGNOME_PLUS_NOME,
USERNAME,
EMAIL,
CITTA,
QUOTA_MULTICAST,
NOTE,
DATA_INSTALL,
SETTORE,
MERCEOLOGIA,
MERCEOLOGIA_ESCLUSIVA,
TIPO_ATT, REP, DataDiOggiMeno7, CELL, "", True)

                    End If

                Catch ex As Exception
                    ' The message names the row by NOME. If the exception came before column 3 was
                    ' read, NOME is still empty from the reset at the top of the loop.
                    Messaggio("Errore su" + NOME)
                End Try


            Next

        Catch EX As Exception
            Messaggio("Errore su " + MyFile + ": " + EX.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Layout: 2 and 3 form NOME, 4 and 5 form cognome_plus_nome, then 6 to 13 are address, CAP,
    ''' city, province, country, fax, e-mail and phone. 14 and 15 form USERNAME, 16 is the tax code
    ''' and 17 the VAT number. Rows are dated one day back and given fixed category and REP values.
    ''' </summary>
    Public Sub POPOLA_CRM_COMMERCIALE_GetFromCsv_ExportFromGN6(ByVal MyFile As String)

        'file sorgente: ELENCO_CLIENTI.csv
        '##################
        '##################
        '##################
        IOFileCopy(POPOLA_CRM_COMMERCIALE.ELAZI_DB, "C:\_DA FARE\ELENCO_IMPRESE.mdb", True)
        '##################
        '##################
        '##################
        Try
            Dim NOME As String = ""
            Dim CAMPO_APPO As String = ""
            Dim Riga As String = ""
            Dim AR() As String = IOReadTextFile(MyFile, False)
            For Each Riga In AR

                NOME = ""

                Try


                    NOME = Conv(CampoMemoRigaColonna(Riga, 1, 2, ";"), VariantType.String)

                    If NOME <> "" Then

                        Dim app As String = Conv(CampoMemoRigaColonna(Riga, 1, 3, ";"), VariantType.String)
                        ' The second column is appended after a space only when present. For
                        ' example, "ALFA" and "SRL" give "ALFA SRL", while "ALFA" with an empty
                        ' column 3 stays "ALFA".
                        If app <> "" Then NOME = NOME + " " + app


                        Dim cognome_plus_nome As String = Conv(CampoMemoRigaColonna(Riga, 1, 4, ";"), VariantType.String)
                        Dim cognome As String = Conv(CampoMemoRigaColonna(Riga, 1, 5, ";"), VariantType.String)
                        ' Same joining rule as NOME: column 5 is appended after a space only when
                        ' it is not empty.
                        If cognome <> "" Then cognome_plus_nome = cognome_plus_nome + " " + cognome
                        Dim INDIRIZZO As String = Conv(CampoMemoRigaColonna(Riga, 1, 6, ";"), VariantType.String)
                        Dim CAP As String = Conv(CampoMemoRigaColonna(Riga, 1, 7, ";"), VariantType.String)
                        Dim CITTA As String = Conv(CampoMemoRigaColonna(Riga, 1, 8, ";"), VariantType.String)
                        Dim PROV As String = Conv(CampoMemoRigaColonna(Riga, 1, 9, ";"), VariantType.String)
                        Dim NAZ As String = Conv(CampoMemoRigaColonna(Riga, 1, 10, ";"), VariantType.String)
                        Dim FAX As String = Conv(CampoMemoRigaColonna(Riga, 1, 11, ";"), VariantType.String)
                        Dim EMAIL As String = Conv(CampoMemoRigaColonna(Riga, 1, 12, ";"), VariantType.String)
                        ' An invalid address is blanked rather than rejecting the row, so the
                        ' contact is still inserted without an e-mail.
                        If ControllaEmail(EMAIL) = False Then EMAIL = ""

                        Dim EMAIL_PEC As String = ""
                        If ControllaEmail(EMAIL_PEC) = False Then EMAIL_PEC = ""

                        Dim TEL As String = Conv(CampoMemoRigaColonna(Riga, 1, 13, ";"), VariantType.String)
                        Dim USERNAME As String = Conv(CampoMemoRigaColonna(Riga, 1, 14, ";"), VariantType.String)
                        Dim PRODOTTO As String = Conv(CampoMemoRigaColonna(Riga, 1, 15, ";"), VariantType.String)
                        ' The product is appended with no separator. For example, "U01" and "X"
                        ' give "U01X".
                        If PRODOTTO <> "" Then USERNAME = USERNAME + PRODOTTO

                        Dim CODICE_FISCALE As String = Conv(CampoMemoRigaColonna(Riga, 1, 16, ";"), VariantType.String)
                        Dim PARTITA_IVA As String = Conv(CampoMemoRigaColonna(Riga, 1, 17, ";"), VariantType.String)
                        Dim RAGSOC As String = Conv(CampoMemoRigaColonna(Riga, 1, 17, ";"), VariantType.String)
                        If RAGSOC = "" Then RAGSOC = PARTITA_IVA


                        Dim DATA_INSTALL As String = ""
                        If Conv(Conv(CampoMemoRigaColonna(Riga, 1, 19, ";"), VariantType.String), VariantType.Empty) <> "" Then
                        End If
                        Dim NOTE As String = CAMPO_APPO

                        ' Only the global is set here; the sector is not among the values passed
                        ' to the insert. Category and REP are fixed for every row of the file.
                        COMPANY_SETTORE = "STT"
                        Dim MERCEOLOGIA As String = "GEOMETRA"
                        Dim MERCEOLOGIA_ESCLUSIVA As String = ""
                        Dim TIPO_ATT As String = ""
                        Dim REP As String = "GTSSE"
                        Dim DataDiOggiMeno7 As Date
                        ' Yesterday's date without its time part, the same for every row.
                        DataDiOggiMeno7 = Now.AddDays(-1).Date


                        ' The positional order here is specific to this routine. CAP, CITTA, PROV
                        ' and NAZ sit where the older routine passes other fields.
                        ELAZI_InsertRec(NOME,
                                        cognome_plus_nome,
                                        INDIRIZZO,
                                        CAP,
                                        CITTA,
                                        PROV,
                                        NAZ,
                                        FAX,
                                        PARTITA_IVA,
                                        RAGSOC,
                                        EMAIL,
                                        USERNAME,
                                        CODICE_FISCALE,
                                        TEL, DATA_INSTALL, NOTE,
                                        MERCEOLOGIA, MERCEOLOGIA_ESCLUSIVA, TIPO_ATT, REP, DataDiOggiMeno7, EMAIL_PEC, "", True)

                    End If

                Catch ex As Exception
                    Messaggio("Errore su " + NOME)
                End Try


            Next

        Catch EX As Exception
            Messaggio("Errore su " + MyFile + ": " + EX.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A row is imported only when column 2 contains "&lt;SIX&gt;", column 7 is not empty and
    ''' column 4 is not empty. For example, a row with "&lt;SIX&gt;" in column 2 but an empty column
    ''' 7 is skipped.
    ''' </summary>
    Public Sub POPOLA_CRM_COMMERCIALE_GetFromCsv_UserSixNet(ByVal MyFile As String)

        'file sorgente: ELENCO_CLIENTI.csv
        '##################
        '##################
        '##################
        IOFileCopy(POPOLA_CRM_COMMERCIALE.ELAZI_DB, "C:\_DA FARE\ELENCO_IMPRESE.mdb", True)
        '##################
        '##################
        '##################
        Try
            Dim NOME As String = ""
            Dim CAMPO_APPO As String = ""
            Dim Riga As String = ""
            Dim AR() As String = IOReadTextFile(MyFile, False)
            For Each Riga In AR

                NOME = ""

                Try


                    ' NOME and the two filter columns are read before the gate below decides
                    ' whether the row is used.
                    NOME = Conv(CampoMemoRigaColonna(Riga, 1, 4, ";"), VariantType.String)
                    Dim COGFOATT As String = Conv(CampoMemoRigaColonna(Riga, 1, 2, ";"), VariantType.String)

                    Dim EscludiColOK As Boolean = True

                    ' InStr returns 0 when the marker is absent, which fails the filter. The
                    ' marker may appear anywhere in the column, so "ABC <SIX>" passes.
                    If InStr(COGFOATT, "<SIX>") = 0 Then EscludiColOK = False

                    Dim IDENT As String = Conv(CampoMemoRigaColonna(Riga, 1, 7, ";"), VariantType.String)

                    ' Column 7 must be present because it is passed as IDENT in the fourth
                    ' argument of the insert.
                    If IDENT = "" Then EscludiColOK = False

                    ' Clearing NOME reuses the single NOME check below to skip filtered rows. As a
                    ' result, an exception later in such a row could never happen, since no
                    ' further columns are read.
                    If EscludiColOK = False Then NOME = ""

                    If NOME <> "" Then

                        Dim cognome_plus_nome As String = Conv(CampoMemoRigaColonna(Riga, 1, 5, ";"), VariantType.String)
                        Dim INDIRIZZO As String = Conv(CampoMemoRigaColonna(Riga, 1, 6, ";"), VariantType.String)
                        Dim CAP As String = Conv(CampoMemoRigaColonna(Riga, 1, 8, ";"), VariantType.String)
                        Dim CITTA As String = Conv(CampoMemoRigaColonna(Riga, 1, 9, ";"), VariantType.String)
                        Dim PROV As String = Conv(CampoMemoRigaColonna(Riga, 1, 10, ";"), VariantType.String)
                        Dim NAZ As String = ""
                        Dim EMAIL As String = Conv(CampoMemoRigaColonna(Riga, 1, 11, ";"), VariantType.String)
                        ' Both the ordinary and the PEC address go through ControllaEmail
                        ' separately. Either one can be blanked without affecting the other.
                        If ControllaEmail(EMAIL) = False Then EMAIL = ""

                        ' The PEC address comes from column 12 here, whereas the previous routine
                        ' leaves it empty.
                        Dim EMAIL_PEC As String = Conv(CampoMemoRigaColonna(Riga, 1, 12, ";"), VariantType.String)
                        If ControllaEmail(EMAIL_PEC) = False Then EMAIL_PEC = ""

                        Dim TEL As String = ""

                        Dim PRODOTTO As String = ""
                        Dim USERNAME As String = ""
                        PRODOTTO = ""
                        If PRODOTTO <> "" Then USERNAME = USERNAME + PRODOTTO

                        Dim PARTITA_IVA As String = ""
                        Dim CODICE_FISCALE As String = Conv(CampoMemoRigaColonna(Riga, 1, 13, ";"), VariantType.String)
                        Dim RAGSOC As String = Conv(CampoMemoRigaColonna(Riga, 1, 14, ";"), VariantType.String)

                        ' When column 14 is empty, the company name falls back to the tax code
                        ' from column 13.
                        If RAGSOC = "" Then RAGSOC = CODICE_FISCALE

                        Dim CELL As String = ""
                        Dim NOTE As String = CAMPO_APPO
                        ' The global sector is set to "SER" for each accepted row. Category is
                        ' fixed to "CONSULENZA" for the whole file.
                        COMPANY_SETTORE = "SER"
                        Dim MERCEOLOGIA As String = "CONSULENZA"
                        Dim MERCEOLOGIA_ESCLUSIVA As String = ""
                        Dim TIPO_ATT As String = ""

                        ' REP is "S" plus column 1, with every space removed, then cut to five
                        ' characters. For example, "12 345" gives "S12 345", then "S12345", then
                        ' "S1234". A shorter result is kept as is.
                        Dim REP As String = "S" + Conv(CampoMemoRigaColonna(Riga, 1, 1, ";"), VariantType.String)
                        REP = REP.Replace(" ", "")
                        REP = Left(REP, 5)

                        Dim DataDiOggiMeno7 As Date
                        ' One day before today, without its time part.
                        DataDiOggiMeno7 = Now.AddDays(-1).Date


                        ' IDENT is passed in the fourth position, so this call shifts CAP and
                        ' every later address field by one place compared with the export routine.
                        ELAZI_InsertRec(NOME,
                                        cognome_plus_nome,
                                        INDIRIZZO,
                                        IDENT,
                                        CAP,
                                        CITTA,
                                        PROV,
                                        NAZ,
                                        CODICE_FISCALE,
                                        RAGSOC,
                                        EMAIL,
                                        USERNAME,
                                        PARTITA_IVA,
                                        TEL,
                                        CELL,
                                        NOTE,
                                        MERCEOLOGIA, MERCEOLOGIA_ESCLUSIVA, TIPO_ATT, REP, DataDiOggiMeno7, EMAIL_PEC, "", True)

                    End If

                Catch ex As Exception
                    ' The row is reported by NOME and the loop continues with the next line.
                    Messaggio("Errore su " + NOME)
                End Try


            Next

        Catch EX As Exception
            ' Only errors outside the per-row Try end up here, such as failing to read the file.
            ' Rows already inserted stay inserted.
            Messaggio("Errore su " + MyFile + ": " + EX.Message)
        End Try

    End Sub
    ''' <summary>
    ''' The copy from ELAZI_DB runs outside the Try, so a failure there reaches the caller and no
    ''' row is imported. After that, a failing row is reported through Messaggio with its NOME and
    ''' the loop goes on. A failure in reading the file ends the import and is reported through Messaggio.
    ''' </summary>
    Public Sub POPOLA_CRM_COMMERCIALE_GetFromCsv(ByVal MyFile As String)
        'file sorgente R_DEMO_BANDA_LARGA.csv
        '##################
        '##################
        '##################
        IOFileCopy(POPOLA_CRM_COMMERCIALE.ELAZI_DB, "C:\_DA FARE\ELENCO_IMPRESE.mdb", True)
        '##################
        '##################
        '##################


        Dim SETTORE As String = "SER"
        ' SETTORE and MERCEOLOGIA are defaults, replaced per row only when their matching column
        ' number below is above 0.
        Dim MERCEOLOGIA As String = "CONSULENZA"

        ' Each Colonna_ value is a 1-based column number, and 0 means the field is not read and
        ' comes back empty. As set, only NOME and EMAIL are read, and both come from column 1. A
        ' line whose first field is an e-mail therefore gives the same text for both.
        Dim Colonna_COMPANY_SETTORE As Integer = 0
        Dim Colonna_MERCEOLOGIA_ESCLUSIVA As Integer = 0

        Dim Colonna_NOME As Integer = 1
        Dim Colonna_COGNOME_PLUS_NOME As Integer = 0

        Dim Colonna_INDIRIZZO As Integer = 0
        Dim Colonna_CAP As Integer = 0
        Dim Colonna_CITTA As Integer = 0
        Dim Colonna_PROV As Integer = 0
        Dim Colonna_NAZ As Integer = 0

        Dim Colonna_CELLULARE As Integer = 0

        Dim Colonna_EMAIL As Integer = 1
        Dim Colonna_EMAIL_PEC As Integer = 0

        Dim Colonna_FAX As Integer = 0
        Dim Colonna_TEL As Integer = 0

        Dim Colonna_REP As Integer = 0

        Dim Colonna_CODICE_FISCALE As Integer = 0
        Dim Colonna_PARTITA_IVA As Integer = 0
        Dim Colonna_RAGSOC As Integer = 0

        Try

            Dim NRIGHECONT As Integer = 0
            Dim NOME As String = ""
            Dim Riga As String = ""
            Dim AR() As String = IOReadTextFile(MyFile, False)
            For Each Riga In AR
                NRIGHECONT = NRIGHECONT + 1
                NOME = ""

                Try

                    ' All fields go through the helper, so changing a Colonna_ value is enough to
                    ' remap a field.
                    NOME = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_NOME)


                    If NOME <> "" Then

                        Dim cognome_plus_nome As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_COGNOME_PLUS_NOME)
                        ' Each of these four fields gets a fixed placeholder when its column
                        ' yields nothing. With all four column numbers at 0, every imported row
                        ' receives all four placeholders.
                        If cognome_plus_nome = "" Then cognome_plus_nome = "Via"
                        Dim INDIRIZZO As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_INDIRIZZO)
                        If INDIRIZZO = "" Then INDIRIZZO = "00100"
                        Dim CAP As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_CAP)
                        If CAP = "" Then CAP = "?????"
                        Dim CITTA As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_CITTA)
                        If CITTA = "" Then CITTA = "??"
                        Dim PROV As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_PROV)
                        Dim NAZ As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_NAZ)
                        Dim CELLULARE As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_CELLULARE)
                        Dim EMAIL As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_EMAIL)
                        ' A "mailto:" prefix is stripped before validation, so a link-style cell
                        ' can still pass ControllaEmail.
                        EMAIL = EMAIL.Replace("mailto:", "")
                        If ControllaEmail(EMAIL) = False Then EMAIL = ""
                        Dim EMAIL_PEC As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_EMAIL_PEC)
                        If ControllaEmail(EMAIL_PEC) = False Then EMAIL_PEC = ""
                        Dim FAX As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_FAX)
                        Dim TEL As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_TEL)

                        Dim RAGSOC As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_RAGSOC)
                        Dim CODICE_FISCALE As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_CODICE_FISCALE)
                        Dim PARTITA_IVA As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_PARTITA_IVA)
                        ' An empty company name takes the VAT number. If both are still empty, the
                        ' block below tries to find one from the e-mail domain.
                        If RAGSOC = "" Then RAGSOC = PARTITA_IVA

                        If RAGSOC = "" And PARTITA_IVA = "" Then

                            'qui provo a leggere la partita iva da letture esterne sul WEB su domain (email)

                            Dim sDomain As String = ""
                            Dim N1 As Integer
                            ' Without an "@", the lookup is skipped and both values stay empty.
                            N1 = InStr(EMAIL, "@")
                            If N1 > 0 Then
                                ' Mid starts at the "@" itself, so sDomain keeps it. For example,
                                ' with "@" at position 5, sDomain is everything from position 5
                                ' on, starting with "@".
                                sDomain = Conv(Mid(EMAIL, N1), VariantType.String)
                                Dim S1 As Boolean = True
                                ' The lookup runs only when the address is not a PEC and
                                ' IsPrivateDomain accepts the domain. Either test alone can block
                                ' it.
                                If ControllaEmail_IsPEC(EMAIL) = True Then S1 = False
                                If IsPrivateDomain(sDomain) = False Then S1 = False
                                If S1 = True Then

                                    ' x ora lo metto con la ragione sociale????
                                    PARTITA_IVA = GetDatiAnagFromDomain(sDomain, False).Cell
                                    ' The Cell value returned for the domain is stored as the VAT
                                    ' number. When it is not empty, it is also copied into the
                                    ' company name, so both end up holding the same text.
                                    If PARTITA_IVA <> "" Then
                                        RAGSOC = PARTITA_IVA
                                    End If
                                End If
                            End If

                        End If

                        Dim CSHEET As String = ""

                        ' This local shadows the global of the same name. The local is what
                        ' reaches the insert, while the fully qualified line below sets the global
                        ' to "SER" regardless of any column value.
                        Dim COMPANY_SETTORE As String = SETTORE
                        If Colonna_COMPANY_SETTORE > 0 Then COMPANY_SETTORE = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_COMPANY_SETTORE)

                        ClsB_Base.Global.COMPANY_SETTORE = "SER"
                        Dim MERCEOLOGIA_ESCLUSIVA As String = MERCEOLOGIA
                        ' MERCEOLOGIA_ESCLUSIVA starts from the file-wide default and is read from
                        ' the row only when its column number is above 0.
                        If Colonna_MERCEOLOGIA_ESCLUSIVA > 0 Then MERCEOLOGIA_ESCLUSIVA = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_MERCEOLOGIA_ESCLUSIVA)

                        Dim TIPO_ATT As String = ""
                        ' With Colonna_REP at 0, REP is always empty here. AGENTE is fixed for
                        ' every row.
                        Dim REP As String = POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(Riga, Colonna_REP)
                        Dim AGENTE As String = "ZG"


                        Dim DATA_ULTIMO_CONTATTO As Date
                        ' Adding zero days leaves today's date, with the time part dropped.
                        DATA_ULTIMO_CONTATTO = Now.AddDays(0).Date


                        ' This call's positional order is its own. CELLULARE and FAX occupy slots
                        ' that other callers use for other fields.
                        ELAZI_InsertRec(NOME,
                        cognome_plus_nome,
                        INDIRIZZO,
                        CAP,
                        CITTA,
                        PROV,
                        NAZ,
                        CELLULARE,
                        PARTITA_IVA,
                        RAGSOC,
                        EMAIL,
                        TEL,
                        CODICE_FISCALE,
                        FAX,
                        CSHEET,
                        COMPANY_SETTORE,
                        MERCEOLOGIA_ESCLUSIVA,
                        TIPO_ATT,
                        REP, AGENTE, DATA_ULTIMO_CONTATTO, EMAIL_PEC, "", True)

                    End If

                Catch ex As Exception
                    ' A failing row is reported by NOME, which here is the column-1 value, and the
                    ' next line is processed.
                    Messaggio("Errore su " + NOME)
                End Try

            Next

        Catch EX As Exception
            Messaggio("Errore su " + MyFile + ": " + EX.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Returns column NCOL of the ';'-separated line, or an empty string when NCOL is 0 or
    ''' negative, without touching the line. For example, NCOL 0 gives "", while NCOL 1 gives the
    ''' first field.
    ''' </summary>
    Private Function POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo(ByVal Riga As String, ByVal NCOL As Integer) As String

        Dim CAMPO_APPO As String = ""

        If NCOL > 0 Then CAMPO_APPO = Conv(CampoMemoRigaColonna(Riga, 1, NCOL, ";"), VariantType.String)

        POPOLA_CRM_COMMERCIALE_GetFromCsv_PopolaCampo = CAMPO_APPO

    End Function

End Module
