' Shared helper module for the application's forms. It registers the editable lookup tables on a
' table-management control and opens forms held in other assemblies through StartFormFromAssembly,
' passing plain values or ';'-separated argument strings. It also builds SQL fragments and full
' queries for stock, commitment and ledger lists. Lot handling is a pair:
' InserisciLottoSuRigheDocumento picks one lot for every row, and GestioneColonneLotti_Ricerca
' searches production or purchase lots, leaving the chosen purchase lot's supplier, document
' reference and date in three module-level fields that the caller reads right after the call.
' Tools_Esegui launches an external utility and then closes this application through End_AlriNo.
' XML imports of NSO orders and electronic invoices pass P7M files through VerificaSeP7M_EstraiXML
' before Documenti imports them, and the created documents are then opened.
Imports LormeTo
Imports ClsB_Base

Public Module ALRINO
#Region "Moduli registrabili"
    ''' <summary>
    ''' Declared without an As clause, so each of these fields is typed Object.
    ''' </summary>
    Public FormTabe01
    Public FormAnag01
    Public FormAnag11
    Public FormMaga01
    Public FormMaga11
#End Region

#Region "Analizzare la corrispondenza tra il Codice a Barre letto e i dati di riga da caricare"
    ''' <summary>
    ''' Filled by GestioneColonneLotti_Ricerca with the supplier code, padded to five characters, of
    ''' the purchase lot just chosen. It is reset to empty at the start of every search, so it only
    ''' holds a value right after a search that found and updated a purchase lot with a positive
    ''' quantity.
    ''' </summary>
    Public GestioneColonneLotti_Ricerca_Forn As String = ""
    ''' <summary>
    ''' Document reference of that purchase lot, copied from LottiAcquisto.RifDoc. It stays empty
    ''' after a search that did not update a lot.
    ''' </summary>
    Public GestioneColonneLotti_Ricerca_RifDoc As String = ""
    ''' <summary>
    ''' Document date of that lot. Each search resets it to Now, so the date alone does not show
    ''' whether a lot was found; the supplier field does.
    ''' </summary>
    Public GestioneColonneLotti_Ricerca_Datadoc As DateTime = Now
#End Region

#Region "Aprire maschere da altre maschere"

    <CLSCompliant(False)> _
    Public Function FormGestioneTabelle_Wpf(ByVal F As ClsB_BaseUC_Gruppi.TABE00_WPF) As Boolean
        Dim nTab_TA_GD_BILANCE As LormeTo.TabellaCD
        Dim nTab_TA_CATEGCESP As LormeTo.CategoriaCespiti
        Dim nTab_TA_COMUNI As LormeTo.CausaleCBI
        Dim nTab_TA_CAUSCONT As LormeTo.CausaleContabilita
        Dim nTab_TA_CAUSALE As LormeTo.CausaleMagazzino
        Dim nTab_AN_DALRIVIK As LormeTo.DALRIVIK
        Dim nTab_TA_CONTOCORRENTE As LormeTo.ContoCorrente
        Dim nTab_TA_CRM_TIPODIFETTO As LormeTo.TabellaCD
        Dim nTab_TA_VALUTA As LormeTo.Valuta
        Dim nTab_TA_ESENZ As LormeTo.Esenzione
        Dim nTab_TA_GD_GRMERCEOLOGICO As LormeTo.TabellaCD
        Dim nTab_TA_NAZIONI As LormeTo.Nazioni

        Dim nTab_TA_PAGAM_T_PIANI_RATE As LormeTo.Pagamento
        Dim nTab_PC_PIANOCEE As LormeTo.PianoCEE
        Dim nTab_TA_PROGETTI As LormeTo.Progetti
        Dim nTab_TA_PRCONT As LormeTo.ProgrCont
        Dim nTab_TA_PRGEST As LormeTo.ProgrGest
        Dim nTab_TA_REPARTO As LormeTo.TabellaCD
        Dim nTab_TA_GD_SUBDIPARTIMENTO As LormeTo.TabellaCD

        Dim nTab_TA_AUTO_TIPO As LormeTo.TipoVeicolo
        Dim nTab_TA_TIPOCORRISPETTIVI As LormeTo.TipoCorrispettivo
        Dim nTab_TA_TIPOFATTURA As LormeTo.TipoFatture
        Dim nTab_TA_IMBALLI As LormeTo.ImballoTab
        Dim nTab_TA_TIPOORDINE As LormeTo.TipoOrdine
        Dim nTab_TA_VARIANTI As LormeTo.TabellaCD
        Dim nTab_CA_ANAG As LormeTo.TabellaCD
        Dim nTab_PERMESSI As LormeTo.WWW_Permessi

        ' TabellaCD is the generic handler used for several tables; its first constructor argument
        ' repeats the physical table name given to CreateTable.
        nTab_TA_GD_BILANCE = New LormeTo.TabellaCD("TA_GD_BILANCE", "")
        F.CreateTable("Bilance", "TA_GD_BILANCE", "", "TA_DESCRI", "", nTab_TA_GD_BILANCE)

        nTab_TA_CATEGCESP = New LormeTo.CategoriaCespiti
        F.CreateTable("Categorie Cespiti", "TA_CATEGCESP", "", "TA_COD", "", nTab_TA_CATEGCESP)

        nTab_TA_COMUNI = New LormeTo.CausaleCBI
        F.CreateTable("Causali CBI Movim. Bancari", "TA_CAUSALI_CBI", "", "TA_DESCRI", "", nTab_TA_COMUNI)

        nTab_TA_CAUSCONT = New LormeTo.CausaleContabilita
        F.CreateTable("Causali di Contabilità", "TA_CAUSCONT", "", "TA_DESCRI", "", nTab_TA_CAUSCONT)

        nTab_TA_CAUSALE = New LormeTo.CausaleMagazzino
        F.CreateTable("Causali di Magazzino", "TA_CAUSALE", "", "TA_DESCRI", "", nTab_TA_CAUSALE)

        nTab_AN_DALRIVIK = New LormeTo.DALRIVIK
        F.CreateTable("Centri di Lavorazione", "AN_DALRIVIK", "", "AN_DESCRI", "", nTab_AN_DALRIVIK)

        ' In the start version Collaboratori is edited as a generic TabellaCD; otherwise the
        ' Dipendente handler manages the same CA_ANAG table. Both register with the same title and
        ' the column AN_COGNOME.
        If Gea.IsStartVersion Then
            nTab_CA_ANAG = New LormeTo.TabellaCD("CA_ANAG", "")
            F.CreateTable("Collaboratori", "CA_ANAG", "", "AN_COGNOME", "", nTab_CA_ANAG)
        Else
            Dim nTab_CA_ANAG_Dip As LormeTo.Dipendente
            nTab_CA_ANAG_Dip = New LormeTo.Dipendente("")
            F.CreateTable("Collaboratori", "CA_ANAG", "", "AN_COGNOME", "", nTab_CA_ANAG_Dip)
        End If

        nTab_TA_CONTOCORRENTE = New LormeTo.ContoCorrente
        ' Conti Correnti is the only entry whose fifth argument is 'REUPDATEFROMCLASS'; every
        ' other table passes an empty string there.
        F.CreateTable("Conti Correnti", "TA_CONTOCORRENTE", "", "TA_COD", "REUPDATEFROMCLASS", nTab_TA_CONTOCORRENTE)

        ' Dipartimento here, and SubDipartimento further down, are registered only when the
        ' large-retail flag is on. The flag is read again at each check instead of being stored.
        If Gea.GetGBL_GRANDE_DISTRIBUZIONE() Then
            Dim nTab_TA_GD_DIPARTIMENTO As LormeTo.TabellaCD
            nTab_TA_GD_DIPARTIMENTO = New LormeTo.TabellaCD("TA_GD_DIPARTIMENTO", "")
            F.CreateTable("Dipartimento", "TA_GD_DIPARTIMENTO", "", "TA_DESCRI", "", nTab_TA_GD_DIPARTIMENTO)
        End If

        nTab_TA_CRM_TIPODIFETTO = New LormeTo.TabellaCD("TA_CRM_TIPODIFETTO", "")
        F.CreateTable("Difetti di Produzione", "TA_CRM_TIPODIFETTO", "", "TA_DESCRI", "", nTab_TA_CRM_TIPODIFETTO)

        nTab_TA_VALUTA = New LormeTo.Valuta
        F.CreateTable("Divise", "TA_VALUTA", "", "TA_COD", "", nTab_TA_VALUTA)

        nTab_TA_ESENZ = New LormeTo.Esenzione
        F.CreateTable("Esenzioni/Raggruppamenti IVA", "TA_ESENZ", "", "TA_COD", "", nTab_TA_ESENZ)

        nTab_TA_GD_GRMERCEOLOGICO = New LormeTo.TabellaCD("TA_GD_GRMERCEOLOGICO", "")
        F.CreateTable("Gruppi Merceologici", "TA_GD_GRMERCEOLOGICO", "", "TA_DESCRI", "", nTab_TA_GD_GRMERCEOLOGICO)

        nTab_TA_NAZIONI = New LormeTo.Nazioni
        F.CreateTable("Nazioni", "TA_NAZIONI", "", "TA_DESCRI", "", nTab_TA_NAZIONI)

        nTab_TA_PAGAM_T_PIANI_RATE = New LormeTo.Pagamento
        F.CreateTable("Pagamenti", "TA_PAGAM", "", "TA_COD", "", nTab_TA_PAGAM_T_PIANI_RATE)

        nTab_PC_PIANOCEE = New LormeTo.PianoCEE
        F.CreateTable("Piano Conti CEE", "PC_PIANOCEE", "", "PC_CODCEE", "", nTab_PC_PIANOCEE)

        nTab_TA_PROGETTI = New LormeTo.Progetti
        F.CreateTable("Progetti/Contratti", "TA_PROGETTI", "", "TA_DESCRI", "", nTab_TA_PROGETTI)

        nTab_TA_PRCONT = New LormeTo.ProgrCont
        F.CreateTable("Progressivi Contabilità", "TA_PRCONT", "", "TA_DESCRI", "", nTab_TA_PRCONT)

        nTab_TA_PRGEST = New LormeTo.ProgrGest
        F.CreateTable("Progressivi Gestionali", "TA_PRGEST", "", "TA_DESCRI", "", nTab_TA_PRGEST)

        nTab_TA_REPARTO = New LormeTo.TabellaCD("TA_REPARTO", "")
        F.CreateTable("Reparti", "TA_REPARTO", "", "TA_DESCRI", "", nTab_TA_REPARTO)

        If Gea.GetGBL_GRANDE_DISTRIBUZIONE() Then
            nTab_TA_GD_SUBDIPARTIMENTO = New LormeTo.TabellaCD("TA_GD_SUBDIPARTIMENTO", "")
            F.CreateTable("SubDipartimento", "TA_GD_SUBDIPARTIMENTO", "", "TA_DESCRI", "", nTab_TA_GD_SUBDIPARTIMENTO)
        End If

        ' The sizes-and-colours handler is built with 'T', '' and True, and is registered only
        ' when sizes and colours are enabled.
        If Gea.GetGBL_TAGLIECOLORI() Then
            Dim w_nTab_TE_TAGLIE_T_TAGLIECOLORI As LormeTo.TaglieColori
            w_nTab_TE_TAGLIE_T_TAGLIECOLORI = New LormeTo.TaglieColori("T", "", True)
            F.CreateTable("Taglie e Colori", "TA_TAGLIECOLORI", "", "TA_DESCRI", "", w_nTab_TE_TAGLIE_T_TAGLIECOLORI)
        End If
        Dim SoloNuoviGestori As Boolean = True
        nTab_TA_AUTO_TIPO = New LormeTo.TipoVeicolo
        F.CreateTable("Tipi Automezzi", "TA_AUTO_TIPO", "", "TA_DESCRI", "", nTab_TA_AUTO_TIPO)

        nTab_TA_TIPOCORRISPETTIVI = New LormeTo.TipoCorrispettivo
        F.CreateTable("Tipi Corrispettivi", "TA_TIPOCORRISPETTIVI", "", "TA_DESCRI", "", nTab_TA_TIPOCORRISPETTIVI)

        nTab_TA_TIPOFATTURA = New LormeTo.TipoFatture
        F.CreateTable("Tipi Fatture", "TA_TIPOFATTURA", "", "TA_DESCRI", "", nTab_TA_TIPOFATTURA)

        nTab_TA_IMBALLI = New LormeTo.ImballoTab
        F.CreateTable("Tipi Imballi", "TA_IMBALLI", "", "TA_COD", "", nTab_TA_IMBALLI)

        nTab_TA_TIPOORDINE = New LormeTo.TipoOrdine
        F.CreateTable("Tipi Ordini e Offerte", "TA_TIPOORDINE", "", "TA_DESCRI", "", nTab_TA_TIPOORDINE)

        ' The web-service users table is added only for administrators, so other users never see
        ' it in F.
        If GBLUSER_ADMIN Then
            nTab_PERMESSI = New LormeTo.WWW_Permessi
            F.CreateTable("Utenti Servizio GN DbService", "WWW_UTENTE", "", "AN_NOME", "", nTab_PERMESSI)
        End If

        ' The variants/phases table passes MA_COD in the column position where most tables pass a
        ' description column such as TA_DESCRI.
        nTab_TA_VARIANTI = New LormeTo.TabellaCD("MA_VARIANTI", "")
        F.CreateTable("Varianti/Fasi di Lavorazione", "MA_VARIANTI", "", "MA_COD", "", nTab_TA_VARIANTI)

        ' Help page key for this screen, assigned after all tables have been registered.
        VENDOR_SITE_HELP_PAGETOVIEW = "TABE00"
    End Function
    ''' <summary>
    ''' Thin wrapper over Gea.SetLinkTables_Generics. The description is translated first, the
    ''' supplier and customer filters are passed as Nothing, and the final argument is passed as
    ''' True. Any exception during setup is swallowed, so a link control that fails to configure
    ''' stays as it was and no error is shown.
    ''' </summary>
    Public Sub SetLinkTables(ByVal LT As Object, ByVal Tipo As GEA_SetLinkTable, Optional ByVal Descri As String = "", Optional ByVal DefaultCodeValue As String = "", Optional ByVal bBtnManagerVisible As Boolean = True, Optional ByVal bBtnSearchVisible As Boolean = True, Optional ByVal bWndSearchStandard As Boolean = False)
        Try
            Dim codFore = Nothing, codClifor = Nothing
            Gea.SetLinkTables_Generics(LT, Tipo, Traduci(Descri), codFore, codClifor, DefaultCodeValue, bBtnManagerVisible, bBtnSearchVisible, True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns bank and branch descriptions for an Italian IBAN by looking up its ABI and CAB codes
    ''' in a local text file, which is downloaded from the vendor site the first time it is needed.
    ''' An empty string means no result; validation and download failures are reported with
    ''' messages. wIBAN is ByRef because one branch overwrites it.
    ''' </summary>
    Public Function RicercaBancaFromIBAN(ByRef wIBAN As String, Optional ByVal FormatOut As String = "") As String
        Dim wrk_Out As String = ""

        ' For one specific company name (its first 15 characters, compared case-insensitively) the
        ' lookup is replaced by a read of the current account with code '001'. The caller's wIBAN
        ' is overwritten with TA_IBAN, and the result is 'bank branch iban:…', or just 'bank
        ' branch' when no IBAN is stored. FormatOut plays no part on this path.
        If UCase(Mid(GetCOMPANY_NAME(), 1, 15)) = "JALMEVO MIDANOR" Then

            Dim SQL As String = "SELECT * FROM TA_CONTOCORRENTE "
            SQL = SQL & "WHERE TA_COD = " & CSQL("001")

            Dim myReader As New ClsB_Base.DBReader(Nothing, Nothing, SQL, False)
            If myReader.Read = True Then
                wIBAN = Conv(myReader.FieldValue("TA_IBAN"), VariantType.String, "")
                Dim wVal_Out As String = Conv(myReader.FieldValue("TA_BANCA"), VariantType.String, "") + " " + Conv(myReader.FieldValue("TA_SPORTELLO"), VariantType.String, "")
                If Conv(myReader.FieldValue("TA_IBAN"), VariantType.String, "") <> "" Then
                    wVal_Out = wVal_Out + " iban:" + Conv(myReader.FieldValue("TA_IBAN"), VariantType.String, "")
                End If
                wrk_Out = Conv(wVal_Out, VariantType.String, "")
            End If
            myReader.Close()
            myReader = Nothing

            Return wrk_Out

        End If

        ' Only two checks are made here: the IBAN must not be empty, and the next check requires
        ' the 'IT' prefix, compared case-insensitively. Length is not checked.
        If Conv(wIBAN, VariantType.String, "") = "" Then
            Messaggio("Inserire il codice IBAN o la parte iniziale di esso (almeno i primi 15 caratteri)")
            Return wrk_Out
        End If

        If UCase(Mid(wIBAN, 1, 2)) <> "IT" Then
            Messaggio("Funzione disponibile solo per codici IBAN italiani")
            Return wrk_Out
        End If

        Dim myWebFileName As String
        Dim myLocalFileName As String = APPLICATION_DBPATH & "\" & "abicab.txt"
        Dim Abi As String
        Dim Cab As String

        ' The ABI/CAB list is cached as abicab.txt in the database folder. It is fetched from
        ' VENDOR_SITE only when the file is absent, so an existing local copy is never replaced by
        ' this function.
        If Not ClsB_Base.IO.IOExist(myLocalFileName) Then
            myWebFileName = VENDOR_SITE & "/" & "abicab.txt"
            If Not ClsB_Base.IO.WebDownloadFile(myWebFileName, myLocalFileName, "Download Elenco Banche IT ...") Then
                Messaggio(Traduci("Non è stato possibile scaricare") + " " + myWebFileName + vbCrLf + Traduci("Contattare l'assistenza") + " " + VENDOR_EMAIL)
                Return wrk_Out
            End If
        End If
        ' This second existence check covers a file that is still missing after the download step,
        ' and it stops the search with a message.
        If Not ClsB_Base.IO.IOExist(myLocalFileName) Then
            Messaggio(Traduci("Ricerca non disponibile") + vbCrLf + Traduci("File non trovato") + " : " + myLocalFileName + vbCrLf + Traduci("Contattare l'assistenza") + " " + VENDOR_EMAIL)
            Return wrk_Out
        End If

        ' Characters 6–10 of the IBAN are taken as the ABI, and characters 6–15 as the ABI
        ' followed by the CAB. For an IBAN whose characters 6–15 are '1234567890', Abi becomes
        ' '12345' plus five spaces and Cab becomes '1234567890'. Both are ten characters long, to
        ' match the fixed-width key at the start of each file line.
        Abi = Mid(wIBAN, 6, 5) + "     "
        Cab = Mid(wIBAN, 6, 10)

        If ClsB_Base.IO.IOExist(myLocalFileName) Then

            Dim line As String
            Dim myColl As ArrayList = ClsB_Base.IO.IOReadTextFile_ArrayList(myLocalFileName)
            Dim BancaFind As String = ""
            Dim CabFind As String = ""

            ' Each line is a 10-character key followed by a description starting at position 11. A
            ' bank line is keyed by the space-padded ABI and a branch line by ABI+CAB. Every line
            ' is scanned and a later match overwrites an earlier one, so the last matching line
            ' wins.
            For Each line In myColl
                If Mid(line, 1, 10) = Abi Then
                    BancaFind = Conv(Mid(line, 11), VariantType.String, "")
                End If
                If Mid(line, 1, 10) = Cab Then
                    CabFind = Conv(Mid(line, 11), VariantType.String, "")
                End If
            Next

            ' FormatOut '1' produces 'bank;branch'; any other value produces 'bank branch
            ' IBAN:<input>'. When nothing matched, the '1' form is just ';'.
            Select Case FormatOut
                Case "1"
                    wrk_Out = wrk_Out + Conv(BancaFind, VariantType.String, "") + ";"
                    wrk_Out = wrk_Out + Conv(CabFind, VariantType.String, "")
                Case Else
                    wrk_Out = wrk_Out + Conv(BancaFind, VariantType.String, "") + " "
                    wrk_Out = wrk_Out + Conv(CabFind, VariantType.String, "") + " "
                    wrk_Out = wrk_Out + "IBAN:" + wIBAN
            End Select

        End If

        Return wrk_Out

    End Function
    ''' <summary>
    ''' Opens a document search and writes the chosen key into TB. Only FatturaClienti is handled,
    ''' through an add-in loaded from MelviRo.DLL at run time. Every other type does nothing, and
    ''' all errors are swallowed.
    ''' </summary>
    Public Function RicercaDocumenti(ByVal Tipodoc As GEA_TipoDocumento, ByVal TB As System.Windows.Forms.TextBox, Optional ByVal ExternalWhere As String = "") As Boolean
        Try

            Select Case CType(Tipodoc, Integer)
                Case GEA_TipoDocumento.DocumentoGenerico

                Case GEA_TipoDocumento.FatturaClienti
                    Dim FullAssembly As String
                    Dim objAssembly As System.Reflection.Assembly
                    Dim ClassName As String
                    Dim ObjType As Type
                    Dim ret As String
                    Try
                        FullAssembly = APPLICATION_PATH + "\" & "MelviRo.DLL"
                        objAssembly = Global.ClsB_Base.Global.LoadAssembly(FullAssembly)
                        ClassName = ClsB_Base.IO.IOFileProperty_NameWithoutExt(FullAssembly)
                        ClassName = ClassName & "." & ClassName
                        ObjType = objAssembly.GetType(ClassName)
                        Dim AddInModule As ClsB_Base.Global.iBF_AddInModule
                        ' The created instance is used through iBF_AddInModule. SetSearch with
                        ' 'FATT11' returns the selected key, and an empty return leaves TB
                        ' unchanged.
                        AddInModule = Activator.CreateInstance(ObjType)
                        ret = AddInModule.SetSearch("FATT11", "", Nothing)
                        If ret <> "" Then
                            TB.Text = ret
                        End If
                    Catch ex As Exception
                    End Try

                Case Else

            End Select

        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Builds an SQL IN list holding the parent code first and then every component of its bill of
    ''' materials, each formatted by CSQL. Parent A with components B and C gives ' (A, B, C )' in
    ''' CSQL form. An article without a bill still yields a one-element list, so the fragment is
    ''' never empty.
    ''' </summary>
    Public Function CSQL_GetElencoComponentiDistintaBase(ByVal CodicePadre As String) As String
        Dim wrk_Out As String
        Dim Obj1 As Maga_DistintaBase

        wrk_Out = " (" & CSQL(CodicePadre)

        Dim myMaga As New Maga(CodicePadre, True, False)
        If myMaga.HasDistintaBase() = True Then
            ' Component codes are not de-duplicated; a code appears once for each bill row that
            ' holds it.
            For Each xObj As Object In myMaga.DistintaBases
                Obj1 = CType(xObj, Maga_DistintaBase)
                wrk_Out = wrk_Out + ", " & CSQL(Conv(Obj1.CodFiglio, VariantType.String, ""))
            Next
        End If

        wrk_Out = wrk_Out + " )"

        Return wrk_Out

    End Function
    ''' <summary>
    ''' Returns an IN list of order type codes from TA_TIPOORDINE. 'A' keeps types whose TA_PASSIVI
    ''' is not true, 'P' keeps those where it is true, and any other value keeps every type. Codes
    ''' O1 and O2 give '( O1, O2 )' in CSQL form.
    ''' </summary>
    Public Function CSQL_GetElencoTipoOrdine(ByVal AttiviPassivi As String) As String
        Dim wrk_Out As String = ""

        Dim SQL As String = "SELECT * FROM TA_TIPOORDINE "
        Select Case AttiviPassivi
            Case "A"
                SQL = SQL + "WHERE TA_PASSIVI <> " & CSQL(True, ConvSQL.TipoBoolean)
            Case "P"
                SQL = SQL + "WHERE TA_PASSIVI = " & CSQL(True, ConvSQL.TipoBoolean)
        End Select

        Dim myReader As New ClsB_Base.DBReader
        myReader.Open("", Nothing, SQL)
        While myReader.Read
            ' The opening parenthesis is written before the first code and a comma before each
            ' later one, so no trailing separator needs trimming afterwards.
            If wrk_Out = "" Then
                wrk_Out = wrk_Out + "( "
            Else
                wrk_Out = wrk_Out + ", "
            End If
            wrk_Out = wrk_Out + CSQL(Conv(myReader.FieldValue("TA_COD"), VariantType.String, ""))
        End While
        myReader.Close()
        myReader = Nothing
        ' With no rows the result is ('??'), so an IN clause built from it still parses.
        If wrk_Out = "" Then
            wrk_Out = wrk_Out + " ('??')"
        Else
            wrk_Out = wrk_Out + " )"
        End If

        Return wrk_Out

    End Function
    ''' <summary>
    ''' Turns the user profile's reference projects, stored as a ';'-separated string, into an IN
    ''' list. The separators become line breaks so the memo-field helpers can count the codes and
    ''' read one per line. The list starts with an empty code, so 'P1;P2' gives ' (&lt;empty&gt;,
    ''' P1, P2 )' in CSQL form. An empty profile returns '' rather than a list.
    ''' </summary>
    Public Function CSQL_GetElencoProgetti_FromProgettoDiRiferimento() As String

        If Conv(Profili_ProgettoDiRiferimento(), VariantType.String, "") <> "" Then
            Dim wrkStr As String = "", wrkNRigheCampoMemo As Integer, wrkCodice As String, nr As Integer
            Dim wrk_Out As String

            wrkStr = Profili_ProgettoDiRiferimento()
            wrkStr = wrkStr.Replace(";", vbCrLf)
            wrk_Out = " (" & CSQL(Conv("", VariantType.String, ""))
            wrkNRigheCampoMemo = NRigheCampoMemo(wrkStr)
            For nr = 1 To wrkNRigheCampoMemo
                wrkCodice = Conv(RigaCampoMemo(wrkStr, nr), VariantType.String, "")
                wrk_Out = wrk_Out + ", "
                wrk_Out = wrk_Out + CSQL(Conv(wrkCodice, VariantType.String, ""))
            Next
            wrk_Out = wrk_Out + " )"
            Return wrk_Out
        Else
            Return ""
        End If

    End Function
#Region "Contabilità"
    ''' <summary>
    ''' The launchers from here on hand StartFormFromAssembly an assembly file, a form code and,
    ''' when needed, the record or key the target form should open.
    ''' </summary>
    Public Sub FormElencoMovMag()
        StartFormFromAssembly("MelviRo.DLL", "MAGA12", "")
    End Sub
    Public Sub FormElencoMovCont()
        StartFormFromAssembly("MelviRo.DLL", "CONT12", "")
    End Sub
    Public Sub FormElencoPianoConti()
        StartFormFromAssembly("MelviRo.DLL", "CONT11", "")
    End Sub
    Public Sub FormGestioneMovMag(ByVal RifMovMag As Long)
        StartFormFromAssembly("MelviRo.DLL", "MAGA02", RifMovMag)
    End Sub
    Public Sub FormGestioneMovCont(ByVal RifMovCont As Long)
        StartFormFromAssembly("MelviRo.DLL", "CONT02", RifMovCont)
    End Sub
    Public Sub FormGestioneCespite(ByVal CodCesp As String)
        StartFormFromAssembly("SelnoMex.DLL", "CESP01", CodCesp)
    End Sub
#End Region
    Public Sub FormGenerazionePianoProduzione()
        ' The production plan generator always receives the fixed argument 'PO'.
        StartFormFromAssembly("QuaroBex.DLL", "PROD05", "PO")
    End Sub
    Public Sub FormStatisticheCQProduzione()
        StartFormFromAssembly("QuaroBex.DLL", "PROD41", "")
    End Sub
    Public Sub FormGestionePianoProduzione(ByVal RifPP As String)
        StartFormFromAssembly("QuaroBex.DLL", "PROD01", RifPP)
    End Sub
    Public Sub FormLavorazioneOrdineInPianoProduzione(ByVal RifOrd As Long)
        StartFormFromAssembly("QuaroBex.DLL", "PROD06_ORDINE", RifOrd)
    End Sub
    ''' <summary>
    ''' The default date works as a sentinel. Only a date whose year is greater than the default's
    ''' year opens the WPF liquidation form on that date; the default, or any date not later in
    ''' year, opens TABE02LIQ with no argument.
    ''' </summary>
    Public Sub FormGestioneLiquidazioni(Optional ByVal DataLiq As Date = #1/1/2000#)
        If DataLiq.Year > 2000 Then
            StartFormFromAssembly("SelnoMex.DLL", "TABE08LIQ_WPF", DataLiq)
        Else
            StartFormFromAssembly("SelnoMex.DLL", "TABE02LIQ")
        End If
    End Sub
    ''' <summary>
    ''' An empty article code stops here with a message, because the price list key cannot be built
    ''' without it. The key fields are sent as 'Tipo;CodArt;CliFor;Var;Valuta;ForceTableName;', each
    ''' ending in ';', so an empty field keeps its position.
    ''' </summary>
    Public Sub FormGestioneListino(ByVal PK As LormeTo.Listino_Chiave)
        If PK.CodArt = "" Then
            Messaggio("Codice Articolo mancante" & vbCrLf & "Il listino non può essere gestito")
            Exit Sub
        End If
        Dim args As String
        args = ""
        args = args & Conv(PK.Tipo, VariantType.String, "") & ";"
        args = args & Conv(PK.CodArt, VariantType.String, "") & ";"
        args = args & Conv(PK.CliFor, VariantType.String, "") & ";"
        args = args & Conv(PK.Var, VariantType.String, "") & ";"
        args = args & Conv(PK.Valuta, VariantType.String, "") & ";"
        args = args & Conv(PK.ForceTableName, VariantType.String, "") & ";"
        StartFormFromAssembly("AlriNo.exe", "LIST01", args)
    End Sub
    ''' <summary>
    ''' The due-date key is sent as six ';'-terminated fields in a fixed order: type,
    ''' customer/supplier, due date, document type, number and document date. Dates become text
    ''' through Conv, so their format follows that conversion.
    ''' </summary>
    Public Sub FormGestioneScadenza(ByVal PK As LormeTo.Scadenzario_Chiave)
        Dim args As String
        args = ""
        args = args & Conv(PK.Tipo, VariantType.String, "") & ";"
        args = args & Conv(PK.CliFor, VariantType.String, "") & ";"
        args = args & Conv(PK.DataScad, VariantType.String, "") & ";"
        args = args & Conv(PK.TipoDoc, VariantType.String, "") & ";"
        args = args & Conv(PK.NumDoc, VariantType.String, "") & ";"
        args = args & Conv(PK.DataDoc, VariantType.String, "") & ";"
        StartFormFromAssembly("SelnoMex.DLL", "SCAD12GS", args)
    End Sub
    Public Sub FormGestioneFattureCliente(ByVal RifFatt As Long)
        StartFormFromAssembly("MelviRo.DLL", "FATT01", RifFatt)
    End Sub
    Public Sub FormGestioneProgetto(ByVal CodPrj As String)
        StartFormFromAssembly("RentaRen.DLL", "TABE08PRJ_WPF", CodPrj)
    End Sub
    Public Sub FormInvioEMail(ByVal NomeFile As String)
        StartFormFromAssembly("JALNOREN.DLL", "COMU11EM", NomeFile)
    End Sub
    Public Sub FormGestioneDDTCliente(ByVal RifDDT As Long)
        StartFormFromAssembly("MelviRo.DLL", "DDT01", RifDDT)
    End Sub
    Public Sub FormGestioneInterventi(ByVal RifDDT As Long)
        ' Interventions reuse the DDT form through the code 'DDT01-I', with the same numeric
        ' reference.
        StartFormFromAssembly("MelviRo.DLL", "DDT01-I", RifDDT)
    End Sub
    ''' <summary>
    ''' Quick row entry receives the document type, DDT number, customer/supplier and currency as
    ''' four ';'-terminated fields.
    ''' </summary>
    Public Sub FormGestioneDDTCliente_InsRigheVeloce(ByVal wTipo As LormeTo.GEA_TipoDocumento, ByVal RifDDT As Long, ByVal CliFor As String, ByVal Valuta As String)
        Dim args As String
        args = ""
        args = args & Conv(wTipo, VariantType.String, "") & ";"
        args = args & Conv(RifDDT, VariantType.String, "") & ";"
        args = args & Conv(CliFor, VariantType.String, "") & ";"
        args = args & Conv(Valuta, VariantType.String, "") & ";"
        StartFormFromAssembly("MelviRo.DLL", "DDT01R", args)
    End Sub
    Public Sub FormGestioneTrasportoVendita(ByVal SSCC As String)
        StartFormFromAssembly("MineRel.DLL", "DDT08V", SSCC)
    End Sub
    Public Sub FormGestioneTrasportoAcquisto(ByVal SSCC As String)
        StartFormFromAssembly("MineRel.DLL", "DDT08A", SSCC)
    End Sub
    ''' <summary>
    ''' Unlike the other launchers, this key uses fixed-width fields. Customer/supplier is padded to
    ''' 90 characters, the billing date is written as AAAAMMGG, and code, description and variant
    ''' are padded to 99 each, all still ';'-terminated.
    ''' </summary>
    Public Sub FormGestioneAssistenze(ByVal Assistkey As LormeTo.Assistenza_Chiave)
        Dim args As String
        args = ""
        args = args & ConvSSFixedLength(Assistkey.CliFor, 90) & ";"
        args = args & ConvD_AAAAMMGG(Assistkey.DataFatturazione) & ";"
        args = args & ConvSSFixedLength(Assistkey.CodArt, 99) & ";"
        args = args & ConvSSFixedLength(Assistkey.Descri, 99) & ";"
        args = args & ConvSSFixedLength(Assistkey.Var, 99) & ";"
        StartFormFromAssembly("MelviRo.DLL", "DDT05", args)
    End Sub

    Public Sub FormGeneraFatture()
        StartFormFromAssembly("MelviRo.DLL", "DDT21")
    End Sub
    Public Sub FormElencoOrdini(ByVal AttiviPassivi As String)
        StartFormFromAssembly("MelviRo.DLL", "ORDI11", AttiviPassivi)
    End Sub
    Public Sub FormStatoAvanzamentoOrdini(ByVal AttiviPassivi As String)
        StartFormFromAssembly("MelviRo.DLL", "ORDI32", AttiviPassivi)
    End Sub
    Public Sub FormElencoListini(ByVal ForceCodArt As String, ByVal ForceListino As String, ByVal ForceClifor As String)
        Dim args As String
        args = ""
        args = args & Conv(ForceCodArt, VariantType.String, "") & ";"
        args = args & Conv(ForceListino, VariantType.String, "") & ";"
        args = args & Conv(ForceClifor, VariantType.String, "") & ";"
        StartFormFromAssembly("AlriNo.exe", "LIST11", args)
    End Sub
    Public Sub FormGestioneAnagrafica(ByVal Codice As String)
        StartFormFromAssembly("AlriNo.exe", "ANAG01", Codice)
    End Sub
    Public Sub FormElencoAnagrafiche()
        StartFormFromAssembly("AlriNo.exe", "ANAG11")
    End Sub
    Public Sub FormElencoArticoli()
        StartFormFromAssembly("AlriNo.exe", "MAGA11")
    End Sub
    Public Sub FormElencoCollaboratori()
        StartFormFromAssembly("ObsaTor.DLL", "PRES11")
    End Sub
    ''' <summary>
    ''' An order number above zero filters the list with 'RIFORD=&lt;n&gt;', so order 42 gives
    ''' 'RIFORD=42'. Zero or a negative value opens the list unfiltered.
    ''' </summary>
    Public Sub FormElencoDDTFornitore(Optional ByVal RifNumOrd As Long = 0)
        Dim Parametri As String = ""
        If RifNumOrd > 0 Then
            Parametri = "RIFORD=" & RifNumOrd
        End If
        StartFormFromAssembly("BelneNor.DLL", "FORN11D", Parametri)
    End Sub
    Public Sub FormElencoFatturaFornitore(Optional ByVal RifNumOrd As Long = 0)
        Dim Parametri As String = ""
        If RifNumOrd > 0 Then
            Parametri = "RIFORD=" & RifNumOrd
        End If
        StartFormFromAssembly("BelneNor.DLL", "FORN11F", Parametri)
    End Sub
    Public Sub FormGestioneDDTFornitore(ByVal RifFat As Long)
        ' Supplier DDTs and supplier invoices share form FORN01. The second field, 'D' or 'F',
        ' selects the kind, so DDT 15 is sent as '15;D;'.
        StartFormFromAssembly("BelneNor.DLL", "FORN01", RifFat & ";" & "D" & ";")
    End Sub
    Public Sub FormGestioneFatturaFornitore(ByVal RifFat As Long)
        StartFormFromAssembly("BelneNor.DLL", "FORN01", RifFat & ";" & "F" & ";")
    End Sub
    Public Sub FormInserimentoVeloceFatturaFornitore()
        StartFormFromAssembly("BelneNor.DLL", "FORN01V", "")
    End Sub
    ''' <summary>
    ''' Finds a supplier document by the supplier's own number and date and opens it in the matching
    ''' form. Only the first FF_TFAT row read is used, and its internal TF_NUMERO is what the forms
    ''' receive. A type equal to the configured supplier DDT type, equal to 'MM', or starting with
    ''' 'D' opens as a DDT; any other type opens as an invoice.
    ''' </summary>
    Public Sub FormGestioneFatturaFornitore(ByVal CodFor As String, ByVal NumDoc As Long, ByVal DataDoc As Date)

        Dim SQL As String
        Dim Mydata As New DBReader

        SQL = "SELECT * FROM FF_TFAT WHERE TF_FORN = " & CSQL(CodFor)
        SQL = SQL & " AND TF_NUMERO_ES = " & CSQL(NumDoc, ConvSQL.TipoLong)
        SQL = SQL & " AND TF_DATAFAT_ES = " & CSQL(DataDoc, ConvSQL.TipoDate)

        Mydata.Open("", Nothing, SQL)
        If Mydata.Read = True Then
            Dim myID As Long
            Dim myTipoDoc As String
            myID = Conv(Mydata.FieldValue("TF_NUMERO"), VariantType.Long, "")
            myTipoDoc = Conv(Mydata.FieldValue("TF_TIPO"), VariantType.String, "")
            If myTipoDoc = GetGBL_TIPOFATTURA_DDTFORN() _
            Or myTipoDoc = "MM" _
            Or Mid(myTipoDoc, 1, 1) = "D" Then
                FormGestioneDDTFornitore(Conv(myID, VariantType.Long, ""))
            Else
                FormGestioneFatturaFornitore(Conv(myID, VariantType.Long, ""))
            End If
        Else
            Messaggio("Nessun documento trovato")
        End If
        Mydata.Close()
        Mydata = Nothing

    End Sub
    ''' <summary>
    ''' Order number and direction ('A' or 'P', as in CSQL_GetElencoTipoOrdine) are sent to ORDI01
    ''' as two ';'-terminated fields.
    ''' </summary>
    Public Sub FormGestioneOrdiniCliente(ByVal RifOrd As Long, ByVal AttiviPassivi As String)
        Dim args As String
        args = ""
        args = args & Conv(RifOrd, VariantType.String, "") & ";"
        args = args & Conv(AttiviPassivi, VariantType.String, "") & ";"
        StartFormFromAssembly("MelviRo.DLL", "ORDI01", args)
    End Sub
    Public Sub FormGestioneAuto(ByVal Targa As String)
        StartFormFromAssembly("JALNOREN.DLL", "MAGA09", Targa)
    End Sub
    Public Sub FormElencoAutomezzi()
        StartFormFromAssembly("JALNOREN.DLL", "MAGA19", "")
    End Sub
    ''' <summary>
    ''' When the COD1044 sizes/colours option is on, codes longer than 10 characters are refused
    ''' before the generator opens; otherwise a code of any length is passed on. The argument is
    ''' 'G;' followed by the code.
    ''' </summary>
    Public Sub FormGestioneDistintaTC_Gen(ByVal CodArt As String)

        If Gea.GetGBL_TAGLIECOLORI_COD1044() Then
            If Len(CodArt) > 10 Then
                Messaggio("Il generatore di distinta base può essere utilizzato solo con codici non più lunghi di 10 caratteri")
                Return
            End If
        End If

        Global.ClsB_Base.Global.StartFormFromAssembly("QuaroBex.DLL", "MAGA08", "G;" & CodArt)
    End Sub
    Public Sub FormElencoDDTClienti(Optional ByVal RifNumOrd As Long = 0)
        Dim Parametri As String = ""
        If RifNumOrd > 0 Then
            Parametri = "RIFORD=" & RifNumOrd
        End If
        StartFormFromAssembly("MelviRo.DLL", "DDT11", Parametri)
    End Sub
    Public Sub FormElencoFattureClienti(Optional ByVal RifNumOrd As Long = 0)
        Dim Parametri As String = ""
        If RifNumOrd > 0 Then
            Parametri = "RIFORD=" & RifNumOrd
        End If
        StartFormFromAssembly("MelviRo.DLL", "FATT11", Parametri)
    End Sub
    Public Sub FormElencoProvvigioni()
        ' The commissions list reuses the customer invoice list FATT11, switched by the literal
        ' argument 'SoloProvvigioni'.
        StartFormFromAssembly("MelviRo.DLL", "FATT11", "SoloProvvigioni")
    End Sub
    Public Sub FormGestionePagamentiDaFatture(ByVal CliFor As String, ByVal IsPassive As Boolean, ByVal RifFatt As Long)
        ' Premium-only. The argument is 30 characters made of three fields fixed at 10 characters
        ' each by ConvSSFixedLength: customer/supplier, 'PASSIVE' or 'ATTIVE', and the invoice
        ' number, with no separators between them.
        If Not LormeTo.GeaPRM.IsPremiumVersion(False, True, "FormGestionePagamentiDaFatture") Then Exit Sub
        Dim Parametri As String = ""
        Parametri = Parametri & ConvSSFixedLength(CliFor, 10)
        If IsPassive Then
            Parametri = Parametri & ConvSSFixedLength("PASSIVE", 10)
        Else
            Parametri = Parametri & ConvSSFixedLength("ATTIVE", 10)
        End If
        Parametri = Parametri & ConvSSFixedLength(RifFatt, 10)
        StartFormFromAssembly("SelnoMex.DLL", "SCAD12_DAFATTURE", Parametri)
    End Sub
    ''' <summary>
    ''' UTIL90 opens only when BRIREVIO.DLL is present beside the application.
    ''' </summary>
    Public Sub FormGestioneToolsStrutturaDB(ByVal Parametro As String)
        If ClsB_Base.IO.IOExist(APPLICATION_PATH & "\" & "BRIREVIO.DLL") Then
            StartFormFromAssembly("BRIREVIO.DLL", "UTIL90", Parametro)
        Else
            Messaggio("Per aggiornare la struttura del database occorre intervenire sul sorgente scommentando la riga che accede a UDB_Import")
        End If
    End Sub
    Public Sub FormGestioneDatiAnag_UTIL01(ByVal Parametro As String)
        StartFormFromAssembly("AlriNo.exe", "UTIL01", Parametro)
    End Sub
    ''' <summary>
    ''' Has an event-handler signature so it can be attached directly to a control event. It opens
    ''' the configuration with TabEtichette set to True.
    ''' </summary>
    Public Sub Configurazione_Etichette_FromWindow(ByVal sender As Object, ByVal e As System.EventArgs)
        Configurazione_AlriNo(True)
    End Sub
    ''' <summary>
    ''' Passes the marker '*TABETI*' to UTIL02 when TabEtichette is True, and an empty argument
    ''' otherwise.
    ''' </summary>
    Public Sub Configurazione_AlriNo(Optional ByVal TabEtichette As Boolean = False)
        Dim wrk As String = ""
        If TabEtichette = True Then
            wrk = "*TABETI*"
        End If
        FormGestioneDatiAnag_UTIL02(wrk)
    End Sub
    Public Sub FormGestioneDatiAnag_UTIL02(ByVal Parametro As String)
        StartFormFromAssembly("AlriNo.exe", "UTIL02", Parametro)
    End Sub
    Public Sub FormGestioneToolsImportaDati()

        ' The premium check comes first; if it fails, the import tools form is not opened.
        If Not LormeTo.GeaPRM.IsPremiumVersion(False, True, "FormGestioneToolsImportaDati") Then Exit Sub

        StartFormFromAssembly("AlriNo.exe", "UTIL91", "")
    End Sub


    ''' <summary>
    ''' Runs the program update. If the web service does not allow database conversion, the user
    ''' must type an authorization code equal to a fixed value, with an extra line of text when the
    ''' service tag is missing. After that, a warning whose default answer is No must be confirmed.
    ''' A new executable is then checked, and if no new updates are available the user is asked
    ''' whether to reinstall.
    ''' </summary>
    Public Sub Tools_EseguiUpdateAlriNo()
        If Not LormeTo.GeaPRM.GNWebService_SERVICE_AllowConvDB Then
            Dim str1 As String = Traduci("Inserire codice di autorizzazione")
            If (LormeTo.GeaPRM.GNWebService_SERVICE_AllowConvDB_MancaTagServizio = True) Then
                str1 = Traduci("Tipo servizio non riconosciuto o azienda non identificata") + vbCrLf + str1
            End If
            ' The typed text must equal the fixed code exactly. Any other answer stops the update
            ' with a message.
            If Global.ClsB_Base.GlobalF35.Wpf_InputBox(str1) <> "<AUTHORIZATION_CODE>" Then
                Dim msg2 As String = Traduci("Codice autorizzazione non valido. Richiederlo al servizio di assistenza")
                Messaggio(msg2)
                Exit Sub
            End If
        End If

        Dim msg As String = ""
        msg = msg & Traduci("Attenzione !!") & " " & Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & vbCrLf
        msg = msg & vbCrLf
        msg = msg & Traduci("Sta per essere eseguito l'aggiornamento di versione all'ultima disponibile") & vbCrLf
        msg = msg & Traduci("Prima di continuare assicurarsi sul sito del produttore che non sia necessaria la conversione del database") & vbCrLf
        msg = msg & Traduci("Nel caso fosse necessaria e questa dovesse fallire per motivi tecnici, AlriNo Pro potrebbe diventare inutilizzabile e si dovrebbe richiedere al servizio di assistenza di procedere alla conversione manuale") & vbCrLf
        msg = msg & vbCrLf
        msg = msg & Traduci("Si vuole procedere ?")
        If Wpf_MessageBox(msg, "Aggiornamento", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.MessageBoxResult.No) = System.Windows.Forms.DialogResult.Yes Then

            Gea.AlriNo_Update_VerificaDisponibilitaNuovaVersioneExe()

            If Gea.AlriNo_Update_VerificaDisponibilitaNuoviAggiornamenti() = False Then
                Dim myMsg As String = "Gli ultimi aggiornamenti disponibili sono già stati scaricati" & vbCrLf & "Si vuole reinstallarli ?"
                If Wpf_MessageBox(myMsg, "Aggiornamento", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.MessageBoxResult.No) = System.Windows.Forms.DialogResult.No Then
                    Exit Sub
                End If
            End If

            Dim myCMD() As String
            ' AlriNo_Update returns the command to run in element 0 and its arguments in element
            ' 1. An empty command means there is nothing to launch.
            myCMD = Gea.AlriNo_Update(True, True)
            If myCMD(0) <> "" Then
                ' Tools_Esegui launches the updater and then shuts this application down, so the
                ' update runs with the application closed.
                Tools_Esegui(myCMD(0), myCMD(1))
            End If
        End If
    End Sub
    Public Sub Tools_EseguiMDBRepair()
        ' The repair and link utilities are looked up beside the executable; if the file is
        ' missing, Tools_Esegui reports it instead of launching anything.
        Dim Nome = GetAPPLICATION_PATH() & "\" & "GN_MDBRepair.EXE"

        Tools_Esegui(Nome)
    End Sub
    Public Sub Tools_EseguiLinkWCF()
        Dim Nome = GetAPPLICATION_PATH() & "\" & "LinkWCF.EXE"

        Tools_Esegui(Nome)
    End Sub
    ''' <summary>
    ''' Launches an external utility and then ends this application through End_AlriNo, as the
    ''' message tells the user. The launch is written to the web-service log before it starts. If
    ''' the file is missing, the user is told whom to contact and the application keeps running.
    ''' </summary>
    Public Sub Tools_Esegui(ByVal NomeExe As String, Optional ByVal Arguments As String = "")
        If ClsB_Base.IO.IOExist(NomeExe) Then
            Messaggio(APPLICATION_NAME & " " & Traduci("sarà ora terminata per evitare conflitti con la utility richiesta"))
            ClsB_Base.DBFunct.GNWebService_WriteLog("Tools_Esegui", NomeExe & " " & Arguments)
            ExecuteWinCmd(NomeExe, Arguments, False, True)
            End_AlriNo()
        Else
            Dim bolden As Boolean = True
            Dim msg As String = NomeExe & " "

            msg = msg & " : " & Traduci("File non trovato") & "." & vbCrLf
            msg = msg & Traduci("Questa utility deve essere richiesta a") & " " & VENDOR_EMAIL

            Messaggio(msg)
        End If
    End Sub
    ''' <summary>
    ''' Ends the program, closing the WPF application when there is one.
    ''' </summary>
    Public Sub End_AlriNo()
        If System.Windows.Application.Current IsNot Nothing Then
            System.Windows.Application.Current.Shutdown()
        Else
            Environment.Exit(0)
        End If
    End Sub
    ''' <summary>
    ''' Resolves the current Access file: the path is the 'DATA SOURCE=' part of the connection
    ''' string up to ';', uppercased, with AZIENDA.MDB in the database folder as the fallback. The
    ''' output name swaps '.MDB' for '_OUT.MDB', which matches because the path was uppercased
    ''' first, so 'X.mdb' becomes 'X_OUT.MDB'. After these checks the procedure ends by reporting
    ''' that Access interop is not available.
    ''' </summary>
    Public Sub Tools_EseguiMDBConvert(Optional ByVal ConnStr As String = "")
        Dim msgErr As String
        Dim FileNameIn As String
        Dim FileNameOut As String

        If ConnStr = "" Then ConnStr = APPLICATION_DBCONNSTRING

        msgErr = Traduci("Il database utilizzato non è un database Access o non è stato trovato")
        If GetTipo_IsAccessLike() = False Then
            Messaggio(msgErr)
            Exit Sub
        End If

        FileNameIn = GetStringBetween(ConnStr, "DATA SOURCE=", ";", False, "")
        FileNameIn = UCase(FileNameIn)

        If FileNameIn = "" Then FileNameIn = APPLICATION_DBPATH & "\" & "AZIENDA.MDB"
        FileNameOut = FileNameIn.Replace(".MDB", "_OUT.MDB")

        If Not ClsB_Base.IO.IOExist(FileNameIn) Then
            Messaggio(msgErr)
            Exit Sub
        End If

        Messaggio("Microsoft.Office.Interop.Access.Application non disponibile")

    End Sub
    ''' <summary>
    ''' Downloads an Access database hosted on the DbService to a local file. With no destination it
    ''' runs interactively: it explains the operation, asks for a file name in a save dialog and
    ''' shows messages. With a destination supplied it shows no messages and reports problems only
    ''' through the returned string. An empty return means success or a cancelled dialog.
    ''' </summary>
    Public Function Tools_BackupAccessFromDbService(Optional ByVal ConnStr As String = "", Optional ByVal NomeFileDest As String = "") As String
        Dim NoMsg As Boolean = True

        If ConnStr = "" Then ConnStr = APPLICATION_DBCONNSTRING
        If NomeFileDest <> "" Then NoMsg = False

        Dim msgErr As String = Traduci("Il database utilizzato non è su AlriNo DbService o non è un database Access")
        ' DbService connection strings begin with 'WS;'. Any other string, or a database that is
        ' not Access, returns the error text.
        If Mid(ConnStr, 1, 3) <> "WS;" Then
            If NoMsg Then Messaggio(msgErr)
            Return msgErr
        End If
        If GetTipo_IsAccessLike() = False Then
            If NoMsg Then Messaggio(msgErr)
            Return msgErr
        End If

        ' The SERVICE= and NOMEDB= values each end at the next ';'. NOMEDB=X1 gives the remote
        ' file AZIENDA_X1.MDB and, by default, a local copy named Copia_<AAAAMMGG>_AZIENDA_X1.MDB
        ' in the application folder.
        Dim xService As String = GetStringBetween(ConnStr, "SERVICE=", ";", False, "")
        Dim xNomeDB As String = GetStringBetween(ConnStr, "NOMEDB=", ";", False, "")
        xNomeDB = "AZIENDA_" + xNomeDB + ".MDB"

        If NomeFileDest = "" Then
            NomeFileDest = APPLICATION_PATH + "\" & "Copia_" & ConvD_AAAAMMGG(Now) & "_" & xNomeDB

            Dim msg As String = ""
            msg = msg & Traduci("Funzione di copia del database da AlriNo DbService") & vbCrLf
            msg = msg & "  Database : " & xNomeDB & vbCrLf
            msg = msg & "  Service  : " & Conv(xService, VariantType.String, "") & vbCrLf & vbCrLf
            msg = msg & Traduci("Si consiglia di terminare ogni altra operazione, anche da eventuali PC collegati") & vbCrLf
            msg = msg & Traduci("Attenzione !!") & " " & Traduci("L'operazione potrebbe durare alcuni minuti") & vbCrLf
            msg = msg & "- Non interrompere l'operazione" & vbCrLf
            msg = msg & "- Una volta terminata l'operazione aprire il database per verificare che non sia danneggiato ed eventualmente ripetere l'importazione" & vbCrLf
            msg = msg & "- Eseguire la copia anche con altri sistemi di backup" & vbCrLf
            Messaggio(msg)

            NomeFileDest = Global.ClsB_Base.GlobForm.SaveDialog(NomeFileDest, Traduci("Copia database da AlriNo DbService"))

        End If
        ' An empty name at this point comes only from a cancelled save dialog; nothing is
        ' downloaded and '' is returned.
        If NomeFileDest = "" Then
        Else
            ' Pumping messages around a one-second wait lets the UI finish repainting after the
            ' dialog before the download starts.
            ClsB_Base.Form.DoEvents()
            Global.ClsB_Base.Global.Wait(1)
            ClsB_Base.Form.DoEvents()
            Dim ret As Long
            ret = WS_UTL_DownloadFile(xNomeDB, NomeFileDest, True)

            ' WS_UTL_DownloadFile returns 0 on success. Any other value returns the failure text,
            ' and in interactive mode no message is shown for it.
            Select Case ret
                Case 0
                    If NoMsg Then
                        Messaggio("Operazione eseguita correttamente" & vbCrLf & "Prima di archiviarlo, verificare che il file scaricato sia corretto.")
                    End If
                Case Else
                    Return "Download database per Copia locale non riuscita"
            End Select

        End If

        Return ""

    End Function
#End Region

#Region "Stili Windows"
    Public Enum GEA_WindowStyle As Integer
        BorderBackground = 1
        BorderBackground_PopupWindows = 2
        ''' <summary>
        ''' This member has no explicit value, so it takes 3, one more than the member before it.
        ''' </summary>
        TextBlock_Titolo
    End Enum
    ''' <summary>
    ''' Maps a style kind to the name of a WPF resource. Each kind has a base name, and its
    ''' '_Vendor' variant is chosen only when VENDOR_GEANETCLONE is set and APPLICATION_NAME is
    ''' exactly 'Vendor.Net'. TextBlock_Titolo maps to 'TextBlock_MenuPrinc', and an unknown value
    ''' returns ''.
    ''' </summary>
    Public Function GetWindowStyle(ByVal TipoRisorsa As GEA_WindowStyle) As String
        Dim wrk_Out As String = ""

        Select Case TipoRisorsa
            Case GEA_WindowStyle.BorderBackground
                wrk_Out = "BorderBackground"
                If VENDOR_GEANETCLONE Then
                    Select Case APPLICATION_NAME
                        Case "Vendor.Net"
                            wrk_Out = "BorderBackground_Vendor"
                        Case Else
                    End Select
                End If
            Case GEA_WindowStyle.BorderBackground_PopupWindows
                wrk_Out = "BorderBackground_PopupWindows"
                If VENDOR_GEANETCLONE Then
                    Select Case APPLICATION_NAME
                        Case "Vendor.Net"
                            wrk_Out = "BorderBackground_PopupWindows_Vendor"
                        Case Else
                    End Select
                End If
            Case GEA_WindowStyle.TextBlock_Titolo
                wrk_Out = "TextBlock_MenuPrinc"
                If VENDOR_GEANETCLONE Then
                    Select Case APPLICATION_NAME
                        Case "Vendor.Net"
                            wrk_Out = "TextBlock_MenuPrinc_Vendor"
                        Case Else
                    End Select
                End If
            Case Else
        End Select

        Return wrk_Out

    End Function
#End Region

#Region "Pulsanti Inseriti nella GridColumn Lotti prima della colonna da gestire"
    ''' <summary>
    ''' Returns the lot to write on every row of the document, after a confirmation. 'PUL' returns
    ''' '' to clear the lots, 'MAN' returns the text the user types, and 'STD' returns a lot
    ''' generated by GestioneColonneLotti_AssegnaProgr. '?' is returned whenever no lot was decided:
    ''' a refusal, empty manual input, an unknown TipoVal or an exception. That keeps it distinct
    ''' from the deliberate '' of 'PUL'.
    ''' </summary>
    Public Function InserisciLottoSuRigheDocumento(ByVal TipoVal As String) As String
        Dim myVal As String = "?"

        Try

            Dim msg As String

            msg = ""
            msg = msg & Traduci("Sarà modificato il lotto su tutte le righe del documento") & vbCrLf
            msg = msg & Traduci("Si vuole procedere ?") & vbCrLf
            If Wpf_MessageBox(msg, "", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.MessageBoxResult.None) <> System.Windows.Forms.DialogResult.Yes Then
                Return myVal
            End If

            Select Case TipoVal
                Case "PUL"

                    myVal = ""
                Case "MAN"

                    myVal = Global.ClsB_Base.GlobalF35.Wpf_InputBox("Inserire il Lotto principale", "Inserimento Lotti")
                    If myVal = "" Then myVal = "?"

                Case "STD"

                    myVal = GestioneColonneLotti_AssegnaProgr()

                Case Else

            End Select

        Catch ex As Exception
        End Try

        Return myVal

    End Function
    ''' <summary>
    ''' The default lot is the configured prefix followed by today's date in GGMMAA form. With
    ''' prefix 'PP' it becomes the last two digits of the current year followed by a counter,
    ''' zero-padded to five digits, from Gea.LeggiScriviTabellaProgressivi on TA_PRGEST key 'LT' for
    ''' that year. A counter of 42 gives the two year digits followed by '00042'.
    ''' </summary>
    Public Function GestioneColonneLotti_AssegnaProgr() As String
        Dim wrkLotto As String = ""
        wrkLotto = GetGBL_LOTTI_PREFISSO() + ConvD_GGMMAA(Now)
        If GetGBL_LOTTI_PREFISSO() = "PP" Then
            Dim LottoProgr As String
            LottoProgr = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "LT", True, Year(Now), 0)
            LottoProgr = ConvNSConZero(Conv(LottoProgr, VariantType.Long, ""), 5)
            wrkLotto = Mid(Conv(Year(Now), VariantType.String, ""), 3, 2) & LottoProgr
        End If
        Return wrkLotto
    End Function

    ''' <summary>
    ''' Opens a lot search for an article and variant and returns the chosen lot, or '' when none is
    ''' chosen. Articles with a bill of materials search production lots; the others search purchase
    ''' lots that still have quantity left. A chosen purchase lot can also be updated with the
    ''' quantity being moved.
    ''' </summary>
    Public Function GestioneColonneLotti_Ricerca(ByVal CodArt As String, ByVal Var As String, ByVal RicalcolareLottoAcq_QtaUsata As LormeTo.GEA_Quantita, Optional ByVal wMagazTrasferimentoMerce As String = "") As String
        Dim wrk_Out As String = ""
        GestioneColonneLotti_Ricerca_Forn = ""
        GestioneColonneLotti_Ricerca_RifDoc = ""
        GestioneColonneLotti_Ricerca_Datadoc = Now
        Dim wMaga As New LormeTo.MagaRead(CodArt)
        Dim Selez As String

        ' HasDistinta alone decides which lot table is searched.
        Dim GestioneLottiMateriePrime As Boolean = wMaga.HasDistinta()

        If GestioneLottiMateriePrime = True Then
            'nella ricerca del lotto anche il filtro della variante va verso la 
            'parte della distintabase...quindi potrebbe risultare come la prima variante trovata
            'qualcuno mi ha detto che lo produrra con fasi diversa ognuna con la relativa variante
            Selez = "MA_COD = " & CSQL(CodArt)
            Selez = Selez & " AND MA_VAR = " & CSQL(Var)
            ' A lot is offered while its stock-exhaustion date is after today. A NULL date, or one
            ' older than the minimum used for 'not set', also qualifies.
            Selez = Selez & " AND (MA_DATA_ESAUR_SCORTE > " & CSQL(Now.Date) & " OR MA_DATA_ESAUR_SCORTE IS NULL OR MA_DATA_ESAUR_SCORTE < " & CSQL(#1/1/1900#) & ") "
            Dim def_Data As String = Month(Now) & "/" & Year(Now)
            ' IndexKey is today's month and year joined by '/', without zero padding, and is
            ' passed to the search form as its index key.
            Dim IndexKey As String = Month(Now) & "/" & Year(Now)
            Dim T_DName As String = "MA_LOTTI_VENDITA_T"
            Dim T_KName As String = "MA_LOTTO"
            Dim T_SName As String = "MA_DATAPROD"
            ' The second column is left blank with width 0, so the grid shows four visible
            ' columns; the purchase-lot search below uses the same layout.
            Dim Label() As String = {"Lotto", "", "Data Prod.", "Data Es.Scorte", "Note"}
            Dim ColName() As String = {"MA_LOTTO", "", "MA_DATAPROD", "MA_DATA_ESAUR_SCORTE", "MA_NOTE"}
            Dim ColSize() As Integer = {80, 0, 90, 90, 130}
            Dim ColSearch() As String = {"", "", "", "", ""}
            wrk_Out = Global.ClsB_Base.GlobForm.LoadSearchForm(T_DName, T_KName, T_SName, "", IndexKey, "Ricerca Lotto Produzione Cod." & CodArt, Selez, Nothing, Nothing, Label, ColName, ColSize, ColSearch)

        Else
            Selez = "MA_CODART = " & CSQL(CodArt)
            Selez = Selez & " AND MA_VAR = " & CSQL(Var)
            ' Only lots with quantity still unused (MA_QTAUSATA < MA_QTA) are offered, with an end
            ' date after today, NULL, or older than the 'not set' minimum.
            Selez = Selez & " AND (MA_QTAUSATA < MA_QTA) "
            Selez = Selez & " AND (MA_DATA_FINE > " & CSQL(Now.Date) & " OR MA_DATA_FINE IS NULL OR MA_DATA_FINE < " & CSQL(#1/1/1900#) & ") "
            Dim T_DName As String = "MA_LOTTI_ACQUISTO"
            Dim T_KName As String = "MA_CODFORN"
            Dim T_SName As String = "MA_LOTTO"
            Dim Label() As String = {"Cod.Fornitore", "", "Lotto", "Data Fine", "Note"}
            Dim ColName() As String = {"MA_CODFORN", "", "MA_LOTTO", "MA_DATA_FINE", "MA_NOTE"}
            Dim ColSize() As Integer = {60, 0, 80, 90, 150}
            Dim ColSearch() As String = {"", "", "", "", ""}
            wrk_Out = Global.ClsB_Base.GlobForm.LoadSearchForm(T_DName, T_KName, T_SName, "", "", "Ricerca Lotto Acquisto Cod." & CodArt, Selez, Nothing, Nothing, Label, ColName, ColSize, ColSearch)
            ' The lines below read the selected supplier and lot back from ColSearch(0) and
            ' ColSearch(2), so the search form is expected to fill that array for the chosen row.
            If wrk_Out <> "" Then
                ' Errors while updating the lot are swallowed; the lot code already chosen is
                ' still returned.
                Try
                    Dim wCliFor As String
                    ' Supplier codes are handled as five-character fixed-width values, so the code
                    ' is padded before it goes into the key.
                    wCliFor = ConvSSFixedLength(ColSearch(0), 5)

                    wrk_Out = ColSearch(2)

                    ' Lot bookkeeping happens only for a positive quantity. Otherwise the lot code
                    ' is returned as it is and the shared fields stay empty.
                    If RicalcolareLottoAcq_QtaUsata.Qta > 0 Then
                        Dim Key As New LormeTo.LottiAcquisto_Chiave
                        Key.CodArt = Conv(CodArt, VariantType.String, "")
                        Key.Var = Conv(Var, VariantType.String, "")
                        Key.CliFor = Conv(wCliFor, VariantType.String, "")
                        Key.Lotto = Conv(wrk_Out, VariantType.String, "")
                        Dim wLotto As New LormeTo.LottiAcquisto(Key)
                        If wLotto.Exist Then
                            GestioneColonneLotti_Ricerca_Forn = wCliFor
                            GestioneColonneLotti_Ricerca_RifDoc = Conv(wLotto.RifDoc, VariantType.String, "")
                            GestioneColonneLotti_Ricerca_Datadoc = Conv(wLotto.DataDoc, VariantType.Date, "")
                            If wMagazTrasferimentoMerce = "" Then
                                ' Without a transfer warehouse, the used quantity is recomputed
                                ' from the movements and then the current movement's quantity is
                                ' added before saving.
                                wLotto.QtaUsata = wLotto.CalcolaQtaUsata
                                wLotto.QtaUsata = Gea.GEAQTA_Somma(wLotto.QtaUsata, RicalcolareLottoAcq_QtaUsata)
                            Else
                                ' With a transfer warehouse the used quantity is left as it is,
                                ' and the lot moves to that warehouse only when the movement takes
                                ' everything that remains. A lot of 10 with 4 used leaves 6:
                                ' moving 6 or more reassigns it, while moving 5 does not.
                                Dim wQtaDisponibileLotto As Single = wLotto.Qta.Qta - wLotto.QtaUsata.Qta
                                Dim wQtaMovimento As Single = RicalcolareLottoAcq_QtaUsata.Qta
                                If wQtaMovimento >= wQtaDisponibileLotto Then
                                    wLotto.Magaz = wMagazTrasferimentoMerce
                                End If
                            End If
                            ' The lot is saved on both paths, including the transfer case where
                            ' nothing may have changed.
                            wLotto.Salva()
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If

        End If
        Return wrk_Out

    End Function
#End Region

#Region "Importazioni Dati (Ordini/Fatture in formato XML) mediante AlriNo"
    ''' <summary>
    ''' Imports one NSO order XML chosen by the user, after a confirmation warning that new
    ''' customers/suppliers are created with a default payment and counter-account. Documenti
    ''' returns a list of order numbers, and each non-zero number is opened in the order form with
    ''' the same AttPass.
    ''' </summary>
    Public Sub Importa_OrdiniNSO_DaXML(Optional ByVal AttPass As String = "A", Optional ByVal LabelCounter As Object = Nothing)
        Dim myCount As Long
        Dim NomeFile As String

        NomeFile = Global.ClsB_Base.GlobForm.OpenDialog("", "Importa XML", ClsB_Base.Global.GlobalFileType.TipoXML)

        If NomeFile = "" Then Exit Sub

        Dim msg As String

        msg = ""
        msg = msg & Traduci("Sta per essere importato il file contenente un ordine da NSO") & vbCrLf
        msg = msg & Traduci("Se il cliente/fornitore non è già presente tra le anagrafiche verrà inserito con pagamento COME CONVENUTO e contropartita standard") & vbCrLf
        msg = msg & Traduci("Si vuole procedere ?") & vbCrLf
        If Global.ClsB_Base.Wpf_MessageBox(msg, "Importazione Ordini da NSO", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then
            Exit Sub
        End If

        Dim myColl As New ArrayList
        Dim myDoc As New LormeTo.Documenti
        myColl = myDoc.Importa_OrdiniNSO_DaXML(NomeFile, Nothing, False, AttPass)

        For Each myCount In myColl
            If myCount <> 0 Then
                FormGestioneOrdiniCliente(myCount, AttPass)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Premium-only import of electronic invoices from one or several files. A single file is
    ''' unwrapped from P7M when needed, confirmed, imported, and each resulting invoice is opened:
    ''' the customer invoice form for AttPass 'A', the supplier invoice form otherwise. Several
    ''' files get one confirmation, are imported in turn with progress shown on LabelCounter, and
    ''' none of them is opened.
    ''' </summary>
    Public Sub Importa_EFATT_DaXML(ByVal AttPass As String, ByVal AncheRigheArticoli As Boolean, Optional ByVal LabelCounter As Object = Nothing)

        If Not LormeTo.GeaPRM.IsPremiumVersion(False, True, "Forn11.Importa_EFATT_DaXML") Then Exit Sub

        Dim NomeFile() As String
        NomeFile = Global.ClsB_Base.GlobForm.OpenDialog_Multiselect("", "Importa XML", ClsB_Base.Global.GlobalFileType.TipoXML_EFatt_clone)
        ' Nothing from the dialog ends the import without any message.
        If NomeFile Is Nothing Then Exit Sub
        Dim NomeFileXML As String = NomeFile(0)

        If NomeFile.Count = 1 Then
            NomeFileXML = VerificaSeP7M_EstraiXML(NomeFileXML)
            ' An empty name means the P7M could not be unpacked; VerificaSeP7M_EstraiXML has
            ' already shown the message.
            If NomeFileXML = "" Then Exit Sub

            Dim msg As String

            msg = ""
            msg = msg & Traduci("Sta per essere importato il file contenente la fattura elettronica in formato XML") & vbCrLf
            msg = msg & Traduci("Se il cliente/fornitore non è già presente tra le anagrafiche verrà inserito con pagamento COME CONVENUTO e contropartita standard") & vbCrLf
            msg = msg & Traduci("Si vuole procedere ?") & vbCrLf
            If Global.ClsB_Base.Wpf_MessageBox(msg, "Importazione File Fattura Elettronica", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) <> System.Windows.Forms.DialogResult.Yes Then
                Exit Sub
            End If

            Dim myCount As Long
            Dim myColl As New ArrayList
            Dim myDoc As New LormeTo.Documenti
            myColl = myDoc.Importa_EFATT_DaXML(NomeFileXML, Nothing, AncheRigheArticoli, AttPass)

            For Each myCount In myColl
                If myCount <> 0 Then
                    Select Case AttPass
                        Case "A"
                            FormGestioneFattureCliente(myCount)
                        Case Else
                            FormGestioneFatturaFornitore(myCount)
                    End Select
                End If
            Next
        Else
            Dim msg As String

            msg = ""
            msg = msg & Traduci("Stanno per essere importati più file") & vbCrLf
            msg = msg & Traduci("Al termine le fattura importate non saranno mostrate a video ma si consiglia di aprirle e verificarne il contenuto") & vbCrLf
            If Global.ClsB_Base.Wpf_MessageBox(msg, "Importazione File Fattura Elettronica", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then

                Dim fName As String
                For Each fName In NomeFile
                    NomeFileXML = fName
                    ' A file that fails P7M extraction is skipped and the batch continues. The
                    ' closing success message is shown either way.
                    NomeFileXML = VerificaSeP7M_EstraiXML(NomeFileXML)
                    If NomeFileXML <> "" Then
                        LabelEstr_SetText(LabelCounter, "Importing " + NomeFileXML)
                        Dim myCount As Long
                        Dim myColl As New ArrayList
                        Dim myDoc As New LormeTo.Documenti
                        myColl = myDoc.Importa_EFATT_DaXML(NomeFileXML, Nothing, AncheRigheArticoli, AttPass)
                    End If
                Next
                Messaggio("Operazione eseguita correttamente")
            End If
            ' The progress label is cleared whether or not the batch was confirmed.
            LabelEstr_SetText(LabelCounter, "")
        End If

    End Sub
    ''' <summary>
    ''' Names ending in P7M, in any case, are unpacked to XML. The last three characters are
    ''' replaced by 'xml', so 'A.xml.p7m' becomes 'A.xml.xml', and the extracted file must exist
    ''' afterwards. Other names are returned unchanged; a failed extraction returns '' after a
    ''' message.
    ''' </summary>
    Public Function VerificaSeP7M_EstraiXML(ByVal NomeFileXML As String) As String
        If UCase(Right(NomeFileXML, 3)) = "P7M" Then
            Dim NomeFileP7M As String = NomeFileXML
            NomeFileXML = Left(NomeFileP7M, Len(NomeFileP7M) - 3) & "xml"
            DorroVo.Security.ExtractXmlFromP7M(NomeFileP7M, NomeFileXML)
            If Not ClsB_Base.IO.IOExist(NomeFileXML) Then
                Messaggio("File non valido per questa operazione")
                Return ""
            End If
        End If
        Return NomeFileXML
    End Function
#End Region

#Region "Creazione Selez"
    ''' <summary>
    ''' Builds only the SELECT and FROM of a stock query over warehouse movements. The caller
    ''' appends WHERE and a GROUP BY that must list every non-aggregated column selected here. QC is
    ''' the loaded quantity, QS the unloaded one, GIAC = QC − QS and VALORE = GIAC × MA_COSTO.
    ''' MA_TIPO, MA_FAMIGLIA and MA_CATEG are added only when MostraAltriDatiArticolo is set.
    ''' </summary>
    Public Function CreaSelez_GiacenzaImpegnato(ByVal AncheImpegnatoOrdinato As Boolean, ByVal MostraAltriDatiArticolo As Boolean, Optional ByVal DataConsegnaMax As Date = #12/31/2100#, Optional ByVal OrdiniSoloSuMagaz As Boolean = False) As String
        Dim Selezione As String
        Dim Selez_Giac As String
        Dim ValCaric As String
        Dim ValScaric As String

        Selezione = ""
        Selezione = Selezione & "SELECT MM_MOV.MM_MAGAZ, "
        Selezione = Selezione & "AN_ANAG.AN_RAGSOC, "
        Selezione = Selezione & "MM_MOV.MM_CODART, "
        Selezione = Selezione & "MA_ANAG.MA_DESCRI, "
        Selezione = Selezione & "MA_ANAG.MA_UNMIS1, "
        Selezione = Selezione & "MM_MOV.MM_VAR, "
        If Gea.GetGBL_VARIANTI() Then
        End If
        If MostraAltriDatiArticolo Then
            Selezione = Selezione & "MA_ANAG.MA_TIPO, "
            Selezione = Selezione & "MA_ANAG.MA_FAMIGLIA, "
            Selezione = Selezione & "MA_ANAG.MA_CATEG, "
        End If

        ' The aggregates are kept as text so they can be repeated inside the derived expressions,
        ' because a column alias cannot be used elsewhere in the same SELECT.
        ValCaric = "Sum(MM_MOV.MM_QTACAR)"
        ValScaric = "Sum(MM_MOV.MM_QTASCAR)"
        Selezione = Selezione & ValCaric & " AS QC, "
        Selezione = Selezione & ValScaric & " AS QS, "
        Selez_Giac = "(" & ValCaric & " - " & ValScaric & ")"
        Selezione = Selezione & Selez_Giac & " AS GIAC, "
        Selezione = Selezione & "MA_ANAG.MA_COSTO AS COSTO, "
        Selezione = Selezione & "((" & ValCaric & " - " & ValScaric & ") * MA_ANAG.MA_COSTO ) AS VALORE "

        ' With commitments, each figure is a correlated subquery on the outer MM_MOV row's
        ' warehouse and article, and on its variant when variants are enabled.
        If AncheImpegnatoOrdinato Then
            Dim S1 As String
            Dim S2 As String
            Dim S4 As String
            Dim S5 As String

            ' Quantity committed in MM_IMPEGNATO for the same warehouse and article.
            S1 = "" 'Impegnato da Buoni di Prelievo (Interno a Ditta)
            S1 = S1 & "("
            S1 = S1 & "SELECT "
            ' SUM over no rows gives NULL. Each dialect's null-to-zero form keeps the later
            ' arithmetic from turning NULL; other databases get a bare SUM.
            If GetTipo_IsSQLServerLike() Then
                S1 = S1 + "ISNULL(sum(MM_QTA), 0) "
            ElseIf GetTipo_IsAccessLike() Then
                S1 = S1 + "IIf(IsNull(sum(MM_QTA)), 0, sum(MM_QTA)) "
            Else
                S1 = S1 + "sum(MM_QTA) "
            End If
            S1 = S1 & " FROM MM_IMPEGNATO "
            S1 = S1 & " WHERE MM_IMPEGNATO.MM_MAGAZ = MM_MOV.MM_MAGAZ "
            S1 = S1 & " AND MM_IMPEGNATO.MM_CODART = MM_MOV.MM_CODART "
            If Gea.GetGBL_VARIANTI() Then
                S1 = S1 & " AND MM_IMPEGNATO.MM_VAR = MM_MOV.MM_VAR "
            End If
            S1 = S1 & ")"

            ' Open customer-order quantity in the first unit of measure: ordered minus delivered,
            ' counting only rows not yet fully delivered, for the configured customer-order type.
            S2 = "" 'Impegnato da Ordini da Evadere (Impegnato verso Clienti)
            S2 = S2 & "("
            S2 = S2 & "SELECT "
            If GetTipo_IsSQLServerLike() Then
                S2 = S2 + "ISNULL(sum(DO_QTA_UNMIS1 - DO_QTACONS_UNMIS1), 0) "
            ElseIf GetTipo_IsAccessLike() Then
                S2 = S2 + "IIf(IsNull(sum(DO_QTA_UNMIS1 - DO_QTACONS_UNMIS1)), 0, sum(DO_QTA_UNMIS1 - DO_QTACONS_UNMIS1)) "
            Else
                S2 = S2 + "sum(DO_QTA_UNMIS1 - DO_QTACONS_UNMIS1) "
            End If
            S2 = S2 & " FROM OR_DETTAGLIO INNER JOIN OR_TESTATA ON OR_TESTATA.TO_NUMERO = OR_DETTAGLIO.DO_NUMERO "
            S2 = S2 & " WHERE DO_QTA_UNMIS1 > DO_QTACONS_UNMIS1 "
            S2 = S2 & " AND TO_TIPO = " & CSQL(GetGBL_TIPOORDINE_ORDINE())
            S2 = S2 & " AND DO_ART = MM_MOV.MM_CODART "
            If Gea.GetGBL_VARIANTI() Then
                S2 = S2 & " AND DO_VAR = MM_MOV.MM_VAR "
            End If
            ' The default delivery limit stands for 'no limit'; only an earlier date adds the
            ' filter.
            If DataConsegnaMax < #12/31/2100# Then
                S2 = S2 & " AND DO_DATAPCONS <= " & CSQL(DataConsegnaMax, ConvSQL.TipoDate)
            End If
            ' With OrdiniSoloSuMagaz, each order's own warehouse is not compared, and orders count
            ' only for movement rows of the configured default warehouse. Otherwise the order's
            ' TO_MAGAZ must match the movement's warehouse.
            If OrdiniSoloSuMagaz Then
                S2 = S2 & " AND MM_MOV.MM_MAGAZ = " & CSQL(GetGBL_MAGAZ())
            Else
                S2 = S2 & " AND TO_MAGAZ = MM_MOV.MM_MAGAZ"
            End If
            S2 = S2 & ")"

            ' Supplier orders reuse S2, with the CSQL form of the customer-order type replaced by
            ' that of the supplier-order type through text substitution. This relies on that
            ' quoted value appearing only in the TO_TIPO condition.
            S4 = S2
            S4 = SOSTSTRINGA(S4, CSQL(GetGBL_TIPOORDINE_ORDINE()), CSQL(GetGBL_TIPOORDINE_ORDFOR()))

            ' Production-plan rows with processing reason 'A' that are not yet executed, in the
            ' same warehouse and for the same article.
            S5 = "" 'Impegnato in Ordini in Produzione (Impegnato verso Produzione)
            S5 = S5 & "("
            S5 = S5 & "SELECT "
            If GetTipo_IsSQLServerLike() Then
                S5 = S5 + "ISNULL(sum(MM_QTA), 0) "
            ElseIf GetTipo_IsAccessLike() Then
                S5 = S5 + "IIf(IsNull(sum(MM_QTA)), 0, sum(MM_QTA)) "
            Else
                S5 = S5 + "sum(MM_QTA) "
            End If
            S5 = S5 & " FROM MM_PPROD_D INNER JOIN MM_PPROD_T ON MM_PPROD_T.TM_NUMERO = MM_PPROD_D.MM_NUMERO "
            S5 = S5 & " WHERE MM_PPROD_T.TM_MAGAZ = MM_MOV.MM_MAGAZ "
            S5 = S5 & " AND MM_PPROD_D.MM_CODART = MM_MOV.MM_CODART "
            If Gea.GetGBL_VARIANTI() Then
                S5 = S5 & " AND MM_PPROD_D.MM_VAR = MM_MOV.MM_VAR "
            End If
            S5 = S5 & " AND MM_CAUSALE_LAVORAZIONE = " & CSQL("A")
            S5 = S5 & " AND MM_ESEGUITO = " & CSQL(False, ConvSQL.TipoBoolean)
            S5 = S5 & ")"

            Selezione = Selezione + ", "
            Selezione = Selezione + S2 + " AS IMPEGNATO_DAORD, "
            Selezione = Selezione + S1 + " AS IMPEGNATO_DALAV, "
            ' Worked numbers: GIAC 100, customer orders 30, commitments 10, supplier orders 20 and
            ' production 5 give GIACNOIMPEG 100 − 30 − 10 = 60 and DISPO 60 + 20 + 5 = 85.
            Selezione = Selezione + "(" + ValCaric + " - " + ValScaric + " - " + S2 + " - " + S1 + ") AS GIACNOIMPEG, "
            Selezione = Selezione + S4 + " AS ORDINATO, "
            Selezione = Selezione + S5 + " AS INLAVORAZIONE, "
            Selezione = Selezione + "(" + ValCaric + " - " + ValScaric + " - " + S2 + " - " + S1 + " + " + S4 + " + " + S5 + ") AS DISPO "
        Else
            ' Without commitments the same six columns are returned as 0, so a grid bound to
            ' either shape finds the same column names.
            Selezione = Selezione + ", "
            Selezione = Selezione + "0 AS IMPEGNATO_DAORD, "
            Selezione = Selezione + "0 AS IMPEGNATO_DALAV, "
            Selezione = Selezione + "0 AS GIACNOIMPEG, "
            Selezione = Selezione + "0 AS ORDINATO, "
            Selezione = Selezione + "0 AS INLAVORAZIONE, "
            Selezione = Selezione + "0 AS DISPO "
        End If

        ' The chained joins are wrapped in parentheses, the form Access requires. The LEFT JOIN
        ' keeps movements whose warehouse code has no AN_ANAG row, leaving their name NULL.
        Selezione = Selezione & " FROM ((MM_MOV INNER JOIN MA_ANAG ON MM_MOV.MM_CODART = MA_ANAG.MA_COD) "
        Selezione = Selezione & " LEFT JOIN AN_ANAG ON MM_MOV.MM_MAGAZ = AN_ANAG.AN_COD) "

        Return Selezione

    End Function
#End Region

#Region "Estrazioni Dati WPF"
    ''' <summary>
    ''' Fills the list view with a trial balance. For each account with movements registered between
    ''' DADATA and ADATA inclusive, it shows total debit, total credit and SALDO = debit − credit,
    ''' so 500 debit and 200 credit give 300. The reader's data set is bound before the reader is
    ''' closed; then the columns are declared and the grid is activated.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub MovContBilancio_Estrai_Wpf(ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, ByVal DADATA As Date, ByVal ADATA As Date)

        Dim rsEstrai As ClsB_Base.DBMaster
        Dim Selezione As String

        Dim Selez_TTotDare As String
        Dim Selez_TTotAvere As String
        Dim Selez_TSaldo As String
        Dim SQL As String

        Selez_TTotDare = "Sum(DM_IMPDARE)"
        Selez_TTotAvere = "Sum(DM_IMPAVERE)"

        Selezione = ""
        Selezione = Selezione & Selez_TTotDare & " AS TOTDARE, "
        Selezione = Selezione & Selez_TTotAvere & " AS TOTAVERE, "
        Selez_TSaldo = ("(" & Selez_TTotDare & " - " & Selez_TTotAvere & ")")
        Selezione = Selezione & Selez_TSaldo & " AS SALDO "

        SQL = ""
        SQL = "SELECT DM_CODPC, PC_DESCR, " & Selezione & " FROM MC_DMOV"
        ' The INNER JOIN leaves out movements on accounts that are missing from PC_PIANOCONTI.
        SQL = SQL & " INNER JOIN PC_PIANOCONTI ON MC_DMOV.DM_CODPC = PC_PIANOCONTI.PC_COD "

        SQL = SQL & " WHERE (DM_DATAREG BETWEEN " & CSQL(Conv(DADATA, VariantType.Date, ""), ConvSQL.TipoDate)
        SQL = SQL & " AND " & CSQL(Conv(ADATA, VariantType.Date, ""), ConvSQL.TipoDate) & ")"

        SQL = SQL & " GROUP BY DM_CODPC, PC_DESCR "
        ' Accounts are listed by code.
        SQL = SQL & " ORDER BY DM_CODPC "

        rsEstrai = New ClsB_Base.DBMaster
        rsEstrai.Open("", Nothing, SQL)

        UC_ListWiew.SetControl(rsEstrai.DS)

        rsEstrai.Close()
        rsEstrai = Nothing

        UC_ListWiew.AddColumn("DM_CODPC", 90, "Conto", GetType(String), True, "")
        UC_ListWiew.AddColumn("PC_DESCR", 270, "Descrizione", GetType(String), True, "")
        UC_ListWiew.AddColumn("TOTDARE", 90, "Dare", GetType(Double), True, "", Nothing, Nothing, "{0:n2}")
        UC_ListWiew.AddColumn("TOTAVERE", 90, "Avere", GetType(Double), True, "", Nothing, Nothing, "{0:n2}")
        UC_ListWiew.AddColumn("SALDO", 90, "Saldo", GetType(Double), True, "", Nothing, Nothing, "{0:n2}")
        UC_ListWiew.SetGrigliaAttiva()

    End Sub
    ''' <summary>
    ''' Lists loaded and unloaded quantities and their cost value per warehouse, article and variant
    ''' between two dates. Optional filters on reason, warehouse and counterpart warehouse are added
    ''' only when those values are not empty.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub MovMagValoreCosto_Estrai_Wpf(ByVal WHERECMD_NOTUSED As String, ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView _
                                       , ByVal iCAUSALE As String _
                                       , ByVal DADATA As Date, ByVal ADATA As Date _
                                       , ByVal iMAGAZ As String, ByVal iCONMAGAZ As String)
        Dim rsEstrai As ClsB_Base.DBMaster
        Dim Selezione As String
        Dim SQL As String

        Dim SearchValue As String

        ' The commitment columns come back as zeros. The extra article columns are requested
        ' because the GROUP BY below lists them.
        Selezione = CreaSelez_GiacenzaImpegnato(False, True)

        SQL = Selezione
        SQL = SQL & " WHERE MM_DATAMOV BETWEEN " & CSQL(Conv(DADATA, VariantType.Date, ""), ConvSQL.TipoDate)
        SQL = SQL & " AND " & CSQL(Conv(ADATA, VariantType.Date, ""), ConvSQL.TipoDate)
        ' Movements where both quantities are zero are left out of the totals.
        SQL = SQL & " AND (MM_MOV.MM_QTACAR <> 0 OR MM_MOV.MM_QTASCAR <> 0) "

        SearchValue = Conv(iCAUSALE, VariantType.String, "")
        If SearchValue <> "" Then
            SQL = SQL & " AND MM_CAUSALE = " & CSQL(SearchValue)
        End If

        SearchValue = Conv(iMAGAZ, VariantType.String, "")
        If SearchValue <> "" Then
            SQL = SQL & " AND MM_MAGAZ = " & CSQL(SearchValue)
        End If

        SearchValue = Conv(iCONMAGAZ, VariantType.String, "")
        If SearchValue <> "" Then
            SQL = SQL & " AND MM_CONMAGAZ = " & CSQL(SearchValue)
        End If

        ' Every non-aggregated selected column is grouped, including MA_COSTO, which VALORE uses.
        ' The list ends with ', ', which the next line trims by two characters.
        SQL = SQL & " GROUP BY MM_MOV.MM_CODART, "
        SQL = SQL & "MA_ANAG.MA_DESCRI, "
        SQL = SQL & "MA_ANAG.MA_UNMIS1, "
        SQL = SQL & "MA_ANAG.MA_COSTO, "
        SQL = SQL & "MA_ANAG.MA_TIPO, "
        SQL = SQL & "MA_ANAG.MA_FAMIGLIA, "
        SQL = SQL & "MA_ANAG.MA_CATEG, "
        SQL = SQL & "MM_MOV.MM_MAGAZ, "
        SQL = SQL & "AN_ANAG.AN_RAGSOC, "
        SQL = SQL & "MM_MOV.MM_VAR, "
        SQL = Mid(SQL, 1, Len(SQL) - 2)
        SQL = SQL & " ORDER BY MM_MOV.MM_MAGAZ, MM_MOV.MM_CODART "

        rsEstrai = New ClsB_Base.DBMaster
        rsEstrai.Open("", Nothing, SQL)

        UC_ListWiew.SetControl(rsEstrai.DS)

        rsEstrai.Close()
        rsEstrai = Nothing

        UC_ListWiew.AddColumn("MM_MAGAZ", 60, "Cod.Magazzino", GetType(String), True, "")
        UC_ListWiew.AddColumn("AN_RAGSOC", 120, "Magazzino", GetType(String), True, "")
        UC_ListWiew.AddColumn("MM_CODART", 160, "Cod.Articolo", GetType(String), True, "")
        UC_ListWiew.AddColumn("MA_DESCRI", 120, "Articolo", GetType(String), True, "")
        ' The variant column is shown only when variants are enabled, although the grouping always
        ' includes MM_VAR.
        If Gea.GBL_VARIANTI Then UC_ListWiew.AddColumn("MM_VAR", 50, "Variante", GetType(String), True, "")
        UC_ListWiew.AddColumn("MA_UNMIS1", 40, "U.M.", GetType(String), True, "")
        UC_ListWiew.AddColumn("QC", 90, "Qta Caricate", GetType(Single), True, "", Nothing, Nothing, "{0:n2}")
        UC_ListWiew.AddColumn("QS", 90, "Qta Scaricate", GetType(Single), True, "", Nothing, Nothing, "{0:n2}")
        UC_ListWiew.AddColumn("GIAC", 90, "Differenza", GetType(Single), True, "", Nothing, Nothing, "{0:n2}")
        UC_ListWiew.AddColumn("COSTO", 90, "Valore Unitario", GetType(Single), True, "", Nothing, Nothing, "{0:n2}")
        UC_ListWiew.AddColumn("VALORE", 90, "Valore Totale", GetType(Double), True, "", Nothing, Nothing, "{0:n2}")
        UC_ListWiew.SetGrigliaAttiva()
    End Sub
    ''' <summary>
    ''' Lists movements newest first, with a running stock balance and a descriptive note on each
    ''' row. WHERECMD filters the rows; any ORDER BY in it is cut off and replaced by date and
    ''' number descending, which the balance walk depends on. The starting balance is the stock of
    ''' iCODART for iCODVAR and iMAGAZ from the day after the warehouse closing date up to ADATA.
    ''' The walk therefore matches only when WHERECMD selects the same article, variant, warehouse
    ''' and end date.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub MovMagArticoloConGiacenza_Estrai_Wpf(ByVal WHERECMD As String, ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, ByVal TIPOESTR As String, ByVal DADATA As Date, ByVal ADATA As Date _
                                           , ByVal iMAGAZ As String, ByVal iCODART As String _
                                           , ByVal iCODVAR As String)

        Dim rsEstrai As ClsB_Base.DBMaster
        Dim Selezione As String
        Dim SQL As String
        Dim OrderBy As String
        Dim FormaSelect As String

        Dim objMaga As LormeTo.Maga

        ' MM_TMOV supplies the reason and header note. AN_ANAG is joined through MM_CONMAGAZ, so
        ' AN_RAGSOC is the counterpart's name rather than the warehouse's.
        FormaSelect = "MM_MOV"
        FormaSelect = ClsB_Base.DBFunct.DBCreaJoin(FormaSelect, "MM_TMOV", "MM_MOV.MM_NUMERO = MM_TMOV.TM_NUMERO")
        FormaSelect = ClsB_Base.DBFunct.DBCreaJoin(FormaSelect, "MA_ANAG", "MM_MOV.MM_CODART = MA_ANAG.MA_COD")
        FormaSelect = ClsB_Base.DBFunct.DBCreaJoin(FormaSelect, "AN_ANAG", "MM_MOV.MM_CONMAGAZ = AN_ANAG.AN_COD")
        FormaSelect = "FROM " + FormaSelect

        Selezione = ""
        Selezione = Selezione & "SELECT MM_MOV.*, "
        Selezione = Selezione & "MM_TMOV.TM_CAUSALE, "
        Selezione = Selezione & "MM_TMOV.TM_NOTE, "
        Selezione = Selezione & "MA_ANAG.MA_DESCRI, "
        Selezione = Selezione & "AN_ANAG.AN_RAGSOC, "
        ' GIAC and NOTERIGA are placeholders filled row by row in the loop below.
        Selezione = Selezione & "(0) AS GIAC, "

        Selezione = Selezione & "('') AS NOTERIGA "

        Selezione = Selezione + FormaSelect
        Dim SelectWhere As String = WHERECMD

        Dim pos As Integer
        ' Everything from the first 'ORDER BY' in WHERECMD onwards is dropped before the fixed
        ' ordering is appended.
        pos = InStr(SelectWhere, "ORDER BY")
        If pos > 0 Then
            SelectWhere = Mid(SelectWhere, 1, pos - 1)
        End If
        OrderBy = " ORDER BY MM_DATAMOV DESC, MM_NUMERO DESC"

        SQL = Selezione + " " + SelectWhere + " " + OrderBy

        Dim myCalcGiacenza(0) As Long
        objMaga = New LormeTo.Maga(iCODART, False, False)
        ' GetGiacenza returns an array, and element 0 is taken as the starting balance.
        Dim MyGiacenzaIniziale As Single = objMaga.GetGiacenza(LormeTo.Gea.GBL_DATACH_MAGAZ.Date.AddDays(1), ADATA, Conv(iCODVAR, VariantType.String, ""), iMAGAZ)(0)

        rsEstrai = New ClsB_Base.DBMaster
        rsEstrai.Open("", Nothing, SQL)

        UC_ListWiew.SetControl(rsEstrai.DS)

        rsEstrai.Close()
        rsEstrai = Nothing

        Dim DG_Manager As ClsB_Base.DataGridManager = Nothing

        Try

            ' Width 1 keeps the ID column present but practically hidden.
            UC_ListWiew.AddColumn("MM_NUMERO", 1, "ID", GetType(Long), True, "")
            UC_ListWiew.AddColumn("MM_DATAMOV", 100, "Data", GetType(Date), True, "")
            UC_ListWiew.AddColumn("TM_CAUSALE", 40, "Causale", GetType(String), True, "")
            ' The warehouse column appears only when no single warehouse was chosen.
            If iMAGAZ = "" Then
                UC_ListWiew.AddColumn("MM_MAGAZ", 60, "Cod.Magazzino", GetType(String), True, "")
            End If
            UC_ListWiew.AddColumn("MM_QTACAR", 90, "Carico", GetType(Single), True, "", Nothing, Nothing, "{0:n2}")
            UC_ListWiew.AddColumn("MM_QTASCAR", 90, "Scarico", GetType(Single), True, "", Nothing, Nothing, "{0:n2}")
            UC_ListWiew.AddColumn("GIAC", 90, "Giacenza", GetType(Single), True, "", Nothing, Nothing, "{0:n2}")
            UC_ListWiew.AddColumn("NOTERIGA", 220, "Altro", GetType(String), True, "")

            Dim i As Integer
            i = 0
            Dim myCurrentGiac As Single = MyGiacenzaIniziale
            Dim rwx As System.Data.DataRowView
            For Each rwx In UC_ListWiew.ListView1.Items
                ' Errors on a single row are swallowed and the loop moves on to the next row.
                Try

                    i = i + 1
                    ' Outside the web project, UI messages are pumped on each row so the window
                    ' stays responsive during a long list.
                    If Not IsWebProject() Then ClsB_Base.Form.DoEvents()

                    ' Each row shows the balance after its own movement. Stepping back in time,
                    ' loads are subtracted and unloads added: with 50 at the start and a newest
                    ' row loading 10, that row shows 50 and the next older row 40.
                    rwx("GIAC") = myCurrentGiac
                    myCurrentGiac = myCurrentGiac - rwx("MM_QTACAR") + rwx("MM_QTASCAR")

                    Dim R_NoteRighe As String = ""
                    ' Purchase and sale reasons describe the counterpart as supplier or customer,
                    ' followed by its code. Other reasons show the row note, falling back to the
                    ' header note when the row note is empty.
                    Select Case CStr(rwx("TM_CAUSALE"))
                        Case Gea.GBL_CAUSALI_ACQUISTO
                            R_NoteRighe = Global.ClsB_Base.Global.Traduci("Fornitore") + ":" + rwx("AN_RAGSOC") + " (" + rwx("MM_CONMAGAZ") + ")"
                        Case Gea.GBL_CAUSALI_VENDITA
                            R_NoteRighe = Global.ClsB_Base.Global.Traduci("Cliente") + ":" + rwx("AN_RAGSOC") + " (" + rwx("MM_CONMAGAZ") + ")"
                        Case Else
                            R_NoteRighe = rwx("MM_NOTE")
                            If Conv(R_NoteRighe, VariantType.String, "") = "" Then R_NoteRighe = rwx("TM_NOTE")
                    End Select
                    rwx("NOTERIGA") = R_NoteRighe
                    DG_Manager.DBMaster.MoveNextRow()

                Catch ex As Exception
                End Try
            Next

        Catch ex As Exception
        End Try
    End Sub
#End Region
End Module
