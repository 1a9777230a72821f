' Builds one activity timeline for the customer or supplier in Me._Codice by querying, in a fixed
' sequence, service contracts, orders and customer quotes, delivery notes, invoices, CRM contacts,
' CRM calls, defect reports and repair jobs. Every source is mapped onto the same eight columns
' (PrimaryKey, Tipo, Data, CodCl, Cl, NsRif, VsRif, Righe). Each row goes to the table behind a
' UCWPF_SuperListView, to a caller's DataTable, or to both. Each section builds its SQL with CSQL,
' reads it through a DBReader and runs inside its own Try, so a failing source is logged and
' skipped while the rest still load.
Imports System.Data.SqlClient
Imports System.Windows.Media
Imports ClsB_Base.Global
Imports ClsB_Base.ConvSQL
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Log
Imports ClsB_BaseUC

Partial Public Class Anag
    Inherits ClsB_Base.DBClass

#Region " Proprietà e Metodi delle Anagrafiche (in questo file)"

#Region " Vari singola Anagrafica "

#Region " Set Controls singola Anagrafica "

#End Region ' Set Controls Singola Anagrafica

#Region " ToContainer singola Anagrafica "

#End Region ' ToContainer singola Anagrafica

#Region " Validazione e Inizializzazione singola Anagrafica "

#End Region ' Validazione e Inizializzazione Singola Anagrafica

#Region "ToContainer Multi Anagrafica"

#End Region

#Region "ListView"


#End Region 'ListView

#Region "Creazione e Caricamento Listview"


#End Region 'Creazione e Caricamento Listview

#Region "Procedure Tabelle di Tipo message"

#Region " ListBOX Flat per TA_GBL_MENSIL (dati mensili)"

#End Region

#End Region


#End Region


#End Region

#Region " Cl - Caricamento Listviews"

#Region " Load & Add ListViews"


#Region "Scheda Cliente Integrato"

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>   Interroga vari modulie colleghi elementi utili per il cliente/fornitore corrente in un elenco
    '''             unico ordinato per data. </summary>
    ''' <param name="wCodSedeOp">   Codice della Sede Operativa da cui far partire le Analisi. </param>
    ''' <param name="DaData">       Data inizio Analisi A ritroso nel tempo </param>
    ''' <param name="aData">        Data fine Analisi A ritroso nel tempo </param> 
    ''' <param name="EstrOrdini">   (Optional) Include Estrazione Tutti gli Ordini </param>
    ''' <param name="EstrOrdiniDtl">(Optional) Include Estrazione Righe Ordini </param>
    ''' <param name="EstrDDT">      (Optional) Include Estrazione Tutti i Bolle </param>
    ''' <param name="EstrDDTDtl">   (Optional) Include Estrazione Righe Bolle </param>
    ''' <param name="EstrFatt">     (Optional) Include Estrazione Tutte le Fatture </param>
    ''' <param name="EstrFattDtl">  (Optional) Include Estrazione Righe Fatture </param>
    ''' <param name="EstrContrAss"> (Optional) Include Estrazione Contratti Assistenza </param>
    ''' <param name="EstrContatti"> (Optional) Include Estrazione Contatti CRM </param>
    ''' <param name="EstrChiamate"> (Optional) Include Estrazione Assistenze CRM </param>
    ''' <param name="EstrDifetti">  (Optional) Include Estrazione Segnalazioni Difetti </param>
    ''' <param name="EstrRiparazioni">  (Optional) Include Estrazione Lavorazioni/Riparazioni CRM </param>
    ''' <param name="SoloArt">      (Optional) Imposta il codice articolo per estrarre solo le transazioni relative a quell'articolo </param>
    ''' <param name="SoloMatr">     (Optional) Imposta la matricola per estrarre solo le transazioni relative a quella matricola </param>
    ''' <param name="UC_ListWiew">  UCWPF_SuperListView da caricare (Nothing per non usarla)</param>
    ''' <param name="DT">           ref datatable da caricare (non visualizzare), Nothing per non usarla </param>
    ''' -------------------------------------------------------------------------------------------------
    <CLSCompliant(False)> Public Sub UCWPF_SLV_SchedaCliente(ByVal UC_ListWiew As UCWPF_SuperListView, ByRef DT As DataTable, ByVal wCodSedeOp As String, ByVal DaData As Date, ByVal aData As Date, Optional ByVal SoloArt As String = "", Optional ByVal SoloMatr As String = "", Optional ByVal EstrOrdini As Boolean = True, Optional ByVal EstrOrdiniDtl As Boolean = True, Optional ByVal EstrDDT As Boolean = True, Optional ByVal EstrDDTDtl As Boolean = True, Optional ByVal EstrFatt As Boolean = True, Optional ByVal EstrFattDtl As Boolean = True, Optional ByVal EstrContrAss As Boolean = True, Optional ByVal EstrContatti As Boolean = True, Optional ByVal EstrChiamate As Boolean = True, Optional ByVal EstrDifetti As Boolean = True, Optional ByVal EstrRiparazioni As Boolean = True)
        ' _Codice is copied once at the start. The contract and CRM sections check this copy: when
        ' it is empty they look up each row's company name through GetAnagRead, and when it is not
        ' they leave Cl blank because every row then belongs to that one record. The same _Codice
        ' also feeds every WHERE clause below.
        Dim LoC_Codice As String = Me._Codice
        ' The list view part is optional: with UC_ListWiew set to Nothing, no columns, colors or
        ' rows are touched. Every section below repeats the same Nothing check before writing to
        ' UC_ListWiew.table.
        If Not UC_ListWiew Is Nothing Then
            'Imposto la struttura della Lista
            UC_ListWiew.SetControl(Nothing, False, False)
            'Set Columns
            UC_ListWiew.AddColumn("PrimaryKey", 0, "Primary Key")
            UC_ListWiew.AddColumn("Tipo", 80, "Tipo")
            UC_ListWiew.AddColumn("Data", 80, "Data", GetType(System.DateTime))
            UC_ListWiew.AddColumn("CodCl", 0, "Cod.Cliente")
            UC_ListWiew.AddColumn("Cl", 0, "Cliente")
            UC_ListWiew.AddColumn("NsRif", 105, "Ns.Rif.")
            UC_ListWiew.AddColumn("VsRif", 105, "Vs.Rif.")
            UC_ListWiew.AddColumn("Righe", 400, "Dettagli")
            'Set Colors
            UC_ListWiew.AddRowDataTrigger("Tipo", "Ass.Attiva", Colors.LightCoral)
            UC_ListWiew.AddRowDataTrigger("Tipo", "Ass.SCADUTA", Colors.LightCoral, Colors.Red)
            UC_ListWiew.AddRowDataTrigger("Tipo", "Ass.SOSPESA", Colors.LightCoral, Colors.Red)
            ' Intervento and DDT share LightBlue, so the two kinds of delivery note are told apart
            ' in the list only by their Tipo text and their key prefix.
            UC_ListWiew.AddRowDataTrigger("Tipo", "Ordine", Colors.LightGreen)
            UC_ListWiew.AddRowDataTrigger("Tipo", "Intervento", Colors.LightBlue)
            UC_ListWiew.AddRowDataTrigger("Tipo", "DDT", Colors.LightBlue)
            UC_ListWiew.AddRowDataTrigger("Tipo", "Fattura", Colors.LightGray)
            UC_ListWiew.AddRowDataTrigger("Tipo", "Contatto", Colors.Yellow)
            UC_ListWiew.AddRowDataTrigger("Tipo", "Chiamata", Colors.YellowGreen)
            UC_ListWiew.AddRowDataTrigger("Tipo", "Difetto", Colors.LightSalmon)
            UC_ListWiew.AddRowDataTrigger("Tipo", "Riparazione", Colors.LightSteelBlue)
        End If
        ' DT receives the same eight columns as the list. The columns are added unconditionally,
        ' so the caller must pass a DataTable that does not already contain these names. Otherwise
        ' DataTable.Columns.Add raises DuplicateNameException, and because this block sits before
        ' the Try, the exception reaches the caller.
        If Not DT Is Nothing Then
            'Set Columns
            DT.Columns.Add(New DataColumn("PrimaryKey", GetType(System.String)))
            DT.Columns.Add(New DataColumn("Tipo", GetType(System.String)))
            DT.Columns.Add(New DataColumn("Data", GetType(System.DateTime)))
            DT.Columns.Add(New DataColumn("CodCl", GetType(System.String)))
            DT.Columns.Add(New DataColumn("Cl", GetType(System.String)))
            DT.Columns.Add(New DataColumn("NsRif", GetType(System.String)))
            DT.Columns.Add(New DataColumn("VsRif", GetType(System.String)))
            DT.Columns.Add(New DataColumn("Righe", GetType(System.String)))
        End If
        ' The outer Try only wraps the sequence of sections. Each section has its own Try/Catch,
        ' so an error in one is logged there and execution moves on to the next section, keeping
        ' every row already added.
        Try
            ' wQuery is shared and reassigned at the start of every section, so no SQL text
            ' carries over from one source to the next.
            Dim wQuery As String = ""

