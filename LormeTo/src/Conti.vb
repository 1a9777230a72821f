' Models one account of the chart of accounts stored in PC_PIANOCONTI, keyed by PC_COD, together
' with its detail rows from PC_CONTIXCDC held in RipXCDCs. The DBClass base drives reading, saving
' and deleting through the overridden hooks: TrattaListaChiavi and TrattaListaCampi bind members
' to columns, ComponiFromJoin adds the two CEE description joins, and the Salva_ hooks validate.
' Detail load, save and delete all filter on the current code through WhereRipXCDC, so _Codice
' must be set before any of them runs. APCR classifies the account from its code and flags,
' GetSaldo sums its movements in MC_DMOV, and ImportaDaCSV builds and saves accounts line by line
' from a file.
Imports DorroVo
Imports ClsB_Base
Imports ClsB_BaseUC
Imports System.IO

Public Class Conti
    Inherits DBClass

    ''' <summary>
    ''' Detail rows of PC_CONTIXCDC for this account, filled by LoadRipXCDC and written back by
    ''' SaveRipXCDC; Salva_ValidaClasseDettagli reads it by 1-based row index.
    ''' </summary>
    Public RipXCDCs As New Collection()
    Public RipXCDC_Current As Conti_RipXCDC
    ''' <summary>
    ''' List view bound to the details; only the constructor sets it, and while it is Nothing
    ''' RefreshListView_RipXCDC does nothing.
    ''' </summary>
    Private RipXCDC_LV As Object = Nothing
    ''' <summary>
    ''' Columns shown in the list view, as set by RefreshListView_RipXCDC; Nothing there means all
    ''' columns.
    ''' </summary>
    Public RipXCDC_LV_SoloCampi() As String = Nothing
    ''' <summary>
    ''' Detail table name, also the key that TrattaDettagliListaCampi and Salva_ValidaClasseDettagli
    ''' match CurrentTableDatails against.
    ''' </summary>
    Private Table_Details_RipXCDC As String = "PC_CONTIXCDC"


    <CLSCompliant(False)>
    Sub New(Optional ByVal CodInput As String = "", Optional ByVal ClsFather As DBClass = Nothing, Optional ByVal LoadDetails As Boolean = False, Optional ByVal NOTUSED_1 As Object = Nothing, Optional ByVal iRipXCDC_LV As UCWPF_SuperListView = Nothing)
        ' The parent's transaction object is set first, before the defaults and any read below.
        If Not (ClsFather Is Nothing) Then Me.SetTransactionObject(ClsFather)
        MyBase.SetPropertiesDefault()
        Me.Table = "PC_PIANOCONTI"
        _Codice = CodInput
        Me.DescrizioneOggettoDBClass = "Piano dei Conti Codice " & _Codice
        If _Codice <> "" Then
            Me.ReadTable()
            ' APCR runs after the read, so for client and supplier sub-ledgers the flags it forces
            ' replace the stored Attivita, Passivita, Costo and Ricavo values.
            APCR()
        End If

        If LoadDetails Then LoadRipXCDC()


        'Preimposto il controllo ListView
        RipXCDC_LV = iRipXCDC_LV
        If Not (RipXCDC_LV Is Nothing) Then
            ' Details are loaded here even when LoadDetails already loaded them above, and the
            ' list is then filled with the reduced column set.
            LoadRipXCDC()
            RefreshListView_RipXCDC(False)
        End If


    End Sub


    ''' <summary>
    ''' The constructor calls this with ReloadDataSetOnly False; other callers default to True.
    ''' </summary>
    Public Sub RefreshListView_RipXCDC(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        If Not (RipXCDC_LV Is Nothing) Then
            If TuttiICampi Then
                RipXCDC_LV_SoloCampi = Nothing
            Else
                ' The default view shows only the DALRIVIK (PC_CDL) and percentage columns.
                RipXCDC_LV_SoloCampi = New String() {"PC_CDL", "PC_PERC"}
            End If
            Me.LoadWPFListView_Details(RipXCDC_LV, RipXCDCs, RipXCDC_Current, RipXCDC_LV_SoloCampi, ReloadDataSetOnly)
        End If
    End Sub


    Private _Codice As String
    Public Descr As String
    Public DescrAgg As String
    Public NonAttivo As Boolean
    Public Tipologia As String
    Public PercIva As Single
    Public PercInded As Single
    Public Esenz As String
    Public Attivita As Boolean
    Public Passivita As Boolean
    Public Costo As Boolean
    Public Ricavo As Boolean
    Public Dare As Boolean
    Public Avere As Boolean
    Public CODCEE_D As String
    Public CODCEE_D_Desc As String
    Public CODCEE_A As String
    Public CODCEE_A_Desc As String

    'Tipo di Conto D'ordine
    Public ContoDOrdine As Boolean

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)

        ' The code is the only key column; TIPO is passed straight through, so this one
        ' declaration serves every operation the base class runs over the keys.
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "PC_COD", _Codice, "", 9, "Conto" & vbCrLf & "Il codice identifica in modo univoco una registrazione" & vbCrLf & "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")

    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

        Me.TrattaCampi(TIPO, Me.ListFields, "PC_DESCR", Me.Descr, "", 30, "Descrizione Conto" & vbCrLf & "La descrizione indicata può comparire sulla stampa dei documenti")
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_DESCRAGG", Me.DescrAgg, "", 30, "Descrizione Aggiuntiva" & vbCrLf & "Descrizione aggiuntiva e note per l'utilizzo del conto")
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_NONATTIVO", Me.NonAttivo, False, 10, "Non Attivo" & vbCrLf & "Le registrazioni non attive non compaiono nelle ricerche" & vbCrLf & "Rimangono per compatibilità con vecchi documenti e possono essere utilizzate")
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_TIPOLOGIA", Me.Tipologia, "", 20, "Tipologia" & vbCrLf & "Tipologia del conto prevista da una tabella e liberamente utilizzabile dall'operatore")
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_PERCIVA", Me.PercIva, 0, 10, "% IVA" & vbCrLf & "Percentuale IVA applicata, proposta ma modificabile dall'utente")
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_PERCINDED", Me.PercInded, 0, 10, "% Inded." & vbCrLf & "Percentuale di indeducibilità applicata, proposta ma modificabile dall'utente")
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_ESENZ", Me.Esenz, "", 3, "Cod.Esenzione" & vbCrLf & "Causale di esenzione, sarà usato in automatico (ma modificabile) al momento della registrazione dei documenti e delle scritture contabili" & vbCrLf & "pertanto è fondamentale che esso sia presente e che sia stato definito correttamente nella apposita tabella")

        Dim Suggerimento As String = vbCrLf & "Identifica se il conto identifica una Attività, una Passività, un Costo o un Ricavo" & vbCrLf & "Alcuni possono essere sia Attività che Passività"
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_ATTIVITA", Me.Attivita, False, 10, "Attività" & Suggerimento)
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_PASSIVITA", Me.Passivita, False, 10, "Passività" & Suggerimento)
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_COSTO", Me.Costo, False, 10, "Costo" & Suggerimento)
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_RICAVO", Me.Ricavo, False, 10, "Ricavo" & Suggerimento)

        ' Dare and Avere pass True where the other flags pass False, and carry no descriptive
        ' text.
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_DARE", Me.Dare, True, 10)
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_AVERE", Me.Avere, True, 10)

        Suggerimento = "Conto CEE da utilizzare sul Bilancio CEE" & vbCrLf & "in riferimento alla movimentazione in Dare o in Avere" & vbCrLf & "I conti sono definiti dalla IV Direttiva CEE"
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_CODCEE_D", Me.CODCEE_D, "", 10, "Cod.Conto Dare IV Dir.CEE" & vbCrLf & Suggerimento, "", "")
        ' The column name repeats PC_DESCR, but the extra argument names the PC_PIANOCEE_D alias
        ' joined in ComponiFromJoin, so this binds the description of the debit CEE account rather
        ' than the account's own; the same holds for PC_PIANOCEE_A below.
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_DESCR", Me.CODCEE_D_Desc, "", 30, "Conto Dare IV Dir.CEE", "PC_PIANOCEE_D", "", True)

        Me.TrattaCampi(TIPO, Me.ListFields, "PC_CODCEE_A", Me.CODCEE_A, "", 10, "Cod.Conto Avere IV Dir.CEE" & vbCrLf & Suggerimento, "", "")
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_DESCR", Me.CODCEE_A_Desc, "", 30, "Conto Avere IV Dir.CEE", "PC_PIANOCEE_A", "", True)

        'di Conto D'ordine
        Me.TrattaCampi(TIPO, Me.ListFields, "PC_CONTODORDINE", Me.ContoDOrdine, False, 10, "Conto d'ordine")
    End Sub

    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "", Optional ByVal SaveDetails As Boolean = False) As Integer
        'Se viene passato il codice lo devo assegnare   
        If CodInput <> "" Then _Codice = CodInput

        ' An empty code stops the save before Salva_Start and reports NoValidate through
        ' Salva_Stop; CodInput is applied first, so passing a code lets an object built without
        ' one be saved.
        If _Codice = "" Then
            ValidateOnError = False
            ValidateError = ""
            Me.ErroreValidazione("Codice mancante")
            DBCLASS_ULTERR = ErrInt.NoValidate
            Return Me.Salva_Stop(DBCLASS_ULTERR)
        End If

        Me.Salva_Start(NoVerify, DBM, LabelValidate)
        ' Details are written after Salva_Start and their error is merged with the header's by
        ' SommaErrore, so Salva_Stop sees a failure from either; an empty CodInput makes
        ' SaveRipXCDC keep the current code.
        If SaveDetails Then DBCLASS_ULTERR = [Global].SommaErrore(DBCLASS_ULTERR, SaveRipXCDC(CodInput))
        Return Me.Salva_Stop(DBCLASS_ULTERR)
    End Function

    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""

        If Me.Descr = "" Then Me.ErroreValidazione("Descrizione mancante")
        ' Codes compare as strings: with a first economic ledger of "60", "5801" sorts below it
        ' and is treated as a balance-sheet account, while "6001" sorts above and is economic.
        If _Codice < GetGBL_PRIMOMASTROECO() Then
            If Costo Or Ricavo Then Me.ErroreValidazione("Un conto patrimoniale non può essere Costo o Ricavo")
        Else
            If Attivita Or Passivita Then Me.ErroreValidazione("Un conto economico non può essere attività o passività")
        End If

        ' Codes of one or two characters are ledgers (compare Mastro), which must carry both the
        ' debit and the credit CEE code.
        If Len(_Codice) <= 2 Then
            If Conv(CODCEE_D) = "" Or Conv(CODCEE_A) = "" Then
                Me.ErroreValidazione("Conto CEE obbligatorio per i mastri")
            End If
        End If

        ' Without an error the function ends without Return and yields 0, which counts as valid.
        If ValidateOnError Then Return ErrInt.NoValidate

    End Function


    Protected Overrides Function Salva_SettaProprietaClasse() As Integer

        ' Returns 0 whenever a code is present.
        If _Codice = "" Then Return ErrInt.DbCommandFailed

    End Function

    Public Function Elimina(ByVal CodInput As String, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer


        Me.Elimina_Start(LabelValidate)
        _Codice = CodInput

        ' The movement check runs only when NoVerify is False; the default True deletes without
        ' looking at MC_DMOV.
        If NoVerify = False Then
            Dim Fl_Trovato As Boolean = False

            Fl_Trovato = False

            Dim MySQL As String, MyRDR As DBReader
            MySQL = "SELECT DM_CODPC FROM MC_DMOV WHERE DM_CODPC = " & CSQL(_Codice, ConvSQL.SQL_STRING)
            MyRDR = New DBReader(Nothing, Nothing, MySQL)
            If MyRDR.Read() Then Fl_Trovato = True
            MyRDR.Close()
            MyRDR = Nothing

            ' A single movement row is enough to refuse; this path returns through DBClassErrore
            ' without calling Elimina_Stop and before any detail is deleted.
            If Fl_Trovato Then
                DBCLASS_ULTERR = ErrInt.DbDeleteFailed
                Me.ErroreValidazione(Traduci("Cancellazione impossibile. Il conto possiede movimenti contabili.", 98))
                Return Me.DBClassErrore(DBCLASS_ULTERR)
            End If
        End If

        ' Details are removed for _Codice, just set from CodInput, and their error is merged
        ' before Elimina_Stop.
        If DeleteDetails Then DBCLASS_ULTERR = [Global].SommaErrore(DBCLASS_ULTERR, DeleteRipXCDC(_Codice))

        Return Me.Elimina_Stop(DBCLASS_ULTERR)

    End Function

    ReadOnly Property Codice() As String
        Get
            Return _Codice
        End Get
    End Property
    Public Function Mastro() As String
        ' Mid is 1-based: for "120405" Mastro gives "12" and SottoMastro gives "1204"; shorter
        ' codes return what is there, so "1" gives "1".
        Return Mid(_Codice, 1, 2)
    End Function

    Public Function SottoMastro() As String
        Return Mid(_Codice, 1, 4)
    End Function

    Public Function APCR() As String

        APCR = ""
        ' Balance-sheet codes in the client or supplier sub-ledger are forced to asset or
        ' liability, overwriting all four flags, and return at once, so they never reach the
        ' memorandum check below.
        Select Case _Codice
            Case Is < GetGBL_PRIMOMASTROECO()
                Select Case Me.SottoMastro
                    Case GetGBL_MASTROCLIENTE()
                        Attivita = True : Passivita = False : Costo = False : Ricavo = False
                        APCR = "A"
                        Exit Function
                    Case GetGBL_MASTROFORNITORE()
                        Attivita = False : Passivita = True : Costo = False : Ricavo = False
                        APCR = "P"
                        Exit Function
                End Select
        End Select

        'Stabilisce se è un attività, passività, costo o ricavo e lo restituisce
        If Codice < GetGBL_PRIMOMASTROECO() Then
            ' Balance-sheet default is "A"; Attivita is tested last, so an account flagged both
            ' asset and liability returns "A".
            APCR = "A"
            If Passivita Then APCR = "P"
            If Attivita Then APCR = "A"
        Else
            ' Economic default is "C"; Costo is tested last, so an account flagged both cost and
            ' revenue returns "C".
            APCR = "C"
            If Ricavo Then APCR = "R"
            If Costo Then APCR = "C"
        End If

        'Vado a vedere se è il sottomastro dei d'ordine C
        'Questo sottomastro viene escluso dalle liquidazioni
        If Left(Me.Codice, 2) = GetGBL_MASTRO_CONTIORDINE() Then
            ' Codes in the memorandum ledger return "O" whatever their flags, for every code that
            ' reaches this point.
            APCR = "O"
        End If

    End Function


    Public Overrides Function ComponiFromJoin() As String
        Dim FROMJ As String = Me.Table
        ' Each CEE code is joined to its own alias of PC_PIANOCEE, so the debit and credit
        ' descriptions can be bound separately in TrattaListaCampi.
        FROMJ = ComponiFromJoin_TestLinkTable_Master(FROMJ, "PC_PIANOCEE AS PC_PIANOCEE_D", Me.Table & ".PC_CODCEE_D = PC_PIANOCEE_D.PC_CODCEE")
        FROMJ = ComponiFromJoin_TestLinkTable_Master(FROMJ, "PC_PIANOCEE AS PC_PIANOCEE_A", Me.Table & ".PC_CODCEE_A = PC_PIANOCEE_A.PC_CODCEE")
        FROMJ = "FROM " & FROMJ
        Return FROMJ
    End Function


    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")

        ' With no type name given, one is derived: a missing object is first created from
        ' CurrentTableDatails, and an unknown table is reported as a developer error, leaving
        ' CurrentObject Nothing and ValueType empty.
        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    Case Table_Details_RipXCDC
                        CurrentObject = New Conti_RipXCDC()
                    Case Else
                        [Global].ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" & Conv(CurrentTableDatails) & ")")
                End Select
            End If

            If Not (CurrentObject Is Nothing) Then
                ValueType = CurrentObject.GetType().ToString()
            End If
        End If

        ' Only the text after the first dot is kept: a full name such as "Root.Conti_RipXCDC"
        ' becomes "Conti_RipXCDC".
        Dim Posizione As Integer = InStr(ValueType, ".")
        Dim ValueTypeS As String = ValueType
        If Posizione > 0 Then ValueTypeS = Mid(ValueType, Posizione + 1)

        Select Case ValueTypeS
            Case "Conti_RipXCDC"
                Dim Curr As Conti_RipXCDC = CType(CurrentObject, Conti_RipXCDC)
                With Curr
                    Me.CurrentTableDatails = Table_Details_RipXCDC

                    Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details, "PC_CDL", .DALRIVIK, "", 5, "DALRIVIK")
                    Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details, "PC_PERC", .Perc, 0, 5, "%")
                End With
                ' Writing Curr back through the ByRef parameter hands a newly created object to
                ' the caller.
                CurrentObject = Curr

            Case Else
                ' Any other type falls back to the base table handling.
                TrattaDettagliListaCampi_TabellaBase(TIPO)

        End Select



    End Sub


    Protected Overrides Function Salva_ValidaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer
        ValidateOnError = False
        ValidateError = ""

        CurrentTableDatails = Tabella
        Select Case CurrentTableDatails
            Case Table_Details_RipXCDC
                Dim Curr As Conti_RipXCDC = CType(CurrentObject, Conti_RipXCDC)
                ' When no object is passed, the row is taken from RipXCDCs by its 1-based
                ' Collection index, hence the Riga > 0 guard.
                If CurrentObject Is Nothing And Riga > 0 Then
                    Curr = CType(RipXCDCs.Item(Riga), Conti_RipXCDC)
                End If
        End Select

        If ValidateOnError Then Return ErrInt.NoValidate

    End Function

    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As DataSet)
        ' Links detail rows to the account by PC_COD on both sides in the exported DataSet.
        Me.EsportaXML_SetRelation_TabDetail(DS, Table_Details_RipXCDC, "PC_COD", "PC_COD")
    End Sub

    Private Sub LoadRipXCDC(Optional ByVal CodInput As String = "")
        If CodInput <> "" Then _Codice = CodInput

        Dim MySQL As String = ""
        ' Rows are read in PC_PROGR order, the progressive that SaveRipXCDC asks to be generated.
        MySQL = MySQL & "SELECT * FROM " & Table_Details_RipXCDC & " " & WhereRipXCDC() & " ORDER BY PC_PROGR"
        Me.ReadTableDetails(MySQL, Me.RipXCDCs, Me.RipXCDC_Current, Table_Details_RipXCDC)
    End Sub

    Private Function WhereRipXCDC() As String
        ' Built from the Codice property at call time, so load, delete and save all address the
        ' rows of whichever code was assigned last.
        Return " WHERE PC_COD = " & ConvertSQL(Me.Codice, "System.String", False)
    End Function

    Private Function DeleteRipXCDC(Optional ByVal CodInput As String = "") As Integer
        ' A non-empty CodInput replaces the object's code before the filter is built.
        If CodInput <> "" Then _Codice = CodInput
        Dim wh As String = WhereRipXCDC()
        Return DeleteRecordsDetails(Table_Details_RipXCDC, wh, "Dettagli non eliminati")
    End Function

    Public Function SaveRipXCDC(Optional ByVal CodInput As String = "") As Integer

        If CodInput <> "" Then _Codice = CodInput

        Dim wh As String = WhereRipXCDC()

        ' Extra columns written on every detail row: PC_COD ties the row to this account, and the
        ' *PROGR* marker on PC_PROGR requests an automatic progressive.
        Dim Campi_Agg As New Collection()
        Dim CA As Cls_ListFields

        'Imposto il codice
        CA.FieldName = "PC_COD"
        CA.FieldObject = Me.Codice
        Campi_Agg.Add(CA)

        'Il Progressivo lo faccio fare in automatico
        CA.FieldName = "PC_PROGR"
        CA.FieldObject = "*PROGR*"
        Campi_Agg.Add(CA)

        ' The WHERE filter scopes the write to this account's rows in PC_CONTIXCDC.
        Return Me.WriteRecordsDetails(Me.RipXCDCs, Me.RipXCDC_Current, Campi_Agg, Table_Details_RipXCDC, wh)

    End Function

    ''' <summary>
    ''' Detail queries use the bare table with no joins.
    ''' </summary>
    Public Function ComponiFromJoinRipXCDC() As String
        Dim FROMJ As String = Table_Details_RipXCDC

        FROMJ = "FROM " & FROMJ
        Return FROMJ
    End Function

    Public Function GetSaldo() As Double

        GetSaldo = 0
        Try
            Dim MySQL As String
            ' The balance is debit minus credit over the account's movements.
            MySQL = "SELECT SUM(DM_IMPDARE) AS IMPDARE, SUM(DM_IMPAVERE) AS IMPAVERE FROM MC_DMOV "
            MySQL = MySQL & " WHERE DM_CODPC = " & CSQL(_Codice, ConvSQL.SQL_STRING)
            ' The window starts the day after GetGBL_DATACH_CONTAB and ends today; BETWEEN is
            ' inclusive, so movements dated today count and later ones do not.
            Dim Dalla As String = CSQL(GetGBL_DATACH_CONTAB().AddDays(1), ConvSQL.SQL_DATE)
            Dim Alla As String = CSQL(Now.Date, ConvSQL.SQL_DATE)
            MySQL = MySQL & " AND (DM_DATACOMP Between " & Dalla & " And " & Alla & ") "
            Dim MyRdr As New DBReader(Nothing, Nothing, "")
            MyRdr.Open("", Nothing, MySQL)
            Dim Ind As Integer = 0
            If MyRdr.Read Then
                ' Example: debits of 1500.25 and credits of 400.10 give 1100.15, which is then
                ' rounded with GBL_ARROTONDAMENTO_EURO.
                GetSaldo = Conv(MyRdr.FieldValue("IMPDARE"), VariantType.Double) - Conv(MyRdr.FieldValue("IMPAVERE"), VariantType.Double)
                GetSaldo = Arrotonda(GetSaldo, GBL_ARROTONDAMENTO_EURO)
            End If
            MyRdr.Close()
            MyRdr = Nothing
        Catch ex As Exception
            ' Errors are rethrown, so the 0 set at the start is returned only when no row is read.
            Throw

        End Try

    End Function

    ''' <summary>
    '''     Importa i conti da un file CSV
    ''' </summary>
    Public Function ImportaDaCSV(ByVal FileCSV As String, Optional ByVal LabelCounter As Object = Nothing) As Integer
        ' A missing file ends the function with the default 0.
        If IOExist(FileCSV) = False Then Exit Function

        Dim ARRIn As New ArrayList()

        Dim nRegImportati As Integer = 0

        ARRIn = IOReadTextFile_ArrayList(FileCSV, False)

        Dim Tot As Integer = ARRIn.Count
        Dim i As Integer

        ' Every line, the first included, is imported as an account; the first is only shown for
        ' confirmation.
        For i = 1 To Tot
            Dim Riga As String = ARRIn(i - 1)
            ' Code and description are the first and second fields of the line split on ";".
            Dim COD As String = Conv(CampoMemoRigaColonna(Riga, 1, 1, ";"), VariantType.String)
            Dim DESCR As String = Conv(CampoMemoRigaColonna(Riga, 1, 2, ";"), VariantType.String)

            If i = 1 Then
                If IsWebProject() = False Then
                    Dim Mess As String = Traduci("Verificare che la prima registrazione sia stata riconosciuta correttamente", 98) & vbCrLf
                    Mess = Mess & "Conto : " & COD & vbCrLf
                    Mess = Mess & "Descrizione : " & DESCR & vbCrLf
                    Mess = Mess & Traduci("Si vuole procedere ?", 98) & vbCrLf

                    ' Answering No jumps to USCITA past the Return, so the function returns 0 and
                    ' nothing is saved; web projects skip the prompt.
                    If GlobalF35.Wpf_MessageBox(Mess, Traduci("Conferma", 98), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, 256) = System.Windows.Forms.DialogResult.No Then GoTo USCITA
                End If
            End If

            ' Each line builds a new Conti with LoadDetails True, so existing details for that
            ' code are loaded and then rewritten by the save below with SaveDetails True; only
            ' Descr is set from the file.
            Dim Cls As New Conti(COD, Nothing, True)

            Cls.Descr = Conv(DESCR, VariantType.String)

            ' A result of 0 counts as imported; any other, such as NoValidate for an empty code,
            ' counts as skipped, shown as i minus imported, so 10 lines with 8 saved show Saltate
            ' : 2.
            If Cls.Salva(True, Nothing, Nothing, "", True) = 0 Then nRegImportati = nRegImportati + 1
            LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate", 98) & " : " & nRegImportati & ", Saltate : " & i - nRegImportati & " (Tot." & Tot & ")")

        Next i

        ' The final text drops the skipped and total counts.
        LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate", 98) & " : " & nRegImportati)

        Return nRegImportati
USCITA:
    End Function

End Class
