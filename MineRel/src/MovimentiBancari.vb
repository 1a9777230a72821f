' Stores bank statement movements in table MC_MOV_BANCARI, imports them from CBI files or
' semicolon-separated CSV files, lists them in a WPF list view and links them to accounting
' entries. The key structure and public fields are mapped to table columns through the
' TrattaListaChiavi and TrattaListaCampi overrides, which the DBClass base uses for reading and
' saving. A CBI import groups each 62 record with the 63 records after it and turns each group
' into one CSV line in a temporary file. It then hands that file to ImportaDaCSV, which builds and
' saves one instance per line. Automatic reconciliation searches accounting rows for the same
' account and amount near the operation date and leaves its result in
' RiconciliazioneAutomatica_MovCont and RiconciliazioneAutomatica_Stato, which callers read after
' the call; Riconciliazione_CreaMovCont fills the same two fields after creating a new entry.
Imports System.Windows.Media
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo

Public Class MovimentiBancari
    Inherits DBClass

    '*********************
    '****** Chiave

    Private _Chiave As MovimentiBancari_Chiave

    '*********************
    '****** Campi

    Public DataValuta As Date ' MC_DATAVALUTA
    ''' <summary>
    ''' Two-character CBI causal code. When the list is loaded, its description is shown next to it;
    ''' on CSV import, a text that matches TA_CAUSALI_CBI is replaced by that table's code.
    ''' </summary>
    Public CAUSALE_CBI As String '  MC_CAUSALE_CBI
    Public CODFISC_DEB_CRED As String '  MC_CODFISC_DEB_CRED
    Public NOME_DEB_CRED As String '  MC_NOME_DEB_CRED
    Public CRO As String
    ''' <summary>
    ''' Number of the linked accounting entry; 0 means none is linked, which is also the column
    ''' default.
    ''' </summary>
    Public MovCont As Long '  MC_MOVCONT
    Public Stato As String
    ''' <summary>
    ''' Status codes written to MC_STATO. Automatic reconciliation sets RA on a single match and V
    ''' when more than one accounting row matched. The list view colours rows by each of the four
    ''' values.
    ''' </summary>
    Public StatoRiconciliazione_Automatica As String = "RA"
    Public StatoRiconciliazione_Manuale As String = "RM"
    Public StatoRiconciliazione_SenzaMovCont As String = "RS"
    Public StatoRiconciliazione_DaVerificare As String = "V"
    Public Note As String
    Public Chiuso As Boolean

    '
    Public RiconciliazioneAutomatica_MovCont As Long = 0
    Public RiconciliazioneAutomatica_Stato As String = ""

    ''' <summary>
    ''' Joins the parent's transaction when a parent is given, sets the table and defaults, and
    ''' calls LeggiMovimentiBancari only when Key.Conto is not Nothing, so a key without an account
    ''' yields an instance with default values.
    ''' </summary>
    Public Sub New(Key As MovimentiBancari_Chiave, Optional ClsFather As DBClass = Nothing)
        If Not (ClsFather Is Nothing) Then Me.SetTransactionObject(ClsFather)

        Me.Table = "MC_MOV_BANCARI"


        DescrizioneOggettoDBClass = "Movimenti Bancari"

        Call MyBase.SetPropertiesDefault()
        If Not Key.Conto Is Nothing Then
            Call LeggiMovimentiBancari(Key)
        End If
    End Sub
    ''' <summary>
    ''' Declares the five primary key columns. A second bank movement with the same account, date,
    ''' amount, sign and description has the same key, so it resolves to the same stored record.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, ListPrimaryKeys, "MC_CONTOBANCA", _Chiave.Conto, _Chiave.Conto, 9, "Cod.Conto" & vbCrLf & "Conto con cui la banca è registrata sul Piano dei Conti")
        ' The default for the date key column uses only the date part of DataCont.
        TrattaCampi(TIPO, ListPrimaryKeys, "MC_DATACONT", _Chiave.DataCont, _Chiave.DataCont.Date, 10, "Data Operazione" & vbCrLf & "Data di fine progetto o data di riferimento per il calcolo")
        TrattaCampi(TIPO, ListPrimaryKeys, "MC_IMPORTO", _Chiave.Importo, _Chiave.Importo, 1, "Importo" & vbCrLf & "Importo dell'operazione")
        TrattaCampi(TIPO, ListPrimaryKeys, "MC_SEGNO", _Chiave.Segno, _Chiave.Segno, 1, "Progetto" & vbCrLf & "Segno dell'operazione - C(redito) / D(ebito)")
        TrattaCampi(TIPO, ListPrimaryKeys, "MC_DESCRI", _Chiave.Descri, _Chiave.Descri, 50, "Descrizione" & vbCrLf & "Descrizione dell'operazione", "", "")

    End Sub
    ''' <summary>
    ''' Maps the non-key fields with their defaults and maximum lengths; the value date defaults to
    ''' today and the accounting link to 0.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, ListFields, "MC_DATAVALUTA", DataValuta, Now.Date, 10, "Data Valuta" & vbCrLf & "Data Valuta")
        TrattaCampi(TIPO, ListFields, "MC_CAUSALE_CBI", CAUSALE_CBI, "", 2, "Causale" & vbCrLf & "Codice Causale usato da CBI come da Appendice B del documento CBI-STD-001")
        TrattaCampi(TIPO, ListFields, "MC_CODFISC_DEB_CRED", CODFISC_DEB_CRED, "", 16, "Cod.Fiscale" & vbCrLf & "Codice Fiscale del Debitore/Creditore")
        TrattaCampi(TIPO, ListFields, "MC_NOME_DEB_CRED", NOME_DEB_CRED, "", 30, "Nome" & vbCrLf & "Nome  del Debitore/Creditore")
        TrattaCampi(TIPO, ListFields, "MC_CRO", CRO, "", 16, "CRO" & vbCrLf & "Identificativo CRO dell'operazione")
        TrattaCampi(TIPO, ListFields, "MC_MOVCONT", MovCont, 0, 11, "Id.Mov.Cont" & vbCrLf & "Identificativo del Movimento Contabile")
        TrattaCampi(TIPO, ListFields, "MC_STATO", Stato, "", 2, "Stato" & vbCrLf & "Stato Riconciliazione - R(iconciliata) / V(Da Verificare)")

        TrattaCampi(TIPO, ListFields, "MC_NOTE", Note, "", 32000, "Note" & vbCrLf & "Note relative al progetto", "", "")

        ' Operatore and DataUltMod are base-class members; DataUltMod is stamped by
        ' Salva_SettaProprietaClasse during save.
        TrattaCampi(TIPO, ListFields, "MC_OPERATORE", Operatore, "", 2)
        TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")


    End Sub

    ''' <summary>
    ''' Delegates to the base delete sequence; the result is whatever Elimina_Stop returns for the
    ''' last error code.
    ''' </summary>
    Public Function Elimina(Optional LabelValidate As Object = Nothing) As Integer
        Call Elimina_Start(LabelValidate)

        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function
    ''' <summary>
    ''' Normalises every key part through Conv to its column type before ReadTable, which locates
    ''' the row through the key columns declared in TrattaListaChiavi.
    ''' </summary>
    Public Sub LeggiMovimentiBancari(Key As MovimentiBancari_Chiave)
        _Chiave = Key
        _Chiave.Conto = Conv(Key.Conto, VariantType.String, "")
        _Chiave.DataCont = Conv(Key.DataCont, VariantType.Date, "")
        _Chiave.Importo = Conv(Key.Importo, VariantType.Double, "")
        _Chiave.Segno = Conv(Key.Segno, VariantType.String, "")
        _Chiave.Descri = Conv(Key.Descri, VariantType.String, "")

        Me.ReadTable()
    End Sub
    ''' <summary>
    ''' Called during save to stamp the modification time that TrattaListaCampi maps to DATAULTMOD.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer

        'Setta proprietà classe
        Me.DataUltMod = Now

    End Function
    ''' <summary>
    ''' Clears the validation state first; ErrInt.NoValidate is returned only when ValidateOnError
    ''' has been raised.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        Me.ValidateOnError = False
        Me.ValidateError = ""
        '*** Controllo sulle chiavi primarie



        If Me.ValidateOnError = True Then
            Return ErrInt.NoValidate
        Else
            ' mettere qui eventuali controlli di congruenze per abilitare il salvataggio
        End If
    End Function

    ''' <summary>
    ''' Fills the list view, the DataTable, or both with one bank account's movements between two
    ''' dates, newest first. Window, when given, is read late-bound for ProcessNumber, and a change
    ''' of that number while rows load stops the loop.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub UCWPF_ListaMovimenti(UC_ListWiew As UCWPF_SuperListView, ByRef DT As DataTable, iConto As String, DaData As Date, AData As Date, Optional Window As Object = Nothing)

        Try
            Dim iProcessNumber As Integer = 0
            If Not (Window Is Nothing) Then
                Try
                    ' Late-bound access. If Window has no such member, the error is swallowed and
                    ' the number stays 0; the later check fails the same way, so loading runs to
                    ' the end.
                    iProcessNumber = Window.ProcessNumber
                Catch ex As Exception
                End Try
            End If
            Dim TableName As String = "Movimenti Bancari"

            '*** Sistemo le proprietà della classe UserControlTab
            Dim iCont As Integer = 0
            If Not (UC_ListWiew Is Nothing) Then
                ' CONTOBANCA, DESCRI and BLOB are added with width 0, while the remaining columns
                ' get explicit widths.
                UC_ListWiew.SetControl(Nothing, False, False, , , Nothing, 24)
                UC_ListWiew.AddColumn("CONTOBANCA", 0, "Conto Banca", GetType(String), True, , , , , True)
                UC_ListWiew.AddColumn("DESCRI", 0, "Descrizione Breve", GetType(String), True, , , , , True)
                UC_ListWiew.AddColumn("BLOB", 0, "Varie", GetType(String), True, , , , , True)
                UC_ListWiew.AddColumn("DATACONT", 90, "Data Oper.", GetType(Date), True, , , , , True)
                UC_ListWiew.AddColumn("DATAVALUTA", 90, "Data Valuta", GetType(Date), True, , , , , True)
                UC_ListWiew.AddColumn("NOTE", 250, "Descrizione e Note", GetType(String), True, , , , , True)
                UC_ListWiew.AddColumn("IMPORTO_C", 110, "Entrate", GetType(Double), True, , , , GetGBL_FORMAT_DOUBLE_S(), True)
                UC_ListWiew.AddColumn("IMPORTO_D", 110, "Uscite", GetType(Double), True, , , , GetGBL_FORMAT_DOUBLE_S(), True)
                UC_ListWiew.AddColumn("CAUSALE", 100, "Causale", GetType(String), True, , , , , True)
                UC_ListWiew.AddColumn("NOME_DEB_CRED", 130, "Nome Deb./Cred.", GetType(String), True, , , , , True)
                UC_ListWiew.AddColumn("CODFISC_DEB_CRED", 130, "Cod.Fiscale", GetType(String), True, , , , , True)
                UC_ListWiew.AddColumn("CRO", 130, "CRO", GetType(String), True, , , , , True)
                UC_ListWiew.AddColumn("STATO", 30, "Stato", GetType(String), True, , , , , True)
                UC_ListWiew.AddColumn("MOVCONT", 60, "Id Mov.Cont.", GetType(Long), True, , , , , True)
                ' Row colour triggers keyed on STATO, one for each reconciliation status code.
                UC_ListWiew.AddRowDataTrigger("STATO", StatoRiconciliazione_Automatica, Colors.DarkGreen)
                UC_ListWiew.AddRowDataTrigger("STATO", StatoRiconciliazione_Manuale, Colors.Green)
                UC_ListWiew.AddRowDataTrigger("STATO", StatoRiconciliazione_SenzaMovCont, Colors.Olive)
                UC_ListWiew.AddRowDataTrigger("STATO", StatoRiconciliazione_DaVerificare, Colors.Yellow)
            End If

            ' DT receives the DATACONT and DESCRI columns before any row is added to it.
            If Not (DT Is Nothing) Then
                DT.Columns.Add(New DataColumn("DATACONT", GetType(Date)))
                DT.Columns.Add(New DataColumn("DESCRI", GetType(String)))
            End If

            Dim SQL As String
            SQL = "SELECT * "
            SQL = SQL & "FROM MC_MOV_BANCARI"
            ' BETWEEN includes both ends, so movements dated on DaData and AData themselves are
            ' listed.
            SQL = SQL & " WHERE MC_CONTOBANCA = " & CSQL(iConto, ConvSQL.Stringa)
            SQL = SQL & " AND (MC_DATACONT BETWEEN " & CSQL(Conv(DaData, VariantType.Date, ""), ConvSQL.DataOra)
            SQL = SQL & " AND " & CSQL(Conv(AData, VariantType.Date, ""), ConvSQL.DataOra) & ")"
            SQL = SQL & " ORDER BY MC_DATACONT DESC"

            '**** Ciclo sul DB
            Dim DBRead As DBReader
            DBRead = New DBReader(Nothing, Nothing, SQL)
            Do While DBRead.Read
                ' A failure on one row skips only that row, and the loop continues with the next
                ' one.
                Try
                    ' Lets the UI process pending messages between rows, which also gives the
                    ' caller the chance to change Window.ProcessNumber.
                    Form.DoEvents()

                    '*** Blocco eseguibile (se richiesto) esternamente
                    Try
                        If Not (Window Is Nothing) Then
                            ' Closes the reader before leaving; this path returns before the
                            ' closing log entry is written.
                            If iProcessNumber <> Window.ProcessNumber Then DBRead.Close() : Exit Sub
                        End If
                    Catch ex As Exception
                    End Try

                    Dim DATACONT As Date = Conv(DBRead.FieldValue("MC_DATACONT"), VariantType.Date)
                    Dim DATAVALUTA As Date = Conv(DBRead.FieldValue("MC_DATAVALUTA"), VariantType.Date)
                    Dim DESCRI As String = Conv(DBRead.FieldValue("MC_DESCRI"), VariantType.String)
                    Dim IMPORTO_C As Double = 0
                    Dim IMPORTO_D As Double = 0
                    ' Only sign D goes to the Uscite column; any other value, including empty,
                    ' goes to Entrate. Example: amount 50 with D gives IMPORTO_D 50 and IMPORTO_C
                    ' 0.
                    If Conv(DBRead.FieldValue("MC_SEGNO"), VariantType.String, "") = "D" Then
                        IMPORTO_D = Conv(DBRead.FieldValue("MC_IMPORTO"), VariantType.Double)
                    Else
                        IMPORTO_C = Conv(DBRead.FieldValue("MC_IMPORTO"), VariantType.Double)
                    End If
                    Dim CAUSALE_CBI As String = Conv(DBRead.FieldValue("MC_CAUSALE_CBI"), VariantType.String)
                    ' When the code has a description, the shown causal becomes the code followed
                    ' by " - " and the description; a code without a description is shown as is.
                    Dim CausaleCBI As CausaleCBI = Gea.GetCausaleCBI(CAUSALE_CBI)
                    If Conv(CausaleCBI.Descri, VariantType.String) <> "" Then
                        CAUSALE_CBI = CAUSALE_CBI & " - " & Conv(CausaleCBI.Descri, VariantType.String)
                    End If
                    Dim NOTE As String = Conv(DBRead.FieldValue("MC_NOTE"), VariantType.String)
                    Dim CODFISC_DEB_CRED As String = Conv(DBRead.FieldValue("MC_CODFISC_DEB_CRED"), VariantType.String)
                    Dim NOME_DEB_CRED As String = Conv(DBRead.FieldValue("MC_NOME_DEB_CRED"), VariantType.String)
                    Dim CRO As String = Conv(DBRead.FieldValue("MC_CRO"), VariantType.String)
                    Dim MOVCONT As Long = Conv(DBRead.FieldValue("MC_MOVCONT"), VariantType.Long)
                    Dim Stato As String = Conv(DBRead.FieldValue("MC_STATO"), VariantType.String)
                    Dim BLOB As String = Conv(DBRead.FieldValue("MC_BLOB"), VariantType.String)

                    Dim R As DataRow = Nothing
                    If Not (UC_ListWiew Is Nothing) Then
                        R = UC_ListWiew.table.NewRow
                        R("CONTOBANCA") = Conv(iConto, VariantType.String)
                        R("DESCRI") = Conv(DESCRI, VariantType.String)
                        R("BLOB") = Conv(BLOB, VariantType.String)
                        R("DATACONT") = Conv(DATACONT, VariantType.Date)
                        R("DATAVALUTA") = Conv(DATAVALUTA, VariantType.Date)
                        R("NOTE") = Conv(NOTE, VariantType.String)
                        R("IMPORTO_C") = Conv(IMPORTO_C, VariantType.Double)
                        R("IMPORTO_D") = Conv(IMPORTO_D, VariantType.Double)
                        R("CAUSALE") = Conv(CAUSALE_CBI, VariantType.String)
                        R("CODFISC_DEB_CRED") = Conv(CODFISC_DEB_CRED, VariantType.String)
                        R("NOME_DEB_CRED") = Conv(NOME_DEB_CRED, VariantType.String)
                        R("CRO") = Conv(CRO, VariantType.String)
                        R("STATO") = Conv(Stato, VariantType.String)
                        R("MOVCONT") = Conv(MOVCONT, VariantType.Long)
                        UC_ListWiew.table.Rows.Add(R)
                    End If
                    ' DT rows carry only the description and the credit amount.
                    Dim RR As DataRow = Nothing
                    If Not (DT Is Nothing) Then
                        RR = DT.NewRow
                        RR("DESCRI") = Conv(DESCRI, VariantType.String)
                        RR("IMPORTO_C") = Conv(IMPORTO_C, VariantType.Double)
                        DT.Rows.Add(RR)
                    End If
                Catch ex As Exception
                End Try
            Loop
            DBRead.Close()
            DBRead = Nothing
        Catch ex As Exception
        End Try

        ' Records that the list was loaded; reached after normal completion and also after any
        ' error caught by the outer handler.
        Dim MyLog As Log = New Log("Caricata ListView Movimenti Bancari", , "", #1/1/1900#, "")
    End Sub

    ''' <summary>
    ''' Turns one CBI 62 record and its following 63 records into a CSV line. The line has the nine
    ''' semicolon-separated columns that ImportaDaCSV reads (operation date, value date,
    ''' description, credit, debit, causal, fiscal code, name, CRO), followed by a trailing
    ''' semicolon.
    ''' </summary>
    Private Function ImportaDaCBI_ConvRigheCBI_RigaCSV(Riga62 As String, AL_63 As ArrayList) As String
        Dim ris As String = ""
        '** Struttura riga CBI-62
        '** Posizione 3-19 = Codice CBI della BANCA 17
        '**  20-25  Data Operazione   020805
        '**  26-26  Segno importo C/D
        '**  27-41  Importo (Da formattare 13.2)



        Dim DataOperazione As Date = Global.ClsB_Base.ConvGGMMAA_D(Mid(Riga62, 20, 6))
        ' The value date comes from the six characters starting at position 14 and the operation
        ' date from those starting at 20.
        Dim DataValuta As Date = Global.ClsB_Base.ConvGGMMAA_D(Mid(Riga62, 14, 6))
        Dim DESCRI As String = ""
        ' The fifteen characters from position 27 are converted as they stand, without inserting a
        ' decimal separator.
        Dim Importo As Double = Conv(Mid(Riga62, 27, 15), VariantType.Double, "")
        Dim Segno As String = Conv(Mid(Riga62, 26, 1), VariantType.String, "")
        ' Any sign other than C or D is treated as a credit.
        If Segno <> "C" AndAlso Segno <> "D" Then Segno = "C"
        Dim CausaleCBI As String = Conv(Mid(Riga62, 42, 2), VariantType.String, "")
        Dim Deb_Cred_Codice_Fiscale As String = ""
        Dim Deb_Cred_Nome As String = ""
        Dim CRO As String = Conv(Mid(Riga62, 62, 16), VariantType.String, "")

        Dim i As Integer
        For i = 1 To AL_63.Count
            Dim Riga63 As String = AL_63(i - 1)
            ' The record type sits at positions 14-16. YYY gives the debtor or creditor fiscal
            ' code and name, RI1 starts the description and RI2 appends to it; other types are
            ' ignored. A later RI1 replaces the description built so far.
            Dim Id_Record As String = Mid(Riga63, 14, 3)
            Select Case Id_Record
                Case "YYY"
                    Deb_Cred_Codice_Fiscale = Conv(Mid(Riga63, 25, 16), VariantType.String, "")
                    Deb_Cred_Nome = Conv(Mid(Riga63, 41, 40), VariantType.String, "")
                Case "RI1"
                    DESCRI = Conv(Mid(Riga63, 17, 104), VariantType.String, "")
                Case "RI2"
                    DESCRI = DESCRI & Conv(Mid(Riga63, 17, 35), VariantType.String, "")
            End Select
        Next i

        ris = ""
        ris = ris & Conv(DataOperazione.Date, VariantType.String) & ";"
        ris = ris & Conv(DataValuta.Date, VariantType.String) & ";"
        ris = ris & Conv(DESCRI, VariantType.String) & ";"
        ' A credit goes to column 4 with 0 in column 5, and a debit the other way round.
        ' ImportaDaCSV recovers the sign from which column is non-zero, so a zero credit is read
        ' back as a debit.
        If Segno = "C" Then
            ris = ris & Conv(Importo, VariantType.String) & ";"
            ris = ris & Conv(0, VariantType.String) & ";"
        Else
            ris = ris & Conv(0, VariantType.String) & ";"
            ris = ris & Conv(Importo, VariantType.String) & ";"
        End If

        ris = ris & Conv(CausaleCBI, VariantType.String) & ";"
        ris = ris & Conv(Deb_Cred_Codice_Fiscale, VariantType.String) & ";"
        ris = ris & Conv(Deb_Cred_Nome, VariantType.String) & ";"
        ris = ris & Conv(CRO, VariantType.String) & ";"


        ImportaDaCBI_ConvRigheCBI_RigaCSV = ris
    End Function
    ''' <summary>
    ''' Converts a CBI file into a temporary CSV in the temp folder, named after the input file,
    ''' imports it without the confirmation prompt and deletes it. Returns the number of saved
    ''' records, or 0 when nothing could be imported.
    ''' </summary>
    Public Function ImportaDaCBI(FileCBI As String, iConto As String, iRicAuto As Boolean, Optional LabelCounter As Object = Nothing) As Integer
        Dim Ris As Integer = 0
        Dim FCSV As String = GetPath_Temp() & "\" & IOFileProperty_NameWithoutExt(FileCBI) & ".CSV"
        Dim RiferimentoImportaz As String = ""
        Dim RIGA62 As String = ""
        Dim AL_63 As ArrayList = New ArrayList
        Dim AL_CSV As ArrayList = New ArrayList
        Dim AL_CBI As ArrayList = New ArrayList

        AL_CBI = IOReadTextFile_ArrayList(FileCBI, False)
        For i = 1 To AL_CBI.Count
            Dim Riga As String = AL_CBI(i - 1)
            ' The first line must carry RH at positions 2-3; otherwise the whole file is rejected
            ' with 0.
            If i = 1 AndAlso Mid(Riga, 2, 2) <> "RH" Then Return Ris
            ' Each new 62 record closes the previous movement: the pending 62 is converted with
            ' its collected 63 records, then the buffer restarts with this line. Record types
            ' other than 62 and 63 are ignored.
            If Mid(Riga, 2, 2) = "62" Then
                If RIGA62 <> "" Then
                    Dim RigaCSV As String = ImportaDaCBI_ConvRigheCBI_RigaCSV(RIGA62, AL_63)
                    AL_CSV.Add(RigaCSV)
                End If
                RIGA62 = Riga
                AL_63.Clear()
            End If
            If Mid(Riga, 2, 2) = "63" Then
                AL_63.Add(Riga)
            End If
        Next i
        ' The last movement has no following 62 to close it, so it is flushed after the loop.
        ' Example: lines RH, 62, 63, 63, 62, 63 give two CSV lines, the first built with two 63
        ' records and the second with one.
        If RIGA62 <> "" Then
            Dim Riga As String = ImportaDaCBI_ConvRigheCBI_RigaCSV(RIGA62, AL_63)
            AL_CSV.Add(Riga)
        End If

        If AL_CSV.Count = 0 Then
            Return Ris
        End If
        Call IOWriteTextFile(FCSV, AL_CSV, False)
        Ris = ImportaDaCSV(FCSV, iConto, iRicAuto, LabelCounter, False)
        Call IOKill(FCSV)
        Return Ris
    End Function
    ''' <summary>
    ''' Imports one movement per CSV line into the given bank account. Returns the count of records
    ''' saved with result 0, or 0 when the file is missing or the user declines the confirmation.
    ''' </summary>
    Public Function ImportaDaCSV(FileCSV As String, iConto As String, iRicAuto As Boolean, Optional LabelCounter As Object = Nothing, Optional iChiedereConferma As Boolean = True) As Integer
        If IOExist(FileCSV) = False Then Exit Function


        Dim mys As Microsoft.VisualBasic.Collection
        mys = New Microsoft.VisualBasic.Collection

        Dim SQL As String
        ' Builds a lookup from the upper-cased CSV causal text to the CBI causal code, taken from
        ' rows that have a CSV text for bank reconciliation. A repeated text keeps the last code
        ' read.
        SQL = "SELECT * FROM TA_CAUSALI_CBI"
        SQL = SQL & " WHERE TA_CAUS_CSV_RICONCILIAZIONE_BANCARIA > " & CSQL("", ConvSQL.Stringa)


        Dim DBRead As DBReader = New DBReader(Nothing, Nothing, SQL)
        Do While DBRead.Read
            Dim TA_COD As String = Conv(DBRead.FieldValue("TA_COD"), VariantType.String)
            Dim TA_CAUS_CSV_RICONCILIAZIONE_BANCARIA As String = UCase(Conv(DBRead.FieldValue("TA_CAUS_CSV_RICONCILIAZIONE_BANCARIA"), VariantType.String))
            If mys.Contains(TA_CAUS_CSV_RICONCILIAZIONE_BANCARIA) Then
                mys.Remove(TA_CAUS_CSV_RICONCILIAZIONE_BANCARIA)
            End If
            mys.Add(TA_COD, TA_CAUS_CSV_RICONCILIAZIONE_BANCARIA)
        Loop
        DBRead.Close()

        Dim Ris As Integer = 0
        Dim AL_CSV As ArrayList = New ArrayList
        AL_CSV = IOReadTextFile_ArrayList(FileCSV, False)


        Dim Tot_Imp As Integer = AL_CSV.Count
        Dim i As Integer
        Dim Nr_Imp As Integer = 0
        For i = 1 To Tot_Imp
            '*** Legg la riga
            '*** 
            Dim R As String = AL_CSV(i - 1)


            '****************************
            '*** Trasposizione 
            '***************************
            Dim DATACONT As Date = Conv(CampoMemoRigaColonna(R, 1, 1, ";"), VariantType.Date)
            Dim DATAVALUTA As Date = Conv(CampoMemoRigaColonna(R, 1, 2, ";"), VariantType.Date)
            Dim DESCRI As String = Conv(CampoMemoRigaColonna(R, 1, 3, ";"), VariantType.String)
            Dim IMPORTO As Double = Conv(CampoMemoRigaColonna(R, 1, 4, ";"), VariantType.Double)
            Dim SEGNO As String = "C"
            ' A zero in column 4 means a debit: the amount is taken from column 5 and made
            ' positive. Example: "0" and "-12.5" in columns 4 and 5 give amount 12.5 with sign D,
            ' while "150" in column 4 gives 150 with sign C.
            If IMPORTO = 0 Then
                IMPORTO = Conv(CampoMemoRigaColonna(R, 1, 5, ";"), VariantType.Double)
                If IMPORTO < 0 Then IMPORTO = Arrotonda(IMPORTO * -1)
                SEGNO = "D"
            End If
            Dim CAUSALE_CBI As String = Conv(CampoMemoRigaColonna(R, 1, 6, ";"), VariantType.String)
            ' Matching is case-insensitive; a text with no entry in the lookup is kept unchanged
            ' as the causal code.
            If mys.Contains(UCase(CAUSALE_CBI)) Then CAUSALE_CBI = mys(UCase(CAUSALE_CBI))
            Dim CODFISC_DEB_CRED As String = Conv(CampoMemoRigaColonna(R, 1, 7, ";"), VariantType.String)

            Dim NOME_DEB_CRED As String = Conv(CampoMemoRigaColonna(R, 1, 8, ";"), VariantType.String)
            Dim CRO As String = Conv(CampoMemoRigaColonna(R, 1, 9, ";"), VariantType.String)

            ' Only the first line triggers the confirmation, and only outside web projects when
            ' iChiedereConferma is set. Answering No jumps past the loop and returns 0 with
            ' nothing imported.
            If i = 1 Then
                If Global.ClsB_Base.Global.IsWebProject() Then
                Else
                    Dim Msg As String = ""
                    Msg = Msg & "Le colonne del file importare devono avere questa struttura: " & vbCrLf
                    Msg = Msg & Traduci("- Colonna A : Data Operazione") & vbCrLf
                    Msg = Msg & Traduci("- Colonna B : Data Valuta") & vbCrLf
                    Msg = Msg & Traduci("- Colonna C : Descrizione Movimento") & vbCrLf
                    Msg = Msg & Traduci("- Colonna D : Entrate") & vbCrLf
                    Msg = Msg & Traduci("- Colonna E : Uscite") & vbCrLf
                    Msg = Msg & Traduci("- Colonna F : Causale") & vbCrLf
                    Msg = Msg & Traduci("Altre colonne sono facoltative ma se presenti devono rispettare la struttura definita nella documentazione") & vbCrLf
                    Msg = Msg & vbCrLf
                    Msg = Msg & Traduci("Verificare che la prima registrazione sia stata riconosciuta correttamente") & vbCrLf
                    Msg = Msg & "Data Contabile : " & CStr(DATACONT) & vbCrLf
                    Msg = Msg & "Data Valuta : " & CStr(DATAVALUTA) & vbCrLf
                    Msg = Msg & "Importo : " & CStr(IMPORTO) & " " & SEGNO & vbCrLf
                    Msg = Msg & "Descrizione : " & DESCRI & vbCrLf
                    Msg = Msg & "Codice Causale CBI : " & CAUSALE_CBI & vbCrLf
                    Msg = Msg & vbCrLf
                    Msg = Msg & Traduci("Si vuole procedere ?") & vbCrLf
                    If iChiedereConferma AndAlso
                    Wpf_MessageBox(Msg, Traduci("Conferma"), Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) = Windows.Forms.DialogResult.No Then
                        GoTo NextI
                    End If

                End If
            End If

            Dim Key As MovimentiBancari_Chiave


            '***Creo la chiave
            Key = New MovimentiBancari_Chiave
            Key.GetKeyDefaultValue()
            Key.Conto = Conv(iConto, VariantType.String, "")
            Key.DataCont = Conv(DATACONT, VariantType.Date, "")
            Key.Importo = Conv(IMPORTO, VariantType.Double, "")
            Key.Segno = Conv(SEGNO, VariantType.String, "")
            Key.Descri = Conv(DESCRI, VariantType.String, "")
            Dim Cls As MovimentiBancari
            ' Because the key has an account, the constructor calls LeggiMovimentiBancari for this
            ' key before the fields below are assigned.
            Cls = New MovimentiBancari(Key)

            Cls.DataValuta = Conv(DATAVALUTA, VariantType.Date, "")
            Cls.CAUSALE_CBI = Conv(CAUSALE_CBI, VariantType.String, "")
            ' The description is stored both in the key and in the notes.
            Cls.Note = Conv(DESCRI, VariantType.String, "")
            Cls.CODFISC_DEB_CRED = Conv(CODFISC_DEB_CRED, VariantType.String, "")
            Cls.NOME_DEB_CRED = Conv(NOME_DEB_CRED, VariantType.String, "")
            Cls.CRO = Conv(CRO, VariantType.String, "")


            ' Reconciliation runs on this importing instance, and its result fields are then
            ' copied. Without iRicAuto, MovCont and Stato keep whatever the constructor left.
            If iRicAuto = True Then
                RiconciliazioneAutomatica(Key)
                Cls.MovCont = RiconciliazioneAutomatica_MovCont
                Cls.Stato = RiconciliazioneAutomatica_Stato
            End If

            Dim esito As Integer = Cls.Salva

            ' Any non-zero save result counts as skipped in the progress label.
            If esito = 0 Then
                Nr_Imp = Nr_Imp + 1
            End If

            Call LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " : " & CStr(Nr_Imp) & ", Saltate : " & CStr(i - Nr_Imp) & " (Tot." & CStr(Tot_Imp) & ")")
        Next i


        Call LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " : " & CStr(Nr_Imp))
        Ris = Nr_Imp