#Region " Contratti Assistenza "
            ' Service contracts are read from BO_ASSISTENZA and filtered only by client and by the
            ' optional article and serial. DaData, aData and wCodSedeOp are not applied in this
            ' section, so every contract of the client appears whatever range was asked for.
            If EstrContrAss Then
                Dim rec As DBReader = Nothing
                Try
                    wQuery = "SELECT * "
                    wQuery += "FROM BO_ASSISTENZA "
                    wQuery += " WHERE AS_CLIFOR = " & CSQL(Me._Codice)
                    ' With SoloArt set, contracts whose AS_CODART is empty are kept alongside
                    ' those for that exact article, so a contract not tied to any article shows up
                    ' under every article filter. The serial filter below follows the same rule
                    ' with AS_MATR.
                    If SoloArt <> "" Then
                        wQuery += " AND (AS_CODART = " & CSQL(SoloArt) & " OR AS_CODART = " & CSQL("") & ") "
                    End If
                    If SoloMatr <> "" Then
                        wQuery += " AND (AS_MATR = " & CSQL(SoloMatr) & " OR AS_MATR = " & CSQL("") & ") "
                    End If
                    ' Within this section rows arrive in contract start order; the other sections
                    ' use their own ORDER BY or none at all.
                    wQuery += " ORDER BY AS_DATAINIZIO"

                    Dim ContRif As Long = 0
                    ' DBReader is built with just the query text. The reader is closed after the
                    ' loop, or in the Catch if the loop fails, and every section repeats this
                    ' pattern.
                    rec = New DBReader(Nothing, Nothing, wQuery)
                    Do While rec.Read
                        ' wRefNumber holds the client code, so the list PrimaryKey for contracts
                        ' is AS followed by that code, and it is the same for every contract of
                        ' one client.
                        Dim wRefNumber As String = Conv(rec.FieldValue("AS_CLIFOR"), VariantType.String)
                        ' wCodCl is a composite key here. It joins client code, article, variant
                        ' and article description, each passed to ConvSSFixedLength with lengths
                        ' 5, 18, 4 and 50, and ends with the start date from ConvD_AAAAMMGG. It is
                        ' used only for the PrimaryKey of the DataTable row.
                        Dim wCodCl As String = ""
                        wCodCl += ConvSSFixedLength(Conv(rec.FieldValue("AS_CLIFOR"), VariantType.String), 5)
                        wCodCl += ConvSSFixedLength(Conv(rec.FieldValue("AS_CODART"), VariantType.String), 18)
                        wCodCl += ConvSSFixedLength(Conv(rec.FieldValue("AS_VAR"), VariantType.String), 4)
                        wCodCl += ConvSSFixedLength(Conv(rec.FieldValue("AS_DESCRART"), VariantType.String), 50)
                        wCodCl += ConvD_AAAAMMGG(Conv(rec.FieldValue("AS_DATAINIZIO"), VariantType.Date))
                        ' AS_DATAINIZIO becomes the row's Data. The validity period shown in the
                        ' details is derived separately from AS_DATA_PRIMO_GG_PERIODO below.
                        Dim wData As Date = CDate(Conv(rec.FieldValue("AS_DATAINIZIO"), VariantType.Date))
                        Dim wCodCliFor As String = Conv(rec.FieldValue("AS_CLIFOR"), VariantType.String)
                        Dim wCliFor As String = ""
                        ' The client name is fetched with GetAnagRead only when _Codice was empty;
                        ' otherwise Cl stays blank.
                        If LoC_Codice = "" Then
                            Dim aAnag As AnagRead = GetAnagRead(wCodCliFor)
                            wCliFor = aAnag.DatiAnag.RagSoc
                        End If
                        Dim wCodArt As String = Conv(rec.FieldValue("AS_CODART"), VariantType.String)
                        Dim wDescAss As String = Conv(rec.FieldValue("AS_DESCRART"), VariantType.String)
                        ' Tipo starts as active and can be changed to expired by the period check
                        ' and then to suspended. Suspended wins because it is applied last.
                        Dim wTipo As String = Traduci("Ass.Attiva", GlobalLanguage.User)
                        Dim wNsRif As String = ""
                        Dim wVsRif As String = ""
                        ' AS_DATA_PRIMO_GG_PERIODO gives the first day of a period. A value
                        ' earlier than the fixed cutoff in the next line is replaced by the
                        ' contract start date wData.
                        Dim wAssDal As Date = CDate(Conv(rec.FieldValue("AS_DATA_PRIMO_GG_PERIODO"), VariantType.Date))
                        If Conv(wAssDal, VariantType.Date) < CDate("1/1/2000") Then wAssDal = CDate(Conv(wData, VariantType.Date))
                        Dim wAssAl As Date = wAssDal
                        ' There are two cases. A first day already in the past starts the current
                        ' period, and wAssAl becomes that day plus AS_MESI months: a first day 14
                        ' months ago with AS_MESI = 12 gives an end 2 months ago, so the contract
                        ' is marked expired. A first day today or later starts the next period
                        ' instead: wAssDal moves back AS_MESI months and wAssAl becomes the day
                        ' before. With AS_MESI = 12 and a first day 10 days ahead, the shown
                        ' period runs from 12 months before that day up to the day before it.
                        If wAssDal < Now.Date Then
                            wAssAl = wAssAl.AddMonths(CInt(Conv(rec.FieldValue("AS_MESI"), VariantType.Integer)))
                            ' The expiry test compares with Now, time included, while the branch
                            ' above compared with today's date only.
                            If wAssAl < Now Then
                                wTipo = Traduci("Ass.SCADUTA", GlobalLanguage.User)
                            End If
                        Else
                            wAssDal = wAssDal.AddMonths(CInt(Conv(rec.FieldValue("AS_MESI"), VariantType.Integer) * -1))
                            ' wAssAl still holds the next period's first day, so subtracting one
                            ' day makes the shown period end just before the next one begins.
                            wAssAl = wAssAl.AddDays(-1)
                        End If
                        ' AS_SERVIZIO_SOSPESO overrides the active or expired state. The detail
                        ' text then shows the suspended label and wAssAl as the end date, instead
                        ' of the start and expiry pair.
                        Dim wSospeso As Boolean = Conv(rec.FieldValue("AS_SERVIZIO_SOSPESO"), VariantType.Boolean)
                        If wSospeso Then
                            wTipo = Traduci("Ass.SOSPESA", GlobalLanguage.User)
                        End If
                        Dim wQta As Single = CSng(Conv(rec.FieldValue("AS_QTA"), VariantType.Single))
                        Dim wUM_PR As String = ""
                        Dim wImponibileVenditaRiga As Double
                        ' The amount is computed by CalcolaImporto from AS_PREZZO and the three
                        ' discounts AS_SC1 to AS_SC3, each discount narrowed to Single.
                        ' CalcolaImporto is called with the arguments 1 and 0.
                        Dim aGEA_Prezzi As New GEA_Prezzi With {.Prezzo = CDbl(Conv(rec.FieldValue("AS_PREZZO"), VariantType.Double)), .Sc1 = CSng(Conv(rec.FieldValue("AS_SC1"), VariantType.Double)), .Sc2 = CSng(Conv(rec.FieldValue("AS_SC2"), VariantType.Double)), .Sc3 = CSng(Conv(rec.FieldValue("AS_SC3"), VariantType.Double))}
                        wImponibileVenditaRiga = CalcolaImporto(aGEA_Prezzi, 1, 0)

                        ' Righe for a contract is a multi-line text joined with CrLf. It holds the
                        ' description and article code, then either the suspended label with its
                        ' end date, or the start date followed by an expired or a due date
                        ' depending on whether wAssAl is already past.
                        Dim wCLDettaglio As String = ""
                        wCLDettaglio += wDescAss & " (" & wCodArt & ") " & ControlChars.CrLf & ""
                        If wSospeso Then
                            wCLDettaglio += Traduci("Ass.SOSPESA", GlobalLanguage.User) & ControlChars.CrLf & ""
                            wCLDettaglio += Traduci("Data Termine", GlobalLanguage.User) & " " & Conv(wAssAl, VariantType.String) & ControlChars.CrLf & ""

                        Else
                            wCLDettaglio += Traduci("Inizio", GlobalLanguage.User) & " " & Conv(wAssDal, VariantType.String) & ControlChars.CrLf & ""
                            If wAssAl < Now Then
                                wCLDettaglio += Traduci("Scaduta il", GlobalLanguage.User) & " " & Conv(wAssAl, VariantType.String) & ControlChars.CrLf & ""
                            Else
                                wCLDettaglio += Traduci("Scadenza", GlobalLanguage.User) & " " & Conv(wAssAl, VariantType.String) & ControlChars.CrLf & ""
                            End If
                        End If
                        ' The amount line is appended only when Gea.VisualizzaPrezziVendita is
                        ' true. With prices hidden, the contract details simply have no amount,
                        ' while the document sections below print asterisks in its place.
                        If Gea.VisualizzaPrezziVendita = False Then
                        Else
                            wCLDettaglio += Traduci("Importo", GlobalLanguage.User) & " : " & ConvNSFormat(wImponibileVenditaRiga, 2, 0, True, True) & ControlChars.CrLf & ""
                        End If
                        ' The list row for the contract has NsRif and VsRif empty, CodCl set to
                        ' the client code and Righe set to the text built above.
                        If Not UC_ListWiew Is Nothing Then
                            Dim newRow As DataRow = UC_ListWiew.table.NewRow
                            newRow("PrimaryKey") = "AS" & Conv(wRefNumber, VariantType.String)
                            newRow("Tipo") = Traduci(Conv(wTipo, VariantType.String), GlobalLanguage.User)
                            newRow("Data") = Conv(wData, VariantType.Date)
                            newRow("CodCl") = Conv(wCodCliFor, VariantType.String)
                            newRow("Cl") = Conv(wCliFor, VariantType.String)
                            newRow("NsRif") = Conv(wNsRif, VariantType.String)
                            newRow("VsRif") = Conv(wVsRif, VariantType.String)
                            newRow("Righe") = Conv(wCLDettaglio, VariantType.String)
                            UC_ListWiew.table.Rows.Add(newRow)
                        End If
                        ' The DataTable row matches the list row except for PrimaryKey, which uses
                        ' the composite wCodCl instead of the bare client code.
                        If Not DT Is Nothing Then
                            Dim newRow As DataRow
                            newRow = DT.NewRow
                            newRow("PrimaryKey") = "AS" & Conv(wCodCl, VariantType.String)
                            newRow("Tipo") = Traduci(Conv(wTipo, VariantType.String), GlobalLanguage.User)
                            newRow("Data") = Conv(wData, VariantType.Date)
                            newRow("CodCl") = Conv(wCodCliFor, VariantType.String)
                            newRow("Cl") = Conv(wCliFor, VariantType.String)
                            newRow("NsRif") = Conv(wNsRif, VariantType.String)
                            newRow("VsRif") = Conv(wVsRif, VariantType.String)
                            newRow("Righe") = Conv(wCLDettaglio, VariantType.String)
                            DT.Rows.Add(newRow)
                        End If
                    Loop
                    rec.Close()
                    rec = Nothing
                Catch ex As Exception
                    ' A failure is written to the log as a user event and the reader is closed;
                    ' rows already added for earlier contracts stay in both outputs.
                    Dim wLogErr As New Log("Errore caricamento Contratti Assistenza Scheda Cliente: " & ex.Message, LogType.UserEvent, "")
                    If Not rec Is Nothing Then rec.Close()
                End Try
            End If
