' Imports two kinds of data from text files into the application's records. ImportaAnag_Multigest
' reads a fixed-column text file in which, after four heading lines, each customer or supplier
' takes four consecutive lines. It gathers their fields into locals and saves one LormeTo.Anag per
' record, turning payment descriptions into payment codes. ImportaListinoNORRIVEL_melriRo reads
' semicolon-separated price lines, finds the article for each statistical code through MA_ANAG,
' writes the price into LS_LIST and LS_PREF, and counts the lines it matched.
#Region "Imports"
Imports ClsB_Base
Imports LormeTo
Imports System.Data.SqlClient
Imports DorroVo
Imports System.Linq
#End Region 'Imports

Partial Public Module AddIn_ImportaDati

#Region "Importazione anagrafiche Multigest"
    ''' <summary>
    ''' Reads the whole file, then runs a line-by-line state machine: a record is written only when
    ''' its third line is reached, using values held from the two lines before it.
    ''' </summary>
    Public Sub ImportaAnag_Multigest( _
                                    ByVal NomeFileStampa As String, _
                                    ByVal IsCliente As Boolean, _
                                    ByVal IsFornitore As Boolean)
        'dichiarazione per la lettura del file
        Dim Linee As ArrayList
        ' Lnn counts lines read so far, starting at 1 for the first line, and is used only to skip
        ' the heading.
        Dim Lnn As Integer = 0
        Dim Riga As String
        Dim rig As String
        Dim CodiceAnag As String = ""
        Dim RagSoc As String = ""
        Dim Indirizzo As String = ""
        Dim LocLoc As String = ""
        Dim Cap As String = ""
        Dim Prov As String = ""
        Dim Paese As String = ""
        Dim Telefono As String = ""
        Dim Fax As String = ""
        Dim CodFisc As String = ""
        Dim PartIVA As String = ""
        Dim Pagamento As String = ""
        Dim Banca As String = ""
        Linee = ClsB_Base.IO.IOReadTextFile_ArrayList(NomeFileStampa, False)
        Lnn = 0
        ' Position inside the current record: 0 waits for a heading line with a code, 1 and 2 are
        ' the address and city lines, and 3 is a fourth line that is read and ignored.
        Dim NrLineaRag As Integer = 0

        For Each Riga In Linee
            rig = Riga
            Lnn = Lnn + 1
            If Lnn > 4 Then
                If NrLineaRag = 0 Then
                    CodiceAnag = Conv(Mid(rig, 5, 5), VariantType.String)
                    ' A line whose code field is zero or not numeric leaves the state at 0, so
                    ' blank or separator lines are skipped until a real code appears.
                    If Conv(CodiceAnag, VariantType.Integer) <> 0 Then
                        ' The code is normalised by going through an integer and adding leading
                        ' zeros to five characters, e.g. " 42  " becomes 42 and then "00042",
                        ' which is the key used to load the Anag below.
                        CodiceAnag = ConvNSConZero(Conv(CodiceAnag, VariantType.Integer), 5)
                        Debug.Print(CodiceAnag)
                        'riempimento della ragione sociale
                        RagSoc = Conv(Mid(rig, 11, 40), VariantType.String)
                        CodFisc = Conv(Mid(rig, 52, 16), VariantType.String)
                        PartIVA = Conv(Mid(rig, 74, 11), VariantType.String)
                        ' The payment description runs from column 92 to the end of the line, and
                        ' its full text is later matched against the descriptions in the Select
                        ' Case.
                        Pagamento = Conv(Mid(rig, 92), VariantType.String)
                        NrLineaRag = 1
                    End If
                ElseIf NrLineaRag = 1 Then
                    Indirizzo = Conv(Mid(rig, 11, 30), VariantType.String)
                    Indirizzo = Indirizzo + " " + Conv(Mid(rig, 42, 10), VariantType.String) + " "
                    ' If the assembled text is shorter than 30 characters it is padded to 30, so
                    ' the part added next starts at position 31, which is where Indi and Indi2 are
                    ' split below.
                    If Len(Indirizzo) < 30 Then Indirizzo = ConvSSFixedLength(Indirizzo, 30)
                    Indirizzo = Indirizzo + Conv(Mid(rig, 53, 20), VariantType.String)
                    Telefono = Conv(Mid(rig, 74, 15), VariantType.String)
                    Banca = Conv(Mid(rig, 92, 50), VariantType.String)
                    NrLineaRag = 2
                ElseIf NrLineaRag = 2 Then
                    LocLoc = Conv(Mid(rig, 11, 30), VariantType.String)
                    Cap = Conv(Mid(rig, 47, 5), VariantType.String)
                    Prov = Conv(Mid(rig, 53, 2), VariantType.String)
                    Paese = Conv(Mid(rig, 56, 15), VariantType.String)
                    Fax = Conv(Mid(rig, 74, 15), VariantType.String)

                    Dim CliFor As New LormeTo.Anag(CodiceAnag, False)
                    ' A new code gets both flags cleared first, and the flags are set to True only
                    ' when IsCliente or IsFornitore asks for it. An existing record keeps the
                    ' flags it already has.
                    If CliFor.Exist = False Then
                        '12/04/2010 .. non è bloccante ed il campo è obbligatorio
                        CliFor.Cliente = False
                        CliFor.Fornitore = False
                    End If

                    Dim okRiscontrato As Boolean = True

                    ' The 40-character name is split at 30: characters 1–30 go to RagSoc and 31–40
                    ' go to RagSoc2.
                    CliFor.DatiAnag.RagSoc = Mid(RagSoc, 1, 30)
                    CliFor.DatiAnag.RagSoc2 = Mid(RagSoc, 31)
                    CliFor.DatiAnag.Indi = Mid(Indirizzo, 1, 30)
                    CliFor.DatiAnag.Indi2 = Mid(Indirizzo, 31)
                    CliFor.DatiAnag.Zip = Cap
                    CliFor.DatiAnag.Com = LocLoc
                    CliFor.DatiAnag.Prov = Prov
                    CliFor.DatiAnag.Naz = Paese
                    CliFor.DatiAnag.Telefono = Telefono
                    CliFor.DatiAnag.Fax = Fax
                    CliFor.BANCAAPP.Banca = Banca
                    CliFor.CodFiscale = CodFisc
                    CliFor.PartitaIva = PartIVA

                    ' Payment code to store. Only exact description texts are mapped, and more
                    ' than one text can give the same code, e.g. both the 120-day and the
                    ' 30/60/90/120/150-day descriptions give "30".
                    Dim GblPagamRimdir As String = ""

                    '29/07/2010 aggiunti i casi seguenti
                    Select Case Conv(Pagamento, VariantType.String)
                        Case "RIMESSA DIRETTA"
                            GblPagamRimdir = "RD"
                        Case "RIMESSA DIRETTA 30 GG"
                            GblPagamRimdir = "12"
                        Case "RIC.BANC.30GG FM"
                            GblPagamRimdir = "20"
                        Case "RIC.BANC.60GG FM"
                            GblPagamRimdir = "24"
                        Case "RIC.BANC.90GG FM"
                            GblPagamRimdir = "27"
                        Case "RIC.BANC. 120 GG FM"
                            GblPagamRimdir = "30"
                        Case "R.B. 30/60/90/120/150 GG FM"
                            GblPagamRimdir = "30"
                        Case "RIC.BANC.30/60 GG FM"
                            GblPagamRimdir = "26"
                        Case "RIC.BANC.60/90 GG FM"
                            GblPagamRimdir = "2A"
                        Case "RIC.BANC.90/120 GG FM"
                            GblPagamRimdir = "2I"
                        Case "RIC.BANC.30/60/90 GG FM"
                            GblPagamRimdir = "2B"
                        Case "RIC.BANC.60/90/120 GG FM"
                            GblPagamRimdir = "2C"
                        Case "R.B. 30/60/90/120 GG FM"
                            GblPagamRimdir = "2N"
                        Case "R.B.30/60/90/120/150/180 GG FM"
                            GblPagamRimdir = "2D"
                        Case "BONIFICO BANCARIO VF"
                            GblPagamRimdir = "50"
                        ' For an unknown description, the raw text is kept in Jolly.J10 and the
                        ' code comes from Gea.GetGBL_PAGAM_RIMDIR(). If that code is empty, the
                        ' record's existing payment code is left as it is.
                        Case Else
                            CliFor.Jolly.J10 = Pagamento
                            GblPagamRimdir = Gea.GetGBL_PAGAM_RIMDIR()
                    End Select

                    ' Both flags may be true, in which case the same payment code goes into Pagam
                    ' for the customer side and Pagam_F for the supplier side.
                    If IsCliente Then
                        CliFor.Cliente = True
                        If Conv(GblPagamRimdir, VariantType.String) <> "" Then
                            CliFor.Pagam = GblPagamRimdir
                        End If
                    End If

                    If IsFornitore Then
                        CliFor.Fornitore = True
                        If Conv(GblPagamRimdir, VariantType.String) <> "" Then
                            CliFor.Pagam_F = GblPagamRimdir
                        End If
                    End If

                    ' The record is saved once, on its third line, after every field and flag has
                    ' been set.
                    CliFor.Salva()

                    NrLineaRag = 3

                ElseIf NrLineaRag = 3 Then
                    ' The fourth line of the record only resets the state, so the next numbered
                    ' line can begin a new record.
                    NrLineaRag = 0


                End If
            Else
                Continue For
            End If

        Next

    End Sub
