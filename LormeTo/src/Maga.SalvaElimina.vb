' Reads, validates, saves and deletes a product master record, and shows its bill of materials as
' a tree. Saving runs in a fixed order: Salva opens with Salva_Start, saves the detail
' collections, closes with Salva_Stop, and only when no error was recorded does it post an opening
' stock movement and update the sale and purchase price lists. Salva_ValidaClasse and
' Salva_SettaProprietaClasse are overrides that the base class calls during the save to check and
' normalise fields. Elimina follows the same Start/Stop pattern and can first refuse the delete if
' the article is still referenced. DBCLASS_ULTERR carries the running error code through every
' step.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports System.Math

Partial Public Class Maga
    Inherits DBClass

#Region "Initialize Class"

    ''' <summary>
    ''' Maps the XML price and quantity fields onto this record. Afterwards it gives a default
    ''' supplier when a purchase price arrived without one, so the price-list step in Salva has a
    ''' supplier to write the purchase price under.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampiXML(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        '---------------------------
        TrattaCampi(TIPO, ListFields, "XML_VENDITA_PREZZO", PrezzoVendita.Prezzo, 0, 32000)
        TrattaCampi(TIPO, ListFields, "XML_ACQUISTO_PREZZO", PrezzoAcquisto.Prezzo, 0, 32000)
        '---------------------------
        TrattaCampi(TIPO, ListFields, "XML_QTA_CARICO",
                    QtaDaCaricare.Qta, 0, 32000)

        ' Both operands are always evaluated because And does not short-circuit; the default
        ' supplier is the global warehouse code.
        If PrezzoAcquisto.Prezzo > 0 And Forn = "" Then
            Forn = GetGBL_MAGAZ()
        End If
    End Sub

#End Region


#Region "Salva Integrity..."

    ''' <summary>
    ''' Returns ErrInt.NoValidate only when ValidateOnError is set by the time all checks have run.
    ''' Otherwise the function returns its default value. Each failed check adds a message through
    ''' ErroreValidazione instead of stopping, so one save can report several problems.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        'initialized before each save action
        '---------------------------------------
        ValidateOnError = False
        ValidateError = ""
        '---------------------------------------

        If GBL_MINCAR_MAGA > 0 And _Codice.Length < GBL_MINCAR_MAGA Then
            ' The minimum length is enforced only when GBL_MINCAR_MAGA is positive; with it at 0,
            ' any code length passes.
            ErroreValidazione("Codice troppo corto. Deve essere lungo almeno " & GBL_MINCAR_MAGA & " caratteri.")
        End If

        DescrizioneOggettoDBClass = "Anagrafica Prodotto Codice " & _Codice

        If Descri = "" Then ErroreValidazione("Descrizione mancante")

        ' An empty barcode skips both the EAN check-digit test and the duplicate search.
        If CodBar <> "" Then
            Try
                If Not IsAlfaNumerico(CodBar) Then
                    ' The check digit is tested only for lengths 8, 12 and 13, and only when
                    ' IsAlfaNumerico returns False. Any other length, or a code that
                    ' IsAlfaNumerico accepts, passes without a check-digit test.
                    Select Case Len(CodBar)
                        Case 8, 12, 13
                            If Not ControllaEAN(CodBar) Then
                                ErroreValidazione(Traduci("Codice EAN non valido", GlobalLanguage.CurrentLanguage))
                            End If
                    End Select
                End If
                Dim dbread As New DBReader
                Dim SQL As String
                ' Looks for other articles with the same barcode; the current code is excluded so
                ' that re-saving an existing article does not match itself.
                SQL = "SELECT * FROM " & Table & " WHERE MA_CODBAR = " & CSQL(CodBar) & " AND MA_COD <> " & CSQL(_Codice)
                dbread.Open("", Nothing, SQL)
                ' Every clashing article adds its own message, so two duplicates give two errors
                ' naming each code.
                Do While dbread.Read
                    ErroreValidazione("Codice a barre doppio (Cod. " & Conv(dbread.FieldValue("MA_COD"), VariantType.String) & ") ")
                Loop
                dbread.Close()
                dbread = Nothing
            Catch ex As Exception
                Dim Err1 As New Errore
                Err1.UnExpectedError(ErrInt.NotSpecifiedError, "Verifica codice a barre non riuscita")
            End Try
        End If

        ' The child-article check runs only when both global size/colour flags are on and this
        ' article has a size or colour list.
        If GetGBL_TAGLIECOLORI() Then
            If GetGBL_TAGLIECOLORI_COD1044() Then
                If TC_Taglie <> "" Or TC_Colori <> "" Then
                    'Verifica Figli
                    Try
                        Dim ok As Boolean = False

                        Dim dbread As New DBReader
                        Dim SQL As String
                        ' Matches any code that starts with this code padded or cut to 10
                        ' characters. Single quotes are doubled because the value is placed
                        ' directly inside the LIKE literal.
                        SQL = "SELECT * FROM " & Table & " WHERE MA_COD LIKE '" & Replace(ConvSSFixedLength(Codice, 10, False), "'", "''") & "%'"
                        dbread.Open("", Nothing, SQL)
                        ' Only existence matters, so the loop stops at the first row.
                        Do While dbread.Read
                            ok = True
                            Exit Do
                        Loop
                        dbread.Close()
                        dbread = Nothing

                        If Not (ok) Then
                            ErroreValidazione("Devono essere creati gli Articoli Figli (10+4+4) altrimenti non sarà possibile gestire le giacenze di magazzino")
                        End If
                    Catch ex As Exception

                    End Try
                End If
            End If
        End If

        If ValidateOnError Then
            Salva_ValidaClasse = ErrInt.NoValidate
        End If
    End Function

#End Region

#Region "Salva and populate collections"

    ''' <summary>
    ''' Takes the next number from the TA_PRGEST progressive table under key "MA". It stores the
    ''' result in _Codice and also returns it.
    ''' </summary>
    Public Function AssegnaProgr() As String
        _Codice = LeggiScriviTabellaProgressivi("TA_PRGEST", "MA", True)
        Return (_Codice)
    End Function


    ''' <summary>
    ''' When a list is empty, a one-slot array stands in for it, holding only index 1, so its UBound
    ''' is 1. The article counts as having sizes or colours only when either array reaches an upper
    ''' bound above 2.
    ''' </summary>
    Public Function HasTaglieColori() As Boolean
        Dim T_Taglie() As String

        If Conv(TC_Taglie, VariantType.String) <> "" Then
            T_Taglie = GetLista_TaglieColori(TC_Taglie, "T")
        Else
            ReDim T_Taglie(1)
            T_Taglie(1) = "T.UN."
        End If

        Dim T_Colori() As String
        If Conv(TC_Colori, VariantType.String) <> "" Then
            T_Colori = GetLista_TaglieColori(TC_Colori, "C")
        Else
            ReDim T_Colori(1)
            T_Colori(1) = "C.UN."
        End If

        If UBound(T_Taglie) > 2 Or UBound(T_Colori) > 2 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True as soon as the collection yields its first item, so an empty collection gives
    ''' False.
    ''' </summary>
    Public Function HasCiclo() As Boolean
        Dim i As Integer = 0
        Dim C As Maga_CicliLavorazione
        For Each C In CicliLavoraziones
            Return True
        Next
        Return False
    End Function

    Public Function HasDistintaBase() As Boolean
        Dim i As Integer = 0
        Dim D As Maga_DistintaBase
        For Each D In DistintaBases
            Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Checks for at least one row in MA_DISTINTA_TC for this code. Any database error is swallowed
    ''' and gives False.
    ''' </summary>
    Public Function HasDistintaBase_TC() As Boolean
        Dim ok As Boolean = False

        Try
            Dim SQL As String
            SQL = "SELECT * FROM MA_DISTINTA_TC WHERE MA_COD = " & CSQL(_Codice)
            Dim dbread As New DBReader(Nothing, Nothing, SQL)
            If dbread.Read Then
                ok = True
            End If
            dbread.Close()
            dbread = Nothing
        Catch ex As Exception

        End Try

        Return ok
    End Function

    ''' <summary>
    ''' Called by the base class before writing, this fills in derived fields. It returns
    ''' DbCommandFailed when no code can be obtained.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        ' Possibilita' di impostazioni automatiche delle variabili (tipicamente calcolate)
        ' della classe prima che vengano salvate.

        If (_Codice = "" Or _Codice = "*INS*") Then
            'Assegnazione di un codice progressivo
            _Codice = AssegnaProgr()
        End If
        ' This second test catches the case where AssegnaProgr also returned an empty or
        ' placeholder code.
        If (_Codice = "" Or _Codice = "*INS*") Then
            'Codice non disponibile
            Return ErrInt.DbCommandFailed
        End If

        Try
            ' Cylinder weight uses the area of a circle with 3.14 for pi. For example, diameter
            ' 10, height 2 and specific weight 1 give radius 5, so 5*5*3.14*2*1 = 157.
            If Diametro > 0 And Altezza > 0 And PesoSpecifico > 0 Then
                Dim raggio As Single = Diametro / 2
                PESOUNIT = CSng(raggio * raggio * 3.14 * Altezza * PesoSpecifico)
            End If

            ' The box formula runs second, so when both sets of dimensions are filled it
            ' overwrites the cylinder weight. Arithmetic errors are swallowed and leave PESOUNIT
            ' as it was.
            If Lunghezza > 0 And Larghezza > 0 And Altezza > 0 And PesoSpecifico > 0 Then
                PESOUNIT = Lunghezza * Larghezza * Altezza * PesoSpecifico
            End If
        Catch ex As Exception

        End Try

        Dim stringa As String
        stringa = ""
        Dim nr As Integer
        nr = NRigheCampoMemo(LISTA_EANAlt)
        For i As Integer = 1 To nr
            Dim ean As String = Conv(RigaCampoMemo(LISTA_EANAlt, i), VariantType.String, "")
            If ean <> "" Then
                If Mid(ean, 1, 1) <> "<" Then
                    ean = "<" & ean
                End If
                If Right(ean, 1) <> ">" Then
                    ean = ean & ">"
                End If
                stringa = stringa & ean & vbCrLf
            End If
        Next
        LISTA_EANAlt = stringa

        ' When the quantity derived from the size/colour breakdown differs from Qta, the breakdown
        ' value is reset to match Qta.
        If GEAQTA_GetQtaFromTC(GIACMIN) <> GIACMIN.Qta Then
            GIACMIN.Qta_TC = GIACMIN.Qta
        End If

        ' Characters 2 and 3 being ":\" mark a drive-letter absolute path. Only those paths are
        ' turned into paths relative to the application database folder.
        If Mid(MULTIMEDIA1, 2, 2) = ":\" Then
            MULTIMEDIA1 = IOFileAbs2Rel(MULTIMEDIA1, GetAPPLICATION_DBPATH)
        End If
        If Mid(MULTIMEDIA2, 2, 2) = ":\" Then
            MULTIMEDIA2 = IOFileAbs2Rel(MULTIMEDIA2, GetAPPLICATION_DBPATH)
        End If
        If Mid(MULTIMEDIA3, 2, 2) = ":\" Then
            MULTIMEDIA3 = IOFileAbs2Rel(MULTIMEDIA3, GetAPPLICATION_DBPATH)
        End If

        DataUltMod = Now()
    End Function

    ''' <summary>
    ''' Builds the FROM clause by passing the growing text through
    ''' ComponiFromJoin_TestLinkTable_Master once per linked table: supplier, exemption, department
    ''' and merchandise group. The "FROM " prefix is added only at the end.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        ComponiFromJoin = Table
        ComponiFromJoin = ComponiFromJoin_TestLinkTable_Master(ComponiFromJoin, "AN_ANAG", Table & ".MA_FORN = AN_ANAG.AN_COD")
        ComponiFromJoin = ComponiFromJoin_TestLinkTable_Master(ComponiFromJoin, "TA_ESENZ", Table & ".MA_ESENZ = TA_ESENZ.TA_COD")
        ComponiFromJoin = ComponiFromJoin_TestLinkTable_Master(ComponiFromJoin, "TA_REPARTO", Table & ".MA_CODREPARTO = TA_REPARTO.TA_COD")
        ComponiFromJoin = ComponiFromJoin_TestLinkTable_Master(ComponiFromJoin, "TA_GD_GRMERCEOLOGICO", Table & ".MA_GD_CODGRMERCEOLOGICO = TA_GD_GRMERCEOLOGICO.TA_COD")
        ComponiFromJoin = "FROM " & ComponiFromJoin
    End Function

    ''' <summary>
    ''' The base class's full save goes through Salva with all defaults: no verify, no detail
    ''' collections, and price lists only if bGestionePrezzi is set.
    ''' </summary>
    Protected Overrides Function SalvaTutto() As Integer
        Return Salva()
    End Function

    ''' <summary>
    ''' CodInput, when given, replaces the current code before anything else runs. SaveDetails also
    ''' writes the bill of materials and work cycles. SavePrices forces the price-list update even
    ''' when bGestionePrezzi is off. The return value is the combined error code.
    ''' </summary>
    Public Function Salva(Optional NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional CodInput As String = "", Optional SaveDetails As Boolean = False, Optional SavePrices As Boolean = False) As Integer


        If CodInput <> "" Then _Codice = CodInput

        ' Resets the W_ClsMagaRead and W_CODMagaRead fields before the record changes.
        W_ClsMagaRead = Nothing
        W_CODMagaRead = ""

        If _Codice = "" Or _Codice = "*INS*" Then
            'Assegnazione di un codice progressivo
            _Codice = AssegnaProgr()
        End If

        ' Exist is tested before Salva_Start, so the global article counter goes up once for a new
        ' record and not for an update.
        If (Not Exist) Then
            GBL_TOTALI_NUMMAGA += 1
        End If
        Salva_Start(NoVerify, DBM, LabelValidate)

        ' Errors from the detail saves are merged with SommaErrore, so a failure in either
        ' collection reaches Salva_Stop.
        If SaveDetails Then
            'Salvataggio Distinta Base
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SaveDistintaBase(_Codice))
            '-----------------------------------------------
            'Salvataggio CicliLavorazione
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SaveCicliLavorazione(_Codice))
        End If

        DBCLASS_ULTERR = Salva_Stop(DBCLASS_ULTERR)

        ' The conversion-coefficient collection is refreshed even when the save reported an error.
        GetMaga_CoeffConv_AggiornaCollection(_Codice, UnMis1, UnMis2, CoeffConv)

        ' The opening stock movement is posted only after a clean save and a non-zero
        ' QtaDaCaricare.
        If DBCLASS_ULTERR = 0 Then
            'Carico iniziale di magazzino
            If Not (QtaDaCaricare.Qta = 0) Then
                Dim M As New MovimentoMagazzino(, True, Nothing, Me)
                M.DataMov = Now.Date
                M.Causale = GetGBL_CAUSALI_APERTURA()
                Dim MagazProv As String
                ' Goods come from the supplier when there is one, otherwise from the default
                ' warehouse. They always go to the default warehouse.
                If Conv(Forn, VariantType.String) <> "" Then
                    MagazProv = Forn
                Else
                    MagazProv = GetGBL_MAGAZ()
                End If
                Dim MagazDest As String = GetGBL_MAGAZ()

                M.MagazProv = MagazProv
                M.MagazDest = MagazDest

                ClearCollection(M.MovimentiMagazzino_Righe)
                Dim Riga1 As New MovimentiMagazzino_Riga(1)
                Riga1.Art = _Codice
                Riga1.Var = ""
                Riga1.Magaz = MagazDest
                Riga1.MagazCon = MagazProv
                ' A negative quantity becomes an unload of the opposite sign. For example, -5 is
                ' multiplied by -1, giving QtaScar 5 and QtaCar 0.
                If QtaDaCaricare.Qta < 0 Then
                    Dim QtaScar As GEA_Quantita = GEAQTA_Moltiplica(QtaDaCaricare, -1)
                    Riga1.QtaCar = GEAQTA_SetQta(Riga1.QtaCar, 0)
                    Riga1.QtaScar = GEAQTA_SetQta(Riga1.QtaCar, QtaScar.Qta, QtaScar.Qta_TC)
                Else
                    Riga1.QtaCar = GEAQTA_SetQta(Riga1.QtaCar, QtaDaCaricare.Qta, QtaDaCaricare.Qta_TC)
                    Riga1.QtaScar = GEAQTA_SetQta(Riga1.QtaCar, 0)
                End If

                ' The unit cost is the purchase price worked out for a quantity of 1.
                Riga1.CostoUnitario = CalcolaImporto(PrezzoAcquisto, 1, 0)
                Riga1.Matricole = ""
                Riga1.Note = ""
                If Conv(Riga1.Art, VariantType.String) <> "" Then
                    M.MovimentiMagazzino_Righe.Add(Riga1)
                End If

                'Effettua il carico
                M.Salva(True, Nothing, Nothing, 0, True)

            End If
        End If


        'Salva prezzi per vendita e acquisto
        If (bGestionePrezzi Or SavePrices) And DBCLASS_ULTERR = 0 Then
            ' When the sale price is computed from a value, the price lists are not touched at
            ' all.
            If Not CALCOLAPREZZOV_DAVALORE Then
                CaricaListini()

                'Controlla e aggiorna il prezzo nei listini
                '---------------
                If VisualizzaPrezziVendita() Then
                    ' A price-list write is skipped when the price is zero, when the list is
                    ' marked not editable, or when price and all three discounts already match.
                    If PrezzoVendita.Prezzo <> 0 And Not ListinoNonModif Then
                        If ListinoVendita.Pre.Prezzo <> PrezzoVendita.Prezzo _
                            Or ListinoVendita.Pre.Sc1 <> PrezzoVendita.Sc1 _
                            Or ListinoVendita.Pre.Sc2 <> PrezzoVendita.Sc2 _
                            Or ListinoVendita.Pre.Sc3 <> PrezzoVendita.Sc3 Then

                            ListinoVendita.Pre = PrezzoVendita
                            ListinoVendita.DisabilitaSalvaCampoEtichetta = True
                            ListinoVendita.Salva(NoVerify, Nothing, LabelValidate)
                        End If
                    End If
                End If
                If Forn <> "" Then
                    If PrezzoAcquisto.Prezzo <> 0 Then
                        If ListinoAcquisto.Pre.Prezzo <> PrezzoAcquisto.Prezzo _
                            Or ListinoAcquisto.Pre.Sc1 <> PrezzoAcquisto.Sc1 _
                            Or ListinoAcquisto.Pre.Sc2 <> PrezzoAcquisto.Sc2 _
                            Or ListinoAcquisto.Pre.Sc3 <> PrezzoAcquisto.Sc3 Then

                            ListinoAcquisto.Pre = PrezzoAcquisto
                            ListinoAcquisto.DisabilitaSalvaCampoEtichetta = True
                            ListinoAcquisto.Salva(NoVerify, Nothing, LabelValidate)
                        End If
                    End If
                Else
                    ' With no supplier now but a previous one, the current cost is cleared as of
                    ' today.
                    If OldForn <> "" Then
                        SetCostoCorrente("", 0, False, Now.Date)
                    End If
                End If
            End If
        End If

        Return DBCLASS_ULTERR
    End Function

#End Region

#Region "Check used and delete"

    ''' <summary>
    ''' With the default NoVerify True, the usage checks are skipped and the delete goes straight to
    ''' the details. Elimina_Start must run first, and Elimina_Stop closes the operation on the
    ''' normal path.
    ''' </summary>
    Public Function Elimina(ByVal CodInput As String,
                            Optional NOT_USED As Object = Nothing,
                            Optional ByVal DeleteDetails As Boolean = True,
                            Optional ByVal LabelValidate As Object = Nothing,
                            Optional NoVerify As Boolean = True) As Integer

        Elimina_Start(LabelValidate)
        _Codice = CodInput

        If Not NoVerify Then
            Dim trovato As Boolean
            Dim dbread As DBReader
            Dim SQL As String
            '-------------------------------------------------
            trovato = False
            SQL = "SELECT MM_CODART FROM MM_MOV WHERE MM_CODART = " & CSQL(_Codice)
            dbread = New DBReader(Nothing, Nothing, SQL)
            If dbread.Read Then
                trovato = True
            End If
            dbread.Close()
            dbread = Nothing
            ' Any stock movement for the article blocks the delete. This path returns through
            ' DBClassErrore and does not reach Elimina_Stop.
            If trovato Then
                DBCLASS_ULTERR = ErrInt.DbDeleteFailed
                ErroreValidazione(Traduci("Cancellazione impossibile. L'articolo possiede movimenti di magazzino.", GlobalLanguage.CurrentLanguage))
                Return DBClassErrore(DBCLASS_ULTERR)
            End If
            '-------------------------------------------------
            trovato = False
            SQL = "SELECT MA_COD FROM MA_DISTINTA WHERE MA_CODFIGLIO = " & CSQL(_Codice)
            dbread = New DBReader(Nothing, Nothing, SQL)
            If dbread.Read Then
                trovato = True
            End If
            dbread.Close()
            dbread = Nothing
            ' The article being a component in any bill of materials also blocks the delete, along
            ' the same early-return path.
            If trovato Then
                DBCLASS_ULTERR = ErrInt.DbDeleteFailed
                ErroreValidazione(Traduci("Cancellazione impossibile. L'articolo è presente su almeno una distinta base.", GlobalLanguage.CurrentLanguage))
                Return DBClassErrore(DBCLASS_ULTERR)
            End If
        End If

        If DBCLASS_ULTERR = 0 Then

            If DeleteDetails Then
                '-----------------------------------------------
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeleteDistintaBase(_Codice))
                '-----------------------------------------------
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeleteCicliLavorazione(_Codice))
            End If

        End If

        Return Elimina_Stop(DBCLASS_ULTERR)

    End Function