#End Region '----------------------------------------

#Region " Ordini "
            ' Orders are read when either the header flag or the detail flag is set. With
            ' EstrOrdiniDtl false, only the first line of each order is read (DO_PROGR = 1), which
            ' is enough for one header row per order without line details.
            If EstrOrdini Or EstrOrdiniDtl Then
                Dim rec As DBReader = Nothing
                Try
                    wQuery = "SELECT * "
                    ' Only the columns used below are selected, joining each order line to its
                    ' header by order number.
                    wQuery = "SELECT TO_NUMERO, TO_DATAORD, TO_CLIFAT, TO_RAGSOC, TO_VSRIF, TO_TIPO, TO_NUMERO_ES, TO_TIPOEXT_ES,  "
                    wQuery += " DO_ART, DO_DESCRART, DO_QTA, DO_QTA_TC, DO_QTACONS, DO_PREZZO, DO_SC1, DO_SC2, DO_SC3 "
                    wQuery += "FROM OR_DETTAGLIO INNER JOIN OR_TESTATA ON OR_DETTAGLIO.DO_NUMERO = OR_TESTATA.TO_NUMERO "
                    wQuery += " WHERE OR_TESTATA.TO_CLIFAT = " & CSQL(Me._Codice)
                    ' The range runs from DaData to aData shifted forward 23 hours before
                    ' conversion. The same upper bound is used in every dated section below.
                    wQuery += " AND (OR_TESTATA.TO_DATAORD BETWEEN " & CSQL(Conv(DaData, VariantType.Date), ConvSQL.Data)
                    wQuery += " AND " & CSQL(Conv(aData.AddHours(23), VariantType.Date), ConvSQL.Data) & ") "
                    ' Only two header types are kept, plain orders and customer quotes, by
                    ' comparing TO_TIPO with the values from GetGBL_TIPOORDINE_ORDINE and
                    ' GetGBL_TIPOORDINE_PREVENTIVOCLIENTI.
                    wQuery += " AND (TO_TIPO = " & CSQL(GetGBL_TIPOORDINE_ORDINE)
                    wQuery += " OR TO_TIPO = " & CSQL(GetGBL_TIPOORDINE_PREVENTIVOCLIENTI) & ") "
                    If SoloArt <> "" Then
                        wQuery += " AND OR_DETTAGLIO.DO_ART = " & CSQL(SoloArt)
                    End If
                    If SoloMatr <> "" Then
                        ' The serial is matched with LIKE, with CSQL called with its third
                        ' argument True, while article and site are compared with equality.
                        wQuery += " AND OR_DETTAGLIO.DO_MATR LIKE " & CSQL(SoloMatr, , True)
                    End If
                    ' An empty wCodSedeOp means no restriction on the operating site. Only the
                    ' order, delivery note and invoice sections apply this parameter.
                    If wCodSedeOp <> "" Then
                        wQuery += " AND OR_TESTATA.TO_CODSEDEOP = " & CSQL(wCodSedeOp)
                    End If
                    If EstrOrdiniDtl = False Then
                        wQuery += " AND OR_DETTAGLIO.DO_PROGR = " & CSQL(1, ConvSQL.Numero)
                    End If
                    ' Ordering by document number and then line number keeps all lines of one
                    ' order consecutive. The grouping below relies on this, because it opens a new
                    ' row only when the number changes.
                    wQuery += " ORDER BY DO_NUMERO, DO_PROGR"

                    ' ContRif holds the number of the order whose row is currently open, and
                    ' CLDettaglio holds that order's accumulated detail text. Both persist across
                    ' loop iterations and are replaced when the number changes.
                    Dim ContRif As Long = 0
                    Dim CLDettaglio As String = ""
                    rec = New DBReader(Nothing, Nothing, wQuery)
                    Do While rec.Read
                        Dim wRefNumber As Long = Conv(rec.FieldValue("TO_NUMERO"), VariantType.Long)
                        Dim wData As Date = CDate(Conv(rec.FieldValue("TO_DATAORD"), VariantType.Date))
                        Dim wCodCl As String = Conv(rec.FieldValue("TO_CLIFAT"), VariantType.String)
                        ' Order rows take the company name from TO_RAGSOC on the header, so no
                        ' GetAnagRead lookup is done here, whatever _Codice holds.
                        Dim wCliFor As String = Conv(rec.FieldValue("TO_RAGSOC"), VariantType.String)
                        Dim wCodArt As String = Conv(rec.FieldValue("DO_ART"), VariantType.String)
                        Dim wDescArt As String = Conv(rec.FieldValue("DO_DESCRART"), VariantType.String)
                        Dim wNsRif As String = ""
                        ' NsRif marks quotes and orders with different prefixes, then appends
                        ' TO_NUMERO_ES and TO_TIPOEXT_ES. A quote numbered 15 with extension A
                        ' becomes the translated Prev.n. followed by 15A. The Tipo column is
                        ' Ordine for both kinds.
                        If Conv(rec.FieldValue("TO_TIPO"), VariantType.String) = GetGBL_TIPOORDINE_PREVENTIVOCLIENTI Then
                            wNsRif = Traduci("Prev.n.", GlobalLanguage.User)
                        Else
                            wNsRif = Traduci("Ord.n.", GlobalLanguage.User)
                        End If
                        wNsRif += Conv(rec.FieldValue("TO_NUMERO_ES"), VariantType.String) & Conv(rec.FieldValue("TO_TIPOEXT_ES"), VariantType.String)
                        ' VsRif is the customer's own reference TO_VSRIF; the delivery note and
                        ' invoice sections leave it empty.
                        Dim wVsRif As String = Conv(rec.FieldValue("TO_VSRIF"), VariantType.String)
                        Dim wqta As Single = CSng(Conv(rec.FieldValue("DO_QTA"), VariantType.Single))
                        Dim wQta_TC As String = Conv(rec.FieldValue("DO_QTA_TC"), VariantType.String)

                        Dim wImponibileVenditaRiga As Double
                        Dim aGEA_Prezzi As New GEA_Prezzi With {.Prezzo = CDbl(Conv(rec.FieldValue("DO_PREZZO"), VariantType.Double)), .Sc1 = CSng(Conv(rec.FieldValue("DO_SC1"), VariantType.Double)), .Sc2 = CSng(Conv(rec.FieldValue("DO_SC2"), VariantType.Double)), .Sc3 = CSng(Conv(rec.FieldValue("DO_SC3"), VariantType.Double))}
                        ' CalcolaImporto receives only the price and discounts, with arguments 1
                        ' and 0; the line quantity wqta is not passed to it.
                        wImponibileVenditaRiga = CalcolaImporto(aGEA_Prezzi, 1, 0)

                        Dim LoPrimoPass As Boolean = True
                        ' On the first line of a new order, the detail text restarts and, when
                        ' details are wanted, gets a fixed-width column header with widths 25, 9,
                        ' 11 and 9. A row is then added to each output at once, with that header
                        ' as its Righe.
                        If wRefNumber <> ContRif Then
                            CLDettaglio = ""
                            If EstrOrdiniDtl Then
                                CLDettaglio += ConvSSFixedLength(Traduci("Codice/Articolo", GlobalLanguage.User), 25)
                                CLDettaglio += ConvSSFixedLength(Traduci("Quantità", GlobalLanguage.User), 9, True)
                                CLDettaglio += ConvSSFixedLength(Traduci("Importo", GlobalLanguage.User), 11, True)
                                CLDettaglio += ConvSSFixedLength(Traduci("Qta Cons", GlobalLanguage.User), 9, True) & ControlChars.CrLf & ""
                            End If

                            If Not UC_ListWiew Is Nothing Then
                                Dim newRow As DataRow = UC_ListWiew.table.NewRow
                                newRow("PrimaryKey") = "OR" & Conv(wRefNumber, VariantType.String)
                                newRow("Tipo") = Traduci(Conv("Ordine", VariantType.String), GlobalLanguage.User)
                                newRow("Data") = Conv(wData, VariantType.Date)
                                newRow("CodCl") = Conv(wCodCl, VariantType.String)
                                newRow("Cl") = Conv(wCliFor, VariantType.String)
                                newRow("NsRif") = Conv(wNsRif, VariantType.String)
                                newRow("VsRif") = Conv(wVsRif, VariantType.String)
                                newRow("Righe") = Conv(CLDettaglio, VariantType.String)
                                UC_ListWiew.table.Rows.Add(newRow)
                            End If
                            If Not DT Is Nothing Then
                                Dim newRow As DataRow
                                newRow = DT.NewRow
                                newRow("PrimaryKey") = "OR" & Conv(wRefNumber, VariantType.String)
                                newRow("Tipo") = Traduci(Conv("Ordine", VariantType.String), GlobalLanguage.User)
                                newRow("Data") = Conv(wData, VariantType.Date)
                                newRow("CodCl") = Conv(wCodCl, VariantType.String)
                                newRow("Cl") = Conv(wCliFor, VariantType.String)
                                newRow("NsRif") = Conv(wNsRif, VariantType.String)
                                newRow("VsRif") = Conv(wVsRif, VariantType.String)
                                newRow("Righe") = Conv(CLDettaglio, VariantType.String)
                                DT.Rows.Add(newRow)
                            End If
                            ' Recording the number here makes the following lines of the same
                            ' order skip this block and only extend CLDettaglio.
                            ContRif = wRefNumber
                        End If
                        ' Lines with zero or negative quantity add nothing to the details. Each
                        ' added line uses the header's widths: description/code, quantity, amount
                        ' (or asterisks when sale prices are hidden), and delivered quantity.
                        If EstrOrdiniDtl And wqta > 0 Then
                            ' The detail text is capped. Lines are appended while NRigheCampoMemo
                            ' reports fewer than 20 for it, and when it reports exactly 20 a [...]
                            ' marker is added instead, so a long order shows only its first lines
                            ' followed by the marker.
                            If ClsB_Base.Global.NRigheCampoMemo(CLDettaglio) < 20 Then
                                CLDettaglio += ConvSSFixedLength(wDescArt & "/" & wCodArt, 25)
                                CLDettaglio += ConvSSFixedLength(ConvNSFormat(wqta, 2, 0, True, True), 9, True)
                                If Gea.VisualizzaPrezziVendita = False Then
                                    CLDettaglio += " **********"
                                Else
                                    CLDettaglio += ConvSSFixedLength(ConvNSFormat(wImponibileVenditaRiga, 2, 0, True, True), 11, True)
                                End If
                                ' The delivered quantity DO_QTACONS is read as Single and
                                ' formatted like the quantity; only the order layout has this
                                ' fourth field.
                                CLDettaglio += ConvSSFixedLength(ConvNSFormat(CDbl(Conv(rec.FieldValue("DO_QTACONS"), VariantType.Single)), 2, 0, True, True), 9, True) & ControlChars.CrLf & ""
                            Else
                                If ClsB_Base.Global.NRigheCampoMemo(CLDettaglio) = 20 Then
                                    CLDettaglio += ConvSSFixedLength("[...]", 5) & ControlChars.CrLf & ""
                                End If
                            End If
                            ' The row opened for this order is the last row of each table, because
                            ' this section adds rows only when a new order starts. Its Righe is
                            ' overwritten with the grown text after every line, so anything that
                            ' added rows between the header and its lines would make this update
                            ' land on the wrong row.
                            If Not UC_ListWiew Is Nothing Then
                                Dim wUCRowCount As Integer = UC_ListWiew.table.Rows.Count - 1
                                UC_ListWiew.table.Rows(wUCRowCount).Item("Righe") = CLDettaglio
                            End If
                            If Not DT Is Nothing Then
                                Dim wDTRowCount As Integer = DT.Rows.Count - 1
                                DT.Rows(wDTRowCount).Item("Righe") = CLDettaglio
                            End If
                        End If

                    Loop
                    rec.Close()
                    rec = Nothing
                Catch ex As Exception
                    Dim wLogErr As New Log("Errore caricamento Ordini Scheda Cliente: " & ex.Message, LogType.UserEvent, "")
                    If Not rec Is Nothing Then rec.Close()
                End Try
            End If
