Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor

''' <summary>
''' A window for assigning stock. It lists customer-order rows billed to the warehouse code
''' (GBL_MAGAZ) that still have undelivered quantity. The user can assign that quantity to other
''' customer orders, or take an assignment back. The menu bar's FGo event runs Search, which fills
''' UC_ListWiew using the filter from ComponiSELEZ. Picking a list row rebuilds
''' ListaOrdini_DestScorte and ListBoxAss for that row. BtnSelez and BtnDel save or delete Scorte
''' records, adjust the row's Assegnata and Disponibile columns in memory, then rebuild the list.
''' The collection and ListBoxAss must stay in the same order, because the handlers turn a
''' ListBoxAss index into a collection position.
''' </summary>
Public Class StockAssignmentWindow

    ''' <summary>
    ''' The destination entries for the selected row, in the same order as ListBoxAss. A VB
    ''' Collection starts at 1, so ListBoxAss index 0 maps to item 1. Search and each rebuild clear
    ''' it.
    ''' </summary>
    Private ListaOrdini_DestScorte As New Collection
    ''' <summary>
    ''' Goes up by one on each Search and back to 0 when the window closes. It is public, so other
    ''' code can read it.
    ''' </summary>
    Public ProcessNumber As Integer = 0

    Private Sub PROD31SC_WPF_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ProcessNumber = 0
    End Sub

    Private Sub PROD31SC_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Assegnazione Scorte", True)

        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        ' Search is called with its default arguments, so it loads the collection manager and does
        ' not reload the data set only.
        AddHandler UC_MenuBar.FGo, AddressOf Search
        AddHandler UC_ListWiew.Selection_Changed, AddressOf LV_Selection_Changed

        ALRINO.SetLinkTables(LinkTableCodArt, GEA_SetLinkTable.Magaz, "", "", True, True, False)

        Call GEA.SetComboBox_Progetto(ComboProgetto)

        ' Both date ranges start on 1 January of the previous year and end on the last day of the
        ' current month. For month M of year Y, the range is 01/01/(Y-1) to the last day of M/Y.
        DateTimeDaDataConsegna.DateValue = Conv("01/01/" & (Year(Now) - 1), VariantType.Date, "")
        DateTimeADataConsegna.DateValue = Conv(UltimoDelMese(Month(Now), Year(Now)), VariantType.Date, "")

        DateTimeDaDataOrdine.DateValue = Conv("01/01/" & (Year(Now) - 1), VariantType.Date, "")
        DateTimeADataOrdine.DateValue = Conv(UltimoDelMese(Month(Now), Year(Now)), VariantType.Date, "")

        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.SimpleText, "", GlobalFileType.Nessuno, New OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing))

        ' The list and the assignment controls stay hidden until the first Search shows them.
        ViewLV(Visibility.Hidden)

        Messaggio("Questa funzione è obsoleta. Usare 'Piano di Produzione'", "", True, False)
    End Sub

    Public Sub ViewLV(Visibility As System.Windows.Visibility)
        UC_ListWiew.Visibility = Visibility
        BtnSelez.Visibility = Visibility
        BtnDel.Visibility = Visibility
        ListBoxAss.Visibility = Visibility
        LabelAssegnati.Visibility = Visibility
        LabelAssegnatiInt.Visibility = Visibility
    End Sub

    Public Sub LV_Selection_Changed(DRV As DataRowView)
        Call SelezionaRiga(DRV)
    End Sub

    ''' <summary>
    ''' Starts with "WHERE 0 = 0" so every filter can be added as " AND ...". Three conditions are
    ''' always present: the order type, an invoice customer equal to the warehouse code, and a
    ''' remaining quantity (ordered minus delivered) above zero. Text filters are added only when
    ''' the field is not empty. The result ends with an ORDER BY, so nothing can be added after it.
    ''' </summary>
    Public Function ComponiSELEZ() As String
        Dim Where As String = "WHERE 0 = 0"
        Dim STR As String

        Where = Where & " AND TO_TIPO = " & CSQL(GBL_TIPOORDINE_ORDINE, ConvSQL.Stringa, False)
        Where = Where & " AND TO_CLIFAT = " & CSQL(GBL_MAGAZ, ConvSQL.Stringa, False)

        Where = Where & " AND (DO_QTA - DO_QTACONS) > 0 "

        STR = LinkTableCodArt.TxtCod.Text
        If STR <> "" Then
            Where = Where & " AND DO_ART = " & CSQL(STR, ConvSQL.Stringa, False)
        End If

        STR = GetComboBox_Value(ComboProgetto, True)
        If STR <> "" Then
            Where = Where & " AND TO_PROGETTO = " & CSQL(STR, ConvSQL.Stringa, False)
        End If

        STR = TxtNOrdine.Text
        If STR <> "" Then
            Where = Where & " AND TO_NUMERO_ES = " & CSQL(STR, ConvSQL.NumeroEsercizio, False)
        End If

        STR = TxtVsRif.Text
        If STR <> "" Then
            Where = Where & " AND TO_VSRIF = " & CSQL(STR, ConvSQL.Stringa, False)
        End If

        STR = TxtLotto.Text
        If STR <> "" Then
            Where = Where & " AND DO_LOTTO1 = " & CSQL(STR, ConvSQL.Stringa, False)
        End If

        ' AddHours(23) moves the upper bound to 23:00 on the chosen last day. Orders stamped with
        ' a time on that day up to that hour still match.
        Where = Where & " AND TO_DATAORD BETWEEN " & CSQL(Conv(DateTimeDaDataOrdine.DateValue, VariantType.Date, ""), ConvSQL.Data, False)
        Where = Where & " AND " & CSQL(Conv(DateTimeADataOrdine.DateValue.AddHours(23), VariantType.Date, ""), ConvSQL.Data, False)

        Where = Where & " AND TO_DATACONS BETWEEN " & CSQL(Conv(DateTimeDaDataConsegna.DateValue, VariantType.Date, ""), ConvSQL.Data, False)
        Where = Where & " AND " & CSQL(Conv(DateTimeADataConsegna.DateValue.AddHours(23), VariantType.Date, ""), ConvSQL.Data, False)

        ' The user's own SQL fragment is added word for word. The parentheses stop any OR inside
        ' it from joining with the AND conditions before it.
        STR = Conv(SuperTextComandoSQL.TextBase, VariantType.String, "")
        If STR <> "" Then
            Where = Where & " AND (" & STR & ")"
        End If

        Where = Where & " ORDER BY TO_DATAORD DESC"

        Return Where
    End Function

    ''' <summary>
    ''' Shows the controls and reloads the list, passing the filter and the article code. It then
    ''' empties the assignment list and the collection, because the earlier selection may no longer
    ''' be listed.
    ''' </summary>
    Public Overloads Sub Search(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)
        Me.Cursor = Cursors.Wait

        ProcessNumber = ProcessNumber + 1

        Dim T As New OrdineClienti(0, False, Nothing, Nothing, Nothing, Nothing)

        Call ViewLV(Visibility.Visible)

        Call T.UCWPF_SLV_ElencoScorte(ComponiSELEZ(), UC_ListWiew, LinkTableCodArt.TxtCod.Text, Me)

        ListBoxAss.Items.Clear()
        ClearCollection(ListaOrdini_DestScorte)

        Me.Cursor = Nothing

        UC_ListWiew.Visibility = Visibility.Visible
    End Sub

    Private Sub SelezionaRiga(DRV As DataRowView)
        Call CreaListaDestinazioneScorte(DRV)
    End Sub

    ''' <summary>
    ''' Reads the source order number (PK) and article code (PKArt) from the row, then loads the
    ''' destination entries for that article. For each entry it loads the destination order and that
    ''' order's invoice customer, and shows the company name. Any error is shown as a message.
    ''' </summary>
    Public Overloads Sub CreaListaDestinazioneScorte(DRV As DataRowView)
        ListBoxAss.Items.Clear()
        ClearCollection(ListaOrdini_DestScorte)
        Dim NumIntOrd As Long
        Dim COdArt As String

        Try
            NumIntOrd = Conv(DRV.Item("PK"), VariantType.Long, "")
            COdArt = Conv(DRV.Item("PKArt"), VariantType.String, "")
            Dim CL As New OrdineClienti(NumIntOrd, False, Nothing, Nothing, Nothing, Nothing)

            ListaOrdini_DestScorte = CL.GetListaOrdiniDestinazioneScorte(COdArt)

            For Each ODC_S As OrdiniCliente_Scorte In ListaOrdini_DestScorte
                CL = New OrdineClienti(ODC_S.NumIntCli, False, Nothing, Nothing, Nothing, Nothing)
                Dim An As New Anag(CL.CliForFat, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                Dim RagSoc As String
                RagSoc = An.DatiAnag.RagSoc
                ListBoxAss.Items.Add(RagSoc)
            Next

        Catch ex As Exception
            Messaggio(ex.Message, "", True, False)
        End Try
    End Sub

    ''' <summary>
    ''' Needs a selected row. It opens a document picker limited to customer orders for the row's
    ''' article, in "SCO" mode. Each picked line becomes a Scorte keyed by the source order,
    ''' article, variant, destination invoice customer and destination order, and is saved.
    ''' </summary>
    Private Sub BtnSelez_Click(sender As Object, e As RoutedEventArgs) Handles BtnSelez.Click
        Dim DRV As DataRowView
        Dim NumIntOrd As Long
        Dim COdArt As String

        Try
            DRV = UC_ListWiew.ListView1.SelectedItem
            If DRV Is Nothing Then
                Messaggio("Selezionare la riga da gestire", "", True, False)
                Exit Sub
            End If
            NumIntOrd = Conv(DRV.Item("PK"), VariantType.Long, "")
            COdArt = Conv(DRV.Item("PKArt"), VariantType.String, "")

            Dim S As New SelectDocument_WPF

            S.TipoDocumento = GEA_TipoDocumento.OrdineClienti
            S.InputCodArt = COdArt
            S.TipoDocumentoModalita = "SCO"

            If S.ShowDialog Then
                For Each LAD As GEA_ListaArticoli_DaDocumenti In S.OutputSelected
                    Dim Doc As New OrdineClienti(LAD.NumDoc, False, Nothing, Nothing, Nothing, Nothing)
                    Dim CliForFat As String = Doc.CliForFat
                    Dim K As New Scorte_Chiave With {.NumInt = NumIntOrd, .CodArt = LAD.CodArt, .Var = LAD.Var, .CliFor = CliForFat, .NumIntCli = LAD.NumDoc}
                    Dim S1 As New Scorte(K, Nothing)
                    ' The picked quantity is added to the quantity the Scorte object already holds
                    ' for this key, rather than replacing it.
                    S1.Qta = GEAQTA_Somma(S1.Qta, LAD.QTA)
                    S1.Salva(True, Nothing, Nothing, Nothing)

                    Try
                        ' Updates the row's totals in memory. For example, with Disponibile at 10,
                        ' picks of 4 and 8 leave 6 and then -2, and the warning appears on the
                        ' second pick. The empty Catch means a failed column update does not stop
                        ' the later picks from being saved.
                        DRV.Item("Assegnata") = Conv(DRV.Item("Assegnata"), VariantType.Single, "") + LAD.QTA.Qta
                        DRV.Item("Disponibile") = Conv(DRV.Item("Disponibile"), VariantType.Single, "") - LAD.QTA.Qta

                        If Conv(DRV.Item("Disponibile"), VariantType.Single, "") < 0 Then
                            GlobalF35.Wpf_MessageBox("Sono stati assegnati un numero di prodotti maggiore alla disponibilità", "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
                        End If

                    Catch ex As Exception
                    End Try
                Next
            End If

            ' Runs even if the picker was cancelled, so the list always matches the stored
            ' assignments.
            Call CreaListaDestinazioneScorte(DRV)
            LabelAssegnati.Text = ""
        Catch ex As Exception
            Messaggio(ex.Message, "", True, False)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the Scorte record behind the selected ListBoxAss entry. It then gives that quantity
    ''' back: Assegnata goes down and Disponibile goes up.
    ''' </summary>
    Private Sub BtnDel_Click(sender As Object, e As RoutedEventArgs) Handles BtnDel.Click
        Dim DRV As DataRowView
        Dim Indice As Integer

        DRV = UC_ListWiew.ListView1.SelectedItem
        If DRV Is Nothing Then
            Messaggio("Selezionare la riga da gestire", "", True, False)
            Exit Sub
        End If

        ' Moves from the ListBoxAss index (starting at 0) to the Collection position (starting at
        ' 1). With nothing selected the result is 0, the lookup throws, and the error is shown as
        ' a message.
        Indice = ListBoxAss.SelectedIndex + 1
        Try
            Dim ODC_S As OrdiniCliente_Scorte = ListaOrdini_DestScorte(Indice)

            Dim K As New Scorte_Chiave With {.NumInt = ODC_S.NumInt, .CodArt = ODC_S.Prodotto.Art, .Var = ODC_S.Prodotto.Var, .CliFor = ODC_S.CliFor, .NumIntCli = ODC_S.NumIntCli}
            Dim S1 As New Scorte(K, Nothing)
            S1.Qta = ODC_S.Prodotto.Qta
            S1.Elimina(Nothing, Nothing, Nothing)

            Try
                DRV.Item("Assegnata") = Conv(DRV.Item("Assegnata"), VariantType.Single, "") - ODC_S.Prodotto.Qta.Qta
                DRV.Item("Disponibile") = Conv(DRV.Item("Disponibile"), VariantType.Single, "") + ODC_S.Prodotto.Qta.Qta
            Catch ex As Exception
            End Try

            Call CreaListaDestinazioneScorte(DRV)
            LabelAssegnati.Text = ""
        Catch ex As Exception
            Messaggio(ex.Message, "", True, False)
        End Try

    End Sub

    ''' <summary>
    ''' Builds a detail text for the selected destination. When nothing is selected or the
    ''' collection is empty, the lookup throws, STR stays empty, and the label is cleared.
    ''' </summary>
    Private Sub ListBoxAss_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBoxAss.SelectionChanged
        Dim STR As String
        Dim Indice As Integer
        Indice = ListBoxAss.SelectedIndex + 1

        STR = ""
        Try
            Dim ODC_S As OrdiniCliente_Scorte = ListaOrdini_DestScorte(Indice)
            Dim OC As New OrdineClienti(ODC_S.NumIntCli, False, Nothing, Nothing, Nothing, Nothing)

            STR = STR + "Cliente : " + Conv(ListBoxAss.SelectedItem, VariantType.String, "") + vbCrLf
            STR = STR + "Cod.Cliente : " + Conv(ODC_S.CliFor, VariantType.String, "") + vbCrLf
            ' The order number and date come from the destination customer order, not from the
            ' source row.
            STR = STR + "Ordine N. : " + Conv(OC.Num_Es.Numero, VariantType.String, "") + vbCrLf
            STR = STR + "Del : " + Conv(OC.Num_Es.Data, VariantType.String, "") + vbCrLf

            STR = STR + "Quantità : " + Conv(ODC_S.Prodotto.Qta.Qta, VariantType.String, "") + vbCrLf

        Catch ex As Exception
        End Try

        LabelAssegnati.Text = STR

    End Sub

End Class
