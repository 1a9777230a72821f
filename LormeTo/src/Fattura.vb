' Builds a customer-side self-invoice from a supplier invoice and fills a grid that checks each
' supplier invoice line against a linked delivery note, a linked order or the price list. It also
' defines small value structures for prices, spare text fields, quantities, VAT and external
' numbering. GeneraAutoFattura reads this invoice's header and lines, writes them into a new
' FatturaClienti, saves it and returns its number. The reconciliation routine reads the same lines
' and loads the referenced documents one at a time, keeping the last one loaded so that
' consecutive lines with the same reference reuse it.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBReader
Imports ClsB_Base.DBFunct

Partial Public Class FatturaFornitore
    Inherits Documenti

    ''' <summary>
    ''' The parties are swapped: the company record from GetGBL_MAGAZ becomes both invoiced party
    ''' and destination, and this invoice's supplier goes into FT.Magaz. Bank account, VAT rate,
    ''' exemption and split payment come from the supplier's registry record, not from the invoice.
    ''' The result is the number the new document has after Salva.
    ''' </summary>
    Function GeneraAutoFattura() As Long

        Dim NumeroFT As Long = 0
        Dim FT As New FatturaClienti(0, False)
        ' This default type stays in place unless the electronic document type lookup below finds
        ' a matching code.
        FT.TipoDocumento = GetGBL_TIPOFATTURA_AUTOFATTURAESTERO()
        FT.Num_Es.Numero = Me.Num_Es.Numero
        FT.Num_Es.Data = Me.Num_Es.Data
        FT.Num_Es.Ext = Me.Num_Es.Ext
        ' These fields link the new document back to this supplier invoice's number and date.
        FT.FattureCollegate_Numero = Conv(Me.Num_Es.Numero, VariantType.String)
        FT.FattureCollegate_Data = Conv(Me.Num_Es.Data, VariantType.Date)
        Dim Magaz = GetGBL_MAGAZ()
        FT.CliForFat = Magaz
        ' Each party field is assigned first and then its change routine runs with the same code;
        ' keep this order for both fields.
        FT.CambioCliForFat(Magaz)
        FT.CliForDest = Magaz
        FT.CambioCliForDest(Magaz)
        FT.Magaz = Me.CliForFat
        FT.Pagam = Me.Pagam
        ' A is the supplier's registry record and also drives the type choice below through Ites,
        ' DatiAnag.Naz and SplitPayment.
        Dim A As Anag = GetAnag(Me.CliForFat)
        FT.ContoCorrente = A.ContoCorrente
        FT.BancaAppoggio = Me.BancaAppoggio
        FT.Iva.PercIVA = A.PercIva
        FT.Iva.Esenz = A.Esenz
        FT.Lingua = Me.Lingua
        FT.AnticipoPagato = Me.AnticipoPagato
        FT.SpImb = Me.SpImb
        FT.ScontoAgg = Me.ScontoAgg
        FT.SpIncasso = Me.SpIncasso
        ' Defaults come from the payment terms only when both collection charge and extra discount
        ' are zero. For example, SpIncasso 0 with ScontoAgg 5 copies nothing, and both remain as
        ' on the invoice.
        If FT.SpIncasso = 0 And FT.ScontoAgg = 0 Then
            Dim Pag = GetPagam(Conv(FT.Pagam, VariantType.String))
            FT.ScontoAgg = Conv(Pag.ScontoCassa, VariantType.String)
            FT.SpIncasso = Conv(Pag.SpIncasso, VariantType.String)
        End If
        FT.SpTrasp = Me.SpTrasp
        FT.SpMontaggio = Me.SpMontaggio
        FT.Valuta = Me.Valuta
        FT.Vettore = Me.Vettore
        FT.Porto = Me.Porto
        FT.Resa = Me.Resa
        FT.Mezzo = Me.Mezzo
        FT.Via = Me.Via
        FT.Jolly = Me.Jolly
        FT.SplitPayment = A.SplitPayment

        'gestione del TipoFattura
        Dim TipoFatt As String = ""
        ' Italian counterparts get TD16 only when the reverse charge flag is set. Foreign ones get
        ' TD18 (IntraCom) or TD19 (ExtraCom) when the invoice is not for services. A nation
        ' containing "MARINO" with a non-zero taxable total then overrides to TD28. For example,
        ' ExtraCom goods, San Marino and a taxable total of 100 give TD19 first and then TD28.
        If A.Ites = GEA_AnagraficaITES.Italiana Then
            If Me.FattReverseCharge = True Then TipoFatt = "TD16"
        Else
            If Me.FattServizi = False Then
                If A.Ites = GEA_AnagraficaITES.IntraCom Then TipoFatt = "TD18"
                If A.Ites = GEA_AnagraficaITES.ExtraCom Then TipoFatt = "TD19"
            End If
            ' InStr returns the match position, so any position above zero counts as true.
            If InStr(A.DatiAnag.Naz, "MARINO") Then
                If Not GetTotImpos() = 0 Then
                    TipoFatt = "TD28"
                End If
            End If
        End If

        'cerco il tipo fattura Clienti con iva corrispondente
        If Not TipoFatt = "" Then
            Dim sSQL = "SELECT * FROM TA_TIPOFATTURA "
            ' The configured prefix is passed to LIKE as given; no wildcard is appended here.
            sSQL += " WHERE TA_COD LIKE " & CSQL(Conv(GetGBL_TIPOFATTURA_PREFISSOAUTOFATTURA(), VariantType.String))
            Dim drFT As New DBReader(, , sSQL)
            Do While drFT.Read
                Dim cod As String = Conv(drFT.FieldValue("TA_COD"), VariantType.String)
                Dim FPType As String = Conv(drFT.FieldValue("TA_FPA_TIPO"), VariantType.String)
                ' The comparison ignores case, and the first row whose TA_FPA_TIPO matches wins.
                ' If no row matches, the default type is kept.
                If UCase(FPType) = UCase(TipoFatt) Then
                    FT.TipoDocumento = cod
                    Exit Do
                End If
            Loop
            ' The reader is closed after the loop, whether or not a match was found.
            drFT.Close()
            drFT = Nothing
        End If

        Dim CRighe As Collection = New Collection
        ClearCollection(CRighe)

        Dim nctr As Integer = 0
        ' Each supplier line becomes a customer line with default values plus the same Prodotto,
        ' added in the same order; no other line field is copied.
        For Each riga As FattureFornitore_Riga In Me.FattureFornitore_Righe
            Dim RigaFT As New FattureCliente_Riga

            RigaFT.SetDefault()
            RigaFT.Prodotto = riga.Prodotto

            FT.FattureCliente_Righe.Add(RigaFT, Nothing, Nothing, Nothing)
        Next

        ' The number is read only after Salva, since that is where the document is stored.
        FT.Salva(True, Nothing, Nothing, 0, True)
        NumeroFT = FT.Numero

        Return NumeroFT

    End Function

    ''' <summary>
    ''' Columns are added first, and then one grid row is added for each invoice line with an
    ''' article code. Each line is checked against the first source that exists, in this order:
    ''' linked delivery note, linked order, price list. The Errore code colours the row yellow for
    ''' "?", orange for "Q" and red for "P".
    ''' </summary>
    <CLSCompliant(False)>
    Sub UCWPF_SLV_RiconciliazioneContabile(ByVal _
                                           ListView1 As ClsB_BaseUC.UCWPF_SuperListView, _
                                           ByRef DT As DataTable)
        '###########################################################################################################################################################
        'Si passano la ListView e la Datatable. Se quest'ultima non è nulla, vuol dire che ci sarà un foglio di lavoro da creare per l'imporazione dati in Excel
        'La Datatable interessata è la stessa utilizzata per la Listview
        'Se è nulla può non essere collegata alcuna ListView. Comunque questa Function può fare solo la costruzione delle ListView e Datatable
        '###########################################################################################################################################################

        '07/11/2014 caricamento del campo di errore
        If ListView1 IsNot Nothing Then
            ' SetControl runs before the columns are added to the grid.
            ListView1.SetControl(Nothing, False, False, "", "", Nothing, 24)
            ListView1.AddColumn("CodComp", 80, "Cod.Articolo", GetType(String), True)
            ListView1.AddColumn("Comp", 120, "Articolo", GetType(String), True)
            ListView1.AddColumn("Var", 30, "Var.", GetType(String), True)
            ListView1.AddColumn("VerificaCon", 140, "Verificato con", GetType(String), True)
            ListView1.AddColumn("Qta", 70, "Quantità", GetType(Double), True, , , , GetGBL_FORMAT_DOUBLE_S())
            ListView1.AddColumn("QtaMaggiore", 70, "* QTA > *", GetType(String), True)
            ListView1.AddColumn("Prezzo", 80, "Prezzo", GetType(Double), True, , , , GetGBL_FORMAT_DOUBLE_S())
            ListView1.AddColumn("Sc1", 40, "Sc.1", GetType(Single), True)
            ListView1.AddColumn("Sc2", 40, "Sc.2", GetType(Single), True)
            ListView1.AddColumn("Sc3", 40, "Sc.3", GetType(Single), True)
            ListView1.AddColumn("PrezzoDiverso", 100, "* Prezzo <> *", GetType(String), True)
            ' With width 1, the Errore column is practically hidden; it only carries the code the
            ' row triggers look at.
            ListView1.AddColumn("Errore", 1, "Errore", GetType(String), True)
        End If

        If DT IsNot Nothing Then

        End If

        Dim L As Log
        ' The outer handler is empty, so an exception outside the per-line Try ends the loop and
        ' skips the trigger setup silently, while the log entry below is still written.
        Try
            ' FT and DDTBest hold the last delivery note and order loaded, and idDDT and idODA
            ' hold their ids. Lines referencing 5, 5, 7 load document 5 once and then 7, while 5,
            ' 7, 5 loads 5 twice.
            Dim FT As New FatturaFornitore(0, False)
            Dim idDDT As Long = 0
            Dim DDTBest As New OrdineClienti(0, False)
            Dim idODA As Long = 0
            For Each Riga As FattureFornitore_Riga In Me.FattureFornitore_Righe
                Dim Prodotto = Riga.Prodotto

                ' If one line throws, that line is shown in the grid marked "?" with the error text,
                ' and the loop goes on with the next line.
                Try
                    '--- Inizialmente imposto le varibili principali che mi servono con il relativo valore preso dalla Riga
                    Dim CodArt As String = Conv(Prodotto.Art, VariantType.String)
                    Dim CodVar As String = Conv(Prodotto.Var, VariantType.String)
                    Dim Qta As Single = Conv(Prodotto.Qta.Qta, VariantType.Single)

                    ' A line with an empty article code produces no grid row at all.
                    If CodArt <> "" Then
                        Dim VerificaCon As String = ""
                        Dim QtaVerificaCon As String = "" '--- Questa variabile contine la Qta di quel prodotto nella verifica, se superiore a quella
                        '--- in oggetto

                        Dim PrezzoVerificaCon As String = "" '--- Questa variablie contiene il Prezzo dell'articolo nella verifica, se diverso
                        '--- da quello in oggetto

                        Dim idDDTVerifica As Long = Conv(Riga.NumDDT, VariantType.Long)
                        ' The delivery note is loaded through the FatturaFornitore class, using
                        ' the id in NumDDT.
                        If idDDTVerifica > 0 Then
                            '--- Se le riga ha un DDT collegato, utilizzo quello per lo Storico Forniture
                            If idDDTVerifica <> idDDT Then
                                FT = New FatturaFornitore(idDDTVerifica, True)
                                idDDT = idDDTVerifica
                            End If
                            ' VerificaCon is set only when the document exists; otherwise it stays
                            ' empty and the order check runs.
                            If FT.Exist = True Then
                                VerificaCon = "DDT " & Conv(FT.Num_Es.Numero, VariantType.String) & " del " & Conv(FT.Num_Es.Data, VariantType.String)

                                '--- Faccio il ciclo dei righi per capire se l'articolo indicato in Prodotto è presente NELLO STESSO DDT
                                Dim ProdottoTrovato As Boolean = False
                                ' Only the first line with the same article and variant is used.
                                ' Quantity is flagged only when the reference has less than the
                                ' invoice, and price whenever the Importo values differ as Single.
                                ' For example, invoiced 10 against 8 delivered gives "8".
                                For Each RigaFT As FattureFornitore_Riga In FT.FattureFornitore_Righe
                                    If Conv(RigaFT.Prodotto.Art, VariantType.String) = Conv(Prodotto.Art, VariantType.String) Then
                                        If Conv(RigaFT.Prodotto.Var, VariantType.String) = Conv(Prodotto.Var, VariantType.String) Then
                                            If Conv(RigaFT.Prodotto.Qta.Qta, VariantType.Single) < Qta Then
                                                QtaVerificaCon = Conv(RigaFT.Prodotto.Qta.Qta, VariantType.String)
                                            End If
                                            If Conv(RigaFT.Prodotto.Pre.Importo, VariantType.Single) <> Conv(Prodotto.Pre.Importo, VariantType.Single) Then
                                                PrezzoVerificaCon = Conv(RigaFT.Prodotto.Pre.Importo, VariantType.String)
                                            End If

                                            ProdottoTrovato = True
                                            Exit For
                                        End If
                                    End If
                                Next

                                ' A missing article marks both fields, but VerificaCon is already
                                ' set, so the order and price list checks are skipped for this
                                ' line.
                                If ProdottoTrovato = False Then
                                    QtaVerificaCon = "?? - Non Trovato"
                                    PrezzoVerificaCon = "?? - Non Trovato"
                                End If

                            End If
                        End If

                        ' The order is checked only when no existing delivery note was found for
                        ' the line.
                        If VerificaCon = "" Then
                            '--- Se non è stato trovato l'articolo sul DDT associato OPPURE non ce n'era associato uno,
                            '--- verifico con l'eventuale ODA associato sulla RIGA
                            Dim idODAVerifica As Long = Conv(Riga.NumOrd, VariantType.Long)
                            If idODAVerifica > 0 Then
                                If idODAVerifica <> idODA Then
                                    DDTBest = New OrdineClienti(idODAVerifica, True)
                                    idODA = idODAVerifica
                                End If
                                If DDTBest.Exist = True Then
                                    VerificaCon = "Ord." & Conv(DDTBest.Num_Es.Numero, VariantType.String) & " del " & Conv(DDTBest.Num_Es.Data, VariantType.String)

                                    '--- Faccio il ciclo dei righi per capire se l'articolo indicato in Prodotto è presente NELLO STESSO ORDINE
                                    Dim ProdottoTrovato As Boolean = False
                                    ' The matching rules are the same as for the delivery note:
                                    ' first line with equal article and variant, lower quantity,
                                    ' different Importo.
                                    For Each RigaODA As OrdiniCliente_Riga In DDTBest.OrdiniCliente_Righe
                                        If Conv(RigaODA.Prodotto.Art, VariantType.String) = Conv(Prodotto.Art, VariantType.String) Then
                                            If Conv(RigaODA.Prodotto.Var, VariantType.String) = Conv(Prodotto.Var, VariantType.String) Then
                                                If Conv(RigaODA.Prodotto.Qta.Qta, VariantType.Single) < Qta Then
                                                    QtaVerificaCon = Conv(RigaODA.Prodotto.Qta.Qta, VariantType.String)
                                                End If
                                                If Conv(RigaODA.Prodotto.Pre.Importo, VariantType.Single) <> Conv(Prodotto.Pre.Importo, VariantType.Single) Then
                                                    PrezzoVerificaCon = Conv(RigaODA.Prodotto.Pre.Importo, VariantType.String)
                                                End If

                                                ProdottoTrovato = True
                                                Exit For
                                            End If
                                        End If
                                    Next

                                    If ProdottoTrovato = False Then
                                        QtaVerificaCon = "?? - Non Trovato"
                                        PrezzoVerificaCon = "?? - Non Trovato"
                                    End If

                                End If
                            End If
                        End If

                        ' The price list entry is found by supplier, currency, article and
                        ' variant. Only the price is compared here, so a price list match never
                        ' sets the quantity field.
                        If VerificaCon = "" Then
                            '--- Se non è stato trovato neanche l'ODA associato oppura non ce n'era associato uno, verifico con l'ultimo Listino applicato
                            Dim K = Listino_GetPK(False, Conv(Me.CliForFat, VariantType.String), Conv(Me.Valuta, VariantType.String), Conv(CodArt, VariantType.String), CodVar)
                            Dim A = New Listino(K, , #1/1/2000#)
                            If A.Exist = True Then

                                ' The label shows the price list's last modification date.
                                Dim Data As Date = Conv(A.DataUltMod, VariantType.Date)
                                VerificaCon = "Listino del " & Conv(Data, VariantType.String)

                                If Conv(A.Pre.Importo, VariantType.Single) <> Conv(Prodotto.Pre.Importo, VariantType.Single) Then
                                    PrezzoVerificaCon = Conv(A.Pre.Importo, VariantType.String)
                                End If

                            End If
                        End If

                        ' Later checks override earlier ones, so "?" beats "P", which beats "Q". A
                        ' line with both quantity and price differences shows "P"; an article not
                        ' found shows "?".
                        Dim Errore As String = ""
                        If QtaVerificaCon <> "" Then Errore = "Q"
                        If PrezzoVerificaCon <> "" Then Errore = "P"
                        If Left(QtaVerificaCon, 1) = "?" Then Errore = "?"

                        '--- Carica Listview
                        If ListView1 IsNot Nothing Then
                            ' Price columns show Pre.Prezzo and the three discounts, while the
                            ' comparison above used Pre.Importo.
                            Dim NewRow As DataRow = ListView1.table.NewRow
                            NewRow("CodComp") = Conv(Prodotto.Art, VariantType.String)
                            NewRow("Comp") = Conv(Prodotto.DescrArt, VariantType.String)
                            NewRow("Var") = Conv(Prodotto.Var, VariantType.String)
                            NewRow("VerificaCon") = Conv(VerificaCon, VariantType.String)
                            NewRow("Qta") = Conv(Qta, VariantType.Single)
                            NewRow("QtaMaggiore") = Conv(QtaVerificaCon, VariantType.String)
                            NewRow("Prezzo") = Conv(Prodotto.Pre.Prezzo, VariantType.Double)
                            NewRow("Sc1") = Conv(Prodotto.Pre.Sc1, VariantType.Single)
                            NewRow("Sc2") = Conv(Prodotto.Pre.Sc2, VariantType.Single)
                            NewRow("Sc3") = Conv(Prodotto.Pre.Sc3, VariantType.Single)
                            NewRow("PrezzoDiverso") = Conv(PrezzoVerificaCon, VariantType.String)
                            NewRow("Errore") = Conv(Errore, VariantType.String)
                            ListView1.table.Rows.Add(NewRow)
                        End If

                        '--- Carica DT
                        If DT IsNot Nothing Then
                            Dim NewRow As DataRow = DT.NewRow
                            DT.Rows.Add(NewRow)
                        End If
                    End If

                Catch ex As Exception
                    ' Only the identifying columns, the message and "?" are filled; the quantity
                    ' and price cells are left empty.
                    If ListView1 IsNot Nothing Then
                        Dim ErrRow As DataRow = ListView1.table.NewRow
                        ErrRow("CodComp") = Conv(Prodotto.Art, VariantType.String)
                        ErrRow("Comp") = Conv(Prodotto.DescrArt, VariantType.String)
                        ErrRow("Var") = Conv(Prodotto.Var, VariantType.String)
                        ErrRow("VerificaCon") = ex.Message
                        ErrRow("Errore") = "?"
                        ListView1.table.Rows.Add(ErrRow)
                    End If
                End Try

            Next
            '--- Associo gli eventi
            ListView1.AddRowDataTrigger("Errore", "?", System.Windows.Media.Colors.Yellow, Nothing, Nothing, True)
            ' Each trigger colours rows whose Errore value equals the given code.
            ListView1.AddRowDataTrigger("Errore", "Q", System.Windows.Media.Colors.Orange, Nothing, Nothing, True)
            ListView1.AddRowDataTrigger("Errore", "P", System.Windows.Media.Colors.Red, Nothing, Nothing, True)

        Catch ex As Exception

        End Try

        ' The log entry is written whatever happened above, and its text includes the runtime type
        ' name of this object.
        L = New Log("Caricata Verifica Prezzi di Listino. Oggetto " + MyBase.GetType.ToString, Log.LogType.System_Event)

    End Sub

End Class


''' <summary>
''' Holds a unit price, three discounts, agent and sub-agent commission percentages with their
''' amounts, and an extra description.
''' </summary>
Public Structure GEA_Prezzi

    Public Prezzo As Double
    Public Sc1 As Single
    Public Sc2 As Single
    Public Sc3 As Single
    Public ProvvAg As Single
    Public ImpProvvAg As Double
    Public ProvvSub As Single
    Public ImpProvvSub As Double
    Public DesAgg As String

    ''' <summary>
    ''' SetDefault zeroes every numeric field and empties the description.
    ''' </summary>
    Sub SetDefault()
        Prezzo = 0
        Sc1 = 0
        Sc2 = 0
        Sc3 = 0
        ProvvAg = 0
        ImpProvvAg = 0
        ProvvSub = 0
        ImpProvvSub = 0
        DesAgg = ""
    End Sub

    Function Importo() As Double

        ' Delegates to CalcolaImporto with this structure and the arguments 1 and 0; the
        ' reconciliation above compares lines through Importo values.
        Importo = CalcolaImporto(Me, 1, 0)

    End Function

    ''' <summary>
    ''' DesAgg is appended on a new CR LF line only if it is non-empty and not already somewhere in
    ''' the text. For example, text "abc" with DesAgg "b" adds nothing, because "b" is a substring.
    ''' </summary>
    Sub AddToTXTNote(ByRef TxtNote As System.Windows.Controls.TextBox)
        '07/04/2012 non inserisce la descrizione qualora già presente nella textbox
        If Conv(DesAgg, VariantType.String) <> "" Then
            Dim str As String = Conv(DesAgg, VariantType.String)
            If Conv(str, VariantType.String) <> "" Then
                If InStr(TxtNote.Text, str) = 0 Then
                    TxtNote.Text = TxtNote.Text + Chr(13) + Chr(10) + str
                End If
            End If
        End If

    End Sub

End Structure

''' <summary>
''' Ten spare text slots, set by position through SetJolly.
''' </summary>
Public Structure GEA_Jolly

    Public J1 As String
    Public J2 As String
    Public J3 As String
    Public J4 As String
    Public J5 As String
    Public J6 As String
    Public J7 As String
    Public J8 As String
    Public J9 As String
    Public J10 As String
    ''' <summary>
    ''' Only indexes 1 to 10 change a slot; any other index, such as 0 or 11, is ignored. As this is
    ''' a structure, calling SetJolly on a copy leaves the original unchanged.
    ''' </summary>
    Public Sub SetJolly(ByVal I As Integer, ByVal Value As String)

        If I = 1 Then Me.J1 = Value
        If I = 2 Then Me.J2 = Value
        If I = 3 Then Me.J3 = Value
        If I = 4 Then Me.J4 = Value
        If I = 5 Then Me.J5 = Value
        If I = 6 Then Me.J6 = Value
        If I = 7 Then Me.J7 = Value
        If I = 8 Then Me.J8 = Value
        If I = 9 Then Me.J9 = Value
        If I = 10 Then Me.J10 = Value

    End Sub

End Structure

Public Structure GEA_Quantita

    Public UnMis As String
    Public Qta As Single
    Public Qta_TC As String

    ''' <summary>
    ''' The default unit is "N". Assigning 0 to the String field Qta_TC stores "0", not an empty
    ''' string.
    ''' </summary>
    Sub SetDefault()
        UnMis = "N"
        Qta = 0
        Qta_TC = 0
    End Sub


End Structure

''' <summary>
''' Holds the VAT rate, the non-deductible percentage, the exemption code with its description, and
''' a gift flag.
''' </summary>
Public Structure GEA_IVA
    Public PercIVA As Single
    Public PercINDED As Single
    Public Esenz As String
    Public Esenz_Desc As String
    Public Omaggio As Boolean

    ''' <summary>
    ''' SetDefault clears all five fields: zero rates, no exemption and not a gift.
    ''' </summary>
    Sub SetDefault()
        PercIVA = 0
        PercINDED = 0
        Esenz = ""
        Esenz_Desc = ""
        Omaggio = False
    End Sub
End Structure

''' <summary>
''' Fields declared with Dim in a structure are public. SetDefault uses the current date and year,
''' so its result depends on when it runs; the time part is dropped from Data.
''' </summary>
Public Structure GEA_Numero_Esterno
    Dim Serie As String
    Dim Numero As Integer
    Dim Ext As String
    Dim Data As Date
    Dim Anno As Integer

    Sub SetDefault()
        Serie = ""
        Numero = 0
        Ext = ""
        Data = Now.Date
        Anno = Now.Year
    End Sub
End Structure