#End Region '----------------------------------------

#Region " DDT "
            ' Delivery notes follow the same pattern as orders, reading BO_DETTAGLIO joined to
            ' BO_TESTATA and filtering on TB_DATABOL_ES. There is no document type filter and no
            ' delivered-quantity field.
            If EstrDDT Or EstrDDTDtl Then
                Dim rec As DBReader = Nothing
                Try
                    wQuery = "SELECT TB_NUMERO, TB_DATABOL_ES, TB_CLIFAT, TB_RAGSOC, TB_TIPO_ES, TB_NUMERO_ES, TB_TIPOEXT_ES,  "
                    wQuery += " DB_ART, DB_DESCRART, DB_QTA, DB_QTA_TC, DB_PREZZO, DB_SC1, DB_SC2, DB_SC3 "
                    wQuery += "FROM BO_DETTAGLIO INNER JOIN BO_TESTATA ON BO_DETTAGLIO.DB_NUMERO = BO_TESTATA.TB_NUMERO "
                    wQuery += " WHERE BO_TESTATA.TB_CLIFAT = " & CSQL(Me._Codice)
                    wQuery += " AND (BO_TESTATA.TB_DATABOL_ES BETWEEN " & CSQL(Conv(DaData, VariantType.Date), ConvSQL.Data)
                    wQuery += " AND " & CSQL(Conv(aData.AddHours(23), VariantType.Date), ConvSQL.Data) & ") "
                    If SoloArt <> "" Then
                        wQuery += " AND BO_DETTAGLIO.DB_ART = " & CSQL(SoloArt)
                    End If
                    If SoloMatr <> "" Then
                        wQuery += " AND BO_DETTAGLIO.DB_MATR LIKE " & CSQL(SoloMatr, , True)
                    End If
                    If wCodSedeOp <> "" Then
                        wQuery += " AND BO_TESTATA.TB_CODSEDEOP = " & CSQL(wCodSedeOp)
                    End If
                    If EstrDDTDtl = False Then
                        wQuery += " AND BO_DETTAGLIO.DB_PROGR = " & CSQL(1, ConvSQL.Numero)
                    End If
                    wQuery += " ORDER BY DB_NUMERO, DB_PROGR"

                    Dim ContRif As Long = 0
                    Dim CLDettaglio As String = ""
                    rec = New DBReader(Nothing, Nothing, wQuery)
                    Do While rec.Read
                        ' TB_TIPO_ES decides how the row is labeled: when it equals
                        ' GetGBL_TIPODDT_PRESTAZIONI the row gets prefix IN and Tipo Intervento,
                        ' otherwise prefix DT and Tipo DDT.
                        Dim wTipo As String = Conv(rec.FieldValue("TB_TIPO_ES"), VariantType.String)
                        Dim wRefNumber As Long = Conv(rec.FieldValue("TB_NUMERO"), VariantType.Long)
                        Dim wData As Date = CDate(Conv(rec.FieldValue("TB_DATABOL_ES"), VariantType.Date))
                        Dim wCodCl As String = Conv(rec.FieldValue("TB_CLIFAT"), VariantType.String)
                        Dim wCliFor As String = Conv(rec.FieldValue("TB_RAGSOC"), VariantType.String)
                        Dim wCodArt As String = Conv(rec.FieldValue("DB_ART"), VariantType.String)
                        Dim wDescArt As String = Conv(rec.FieldValue("DB_DESCRART"), VariantType.String)
                        Dim wNsRif As String = ""
                        ' NsRif is type, number and extension joined with no separator, and VsRif
                        ' stays empty for delivery notes.
                        wNsRif += Conv(rec.FieldValue("TB_TIPO_ES"), VariantType.String) & Conv(rec.FieldValue("TB_NUMERO_ES"), VariantType.String) & Conv(rec.FieldValue("TB_TIPOEXT_ES"), VariantType.String)
                        Dim wVsRif As String = ""
                        Dim wqta As Single = CSng(Conv(rec.FieldValue("DB_QTA"), VariantType.Single))
                        Dim wQta_TC As String = Conv(rec.FieldValue("DB_QTA_TC"), VariantType.String)

                        Dim wImponibileVenditaRiga As Double
                        Dim aGEA_Prezzi As New GEA_Prezzi With {.Prezzo = CDbl(Conv(rec.FieldValue("DB_PREZZO"), VariantType.Double)), .Sc1 = CSng(Conv(rec.FieldValue("DB_SC1"), VariantType.Double)), .Sc2 = CSng(Conv(rec.FieldValue("DB_SC2"), VariantType.Double)), .Sc3 = CSng(Conv(rec.FieldValue("DB_SC3"), VariantType.Double))}
                        wImponibileVenditaRiga = CalcolaImporto(aGEA_Prezzi, 1, 0)

                        Dim LoPrimoPass As Boolean = True
                        ' The header widths 25, 9 and 11 match the three fields of each detail
                        ' line appended below.
                        If wRefNumber <> ContRif Then
                            CLDettaglio = ""
                            If EstrDDTDtl Then
                                CLDettaglio += ConvSSFixedLength(Traduci("Codice/Articolo", GlobalLanguage.User), 25)
                                CLDettaglio += ConvSSFixedLength(Traduci("Quantità", GlobalLanguage.User), 9, True)
                                CLDettaglio += ConvSSFixedLength(Traduci("Importo", GlobalLanguage.User), 11, True) & ControlChars.CrLf & ""
                            End If

                            If Not UC_ListWiew Is Nothing Then
                                Dim newRow As DataRow = UC_ListWiew.table.NewRow
                                ' The label comes from the line that opens the row. The row is
                                ' added once per note, so later lines of the same note do not
                                ' change it.
                                If wTipo = GetGBL_TIPODDT_PRESTAZIONI Then
                                    newRow("PrimaryKey") = "IN" & Conv(wRefNumber, VariantType.String)
                                    newRow("Tipo") = Traduci(Conv("Intervento", VariantType.String), GlobalLanguage.User)
                                Else
                                    newRow("PrimaryKey") = "DT" & Conv(wRefNumber, VariantType.String)
                                    newRow("Tipo") = Traduci(Conv("DDT", VariantType.String), GlobalLanguage.User)
                                End If
                                newRow("Data") = Conv(wData, VariantType.Date)
                                newRow("CodCl") = Conv(wCodCl, VariantType.String)
                                newRow("Cl") = Conv(wCliFor, VariantType.String)
                                newRow("NsRif") = Conv(wNsRif, VariantType.String)
                                newRow("VsRif") = Conv(wVsRif, VariantType.String)
                                newRow("Righe") = Conv(CLDettaglio, VariantType.String)
                                UC_ListWiew.table.Rows.Add(newRow)
                            End If
                            If Not DT Is Nothing Then
                                Dim newRow As DataRow
                                newRow = DT.NewRow
                                If wTipo = GetGBL_TIPODDT_PRESTAZIONI Then
                                    newRow("PrimaryKey") = "IN" & Conv(wRefNumber, VariantType.String)
                                    newRow("Tipo") = Traduci(Conv("Intervento", VariantType.String), GlobalLanguage.User)
                                Else
                                    newRow("PrimaryKey") = "DT" & Conv(wRefNumber, VariantType.String)
                                    newRow("Tipo") = Traduci(Conv("DDT", VariantType.String), GlobalLanguage.User)
                                End If
                                newRow("Data") = Conv(wData, VariantType.Date)
                                newRow("CodCl") = Conv(wCodCl, VariantType.String)
                                newRow("Cl") = Conv(wCliFor, VariantType.String)
                                newRow("NsRif") = Conv(wNsRif, VariantType.String)
                                newRow("VsRif") = Conv(wVsRif, VariantType.String)
                                newRow("Righe") = Conv(CLDettaglio, VariantType.String)
                                DT.Rows.Add(newRow)
                            End If
                            ContRif = wRefNumber
                        End If
                        ' The same 20-line cap and last-row update as for orders apply here, with
                        ' three fields per line.
                        If EstrDDTDtl And wqta > 0 Then
                            If ClsB_Base.Global.NRigheCampoMemo(CLDettaglio) < 20 Then
                                CLDettaglio += ConvSSFixedLength(wDescArt & "/" & wCodArt, 25)
                                CLDettaglio += ConvSSFixedLength(ConvNSFormat(wqta, 2, 0, True, True), 9, True)
                                If Gea.VisualizzaPrezziVendita = False Then
                                    CLDettaglio += " **********"
                                Else
                                    CLDettaglio += ConvSSFixedLength(ConvNSFormat(wImponibileVenditaRiga, 2, 0, True, True), 11, True)
                                End If
                                CLDettaglio += ControlChars.CrLf & ""
                            Else
                                If ClsB_Base.Global.NRigheCampoMemo(CLDettaglio) = 20 Then
                                    CLDettaglio += ConvSSFixedLength("[...]", 5) & ControlChars.CrLf & ""
                                End If
                            End If
                            If Not UC_ListWiew Is Nothing Then
                                Dim wUCRowCount As Integer = UC_ListWiew.table.Rows.Count - 1
                                UC_ListWiew.table.Rows(wUCRowCount).Item("Righe") = CLDettaglio
                            End If
                            If Not DT Is Nothing Then
                                Dim wDTRowCount As Integer = DT.Rows.Count - 1
                                DT.Rows(wDTRowCount).Item("Righe") = CLDettaglio
                            End If
                        End If

                    Loop
                    rec.Close()
                    rec = Nothing
                Catch ex As Exception
                    Dim wLogErr As New Log("Errore caricamento DDT Scheda Cliente: " & ex.Message, LogType.UserEvent, "")
                    If Not rec Is Nothing Then rec.Close()
                End Try
            End If
