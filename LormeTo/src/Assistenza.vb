' Maps one row of BO_ASSISTENZA, a recurring service contract keyed by customer, billing date,
' article code, description and variant, onto fields through the DBClass base. The base calls
' TrattaListaChiavi and TrattaListaCampi to bind columns, and ComponiFromJoin adds the customer
' and article masters. The constructor normalises the key and reads the row only when a customer
' code is given. CreaRigaFatturazione turns the contract into an invoice line, and
' InviaAvvisoScadenza reuses that line to build and send an expiry notice. Several methods update
' columns with direct SQL, filtered either by the key as loaded or by a WHERE clause the caller
' supplies. When the company name matches a fixed string, labels, saved output and notice text
' switch to a service-package variant.
Imports ClsB_Base

Public Class Assistenza

    Inherits DBClass

    ''' <summary>
    ''' The key as normalised by the constructor. Every key binding and the WHERE built by
    ''' CambioPK_GetCMDWhere read it. The Cambio and AggiornaData methods never write it back, so
    ''' after they run it still holds the values the row was loaded with.
    ''' </summary>
    Private _Chiave As Assistenza_Chiave
    Private DescCodArt As String

    ''' <summary>
    ''' Customer name. It is bound with the key list but tagged with AN_ANAG, so its value comes
    ''' through the customer join in ComponiFromJoin rather than from BO_ASSISTENZA.
    ''' </summary>
    Public DescClifor As String

    Public Sub New(Optional ByVal Key As Assistenza_Chiave = Nothing, Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing)

        ' Sharing the parent's transaction object lets this record be read and saved inside the
        ' caller's unit of work.
        If ClsFather IsNot Nothing Then
            Me.SetTransactionObject(ClsFather)
        End If

        Me.Table = "BO_ASSISTENZA"
        Me.DescrizioneOggettoDBClass = "Assistenza"

        ' Defaults are applied before any read, so a record that is not read keeps default field
        ' values.
        Me.SetPropertiesDefault()

        ' Each key part is coerced to its column type, so later SQL text and comparisons always
        ' get a string or a date even when the caller left a part unset.
        Key.CliFor = ClsB_Base.Conv(Key.CliFor, VariantType.String)
        Key.DataFatturazione = ClsB_Base.Conv(Key.DataFatturazione, VariantType.Date)
        Key.CodArt = ClsB_Base.Conv(Key.CodArt, VariantType.String)
        Key.Var = ClsB_Base.Conv(Key.Var, VariantType.String)
        Key.Descri = ClsB_Base.Conv(Key.Descri, VariantType.String)

        Me._Chiave = Key

        ' An empty customer code means a new record: nothing is read and the fields keep their
        ' defaults.
        If ClsB_Base.Conv(Key.CliFor, VariantType.String) <> "" Then
            Me.ReadTable()
        End If

        ' When the stored period start is earlier than 2000, which includes a record that was
        ' never read, the period start falls back to the billing date from the key.
        If ClsB_Base.Conv(Me.DataInizioServizio, VariantType.Date) < #1/1/2000# Then
            Me.DataInizioServizio = ClsB_Base.Conv(Key.DataFatturazione, VariantType.Date)
        End If

    End Sub

    Public Function GetChiave() As Assistenza_Chiave

        Return Me._Chiave

    End Function

    ''' <summary>
    ''' Lists the key columns in order. Each column is passed with the _Chiave member it is bound to
    ''' and with the same TIPO, so this one list describes the key for whatever operation the base
    ''' class runs. AS_DATAINIZIO holds the billing date. The period start is a separate column,
    ''' AS_DATA_PRIMO_GG_PERIODO.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)

        'Chiavi -------------------------------------------------

        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "AS_CLIFOR", Me._Chiave.CliFor, Me._Chiave.CliFor, 5, "Cod.Cliente" & vbCrLf & "Cliente destinatario (o fornitore mittente) del documento", "", "", False)
        ' Sits in the key list but is tagged with AN_ANAG. CambioPK_GetCMDWhere leaves it out and
        ' matches only the five BO_ASSISTENZA key columns.
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "AN_RAGSOC", Me.DescClifor, "", 15, "Cliente" & vbCrLf & "Cliente destinatario (o fornitore mittente) del documento", "AN_ANAG", "", True)

        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "AS_DATAINIZIO", Me._Chiave.DataFatturazione, Me._Chiave.DataFatturazione, 10, "Data Prossima Fatturazione" & vbCrLf & "Data prossima fatturazione del servizio salvo disdetta", "", "", False)

        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "AS_CODART", Me._Chiave.CodArt, Me._Chiave.CodArt, 18, "Codice Articolo" & vbCrLf & "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi")
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "AS_DESCRART", Me._Chiave.Descri, Me._Chiave.Descri, 50, "Articolo" & vbCrLf & "Codice e descrizione dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se presente solo la descrizione non verrà creato il movimento di magazzino" & vbCrLf & "Per rendere più veloce il caricamento, disattivare Provvigioni, Promozioni, Imballi, Sottoscorta, Articoli Alternativi")
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "AS_VAR", Me._Chiave.Var, Me._Chiave.Var, 4, "Variante" & vbCrLf & "Fase o Variante dell'articolo oggetto della compravendita e/o del carico/scarico" & vbCrLf & "Se non presente si intende il prodotto finito")

    End Sub

    ''' <summary>
    ''' Binds the non-key columns. The captions for the four commission columns depend on the global
    ''' commission option and on the company name.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)

        Dim LabelField As String

        'Fields -------------------------------------------------

        Me.TrattaCampi(TIPO, Me.ListFields, "AS_DATA_PRIMO_GG_PERIODO", Me.DataInizioServizio, Now.Date, 32000, "Data Inizio Periodo" & vbCrLf & "Primo giorno del periodo coperto dal servizio")
        Me.TrattaCampi(TIPO, Me.ListFields, "AS_SERVIZIO_SOSPESO", Me.ServizioSospeso, False, 10, "Sospeso" & vbCrLf & "Indica che il Servizio è stato Sospeso" & vbCrLf & "Non viene emessa alcuna fattura se prima non si riattiva il servizio eliminando la spunta")
        Me.TrattaCampi(TIPO, Me.ListFields, "AS_MESI", Me.Mesi, 12, 5, "Mesi" & vbCrLf & "N.mesi di durata del servizio")
        Me.TrattaCampi(TIPO, Me.ListFields, "AS_QTA", Me.Qta.Qta, 1, 5, "Quantità" & vbCrLf & "Quantità di servizi in assistenza." & vbCrLf & "Nel caso di beni fisici (prodotti o asset) contiene il numero di articoli in assistenza.")
        Me.TrattaCampi(TIPO, Me.ListFields, "AS_QTAMAX_ASCALARE", Me.QtaAScalare, 1, 5, "Ticket Disponibili" & vbCrLf & "Ticket/Ore/GG inclusi nel servizio e ancora disponibili")

        Me.TrattaCampi(TIPO, Me.ListFields, "AS_PREZZO", Me.Pre.Prezzo, 0, 11, "Prezzo" & vbCrLf & "Prezzo e sconti applicati")
        Me.TrattaCampi(TIPO, Me.ListFields, "AS_SC1", Me.Pre.Sc1, 0, 5, "Sc.1" & vbCrLf & "Prezzo e sconti applicati")
        Me.TrattaCampi(TIPO, Me.ListFields, "AS_SC2", Me.Pre.Sc2, 0, 5, "Sc.2" & vbCrLf & "Prezzo e sconti applicati")
        Me.TrattaCampi(TIPO, Me.ListFields, "AS_SC3", Me.Pre.Sc3, 0, 5, "Sc.3" & vbCrLf & "Prezzo e sconti applicati")

        ' The four commission captions stay empty unless the commission option is on. The
        ' company-name check comes second, so when it matches it relabels these columns as service
        ' flags whatever that option says.
        Dim strProvvAg As String = ""
        Dim strImporto1 As String = ""
        Dim strProvvSub As String = ""
        Dim strImporto2 As String = ""

        If Gea.GetGBL_PROVVIGIONI = True Then
            strProvvAg = "% Provv.Agente" & vbCrLf & "Percentuale/Importo di provvigione sulla vendita dell'articolo"
            strImporto1 = "Imp. Provv.Agente" & vbCrLf & "Percentuale/Importo di provvigione sulla vendita dell'articolo"
            strProvvSub = "% Provv.Subagente" & vbCrLf & "Percentuale/Importo di provvigione sulla vendita dell'articolo"
            strImporto2 = "Imp. Provv.Subagente" & vbCrLf & "Percentuale/Importo di provvigione sulla vendita dell'articolo"
        End If

        Dim pCOMPANY As Boolean = False
        If UCase(Mid(ClsB_Base.GetCOMPANY_NAME, 1, 15)) = "SANTORO ANDREAS" Then
            pCOMPANY = True
            strProvvAg = "Srv.Rete"
            strImporto1 = "Srv.Multi"
            strProvvSub = "Srv.DBS"
            strImporto2 = "Srv.Contab"
        End If

        Me.TrattaCampi(TIPO, Me.ListFields, "AS_PROVVAG", Me.Pre.ProvvAg, 0, 5, strProvvAg)
        Me.TrattaCampi(TIPO, Me.ListFields, "AS_IMPPROVVAG", Me.Pre.ImpProvvAg, 0, 9, strImporto1)
        Me.TrattaCampi(TIPO, Me.ListFields, "AS_PROVVSUB", Me.Pre.ProvvSub, 0, 5, strProvvSub)
        Me.TrattaCampi(TIPO, Me.ListFields, "AS_IMPPROVVSUB", Me.Pre.ImpProvvSub, 0, 9, strImporto2)

        Me.TrattaCampi(TIPO, Me.ListFields, "AS_ESENZ", Me.Iva.Esenz, "", 3, "Cod.Esenzione" & vbCrLf & "Causale di esenzione, sarà usato in automatico (ma modificabile) al momento della registrazione dei documenti e delle scritture contabili" & vbCrLf & "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella")
        Me.TrattaCampi(TIPO, Me.ListFields, "AS_PERCIVA", Me.Iva.PercIVA, 0, 5, "%IVA" & vbCrLf & "Aliquota IVA che viene applicata in automatico (ma modificabile) durante la generazione dei documenti e delle scritture contabili" & vbCrLf & "Deve essere indicata solo se diversa dal regime di IVA ordinario")

        LabelField = "Note" & vbCrLf & "Note libere da stampare di seguito alla descrizione della voce di spesa" & vbCrLf & "Possono contenere la descrizione aggiuntiva dell'articolo o altre informazioni"
        Me.TrattaCampi(TIPO, Me.ListFields, "AS_NOTE", Me.Note, "", 32000, LabelField)
        ' The caption comes from GetLabelMatr, so the company switch applies here in the same way
        ' as anywhere else that caption is requested.
        Me.TrattaCampi(TIPO, Me.ListFields, "AS_MATR", Me.Matr, "", 32000, Me.GetLabelMatr())

        ' These contact fields carry AN_ANAG and come from the customer master through the join.
        Me.TrattaCampi(TIPO, Me.ListFields, "AN_EMAIL", Me.Anag_Email, "", 25, "Email" & vbCrLf & "..", "AN_ANAG", "", True)
        Me.TrattaCampi(TIPO, Me.ListFields, "AN_SKYPE", Me.Anag_Skype, "", 90, "Skype" & vbCrLf & "..", "AN_ANAG", "", True)
        Me.TrattaCampi(TIPO, Me.ListFields, "AN_REFERENTE", Me.Anag_Referente, "", 20, "Referente" & vbCrLf & "..", "AN_ANAG", "", True)
        Me.TrattaCampi(TIPO, Me.ListFields, "AN_CODMERC", Me.Anag_CodDestinatarioFatturaPA, "", 10, "Cod.Univoco SDI" & vbCrLf & "..", "AN_ANAG", "", True)

        ' The captions for the ten jolly fields are fetched by index, 1 to 10, from
        ' LormeTo.GetGBL_ANJOLLY.
        Me.TrattaCampi(TIPO, Me.ListFields, "AN_JOLLY1", Me.Anag_Jolly.J1, "", 15, LormeTo.GetGBL_ANJOLLY(1), "AN_ANAG", "", True)
        Me.TrattaCampi(TIPO, Me.ListFields, "AN_JOLLY2", Me.Anag_Jolly.J2, "", 15, LormeTo.GetGBL_ANJOLLY(2), "AN_ANAG", "", True)
        Me.TrattaCampi(TIPO, Me.ListFields, "AN_JOLLY3", Me.Anag_Jolly.J3, "", 15, LormeTo.GetGBL_ANJOLLY(3), "AN_ANAG", "", True)
        Me.TrattaCampi(TIPO, Me.ListFields, "AN_JOLLY4", Me.Anag_Jolly.J4, "", 15, LormeTo.GetGBL_ANJOLLY(4), "AN_ANAG", "", True)
        Me.TrattaCampi(TIPO, Me.ListFields, "AN_JOLLY5", Me.Anag_Jolly.J5, "", 15, LormeTo.GetGBL_ANJOLLY(5), "AN_ANAG", "", True)
        Me.TrattaCampi(TIPO, Me.ListFields, "AN_JOLLY6", Me.Anag_Jolly.J6, "", 15, LormeTo.GetGBL_ANJOLLY(6), "AN_ANAG", "", True)
        Me.TrattaCampi(TIPO, Me.ListFields, "AN_JOLLY7", Me.Anag_Jolly.J7, "", 15, LormeTo.GetGBL_ANJOLLY(7), "AN_ANAG", "", True)
        Me.TrattaCampi(TIPO, Me.ListFields, "AN_JOLLY8", Me.Anag_Jolly.J8, "", 15, LormeTo.GetGBL_ANJOLLY(8), "AN_ANAG", "", True)
        Me.TrattaCampi(TIPO, Me.ListFields, "AN_JOLLY9", Me.Anag_Jolly.J9, "", 15, LormeTo.GetGBL_ANJOLLY(9), "AN_ANAG", "", True)
        Me.TrattaCampi(TIPO, Me.ListFields, "AN_JOLLY10", Me.Anag_Jolly.J10, "", 15, LormeTo.GetGBL_ANJOLLY(10), "AN_ANAG", "", True)

        Me.TrattaCampi(TIPO, Me.ListFields, "AN_INSOLVENTE", Me.Anag_Insolvente, "", 10, "Insolvente" & vbCrLf & "..", "AN_ANAG", "", True)

        Me.TrattaCampi(TIPO, Me.ListFields, "AN_NOTE", Me.Anag_Note, "", 25, "Note Cliente" & vbCrLf & "..", "AN_ANAG", "", True)

        ' DataUltMod is stamped with Now by Salva_SettaProprietaClasse before each save, and this
        ' binding is what carries that value.
        Me.TrattaCampi(TIPO, Me.ListFields, "AS_DATAULT", Me.DataUltMod, Now, 32000)

    End Sub

    ''' <summary>
    ''' Returns the caption and help text for AS_MATR. When the first 15 characters of the company
    ''' name, upper-cased, equal the fixed string, the field instead lists user companies one per
    ''' line. BF_StringPerFileService reads it in that form.
    ''' </summary>
    Public Function GetLabelMatr() As String

        GetLabelMatr = "Matricole" & vbCrLf & "Elenco delle matricole o dei numeri di serie dei prodotti" & vbCrLf & "Riportare una matricola per ogni riga del campo e non inserire qui altre informazioni diverse dalla matricola stessa" & vbCrLf & "Se indicate le matricole, il numero di righe di questo campo deve corrispondere alla quantità"

        If UCase(Mid(ClsB_Base.GetCOMPANY_NAME, 1, 15)) = "SANTORO ANDREAS" Then
            GetLabelMatr = "Aziende Utenti (Rag.Soc.)" & vbCrLf & "Elenco Rag.Sociale delle aziende utenti"
        End If

    End Function

    ''' <summary>
    ''' Starts from the bare table name and lets the base helper attach AN_ANAG on the customer code
    ''' and MA_ANAG on the article code. The "FROM " prefix is added last so the helper works only
    ''' on the table expression.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String

        Dim cmd As String

        cmd = Me.Table

        cmd = MyBase.ComponiFromJoin_TestLinkTable_Master(cmd, "AN_ANAG", Me.Table & ".AS_CLIFOR = AN_ANAG.AN_COD")
        cmd = MyBase.ComponiFromJoin_TestLinkTable_Master(cmd, "MA_ANAG", Me.Table & ".AS_CODART = MA_ANAG.MA_COD")

        cmd = "FROM " & cmd

        Return cmd

    End Function

    ''' <summary>
    ''' Runs the base delete start phase, then returns what Elimina_Stop gives for the last error
    ''' code recorded during that phase.
    ''' </summary>
    Public Function Elimina(Optional ByVal LabelValidate As Object = Nothing) As Integer

        Me.Elimina_Start(LabelValidate)

        Return Me.Elimina_Stop(Me.DBCLASS_ULTERR)

    End Function

    ''' <summary>
    ''' Looks up a contract key by customer, article and serial number. The serial is matched with
    ''' LIKE, and CSQL gets an extra True argument, rather than testing for equality. This fits
    ''' AS_MATR holding several serials, one per line. When no row matches, or any exception occurs,
    ''' a new empty key is returned, which the constructor treats as "do not read".
    ''' </summary>
    Public Function GetAssistKey(ByVal iCodCli As String, ByVal iCodArt As String, iMatricola As String) As Assistenza_Chiave

        Dim Cmd As String
        Dim rsC As ClsB_Base.DBReader

        GetAssistKey = New Assistenza_Chiave

        Try

            Cmd = "SELECT * FROM " & Me.Table
            Cmd = Cmd & " WHERE AS_CLIFOR = " & DBFunct.CSQL(iCodCli, ConvSQL.StringSql)
            Cmd = Cmd & " AND AS_CODART = " & DBFunct.CSQL(iCodArt, ConvSQL.StringSql)
            Cmd = Cmd & " AND AS_MATR LIKE " & DBFunct.CSQL(iMatricola, ConvSQL.StringSql, True)

            rsC = New ClsB_Base.DBReader(Nothing, Nothing, Cmd, False, Nothing)

            ' Only the first row is used. The query has no ORDER BY, so if several contracts
            ' match, the database's row order decides which one is returned.
            If rsC.Read = True Then

                GetAssistKey.CliFor = ClsB_Base.Conv(rsC.FieldValue("AS_CLIFOR"), VariantType.String)
                GetAssistKey.DataFatturazione = ClsB_Base.Conv(rsC.FieldValue("AS_DATAINIZIO"), VariantType.Date)

                GetAssistKey.CodArt = ClsB_Base.Conv(rsC.FieldValue("AS_CODART"), VariantType.String)
                GetAssistKey.Descri = ClsB_Base.Conv(rsC.FieldValue("AS_DESCRART"), VariantType.String)
                GetAssistKey.Var = ClsB_Base.Conv(rsC.FieldValue("AS_VAR"), VariantType.String)

            End If

            rsC.Close()
            rsC = Nothing

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Clears GBL_WORKING_MONITOR, runs the base save start and stop phases, and keeps the stop
    ''' result in DBCLASS_ULTERR.
    ''' </summary>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "", Optional ByVal SaveDetails As Boolean = False) As Integer

        GBL_WORKING_MONITOR = ""
        Me.Salva_Start(NoVerify, DBM, LabelValidate)

        DBCLASS_ULTERR = Me.Salva_Stop(Me.DBCLASS_ULTERR)

        ' Under the company variant the service file is rewritten after the save. This check does
        ' not look at DBCLASS_ULTERR, so the file is written whatever the save reported.
        If UCase(Mid(ClsB_Base.GetCOMPANY_NAME, 1, 15)) = "SANTORO ANDREAS" Then
            Me.BF_StringPerFileService()
        End If

        Return DBCLASS_ULTERR

    End Function

    ''' <summary>
    ''' Builds the invoice line for one renewal period from this contract. Any exception stops the
    ''' build, and the row filled so far is still returned with quantity, price and VAT.
    ''' </summary>
    Public Function CreaRigaFatturazione() As Documenti_Riga

        Dim rPAssist As Documenti_Riga
        Dim rsM As LormeTo.MagaRead
        Dim Cli As LormeTo.Anag
        Dim X As String
        Dim DataIni, DataFin As Date

        rPAssist = New Documenti_Riga
        rPAssist.SetDefault()

        Try

            ' The customer is loaded first for its language, which decides whether article
            ' descriptions are translated.
            Cli = Gea.GetAnag(Me.GetChiave.CliFor)

            Dim CodArt As String = Me.GetChiave.CodArt
            Dim DesArt As String = Me.GetChiave.Descri
            Dim CodVar As String = Me.GetChiave.Var

            DataIni = ClsB_Base.Conv(Me.DataInizioServizio, VariantType.Date)
            DataFin = DataIni

            ' A period that starts on day 1 ends on the last day of a calendar month: with Mesi 12
            ' it ends on the last day of the eleventh month after the start month. Any other start
            ' day ends the day before the same day Mesi months later. For example, a start on the
            ' 15th with Mesi 3 ends on the 14th three months later.
            If DataIni.Day = 1 Then
                DataFin = DataFin.AddMonths(Me.Mesi - 1)
                DataFin = ClsB_Base.UltimoDelMese(DataFin.Month, DataFin.Year)
            Else
                DataFin = DataFin.AddMonths(Me.Mesi)
                DataFin = DataFin.AddDays(-1)
            End If

            rPAssist.Art = CodArt
            rPAssist.DescrArt = DesArt

            X = ""
            ' When the global service product exists in the article master, the line carries that
            ' product and the contract's own article is described inside the notes. Otherwise the
            ' line keeps the contract's code and description, and the notes hold only Note and the
            ' period.
            rsM = New LormeTo.MagaRead(Gea.GBL_PROD_ASSIST, "*", Global.ClsB_Base.GlobalLanguage.Undefined)
            If rsM.Exist = True Then

                rPAssist.Art = Gea.GBL_PROD_ASSIST
                rPAssist.DescrArt = rsM.Descri

                Dim DesAgg2 As String = rsM.DesAgg
                If Cli.Lingua <> Global.ClsB_Base.GlobalLanguage.Undefined Then
                    Gea.TraduzioneDescrizioneArticoli(Cli.Lingua, rPAssist.Art, rPAssist.DescrArt, DesAgg2)
                End If

                If ClsB_Base.Conv(DesAgg2, VariantType.String) <> "" Then
                    X = X & ClsB_Base.Conv(DesAgg2, VariantType.String) & vbCrLf
                End If

                ' With no article code, or a code not found in the master, the contract
                ' description is written as it is. Otherwise the master description, translated
                ' when the customer has a language, gets the code and variant appended. Code A1
                ' with variant V2 gives "Desc (A1/V2)", and with no variant gives "Desc (A1)".
                If ClsB_Base.Conv(CodArt, VariantType.String) = "" Then

                    X = X & DesArt & vbCrLf

                Else

                    Dim MaRead As LormeTo.MagaRead = Gea.GetMagaRead(CodArt)
                    If MaRead.Exist = False Then
                        X = X & DesArt & vbCrLf
                    Else

                        DesArt = ClsB_Base.Conv(MaRead.Descri, VariantType.String)
                        Dim iDesAgg As String = ClsB_Base.Conv(MaRead.DesAgg, VariantType.String)
                        If Cli.Lingua <> Global.ClsB_Base.GlobalLanguage.Undefined Then
                            Gea.TraduzioneDescrizioneArticoli(Cli.Lingua, CodArt, DesArt, iDesAgg)
                        End If

                        CodVar = ClsB_Base.Conv(CodVar, VariantType.String)
                        If ClsB_Base.Conv(CodVar, VariantType.String) <> "" Then
                            CodVar = "/" & CodVar
                        End If

                        DesArt = DesArt & " (" & CodArt & CodVar & ")"
                        X = X & DesArt & vbCrLf

                        ' The extra description goes into the notes only when the article is
                        ' flagged for display in documents.
                        If MaRead.DesAggInDoc Then
                            X = X & iDesAgg & vbCrLf
                        End If

                    End If

                End If

            End If

            If ClsB_Base.Conv(Me.Note, VariantType.String) <> "" Then
                X = X & Me.Note & vbCrLf
            End If

            ' The period line is indented by three spaces and is always the last line of the
            ' notes.
            X = X & "   " & ClsB_Base.Conv(DataIni, VariantType.String) & "-" & ClsB_Base.Conv(DataFin, VariantType.String) & vbCrLf

            rPAssist.Note = X

            ' The sales contra account comes from the service product, and falls back to the
            ' global default when that is empty.
            rPAssist.Contropartita = rsM.ContrVen
            If rPAssist.Contropartita = "" Then rPAssist.Contropartita = Gea.GetGBL_CONTRVEN()

            ' Quantity, price and VAT are copied from the contract here and again in the Catch
            ' branch, so the line is priced whether or not the description steps succeed.
            rPAssist.Qta = Me.Qta
            rPAssist.Pre = Me.Pre
            rPAssist.Iva = Me.Iva

        Catch ex As Exception

            rPAssist.Qta = Me.Qta
            rPAssist.Pre = Me.Pre
            rPAssist.Iva = Me.Iva

        End Try

        Return rPAssist


    End Function

    ''' <summary>
    ''' Builds "key:value" text, one entry per line, that describes the service, and passes it with
    ''' the customer code to GeaPRM.GNWebService_SERVICE_WriteFile. MailService is always empty. The
    ''' TOSHOW marker line separates the user companies, start date, months and suspension flag from
    ''' the entries after it.
    ''' </summary>
    Public Sub BF_StringPerFileService()

        Dim ContentService As String = ""
        Dim MailService As String = ""

        ' An empty Matr only shows a message. The text is still built and written, with an empty
        ' company list.
        If Me.Matr = "" Then
            ClsB_Base.Messaggio("Devono essere indicate le aziende utenti" & vbCrLf & "Una per riga, riportare le ragione sociale presente nei 'Dati Anagrafici'")
        End If

        Dim AziendeUtenti As String = Me.Matr
        ' The Matr lines become one semicolon-separated value, so "A" and "B" on two lines become
        ' "A;B" and the entry stays on a single output line.
        AziendeUtenti = AziendeUtenti.Replace(vbCrLf, ";")
        ContentService = ContentService & "AziendeUtenti:" & AziendeUtenti & vbCrLf

        ContentService = ContentService & "DataInizioServizio:" & ClsB_Base.ConvDS(Me.DataInizioServizio) & vbCrLf
        ContentService = ContentService & "Mesi:" & ClsB_Base.Conv(Me.Mesi, VariantType.String) & vbCrLf
        ContentService = ContentService & "Sospeso:" & ClsB_Base.ConvBooleanSINO(Me.ServizioSospeso) & vbCrLf

        ContentService = ContentService & "TOSHOW" & vbCrLf

        ' The service name is the key description, or the article master description when that is
        ' empty. Any "aaaa" in it is replaced by the year of DataInizioServizio.
        Dim Servizio As String = ClsB_Base.Conv(Me._Chiave.Descri, VariantType.String)
        If Servizio = "" Then
            Dim rs As New MagaRead(Me._Chiave.CodArt, "*", Global.ClsB_Base.GlobalLanguage.Undefined)
            Servizio = rs.Descri
        End If
        Servizio = Servizio.Replace("aaaa", CStr(Year(Me.DataInizioServizio)))
        ContentService = ContentService & "Servizio:" & ClsB_Base.Conv(Servizio, VariantType.String) & " [" & ClsB_Base.Conv(Me._Chiave.CodArt, VariantType.String) & "]" & vbCrLf

        ' Expiry is the start date plus Mesi months, minus one day. For a start on day 1 this is
        ' the same month-end date that CreaRigaFatturazione prints.
        Dim DataScad As Date = Me.DataInizioServizio.AddMonths(Me.Mesi)
        DataScad = DataScad.AddDays(-1)
        ContentService = ContentService & "Scadenza:" & ClsB_Base.ConvDS(DataScad) & vbCrLf

        ' Under the company variant the commission columns act as service flags. A positive
        ' AS_PROVVAG marks network/cloud, AS_IMPPROVVAG marks multi, and AS_IMPPROVVSUB marks
        ' supplementary services. AS_PROVVSUB is not read here.
        If Me.Pre.ProvvAg > 0 Then
            ContentService = ContentService & "Rete/Cloud" & ":SI" & vbCrLf
        Else
            ContentService = ContentService & "Rete/Cloud" & ":NO" & vbCrLf
        End If

        If Me.Pre.ImpProvvAg > 0 Then
            ContentService = ContentService & "Multi" & ":SI" & vbCrLf
        Else
            ContentService = ContentService & "Multi" & ":NO" & vbCrLf
        End If

        If Me.Pre.ImpProvvSub > 0 Then
            ContentService = ContentService & "Servizi Supplementari (CNT/PRD)" & ":SI" & vbCrLf
        Else
            ContentService = ContentService & "Servizi Supplementari (CNT/PRD)" & ":NO" & vbCrLf
        End If

        ContentService = ContentService & "Ticket Disponibili" & ":" & ClsB_Base.Conv(Me.QtaAScalare, VariantType.String) & vbCrLf

        Call GeaPRM.GNWebService_SERVICE_WriteFile(Me._Chiave.CliFor, MailService, ContentService)

    End Sub

    ''' <summary>
    ''' Reads the ServiceName entry from Note through Gea.GetFromBlob and returns True only when it
    ''' equals "SI". Any other value gives False.
    ''' </summary>
    Public Function BF_HasService(ByVal ServiceName As String) As Boolean

        Dim X As String
        X = Gea.GetFromBlob(Me.Note, ServiceName)
        If X = "SI" Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Stamps the last-modified time that the AS_DATAULT binding writes.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer

        Me.DataUltMod = Now

    End Function

    ''' <summary>
    ''' Resets the validation state, then checks for an empty customer code and for a zero price.
    ''' Both checks always run, and NoValidate is returned when ErroreValidazione has set
    ''' ValidateOnError.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer

        Me.ValidateOnError = False
        Me.ValidateError = ""

        If Me._Chiave.CliFor = "" Then
            Me.ErroreValidazione("Cliente mancante")
        End If

        If Me.Pre.Prezzo = 0 Then
            Me.ErroreValidazione("Prezzo mancante")
        End If

        If Me.ValidateOnError = True Then
            Return ErrInt.NoValidate
        Else

        End If

    End Function

    ''' <summary>
    ''' Copies of customer master fields. They are bound only through AN_ANAG fields in
    ''' TrattaListaCampi, and nothing in the class assigns them directly.
    ''' </summary>
    Private Anag_Email As String
    Private Anag_Skype As String
    Private Anag_Referente As String

    Private Anag_Jolly As LormeTo.GEA_Jolly
    Private Anag_Insolvente As Boolean
    Private Anag_Note As String

    Private Anag_CodDestinatarioFatturaPA As String

    ''' <summary>
    ''' First day of the period being billed, stored in AS_DATA_PRIMO_GG_PERIODO. It is distinct
    ''' from the billing date held in the key.
    ''' </summary>
    Public DataInizioServizio As DateTime
    Public Mesi As Integer
    Public Qta As LormeTo.GEA_Quantita
    ''' <summary>
    ''' Remaining tickets, hours or days according to its caption. BF_StringPerFileService writes it
    ''' out as "Ticket Disponibili".
    ''' </summary>
    Public QtaAScalare As Single = 0
    Public ServizioSospeso As Boolean = False
    Public Pre As LormeTo.GEA_Prezzi
    Public Iva As LormeTo.GEA_IVA

    Public Matr As String
    Public Note As String
    Public Pagam As String = ""
    Public Progetto As String = ""

    ''' <summary>
    ''' Recomputed from Pre by CalcolaImporto, with 1 as the second argument, on every read, so it
    ''' follows any later change to the prices or discounts.
    ''' </summary>
    Public ReadOnly Property PrezzoScontato As Double
        Get
            Return CalcolaImporto(Me.Pre, 1)
        End Get
    End Property

    ''' <summary>
    ''' Writes a new billing date and period start in a single UPDATE filtered by GeneraWherePK. It
    ''' returns 214 when ExecuteSQL reports an error, and DbCommandFailed when the WHERE is empty or
    ''' more than one row was touched. The in-memory key keeps the old billing date.
    ''' </summary>
    Public Function AggiornaData(ByVal NewDateFatt As Date, ByVal NewDateInizPeriodo As Date) As Integer

        Dim Msg, CMD As String
        Dim dateInizioPrestaz As Date

        If NewDateFatt.Year < 2000 Then

            dateInizioPrestaz = Me._Chiave.DataFatturazione
            dateInizioPrestaz.AddMonths(Me.Mesi)

        End If

        Msg = "Data Canone Assistenza non aggiornata"
        CMD = ""

        Dim NUMREC_UPDATE As Integer

        ' An empty WHERE would make the UPDATE touch every row, so the statement runs only when
        ' GeneraWherePK returns text.
        If Me.GeneraWherePK() <> "" Then

            CMD = CMD & "UPDATE " & Me.Table & " SET AS_DATAINIZIO = " & DBFunct.CSQL(NewDateFatt, ConvSQL.DateSql) & ", AS_DATA_PRIMO_GG_PERIODO =  " & DBFunct.CSQL(NewDateInizPeriodo, ConvSQL.DateSql) & " " & Me.GeneraWherePK()
            Me.DBCLASS_ULTERR = DBFunct.ExecuteSQL(CMD, Me.DBC_Command, "", Me.DBC_CN, , , NUMREC_UPDATE)

            If Me.DBCLASS_ULTERR > 0 Then

                Me.ErroreValidazione(Msg)
                AggiornaData = 214

            Else

                ' The number of changed rows comes back through NUMREC_UPDATE. More than one is
                ' reported as a failure, with the count in the message.
                If NUMREC_UPDATE > 1 Then
                    Me.ErroreValidazione(Msg & "Si è tentato di aggiornare " & CStr(NUMREC_UPDATE) & " registrazioni. " & Traduci("Operazione non consentita", Global.ClsB_Base.GlobalLanguage.Language98))
                    AggiornaData = ErrInt.DbCommandFailed
                Else

                End If

            End If

        Else

            Me.ErroreValidazione(Msg)
            AggiornaData = ErrInt.DbCommandFailed

        End If

    End Function

    ''' <summary>
    ''' Sets the three discounts on every row matched by W_WHERE. The caller must supply the whole
    ''' clause, including the WHERE keyword. The update is not limited to this record's key, and an
    ''' empty W_WHERE matches every row.
    ''' </summary>
    Public Sub AggiornaSconti(ByVal W_WHERE As String, ByVal Sc1 As Single, ByVal Sc2 As Single, ByVal Sc3 As Single)

        Dim CMD As String = ""
        CMD = CMD & "UPDATE " & Me.Table & " SET AS_SC1 = " & DBFunct.CSQL(Sc1, ConvSQL.NumberSql) & ", AS_SC2 = " & DBFunct.CSQL(Sc2, ConvSQL.NumberSql) & ", AS_SC3 = " & DBFunct.CSQL(Sc3, ConvSQL.NumberSql) & " "
        CMD = CMD & W_WHERE
        Call DBFunct.ExecuteSQL(CMD)

    End Sub

    ''' <summary>
    ''' Like AggiornaSconti, but for the agent and sub-agent percentages. The two amount columns,
    ''' AS_IMPPROVVAG and AS_IMPPROVVSUB, are left untouched.
    ''' </summary>
    Public Sub AggiornaProvvigioni(ByVal W_WHERE As String, ByVal ProvvAg As Single, ByVal ProvvSub As Single)

        Dim CMD As String = ""
        CMD = CMD & "UPDATE " & Me.Table & " SET AS_PROVVAG = " & DBFunct.CSQL(ProvvAg, ConvSQL.NumberSql) & ", AS_PROVVSUB = " & DBFunct.CSQL(ProvvSub, ConvSQL.NumberSql) & " "
        CMD = CMD & W_WHERE
        Call DBFunct.ExecuteSQL(CMD)

    End Sub

    ''' <summary>
    ''' Changes the billing date, which is part of the key, on the row matched by the full key as
    ''' loaded. It returns ExecuteSQL's result, or the initial 3 when an exception stops it. _Chiave
    ''' is not changed, so this object keeps pointing at the old key.
    ''' </summary>
    Public Function CambioDataFatturazione(ByVal NewDate As Date) As Long

        CambioDataFatturazione = 3

        Try

            Dim CMD As String = ""

            CMD = CMD & "UPDATE " & Me.Table & " SET AS_DATAINIZIO = " & DBFunct.CSQL(NewDate, ConvSQL.DateSql) & " "
            CMD = CMD & Me.CambioPK_GetCMDWhere
            CambioDataFatturazione = DBFunct.ExecuteSQL(CMD)

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Same pattern as CambioDataFatturazione, for the article code and description, which are both
    ''' key columns. It returns 3 if an exception occurs.
    ''' </summary>
    Public Function CambioCodiceArticolo(ByVal NewCod As String, ByVal NewDesc As String) As Long

        CambioCodiceArticolo = 3

        Try

            Dim CMD As String = ""

            CMD = CMD & "UPDATE " & Me.Table & " SET AS_CODART = " & DBFunct.CSQL(NewCod, ConvSQL.StringSql) & ", AS_DESCRART = " & DBFunct.CSQL(NewDesc, ConvSQL.StringSql) & "  "
            CMD = CMD & Me.CambioPK_GetCMDWhere
            CambioCodiceArticolo = DBFunct.ExecuteSQL(CMD)

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Matches all five BO_ASSISTENZA key parts from _Chiave, and starts with " WHERE" so it can be
    ''' appended directly after a SET list.
    ''' </summary>
    Private Function CambioPK_GetCMDWhere() As String

        CambioPK_GetCMDWhere = ""

        CambioPK_GetCMDWhere = CambioPK_GetCMDWhere & " WHERE AS_CLIFOR = " & DBFunct.CSQL(Me._Chiave.CliFor, ConvSQL.StringSql) & " "
        CambioPK_GetCMDWhere = CambioPK_GetCMDWhere & " AND AS_DATAINIZIO = " & DBFunct.CSQL(Me._Chiave.DataFatturazione, ConvSQL.DateSql) & " "
        CambioPK_GetCMDWhere = CambioPK_GetCMDWhere & " AND AS_CODART = " & DBFunct.CSQL(Me._Chiave.CodArt, ConvSQL.StringSql) & " "
        CambioPK_GetCMDWhere = CambioPK_GetCMDWhere & " AND AS_DESCRART = " & DBFunct.CSQL(Me._Chiave.Descri, ConvSQL.StringSql) & " "
        CambioPK_GetCMDWhere = CambioPK_GetCMDWhere & " AND AS_VAR = " & DBFunct.CSQL(Me._Chiave.Var, ConvSQL.StringSql) & " "

    End Function

    ''' <summary>
    ''' Builds an expiry notice. isHTML switches between bold tags with &amp;nbsp; indents and plain
    ''' spaces. Plain text goes to InvioEMail_Form. HTML is converted, then either returned as the
    ''' subject, a line break and the body when bRetBody is set, or sent from COMPANY_EMAIL. In
    ''' every other case the function returns an empty string.
    ''' </summary>
    Public Function InviaAvvisoScadenza(ByVal isHTML As Boolean, Optional ByVal bMsg As Boolean = False, Optional ByVal bRetBody As Boolean = False) As String

        Dim timg As String = ""
        Dim timg2 As String = ""
        Dim ts As String = "      "

        If isHTML = True Then

            timg = "<b>"
            timg2 = "</b>"
            ts = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;"

        End If

        Dim Cli As LormeTo.Anag
        Cli = Gea.GetAnag(Me.GetChiave.CliFor)

        Dim RigaAssist As LormeTo.Documenti_Riga
        ' Uses the invoice line for the description and price, so the notice quotes what would be
        ' invoiced. Any "aaaa" in the description is replaced by the start year.
        RigaAssist = Me.CreaRigaFatturazione()

        RigaAssist.DescrArt = RigaAssist.DescrArt.Replace("aaaa", CStr(Year(Me.DataInizioServizio)))

        Dim IniServ As Date = Me.DataInizioServizio
        ' The service ends at the start plus Mesi months, minus one day. The "Periodo Competenza"
        ' row shows the next period, from the day after FineServ to FineServ plus Mesi months. For
        ' example, with Mesi 12 and an end on the 14th, it runs from the 15th to the 14th one year
        ' later.
        Dim FineServ As Date = IniServ.Date.AddMonths(Me.Mesi)
        FineServ = FineServ.Date.AddDays(-1)

        Dim pEMailTo As String = Cli.DatiAnag.EMail

        Dim pSubject As String = "Scadenza Servizio " & RigaAssist.DescrArt

        Dim pBody As String = ""
        pBody = pBody & "Spett.le " & timg & ClsB_Base.Conv(Cli.DatiAnag.RagSoc, VariantType.String) & timg2 & vbCrLf & vbCrLf

        pBody = pBody & "La presente per ricordarle che il giorno "
        pBody = pBody & timg & ClsB_Base.Conv(FineServ, VariantType.String) & timg2 & " "

        ' The wording chooses between the future tense and "has expired" by comparing the end date
        ' with the current time.
        If FineServ > Now Then
            pBody = pBody & "scadra' "
        Else
            pBody = pBody & "e' scaduto "
        End If

        pBody = pBody & "il servizio " & timg & RigaAssist.DescrArt & timg2 & vbCrLf

        Dim pBodyTable As String = ""

        pBodyTable = pBodyTable & "Codice cliente : " & ClsB_Base.Conv(Me.GetChiave.CliFor, VariantType.String) & vbCrLf
        pBodyTable = pBodyTable & "Data Fatturazione : " & ClsB_Base.Conv(Me.GetChiave.DataFatturazione, VariantType.String) & vbCrLf
        pBodyTable = pBodyTable & "Periodo Competenza : " & ClsB_Base.Conv(FineServ.AddDays(1), VariantType.String) & " - " & ClsB_Base.Conv(FineServ.AddMonths(Me.Mesi), VariantType.String) & vbCrLf

        If ClsB_Base.Conv(RigaAssist.Art, VariantType.String) = "" Then
            pBodyTable = pBodyTable & "Servizio : " & ClsB_Base.Conv(RigaAssist.DescrArt, VariantType.String) & vbCrLf
        Else
            pBodyTable = pBodyTable & "Articolo : " & ClsB_Base.Conv(RigaAssist.DescrArt, VariantType.String) & " (" & ClsB_Base.Conv(RigaAssist.Art, VariantType.String) & ")" & vbCrLf
        End If

        ' A quantity of 1 or less quotes a single price. More than 1 shows the count and quotes
        ' the unit price "cadauno".
        If Me.Qta.Qta <= 1 Then

            pBodyTable = pBodyTable & vbCrLf
            pBodyTable = pBodyTable & "Il servizio sara' rinnovato al costo di " & timg & ClsB_Base.ConvNSFormat(RigaAssist.Pre.Prezzo, 2, 0, True, True, False, False) & " EUR" & timg2

        Else

            pBodyTable = pBodyTable & "N.Servizi : " & ClsB_Base.Conv(Me.Qta.Qta, VariantType.String) & vbCrLf
            pBodyTable = pBodyTable & vbCrLf
            pBodyTable = pBodyTable & "I servizi saranno rinnovati al costo di " & timg & ClsB_Base.ConvNSFormat(RigaAssist.Pre.Prezzo, 2, 0, True, True, False, False) & " EUR" & timg2 & " cadauno."

        End If

        pBodyTable = pBodyTable & vbCrLf

        Dim pBodySign As String = ""
        ' The signature is read line by line from RINNOVO_ASSISTENZA.TXT in APPLICATION_PATH, with
        ' <b> tags stripped for plain text. When the file is missing, a translated greeting and
        ' the company name are used instead.
        Dim pSignName As String = APPLICATION_PATH & "\RINNOVO_ASSISTENZA.TXT"

        If ClsB_Base.IO.IOExist(pSignName) = True Then

            Dim arr As System.Collections.ArrayList = ClsB_Base.IO.IOReadTextFile_ArrayList(pSignName, False)
            Dim s As String = ""

            For Each s In arr

                Dim NewS As String = s
                If isHTML = False Then
                    NewS = NewS.Replace("<b>", "")
                    NewS = NewS.Replace("</b>", "")
                End If

                pBodySign = pBodySign & NewS & vbCrLf

            Next

        Else

            pBodySign = pBodySign & vbCrLf & Traduci("Cordiali Saluti") & vbCrLf & GetCOMPANY_NAME()

        End If

        ' The company variant replaces pBodyTable completely. The tier comes from the line price
        ' before any add-ons: 200 or less is START, below 300 is MEDIUM, below 450 is PRO, and
        ' anything else is FULL. So 250 gives MEDIUM, 300 gives PRO and 450 gives FULL.
        If UCase(Mid(ClsB_Base.GetCOMPANY_NAME, 1, 15)) = "SANTORO ANDREAS" Then

            pBodyTable = ""
            pBodyTable = pBodyTable & "Puo' rinnovare fin da ora il servizio " & vbCrLf & vbCrLf

            pBodyTable = pBodyTable & ts & timg & "PREMIUM PACK "

            If RigaAssist.Pre.Prezzo <= 200 Then
                pBodyTable = pBodyTable & "START"
            ElseIf RigaAssist.Pre.Prezzo < 300 Then
                pBodyTable = pBodyTable & "MEDIUM"
            ElseIf RigaAssist.Pre.Prezzo < 450 Then
                pBodyTable = pBodyTable & "PRO"
            Else
                pBodyTable = pBodyTable & "FULL"
            End If

            pBodyTable = pBodyTable & " in configurazione MONOUTENZA "

            ' Each positive add-on is added to the quoted total. A base of 250 (MEDIUM) with
            ' ProvvAg 50 and ImpProvvSub 180 becomes RETE/CLOUD plus the accounting module, at a
            ' total of 480.
            If Me.Pre.ProvvAg > 0 Then
                RigaAssist.Pre.Prezzo = RigaAssist.Pre.Prezzo + Me.Pre.ProvvAg

                pBodyTable = pBodyTable.Replace("MONOUTENZA", "RETE/CLOUD")

            End If

            pBodyTable = pBodyTable & vbCrLf

            If Me.Pre.ImpProvvAg > 0 Then

                RigaAssist.Pre.Prezzo = RigaAssist.Pre.Prezzo + Me.Pre.ImpProvvAg

                pBodyTable = pBodyTable & ts & "+ Assistenza Multi " & vbCrLf

            End If

            If Me.Pre.ImpProvvSub > 0 Then

                RigaAssist.Pre.Prezzo = RigaAssist.Pre.Prezzo + Me.Pre.ImpProvvSub

                ' An ImpProvvSub of exactly 180 or 200 selects a named module line, and any other
                ' positive amount gets the generic supplementary label.
                If Me.Pre.ImpProvvSub = 180 Then

                    pBodyTable = pBodyTable & ts & "+ Assistenza Modulo Contabilita' " & vbCrLf

                ElseIf Me.Pre.ImpProvvSub = 200 Then

                    pBodyTable = pBodyTable & ts & "+ Assistenza Modulo Produzione " & vbCrLf

                Else

                    pBodyTable = pBodyTable & ts & "+ Servizi Supplementari" & vbCrLf

                End If

            End If

            pBodyTable = pBodyTable & timg2 & vbCrLf

            pBodyTable = pBodyTable & "al costo di : " & vbCrLf & vbCrLf

            pBodyTable = pBodyTable & ts & timg & ClsB_Base.ConvNSFormat(RigaAssist.Pre.Prezzo, 2, 0, True, True, False, False) & " EUR" & timg2 & vbCrLf

            ' Rebuilds the signature from column 1 of each line, split on tab. For plain text it
            ' stops at the first line starting with "Cordialmente", which drops that line and
            ' everything after it.
            Dim wText As String = pBodySign
            Dim IRow As Integer = 0
            Dim NumRowMemo = ClsB_Base.NRigheCampoMemo(wText)
            pBodySign = ""

            For IRow = 1 To NumRowMemo

                Dim s As String = ClsB_Base.CampoMemoRigaColonna(wText, IRow, 1, vbTab)

                If isHTML = False Then

                    If Mid(s, 1, 12) = "Cordialmente" Then

                        Exit For

                    End If

                End If

                pBodySign = pBodySign & s & vbCrLf

            Next

        End If

        ' The body is assembled in order: greeting and expiry sentence, then the table, then the
        ' signature.
        pBody = pBody & vbCrLf & pBodyTable & vbCrLf & pBodySign

        If isHTML = False Then

            ClsB_Base.InvioEMail_Form(pEMailTo, pSubject, pBody, "", "")

        Else

            ' The conversion runs before the bRetBody check, so a returned body is already in web
            ' form.
            pBody = ClsB_Base.ConvStringToSWeb(pBody)

            If bRetBody = True Then
                Return pSubject & vbCrLf & pBody
            End If

            ClsB_Base.InvioEMail(COMPANY_EMAIL, pEMailTo, pSubject, pBody, "", "", "", "", False, bMsg)

        End If

        Return ""

    End Function


    'DEFINIZIONI COMPLESSIVE NON PRESE IN CARICO
    '    Pagam.varchar(50)
    'Progetto.varchar(50)

End Class