#End Region

#Region "Importazione Listino melriRo"
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    '''    Update del listino prezzi per campi impostati con chiavi. 
    ''' </summary>
    ''' <param name="FileTxt">File di input</param>
    ''' <param name="CodForn">Codice Fornitore</param>
    Public Function ImportaListinoNORRIVEL_melriRo(ByVal FileTxt As String, ByVal CodForn As String, Optional ByVal LabelCounter As Object = Nothing) As Integer
        ' Application logging is turned off while the file is processed and the saved setting is
        ' put back at the end, so only the start and end entries are logged.
        Dim LogInizio As New Log("Inizio ImportaListino " + FileTxt, Log.LogType.LTInfo)
        Dim OldLogEnabled As Boolean = APPLICATION_LOG_ENABLED
        APPLICATION_LOG_ENABLED = False
        ' The return value counts the lines whose statistical code was found in MA_ANAG, whether
        ' or not any price row changed.
        ImportaListinoNORRIVEL_melriRo = 0
        Dim Lines As String() = ClsB_Base.IO.IOReadTextFile(FileTxt)
        Dim Line As String = ""
        Dim CodREG_ART As String = ""
        Dim cod_stat As String = ""
        For Each Line In Lines

            CodREG_ART = ""
            Try


                ' Each line is split on ";": column 5 holds the price and column 1 holds the
                ' statistical code.
                Dim ls_list_pz As Double = Conv(CampoMemoRigaColonna(Line, 1, 5, ";"), VariantType.Double)
                cod_stat = Conv(CampoMemoRigaColonna(Line, 1, 1, ";"), VariantType.String)

                Dim rdr As New DBReader
                ' Only the first MA_ANAG row with this MA_CODSTAT is used. If there is none, the
                ' line is skipped without a message and the count does not change.
                rdr.Open(, , "SELECT * FROM MA_ANAG WHERE MA_CODSTAT = " + CSQL(cod_stat))
                If rdr.Read Then
                    CodREG_ART = Conv(rdr.FieldValue("MA_COD"), VariantType.String)

                    REM UPDATE LS_LIST aggiornamento catalogo

                    Dim SQL As String = "UPDATE LS_LIST SET LS_PREZZO = " + CSQL(ls_list_pz, ConvSQL.NumeroSenzaSeparatoriPerSQL_ConPunto)
                    ' The price is written with a dot as the decimal separator and no thousands
                    ' separators, and it goes to every LS_LIST row for the article.
                    SQL = SQL + " WHERE LS_CODART = " + CSQL(CodREG_ART)
                    Dim s As Long = ExecuteSQL(SQL)

                    If s > 0 Then
                        Messaggio("Non aggiornato LS_LIST per articolo " + CodREG_ART)
                    End If

                    REM UPDATE LS_PREF  aggiornamento catalogo

                    SQL = "UPDATE LS_PREF SET LS_PREZZO = " + CSQL(ls_list_pz, ConvSQL.NumeroSenzaSeparatoriPerSQL_ConPunto)
                    SQL = SQL + " WHERE LS_CODART = " + CSQL(CodREG_ART)
                    s = ExecuteSQL(SQL)

                    If s > 0 Then
                        Messaggio("Non aggiornato LS_PREF per articolo " + CodREG_ART)
                    End If

                    ' This line is reached only after the lookup matched and both UPDATE
                    ' statements ran.
                    ImportaListinoNORRIVEL_melriRo += 1
                End If

                rdr.Close()
                rdr = Nothing

            Catch ex As Exception
                ' CodREG_ART is cleared at the start of each line, so an error raised before the
                ' lookup shows the message with an empty code. Processing then carries on with the
                ' next line.
                Messaggio("Non e' stato possibile aggiornare l'articolo con codice " + CodREG_ART)
            End Try

            ' The counter label is refreshed after every input line, including lines that were
            ' skipped or failed.
            LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") + " (articoli) : " + ImportaListinoNORRIVEL_melriRo.ToString)

        Next

        ' Puts back the logging setting saved at the start, so logging is the same after the
        ' import as before it.
        APPLICATION_LOG_ENABLED = OldLogEnabled
        Dim LogFine As New Log("Fine ImportaListino " + FileTxt, Log.LogType.LTInfo)
    End Function
#End Region

End Module