#End Region '----------------------------------------

#Region " Fatture "
            ' Invoices read FA_DFAT lines joined to FA_TFAT headers. Unlike orders and delivery
            ' notes, they start the detail text with the invoice total TF_IMPONVAL, so the row
            ' shows the total even when EstrFattDtl is false.
            If EstrFatt Or EstrFattDtl Then
                Dim rec As DBReader = Nothing
                Try
                    wQuery = "SELECT TF_NUMERO, TF_DATAFAT_ES, TF_CLIFAT, TF_RAGSOC, TF_TIPO, TF_TIPO_ES, TF_NUMERO_ES, TF_TIPOEXT_ES, TF_IMPONVAL, "
                    wQuery += " DF_ART, DF_DESCRART, DF_QTA, DF_QTA_TC, DF_PREZZO, DF_SC1, DF_SC2, DF_SC3 "
                    wQuery += "FROM FA_DFAT INNER JOIN FA_TFAT ON FA_DFAT.DF_NUMERO = FA_TFAT.TF_NUMERO "
                    wQuery += " WHERE FA_TFAT.TF_CLIFAT = " & CSQL(Me._Codice)
                    wQuery += " AND (FA_TFAT.TF_DATAFAT_ES BETWEEN " & CSQL(Conv(DaData, VariantType.Date), ConvSQL.Data)
                    wQuery += " AND " & CSQL(Conv(aData.AddHours(23), VariantType.Date), ConvSQL.Data) & ") "
                    If SoloArt <> "" Then
                        wQuery += " AND FA_DFAT.DF_ART = " & CSQL(SoloArt)
                    End If
                    If SoloMatr <> "" Then
                        wQuery += " AND FA_DFAT.DF_MATR LIKE " & CSQL(SoloMatr, , True)
                    End If
                    If wCodSedeOp <> "" Then
                        wQuery += " AND FA_TFAT.TF_CODSEDEOP = " & CSQL(wCodSedeOp)
                    End If
                    If EstrFattDtl = False Then
                        wQuery += " AND FA_DFAT.DF_PROGR = " & CSQL(1, ConvSQL.Numero)
                    End If
                    wQuery += " ORDER BY DF_NUMERO, DF_PROGR"

                    Dim ContRif As Long = 0
                    Dim CLDettaglio As String = ""
                    rec = New DBReader(Nothing, Nothing, wQuery)
                    Do While rec.Read
                        Dim wRefNumber As Long = Conv(rec.FieldValue("TF_NUMERO"), VariantType.Long)
                        Dim wData As Date = CDate(Conv(rec.FieldValue("TF_DATAFAT_ES"), VariantType.Date))
                        Dim wCodCl As String = Conv(rec.FieldValue("TF_CLIFAT"), VariantType.String)
                        Dim wCliFor As String = Conv(rec.FieldValue("TF_RAGSOC"), VariantType.String)
                        Dim wCodArt As String = Conv(rec.FieldValue("DF_ART"), VariantType.String)
                        Dim wDescArt As String = Conv(rec.FieldValue("DF_DESCRART"), VariantType.String)
                        Dim wNSRif As String = ""
                        ' NsRif joins TF_TIPO, then " n.", then type, number and extension. For
                        ' example, TF_TIPO FT, an empty TF_TIPO_ES, number 120 and extension /A
                        ' give FT n.120/A.
                        wNSRif += Conv(rec.FieldValue("TF_TIPO"), VariantType.String) & " n." & Conv(rec.FieldValue("TF_TIPO_ES"), VariantType.String) & Conv(rec.FieldValue("TF_NUMERO_ES"), VariantType.String) & Conv(rec.FieldValue("TF_TIPOEXT_ES"), VariantType.String)
                        Dim wVSRif As String = ""
                        Dim wqta As Single = CSng(Conv(rec.FieldValue("DF_QTA"), VariantType.Single))
                        Dim wQta_TC As String = Conv(rec.FieldValue("DF_QTA_TC"), VariantType.String)

                        Dim wImponibileVenditaRiga As Double
                        Dim aGEA_Prezzi As New GEA_Prezzi With {.Prezzo = CDbl(Conv(rec.FieldValue("DF_PREZZO"), VariantType.Double)), .Sc1 = CSng(Conv(rec.FieldValue("DF_SC1"), VariantType.Double)), .Sc2 = CSng(Conv(rec.FieldValue("DF_SC2"), VariantType.Double)), .Sc3 = CSng(Conv(rec.FieldValue("DF_SC3"), VariantType.Double))}
                        wImponibileVenditaRiga = CalcolaImporto(aGEA_Prezzi, 1, 0)

                        Dim LoPrimoPass As Boolean = True
                        If wRefNumber <> ContRif Then
                            ' The total is taken from the record that opens the invoice; header
                            ' fields repeat on every joined line, so any line would carry the same
                            ' value.
                            Dim wImpFatt As Double = CDbl(Conv(rec.FieldValue("TF_IMPONVAL"), VariantType.Double))
                            CLDettaglio = Traduci("Totale Fattura", GlobalLanguage.User) & " :  " & Conv(ConvNSFormat(wImpFatt, 2, 0, True, True), VariantType.String) & ControlChars.CrLf & ""
                            If EstrFattDtl Then
                                CLDettaglio += ConvSSFixedLength(Traduci("Codice/Articolo", GlobalLanguage.User), 25)
                                CLDettaglio += ConvSSFixedLength(Traduci("Quantità", GlobalLanguage.User), 9, True)
                                CLDettaglio += ConvSSFixedLength(Traduci("Importo", GlobalLanguage.User), 11, True) & ControlChars.CrLf & ""
                            End If

                            If Not UC_ListWiew Is Nothing Then
                                Dim newRow As DataRow = UC_ListWiew.table.NewRow
                                newRow("PrimaryKey") = "FA" & Conv(wRefNumber, VariantType.String)
                                newRow("Tipo") = Traduci(Conv("Fattura", VariantType.String), GlobalLanguage.User)
                                newRow("Data") = Conv(wData, VariantType.Date)
                                newRow("CodCl") = Conv(wCodCl, VariantType.String)
                                newRow("Cl") = Conv(wCliFor, VariantType.String)
                                newRow("NsRif") = Conv(wNSRif, VariantType.String)
                                newRow("VsRif") = Conv(wVSRif, VariantType.String)
                                newRow("Righe") = Conv(CLDettaglio, VariantType.String)
                                UC_ListWiew.table.Rows.Add(newRow)
                            End If
                            If Not DT Is Nothing Then
                                Dim newRow As DataRow
                                newRow = DT.NewRow
                                newRow("PrimaryKey") = "FA" & Conv(wRefNumber, VariantType.String)
                                newRow("Tipo") = Traduci(Conv("Fattura", VariantType.String), GlobalLanguage.User)
                                newRow("Data") = Conv(wData, VariantType.Date)
                                newRow("CodCl") = Conv(wCodCl, VariantType.String)
                                newRow("Cl") = Conv(wCliFor, VariantType.String)
                                newRow("NsRif") = Conv(wNSRif, VariantType.String)
                                newRow("VsRif") = Conv(wVSRif, VariantType.String)
                                newRow("Righe") = Conv(CLDettaglio, VariantType.String)
                                DT.Rows.Add(newRow)
                            End If
                            ContRif = wRefNumber
                        End If
                        ' The same cap and last-row update as for orders apply here; the total
                        ' line at the top is part of the text that NRigheCampoMemo measures.
                        If EstrFattDtl And wqta > 0 Then
                            If ClsB_Base.Global.NRigheCampoMemo(CLDettaglio) < 20 Then
                                CLDettaglio += ConvSSFixedLength(wDescArt & "/" & wCodArt, 25)
                                CLDettaglio += ConvSSFixedLength(ConvNSFormat(wqta, 2, 0, True, True), 9, True)
                                If Gea.VisualizzaPrezziVendita = False Then
                                    CLDettaglio += " **********"
                                Else
                                    CLDettaglio += ConvSSFixedLength(ConvNSFormat(wImponibileVenditaRiga, 2, 0, True, True), 11, True)
                                End If
                                CLDettaglio += ControlChars.CrLf & ""
                            Else
                                If ClsB_Base.Global.NRigheCampoMemo(CLDettaglio) = 20 Then
                                    CLDettaglio += ConvSSFixedLength("[...]", 5) & ControlChars.CrLf & ""
                                End If
                            End If
                            If Not UC_ListWiew Is Nothing Then
                                Dim wUCRowCount As Integer = UC_ListWiew.table.Rows.Count - 1
                                UC_ListWiew.table.Rows(wUCRowCount).Item("Righe") = CLDettaglio
                            End If
                            If Not DT Is Nothing Then
                                Dim wDTRowCount As Integer = DT.Rows.Count - 1
                                DT.Rows(wDTRowCount).Item("Righe") = CLDettaglio
                            End If
                        End If

                    Loop
                    rec.Close()
                    rec = Nothing
                Catch ex As Exception
                    Dim wLogErr As New Log("Errore caricamento Fatture Scheda Cliente: " & ex.Message, LogType.UserEvent, "")
                    If Not rec Is Nothing Then rec.Close()
                End Try
            End If