NextI:
        ImportaDaCSV = Ris
        Exit Function
    End Function
    ''' <summary>
    ''' Looks for accounting rows on the same account within three days either side of the operation
    ''' date, whose Dare equals a credit amount or whose Avere equals a debit amount. Returns the
    ''' chosen entry number, or 0 when none matched.
    ''' </summary>
    Public Function RiconciliazioneAutomatica(iPK As MovimentiBancari_Chiave) As Long
        RiconciliazioneAutomatica_MovCont = 0
        RiconciliazioneAutomatica_Stato = ""
        Try
            Dim DataDa As Date = Conv(iPK.DataCont, VariantType.Date, "")
            DataDa = DataDa.AddDays(-3)
            Dim DataA As Date = Conv(iPK.DataCont, VariantType.Date, "")
            DataA = DataA.AddDays(3)

            Dim Puntcont As Collection
            Puntcont = New Collection

            Dim SQL As String
            SQL = "SELECT * FROM MC_DMOV"
            SQL = SQL & " WHERE DM_CODPC = " & CSQL(iPK.Conto, ConvSQL.Stringa)
            SQL = SQL & " AND (DM_DATAREG BETWEEN " & CSQL(Conv(DataDa, VariantType.Date, ""), ConvSQL.DataOra)
            SQL = SQL & " AND " & CSQL(Conv(DataA, VariantType.Empty, ""), ConvSQL.DataOra) & ")"

            If iPK.Segno = "C" Then
                SQL = SQL & " AND DM_IMPDARE = " & CSQL(Conv(iPK.Importo, VariantType.Empty, ""), ConvSQL.NUMERO) & " "
            Else
                SQL = SQL & " AND DM_IMPAVERE = " & CSQL(Conv(iPK.Importo, VariantType.Empty, ""), ConvSQL.NUMERO) & " "
            End If
            SQL = SQL & " ORDER BY DM_DATAREG"

            Dim DBRead As DBReader = New DBReader(Nothing, Nothing, SQL)
            ' The first match in date order is taken, and a later one replaces it only when its
            ' date equals the operation date. The status becomes RA on the first match and V from
            ' the second on. Example: matches on day -2 with number 101 and on day 0 with number
            ' 105 end with 105 and V.
            Do While DBRead.Read
                Dim DM_DATAREG As Date = Conv(DBRead.FieldValue("DM_DATAREG"), VariantType.Date)
                Dim DM_NUMERO As Long = Conv(DBRead.FieldValue("DM_NUMERO"), VariantType.Long)
                If RiconciliazioneAutomatica_MovCont = 0 Then
                    RiconciliazioneAutomatica_MovCont = Conv(DM_NUMERO, VariantType.Long)
                Else
                    If Conv(DM_DATAREG, VariantType.Date) = Conv(iPK.DataCont, VariantType.Date) Then
                        RiconciliazioneAutomatica_MovCont = Conv(DM_NUMERO, VariantType.Long)
                    End If
                End If
                If RiconciliazioneAutomatica_Stato = StatoRiconciliazione_Automatica Then RiconciliazioneAutomatica_Stato = StatoRiconciliazione_DaVerificare
                If RiconciliazioneAutomatica_Stato = "" Then RiconciliazioneAutomatica_Stato = StatoRiconciliazione_Automatica
            Loop
            DBRead.Close()

        Catch ex As Exception
        End Try
        ' An error part-way through leaves whatever was found up to that point.
        Return RiconciliazioneAutomatica_MovCont
    End Function

    ''' <summary>
    ''' Works on this instance's loaded state rather than on iPK. It creates a two-line accounting
    ''' entry for a movement that has no status yet. It returns 0 instead when the causal's
    ''' accounting causal is the global collection or payment causal.
    ''' </summary>
    Public Function Riconciliazione_CreaMovCont(iPK As MovimentiBancari_Chiave) As Long
        If Stato <> "" Then Return 0
        Dim CausaleCBI As CausaleCBI
        CausaleCBI = Gea.GetCausaleCBI(CAUSALE_CBI)
        If CausaleCBI.CAUS_MOVCONT = Gea.GetGBL_CAUSCONT_INCASSO Then Return 0
        If CausaleCBI.CAUS_MOVCONT = Gea.GetGBL_CAUSCONT_PAGAMENTO Then Return 0

        Dim NewMovCont As Long = 0

        Dim Causale As String = Conv(CausaleCBI.CAUS_MOVCONT, VariantType.String, "")
        ' When the CBI causal has no accounting causal, Gea.GBL_CAUSCONT_GIROCONTO is used.
        If Causale = "" Then Causale = Gea.GBL_CAUSCONT_GIROCONTO
        Dim DataCont As Date = Conv(_Chiave.DataCont, VariantType.Date)
        Dim Conto As String = Conv(_Chiave.Conto, VariantType.String)
        Dim ContoRif As String = Conv(CausaleCBI.Controp, VariantType.String)

        Dim Descri As String = Conv(_Chiave.Descri, VariantType.String)
        Dim Num_Partita As LormeTo.GEA_Numero_Esterno
        Num_Partita.Serie = ""
        Num_Partita.Numero = 0
        Num_Partita.Ext = ""
        Num_Partita.Data = DataCont

        Dim Obj_Rec As LormeTo.MovimentoContabilita = Nothing
        Dim Riga As LormeTo.MovimentiContabilita_Riga


        ' The new entry number is taken from the progressives table under TA_PRGEST and MC before
        ' the entry is built; it is also the value returned.
        Dim PRG As Long = Conv(Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True, 0, 0), VariantType.Long)
        Obj_Rec = New LormeTo.MovimentoContabilita(PRG, True, Nothing, Me, Nothing, Nothing, Nothing)

        Obj_Rec.Causale = Causale
        Obj_Rec.DataComp = DataCont
        Obj_Rec.DataReg = DataCont
        Obj_Rec.Descri = Descri

        Obj_Rec.NumDoc.Serie = ""
        Obj_Rec.NumDoc.Numero = 0
        Obj_Rec.NumDoc.Data = DataCont
        Obj_Rec.NumDoc.Ext = ""

        Obj_Rec.NumProt.Serie = ""
        Obj_Rec.NumProt.Numero = 0
        Obj_Rec.NumProt.Data = DataCont
        Obj_Rec.NumProt.Ext = ""

        '*** Dare 
        ClearCollection(Obj_Rec.MovimentiContabilita_Righe)
        Riga.SetDefault()
        Riga.CodPC = Conto
        Riga.Controp = ContoRif
        If Conv(_Chiave.Segno, VariantType.String) = "C" Then
            Riga.ImpDare = Conv(_Chiave.Importo, VariantType.Double)
        Else
            Riga.ImpAvere = Conv(_Chiave.Importo, VariantType.Double)
        End If

        Riga.Num_Partita = Num_Partita
        Obj_Rec.MovimentiContabilita_Righe.Add(Riga)

        '*** Avere 
        Riga.SetDefault()
        Riga.CodPC = ContoRif
        Riga.Controp = Conto
        If Conv(_Chiave.Segno, VariantType.String) = "C" Then
            Riga.ImpAvere = Conv(_Chiave.Importo, VariantType.Double)
        Else
            Riga.ImpDare = Conv(_Chiave.Importo, VariantType.Double)
        End If
        Riga.Num_Partita = Num_Partita
        Obj_Rec.MovimentiContabilita_Righe.Add(Riga)

        Call Obj_Rec.Salva(True, Nothing, Nothing, 0, True)


        ' Sets the same result fields that RiconciliazioneAutomatica fills, here the new number
        ' with status RA, so callers read them the same way.
        NewMovCont = PRG
        RiconciliazioneAutomatica_MovCont = Conv(NewMovCont, VariantType.Long)
        RiconciliazioneAutomatica_Stato = StatoRiconciliazione_Automatica
        Return RiconciliazioneAutomatica_MovCont
    End Function
End Class