#End Region

#Region "Procedure Specifiche"


    ''' <summary>
    ''' Recursively adds one node per component, each labelled with its unit, quantity, description
    ''' and code. CodPadri holds the component code seen at each depth along the current branch,
    ''' sized to Livello + 1 at every level.
    ''' </summary>
    Public Sub CaricaTreeView_DistintaBase(ByVal Nodi As System.Windows.Forms.TreeNodeCollection, Optional ByVal Livello As Integer = 0, Optional ByVal CodPadri() As String = Nothing)
        Dim D As Maga_DistintaBase
        For Each D In DistintaBases
            Dim MagaFiglio As New Maga(D.CodFiglio)
            If CodPadri Is Nothing Then
                ReDim CodPadri(Livello)
            Else
                ReDim Preserve CodPadri(Livello)
            End If
            CodPadri(Livello) = Conv(D.CodFiglio, VariantType.String)
            ' A component whose code already appears higher on the branch is taken as a cycle. The
            ' message is shown and Exit Sub leaves the rest of this level unbuilt, which stops the
            ' endless recursion.
            For i = 0 To Livello - 1
                If CodPadri(i) = Conv(D.CodFiglio, VariantType.String) Then
                    Messaggio("Deadlock sulla distinta base dell'articolo codice : " & Conv(D.CodFiglio, VariantType.String))
                    Exit Sub
                End If
            Next
            Dim Nodo1 As New System.Windows.Forms.TreeNode(Conv(MagaFiglio.UnMis1, VariantType.String) & " " & Conv(D.Qta, VariantType.String) & " - " & Conv(D.Descri, VariantType.String) & " (" & Conv(D.CodFiglio, VariantType.String) & ")")
            MagaFiglio.CaricaTreeView_DistintaBase(Nodo1.Nodes, Livello + 1, CodPadri)
            Nodi.Add(Nodo1)
        Next
    End Sub

    '***********************************************************************
    '                       WPF TREEVIEW
    '***********************************************************************
    Public Sub CaricaTreeViewWpf_DistintaBase(ByVal TreeView1 As System.Windows.Controls.TreeView, Optional _dis As System.Windows.Threading.Dispatcher = Nothing)

        ' With a dispatcher, loading moves to a new thread and this call returns at once. The
        ' dispatcher is kept in a shared field, so a later call replaces it.
        If _dis IsNot Nothing Then
            'Caricamento da un thread parallelo
            CaricaTreeViewWpf_DistintaBase_Dispatcher = _dis
            Dim T As New System.Threading.Thread(AddressOf CaricaTreeViewWpf_DistintaBase_FromThread)
            T.Start(TreeView1)
            Exit Sub
        End If

        CaricaTreeViewWpf_DistintaBase_Livello1(TreeView1)
    End Sub

    Private Sub CaricaTreeViewWpf_DistintaBase_FromThread(ByVal TreeView1 As System.Windows.Controls.TreeView)
        ' On the dispatcher's own thread the tree is built directly. Otherwise Invoke calls this
        ' same method again on that thread, where CheckAccess is True, so the controls are only
        ' touched on the thread that owns them.
        If CaricaTreeViewWpf_DistintaBase_Dispatcher.CheckAccess Then
            CaricaTreeViewWpf_DistintaBase_Livello1(TreeView1)
            Exit Sub
        End If

        Dim del As New CaricaTreeViewWpf_DistintaBase_Delegate(AddressOf CaricaTreeViewWpf_DistintaBase_FromThread)
        CaricaTreeViewWpf_DistintaBase_Dispatcher.Invoke(System.Windows.Threading.DispatcherPriority.Normal, del, TreeView1)
    End Sub

    ''' <summary>
    ''' Clears the tree and fills a root item with the components. The root shows this article's
    ''' description.
    ''' </summary>
    Private Sub CaricaTreeViewWpf_DistintaBase_Livello1(ByVal TreeView1 As System.Windows.Controls.TreeView)
        TreeView1.Items.Clear()
        Dim Nodo1 As New System.Windows.Controls.TreeViewItem

        CaricaTreeViewWpf_DistintaBase_Ricorsivo(Nodo1)

        Nodo1.Header = Me.Descri
        Nodo1.IsExpanded = True
        TreeView1.Items.Add(Nodo1)
    End Sub

    ''' <summary>
    ''' Works like the WinForms version, but each item's Tag also keeps the component code. DoEvents
    ''' runs once per component so the interface keeps processing events while child articles are
    ''' loaded.
    ''' </summary>
    Private Sub CaricaTreeViewWpf_DistintaBase_Ricorsivo(ByVal TVI As System.Windows.Controls.TreeViewItem, Optional ByVal Livello As Integer = 0, Optional ByVal CodPadri() As String = Nothing)
        Dim D As Maga_DistintaBase
        For Each D In DistintaBases
            Dim MagaFiglio As New Maga(D.CodFiglio)
            ClsB_Base.Form.DoEvents()

            If CodPadri Is Nothing Then
                ReDim CodPadri(Livello)
            Else
                ReDim Preserve CodPadri(Livello)
            End If
            CodPadri(Livello) = Conv(D.CodFiglio, VariantType.String)
            For i = 0 To Livello - 1
                If CodPadri(i) = Conv(D.CodFiglio, VariantType.String) Then
                    Messaggio("Deadlock sulla distinta base dell'articolo codice : " & Conv(D.CodFiglio, VariantType.String))
                    Exit Sub
                End If
            Next

            Dim testo As String = Conv(MagaFiglio.UnMis1, VariantType.String) & " " & Conv(D.Qta, VariantType.String) _
            & " - " & Conv(D.Descri, VariantType.String) & " (" & Conv(D.CodFiglio, VariantType.String) & ")"

            Dim TV1 As New System.Windows.Controls.TreeViewItem
            TV1.Header = testo
            TV1.Tag = Conv(D.CodFiglio, VariantType.String)
            TVI.IsExpanded = True

            MagaFiglio.CaricaTreeViewWpf_DistintaBase_Ricorsivo(TV1, Livello + 1, CodPadri)
            TVI.Items.Add(TV1)

        Next

    End Sub

#End Region

End Class