#End Region '----------------------------------------

#Region " Contatti CRM "
            ' CRM contacts come from CRM_CONTATTI, filtered only by client and CRM_DATA range.
            ' There is no article, serial or site filter and no ORDER BY, so their order within
            ' the section is whatever the database returns.
            If EstrContatti Then
                Dim rec As DBReader = Nothing
                Try
                    wQuery = "SELECT * "
                    wQuery += "FROM CRM_CONTATTI "
                    wQuery += " WHERE CRM_CODCLI = " & CSQL(Me._Codice)
                    wQuery += " AND (CRM_DATA BETWEEN " & CSQL(Conv(DaData, VariantType.Date), ConvSQL.Data)
                    wQuery += " AND " & CSQL(Conv(aData.AddHours(23), VariantType.Date), ConvSQL.Data) & ") "

                    Dim ContRif As Long = 0
                    rec = New DBReader(Nothing, Nothing, wQuery)
                    Do While rec.Read
                        Dim wRefNumber As String = Conv(rec.FieldValue("CRM_CODCLI"), VariantType.String)
                        Dim wData As Date = CDate(Conv(rec.FieldValue("CRM_DATA"), VariantType.Date))
                        Dim wCodCl As String = Conv(rec.FieldValue("CRM_CODCLI"), VariantType.String)
                        Dim wCliFor As String = ""
                        If LoC_Codice = "" Then
                            Dim aAnag As AnagRead = GetAnagRead(wCodCl)
                            wCliFor = aAnag.DatiAnag.RagSoc
                        End If
                        Dim wCodArt As String = ""
                        Dim wDescArt As String = ""
                        Dim wTipo As String = Conv(rec.FieldValue("CRM_SEDE"), VariantType.String)
                        If wTipo = "" Then
                            wTipo = Conv(LeggiTabella("TA_CRM_TIPOCONTATTO", "WHERE TA_COD = " & CSQL(rec.FieldValue("CRM_TIPOCONT")), "TA_DESCRI", Nothing, Nothing), VariantType.String)
                        Else
                            wTipo = "App." & wTipo
                        End If
                        ' NsRif is the employee who handled the contact and VsRif is the contact's
                        ' name. The details are the notes before and after the contact, joined by
                        ' CrLf.
                        Dim wNsRif As String = Conv(rec.FieldValue("CRM_DIPENDENTE"), VariantType.String)
                        Dim wVsRif As String = Conv(rec.FieldValue("CRM_NOMECONTATTO"), VariantType.String)
                        Dim wQta As Single = 0
                        Dim wUM_PR As String = ""
                        Dim wImponibileVenditaRiga As Double = 0

                        Dim wCLDettaglio As String = Conv(rec.FieldValue("CRM_NOTE_PRE"), VariantType.String) & ControlChars.CrLf & Conv(rec.FieldValue("CRM_NOTE_POST"), VariantType.String)

                        ' The key joins client code, contact name, date and time, each followed by
                        ' a semicolon. Two contacts of one client therefore get different keys
                        ' only when at least one of name, date or time differs.
                        Dim wCodCliFor = ""
                        wCodCliFor += Conv(rec.FieldValue("CRM_CODCLI"), VariantType.String) & ";"
                        wCodCliFor += Conv(rec.FieldValue("CRM_NOMECONTATTO"), VariantType.String) & ";"
                        wCodCliFor += Conv(rec.FieldValue("CRM_DATA"), VariantType.String) & ";"
                        wCodCliFor += Conv(rec.FieldValue("CRM_ORA"), VariantType.String) & ";"
                        If Not UC_ListWiew Is Nothing Then
                            Dim newRow As DataRow = UC_ListWiew.table.NewRow
                            newRow("PrimaryKey") = "CN" & Conv(wCodCliFor, VariantType.String)
                            newRow("Tipo") = Traduci(Conv("Contatto", VariantType.String), GlobalLanguage.User)
                            newRow("Data") = Conv(wData, VariantType.Date)
                            newRow("CodCl") = Conv(wCodCl, VariantType.String)
                            newRow("Cl") = Conv(wCliFor, VariantType.String)
                            newRow("NsRif") = Conv(wNsRif, VariantType.String)
                            newRow("VsRif") = Conv(wVsRif, VariantType.String)
                            newRow("Righe") = Conv(wCLDettaglio, VariantType.String)
                            UC_ListWiew.table.Rows.Add(newRow)
                        End If
                        If Not DT Is Nothing Then
                            Dim newRow As DataRow
                            newRow = DT.NewRow
                            newRow("PrimaryKey") = "CN" & Conv(wCodCliFor, VariantType.String)
                            newRow("Tipo") = Traduci(Conv("Contatto", VariantType.String), GlobalLanguage.User)
                            newRow("Data") = Conv(wData, VariantType.Date)
                            newRow("CodCl") = Conv(wCodCl, VariantType.String)
                            newRow("Cl") = Conv(wCliFor, VariantType.String)
                            newRow("NsRif") = Conv(wNsRif, VariantType.String)
                            newRow("VsRif") = Conv(wVsRif, VariantType.String)
                            newRow("Righe") = Conv(wCLDettaglio, VariantType.String)
                            DT.Rows.Add(newRow)
                        End If
                    Loop
                    rec.Close()
                    rec = Nothing
                Catch ex As Exception
                    Dim wLogErr As New Log("Errore caricamento Contatti CRM Scheda Cliente: " & ex.Message, LogType.UserEvent, "")
                    If Not rec Is Nothing Then rec.Close()
                End Try
            End If

#End Region ' Contatti CRM

#Region " Chiamate CRM "
            ' CRM calls come from CRM_ASSISTENZA, filtered by client and CRM_DATAORA_IN range, and
            ' optionally by CRM_CODART and CRM_MATRICOLA using equality rather than LIKE.
            If EstrChiamate Then
                Dim rec As DBReader = Nothing
                Try
                    wQuery = "SELECT * "
                    wQuery += "FROM CRM_ASSISTENZA "
                    wQuery += " WHERE CRM_CODCLI = " & CSQL(Me._Codice)
                    wQuery += " AND (CRM_DATAORA_IN BETWEEN " & CSQL(Conv(DaData, VariantType.Date), ConvSQL.Data)
                    wQuery += " AND " & CSQL(Conv(aData.AddHours(23), VariantType.Date), ConvSQL.Data) & ") "
                    If SoloArt <> "" Then
                        wQuery += " AND CRM_CODART = " & CSQL(SoloArt)
                    End If
                    If SoloMatr <> "" Then
                        wQuery += " AND CRM_MATRICOLA = " & CSQL(SoloMatr)
                    End If

                    Dim ContRif As Long = 0
                    rec = New DBReader(Nothing, Nothing, wQuery)
                    Do While rec.Read
                        Dim wRefNumber As String = Conv(rec.FieldValue("CRM_CODCLI"), VariantType.String)
                        Dim wData As Date = CDate(Conv(rec.FieldValue("CRM_DATAORA_IN"), VariantType.Date))
                        Dim wCodCl As String = Conv(rec.FieldValue("CRM_CODCLI"), VariantType.String)
                        Dim wCliFor As String = ""
                        If LoC_Codice = "" Then
                            Dim aAnag As AnagRead = GetAnagRead(wCodCl)
                            wCliFor = aAnag.DatiAnag.RagSoc
                        End If
                        Dim wNsRif As String = Conv(rec.FieldValue("CRM_DIPENDENTE"), VariantType.String)
                        Dim wVsRif As String = Conv(rec.FieldValue("CRM_NOMECONTATTO"), VariantType.String)
                        Dim wQta As Single = 0
                        Dim wUM_PR As String = ""
                        Dim wImponibileVenditaRiga As Double = 0
                        ' CRM_DATAORA_IN is read twice: as the row Data, and as wDataIn for the
                        ' time range in the details.
                        Dim wDataIn As Date = CDate(Conv(rec.FieldValue("CRM_DATAORA_IN"), VariantType.Date))
                        Dim wDataOut As Date = CDate(Conv(rec.FieldValue("CRM_DATAORA_FIN"), VariantType.Date))

                        Dim wCLDettaglio As String = ""
                        ' The details start with the call type description looked up in
                        ' TA_CRM_TIPOASSISTENZA by CRM_TIPOASS, then the date and the start and
                        ' end times. Each time is built from hour, minute and second, passed to
                        ' ConvNSConZero with length 2 and joined by dots. The notes follow.
                        wCLDettaglio += Conv(LeggiTabella("TA_CRM_TIPOASSISTENZA", "WHERE TA_COD = " & CSQL(rec.FieldValue("CRM_TIPOASS")), "TA_DESCRI", Nothing, Nothing), VariantType.String)
                        wCLDettaglio = wCLDettaglio & " - " & Conv(wDataIn.Date, VariantType.Date)
                        wCLDettaglio += " " & Traduci("dalle", GlobalLanguage.User) & " " & ConvNSConZero(wDataIn.Hour, 2) & "." & ConvNSConZero(wDataIn.Minute, 2) & "." & ConvNSConZero(wDataIn.Second, 2)
                        wCLDettaglio += " " & Traduci("alle", GlobalLanguage.User) & " " & ConvNSConZero(wDataOut.Hour, 2) & "." & ConvNSConZero(wDataOut.Minute, 2) & "." & ConvNSConZero(wDataOut.Second, 2) & ControlChars.CrLf & ""
                        wCLDettaglio += Conv(rec.FieldValue("CRM_NOTE_PRE"), VariantType.String) & ControlChars.CrLf & ""
                        wCLDettaglio += Conv(rec.FieldValue("CRM_NOTE_POST"), VariantType.String)
                        ' PrimaryKey is CH plus client code and start date-time, separated by
                        ' semicolons, so two calls of one client starting at the same moment share
                        ' a key.
                        Dim wCodCliFor = ""
                        wCodCliFor += Conv(rec.FieldValue("CRM_CODCLI"), VariantType.String) & ";"
                        wCodCliFor += Conv(rec.FieldValue("CRM_DATAORA_IN"), VariantType.String) & ";"
                        If Not UC_ListWiew Is Nothing Then
                            Dim newRow As DataRow = UC_ListWiew.table.NewRow
                            newRow("PrimaryKey") = "CH" & Conv(wCodCliFor, VariantType.String)
                            newRow("Tipo") = Traduci(Conv("Chiamata", VariantType.String), GlobalLanguage.User)
                            newRow("Data") = Conv(wData, VariantType.Date)
                            newRow("CodCl") = Conv(wCodCl, VariantType.String)
                            newRow("Cl") = Conv(wCliFor, VariantType.String)
                            newRow("NsRif") = Conv(wNsRif, VariantType.String)
                            newRow("VsRif") = Conv(wVsRif, VariantType.String)
                            newRow("Righe") = Conv(wCLDettaglio, VariantType.String)
                            UC_ListWiew.table.Rows.Add(newRow)
                        End If
                        If Not DT Is Nothing Then
                            Dim newRow As DataRow
                            newRow = DT.NewRow
                            newRow("PrimaryKey") = "CH" & Conv(wCodCliFor, VariantType.String)
                            newRow("Tipo") = Traduci(Conv("Chiamata", VariantType.String), GlobalLanguage.User)
                            newRow("Data") = Conv(wData, VariantType.Date)
                            newRow("CodCl") = Conv(wCodCl, VariantType.String)
                            newRow("Cl") = Conv(wCliFor, VariantType.String)
                            newRow("NsRif") = Conv(wNsRif, VariantType.String)
                            newRow("VsRif") = Conv(wVsRif, VariantType.String)
                            newRow("Righe") = Conv(wCLDettaglio, VariantType.String)
                            DT.Rows.Add(newRow)
                        End If
                    Loop
                    rec.Close()
                    rec = Nothing
                Catch ex As Exception
                    Dim wLogErr As New Log("Errore caricamento Chiamate CRM Scheda Cliente: " & ex.Message, LogType.UserEvent, "")
                    If Not rec Is Nothing Then rec.Close()
                End Try
            End If

#End Region ' Chiamate CRM

#Region " Difetti CRM "
            ' Defect reports use CA_ fields and are filtered on the report date CA_DATA_SEGN.
            ' Their key is DP plus CA_CODICE.
            If EstrDifetti Then
                Dim rec As DBReader = Nothing
                Try
                    wQuery = "SELECT * "
                    wQuery += "FROM CRM_DIFETTI "
                    wQuery += " WHERE CA_CODCLI = " & CSQL(Me._Codice)
                    wQuery += " AND (CA_DATA_SEGN BETWEEN " & CSQL(Conv(DaData, VariantType.Date), ConvSQL.Data)
                    wQuery += " AND " & CSQL(Conv(aData.AddHours(23), VariantType.Date), ConvSQL.Data) & ") "
                    If SoloArt <> "" Then
                        wQuery += " AND CA_ART = " & CSQL(SoloArt)
                    End If
                    If SoloMatr <> "" Then
                        wQuery += " AND CA_MATRICOLA = " & CSQL(SoloMatr)
                    End If

                    Dim ContRif As Long = 0
                    rec = New DBReader(Nothing, Nothing, wQuery)
                    Do While rec.Read
                        Dim wRefNumber As String = Conv(rec.FieldValue("CA_CODICE"), VariantType.String)
                        Dim wData As Date = CDate(Conv(rec.FieldValue("CA_DATA_SEGN"), VariantType.Date))
                        Dim wCodCl As String = Conv(rec.FieldValue("CA_CODCLI"), VariantType.String)
                        Dim wCliFor As String = ""
                        If LoC_Codice = "" Then
                            Dim aAnag As AnagRead = GetAnagRead(wCodCl)
                            wCliFor = aAnag.DatiAnag.RagSoc
                        End If
                        ' VsRif shows CA_OPER unless a sender CA_MITTENTE is present. In that case
                        ' it shows that employee's RagSoc and RagSoc2, read from a Dipendente
                        ' built with False as its second argument.
                        Dim wTipo As String = Conv(rec.FieldValue("CA_OPER"), VariantType.String)
                        If Not Conv(rec.FieldValue("CA_MITTENTE"), VariantType.String) = "" Then
                            Dim aDip As New Dipendente(Conv(rec.FieldValue("CA_MITTENTE"), VariantType.String), False)
                            wTipo = Conv(aDip.DatiAnag.RagSoc & " " & aDip.DatiAnag.RagSoc2, VariantType.String)
                        End If
                        ' NsRif is the name of the recipient CA_DESTINATARIO, read the same way,
                        ' with RagSoc and RagSoc2 joined by a space.
                        Dim aDipD As New Dipendente(Conv(rec.FieldValue("CA_DESTINATARIO"), VariantType.String), False)
                        Dim wNsRif As String = Conv(aDipD.DatiAnag.RagSoc & " " & aDipD.DatiAnag.RagSoc2, VariantType.String)
                        Dim wQta As Single = 0
                        Dim wUM_PR As String = ""
                        Dim wImponibileVenditaRiga As Double = 0

                        Dim wCLDettaglio As String = ""
                        ' The details are the client reference followed by the solution notes,
                        ' each ending with CrLf.
                        wCLDettaglio += Conv(rec.FieldValue("CA_RIFCLIENTE"), VariantType.String) & ControlChars.CrLf & ""
                        wCLDettaglio += Conv(rec.FieldValue("CA_NOTE_SOLUZ"), VariantType.String) & ControlChars.CrLf & ""

                        Dim wCodCliFor = ""
                        wCodCliFor += Conv(rec.FieldValue("CA_CODICE"), VariantType.String)

                        If Not UC_ListWiew Is Nothing Then
                            Dim newRow As DataRow = UC_ListWiew.table.NewRow
                            newRow("PrimaryKey") = "DP" & Conv(wRefNumber, VariantType.String)
                            newRow("Tipo") = Traduci(Conv("Difetto", VariantType.String), GlobalLanguage.User)
                            newRow("Data") = Conv(wData, VariantType.Date)
                            newRow("CodCl") = Conv(wCodCl, VariantType.String)
                            newRow("Cl") = Conv(wCliFor, VariantType.String)
                            newRow("NsRif") = Conv(wNsRif, VariantType.String)
                            newRow("VsRif") = Conv(wTipo, VariantType.String)
                            newRow("Righe") = Conv(wCLDettaglio, VariantType.String)
                            UC_ListWiew.table.Rows.Add(newRow)
                        End If
                        If Not DT Is Nothing Then
                            Dim newRow As DataRow
                            newRow = DT.NewRow
                            newRow("PrimaryKey") = "DP" & Conv(wRefNumber, VariantType.String)
                            newRow("Tipo") = Traduci(Conv("Difetto", VariantType.String), GlobalLanguage.User)
                            newRow("Data") = Conv(wData, VariantType.Date)
                            newRow("CodCl") = Conv(wCodCl, VariantType.String)
                            newRow("Cl") = Conv(wCliFor, VariantType.String)
                            newRow("NsRif") = Conv(wNsRif, VariantType.String)
                            newRow("VsRif") = Conv(wTipo, VariantType.String)
                            newRow("Righe") = Conv(wCLDettaglio, VariantType.String)
                            DT.Rows.Add(newRow)
                        End If
                    Loop
                    rec.Close()
                    rec = Nothing
                Catch ex As Exception
                    Dim wLogErr As New Log("Errore caricamento Difetti CRM Scheda Cliente: " & ex.Message, LogType.UserEvent, "")
                    If Not rec Is Nothing Then rec.Close()
                End Try
            End If
#End Region '----------------------------------------

#Region " Riparazioni/Lavorazioni CRM "
            ' Repairs come from CRM_LAVORAZIONI with the same filters as calls. The text below
            ' reads CRM_DATAORA_IN as the pickup from the client and CRM_DATAORA_FIN as the
            ' return.
            If EstrRiparazioni Then
                Dim rec As DBReader = Nothing
                Try
                    wQuery = "SELECT * "
                    wQuery += "FROM CRM_LAVORAZIONI "
                    wQuery += " WHERE CRM_CODCLI = " & CSQL(Me._Codice)
                    wQuery += " AND (CRM_DATAORA_IN BETWEEN " & CSQL(Conv(DaData, VariantType.Date), ConvSQL.Data)
                    wQuery += " AND " & CSQL(Conv(aData.AddHours(23), VariantType.Date), ConvSQL.Data) & ") "
                    If SoloArt <> "" Then
                        wQuery += " AND CRM_CODART = " & CSQL(SoloArt)
                    End If
                    If SoloMatr <> "" Then
                        wQuery += " AND CRM_MATRICOLA = " & CSQL(SoloMatr)
                    End If

                    Dim ContRif As Long = 0
                    rec = New DBReader(Nothing, Nothing, wQuery)
                    Do While rec.Read
                        Dim wRefNumber As String = Conv(rec.FieldValue("CRM_CODCLI"), VariantType.String)
                        Dim wData As Date = CDate(Conv(rec.FieldValue("CRM_DATAORA_IN"), VariantType.Date))
                        Dim wCodCl As String = Conv(rec.FieldValue("CRM_CODCLI"), VariantType.String)
                        Dim wCliFor As String = ""
                        If LoC_Codice = "" Then
                            Dim aAnag As AnagRead = GetAnagRead(wCodCl)
                            wCliFor = aAnag.DatiAnag.RagSoc
                        End If
                        Dim wNsRif As String = Conv(rec.FieldValue("CRM_DIPENDENTE"), VariantType.String)
                        Dim wVsRif As String = Conv(rec.FieldValue("CRM_NOMECONTATTO"), VariantType.String)
                        Dim wQta As Single = 0
                        Dim wUM_PR As String = ""
                        Dim wImponibileVenditaRiga As Double = 0
                        Dim wDataIn As Date = CDate(Conv(rec.FieldValue("CRM_DATAORA_IN"), VariantType.Date))
                        Dim wDataOut As Date = CDate(Conv(rec.FieldValue("CRM_DATAORA_FIN"), VariantType.Date))

                        Dim wCLDettaglio As String = ""
                        ' The first detail line is the repair type description from
                        ' TA_CRM_TIPOLAVORAZIONI by CRM_TIPORIPARAZIONE, plus CRM_STATO. The
                        ' pickup line follows, showing hour and minute only.
                        wCLDettaglio += Conv(LeggiTabella("TA_CRM_TIPOLAVORAZIONI", "WHERE TA_COD = " & CSQL(rec.FieldValue("CRM_TIPORIPARAZIONE")), "TA_DESCRI", Nothing, Nothing), VariantType.String) & " " & Traduci("Stato", GlobalLanguage.User) & " : " & Conv(rec.FieldValue("CRM_STATO"), VariantType.String) & ControlChars.CrLf & ""
                        wCLDettaglio += Traduci("Ritirato da cliente il", GlobalLanguage.User) & " " & Conv(wDataIn.Date, VariantType.Date) & " " & Traduci("alle", GlobalLanguage.User) & " " & ConvNSConZero(wDataIn.Hour, 2) & "." & ConvNSConZero(wDataIn.Minute, 2) & ControlChars.CrLf & ""
                        ' The return line is added only when the end time is later than the start.
                        ' An end time equal to or earlier than the pickup leaves this line out.
                        If wDataOut > wDataIn Then wCLDettaglio += Traduci("Riconsegnato a cliente il", GlobalLanguage.User) & " " & Conv(wDataOut.Date, VariantType.Date) & " " & Traduci("alle", GlobalLanguage.User) & " " & ConvNSConZero(wDataOut.Hour, 2) & "." & ConvNSConZero(wDataOut.Minute, 2) & ControlChars.CrLf & ""
                        wCLDettaglio += Conv(rec.FieldValue("CRM_NOTE_PRE"), VariantType.String) & ControlChars.CrLf & ""
                        wCLDettaglio += Conv(rec.FieldValue("CRM_NOTE_POST"), VariantType.String)
                        ' The key is RP plus client code and pickup date-time, separated by
                        ' semicolons, the same scheme as for calls.
                        Dim wCodCliFor = ""
                        wCodCliFor += Conv(rec.FieldValue("CRM_CODCLI"), VariantType.String) & ";"
                        wCodCliFor += Conv(rec.FieldValue("CRM_DATAORA_IN"), VariantType.String) & ";"
                        If Not UC_ListWiew Is Nothing Then
                            Dim newRow As DataRow = UC_ListWiew.table.NewRow
                            newRow("PrimaryKey") = "RP" & Conv(wCodCliFor, VariantType.String)
                            newRow("Tipo") = Traduci(Conv("Riparazione", VariantType.String), GlobalLanguage.User)
                            newRow("Data") = Conv(wData, VariantType.Date)
                            newRow("CodCl") = Conv(wCodCl, VariantType.String)
                            newRow("Cl") = Conv(wCliFor, VariantType.String)
                            newRow("NsRif") = Conv(wNsRif, VariantType.String)
                            newRow("VsRif") = Conv(wVsRif, VariantType.String)
                            newRow("Righe") = Conv(wCLDettaglio, VariantType.String)
                            UC_ListWiew.table.Rows.Add(newRow)
                        End If
                        If Not DT Is Nothing Then
                            Dim newRow As DataRow
                            newRow = DT.NewRow
                            newRow("PrimaryKey") = "RP" & Conv(wCodCliFor, VariantType.String)
                            newRow("Tipo") = Traduci(Conv("Riparazione", VariantType.String), GlobalLanguage.User)
                            newRow("Data") = Conv(wData, VariantType.Date)
                            newRow("CodCl") = Conv(wCodCl, VariantType.String)
                            newRow("Cl") = Conv(wCliFor, VariantType.String)
                            newRow("NsRif") = Conv(wNsRif, VariantType.String)
                            newRow("VsRif") = Conv(wVsRif, VariantType.String)
                            newRow("Righe") = Conv(wCLDettaglio, VariantType.String)
                            DT.Rows.Add(newRow)
                        End If
                    Loop
                    rec.Close()
                    rec = Nothing
                Catch ex As Exception
                    Dim wLogErr As New Log("Errore caricamento Riparazioni CRM Scheda Cliente: " & ex.Message, LogType.UserEvent, "")
                    If Not rec Is Nothing Then rec.Close()
                End Try
            End If
#End Region '----------------------------------------


        Catch ex As Exception

        End Try
        ' This log entry is written whether or not a section failed, since every error is caught
        ' above.
        Dim wLog As New Log("Caricata ListView Scheda Cliente.", LogType.UserEvent, "")
    End Sub

#End Region ' Scheda Cliente integrato


#End Region ' Load & Add ListViews

#End Region ' Caricamento Listviews

End Class
