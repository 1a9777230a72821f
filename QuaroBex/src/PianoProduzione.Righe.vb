' Handles the rows of a production plan: it maps each row's properties to columns, and it reads,
' writes, deletes and exports the rows of one plan, then prints the plan with them.
' TrattaDettagliListaCampi is the single field map. For the operation given in TIPO, it passes
' each PianiProduzione_Riga property to TrattaDettagliCampi, together with its column name,
' default, length and caption. Load, save and delete share the WHERE built by
' WherePianiProduzione_Righe, which filters on the plan number unless WhereClause is set, so that
' number or WhereClause must be in place before they run. Loaded rows fill PianiProduzione_Righe
' and PianiProduzione_Riga_Current, which saving and printing then use.
Imports ClsB_Base
Imports LormeTo.Gea

Partial Class PianoProduzione
    Inherits DBClass

    'CAMPI TESTATA

#Region "Codice Autogenerato"
    ''' <summary>
    ''' Works out the row type and then walks its fields in a fixed order. When ValueType is empty
    ''' and no object is passed, an empty row is created, but only for the rows table. For example,
    ''' with CurrentTableDatails = Table_Details_Righe, a new PianiProduzione_Riga is made and
    ''' ValueType becomes its full type name.
    ''' </summary>
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    Case Table_Details_Righe
                        CurrentObject = New PianiProduzione_Riga
                    Case Else
                        ' Any other detail table is reported as a developer error, and the method
                        ' returns before handling any field, leaving CurrentObject Nothing.
                        ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" & Conv(CurrentTableDatails, VariantType.String) & ")")
                        Exit Sub
                End Select
            End If
            ' This also runs when the caller passed its own object, so in this branch the type
            ' name comes from the actual object and not from the current table.
            If Not CurrentObject Is Nothing Then
                ValueType = CurrentObject.GetType().ToString
            End If
        End If
        ' Only the text after the first dot is compared, so "QuaroBex.PianiProduzione_Riga"
        ' becomes "PianiProduzione_Riga"; a type name with two dots keeps its second part and
        ' matches no Case.
        Dim posPunto As Integer = InStr(ValueType, ".")
        Dim sTipo As String = ValueType
        If posPunto > 0 Then sTipo = Mid(ValueType, posPunto + 1)

        ' A type name that matches no Case handles no fields and raises no error.
        Select Case sTipo
            Case "PianiProduzione_Riga"
                Dim RowDB As PianiProduzione_Riga = CurrentObject
                ' This is set even when the type came from a caller-supplied ValueType, so later
                ' calls treat the rows table as current.
                CurrentTableDatails = Table_Details_Righe
                ' Only the grid gets an MM_NUMERO column, placed first. It has no row property
                ' behind it, so in the other operations the header number is not among the row
                ' fields.
                If TIPO = DBClass.TipoTrattaCampi.LoadGridWpf_AddColumn Then
                    TrattaDettagliCampi(TIPO, ListFields_Details, "MM_NUMERO", Nothing, Nothing, , "?", , , , , , )
                End If
                ' The arguments are the column name, the row value, the default, the length, and a
                ' caption whose text after the line break describes the field. Later fields differ
                ' mainly in their defaults: GBL_DEFAULTQTA, today's date, #1/1/2000#, 0 or False.
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_CAUSALE_LAVORAZIONE", RowDB.CAUSALE_LAVORAZIONE, "A", 1, "Tipo (Assemblaggio/Ciclo" & vbCrLf & "Indicare 'A' per le lavorazioni di assemblaggio di componenti" & vbCrLf & "o 'C' per lavorazioni di avanzamento del ciclo", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_TIPO_LAVORAZIONE", RowDB.TIPO_LAVORAZIONE, "", 4, "Lavorazione" & vbCrLf & "Tipo di lavorazione da eseguire (non indicare per gli assemblaggi)", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_CODART", RowDB.Art, "", 18, "Codice Articolo" & vbCrLf & "Articolo da produrre", , , , , , )
                ' The article description is passed with "MA_ANAG" and True.
                ' ComponiFromJoinPianiProduzione_Righe links that table on MM_CODART = MA_COD.
                TrattaDettagliCampi(TIPO, ListFields_Details, "MA_DESCRI", RowDB.Art_Desc, "", 30, "Articolo" & vbCrLf & "Articolo da produrre", "MA_ANAG", , True, , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_VAR", RowDB.Var, "", 4, "Var.Origine" & vbCrLf & "Fase o Variante di origine per eseguire questa lavorazione", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_QTA", RowDB.QtaPP.Qta, GBL_DEFAULTQTA, 9, "Quantità" & vbCrLf & "Quantità da assemblare o da lavorare", , , , , , )
                ' Each quantity is followed by a _TC companion column with length 32000 and
                ' caption "?".
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_QTA_TC", RowDB.QtaPP.Qta_TC, "", 32000, "?", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_UNMIS", RowDB.QtaPP.UnMis, "", 3, "U.M." & vbCrLf & "Unità di misura della quantità da assemblare o da lavorare", , , , , , )
                If TIPO = DBClass.TipoTrattaCampi.LoadGridWpf_AddColumn Then
                    ' In the grid, AddQty_TC ties the quantity and its _TC column to the article
                    ' in MM_CODART. Of the other pairs, only the scrapped QC quantity gets this
                    ' call; the in-progress, order-total and QC-OK pairs do not.
                    CurrentWPF_ListView.AddQty_TC("MM_CODART", "MM_QTA", "MM_QTA_TC", False)
                End If
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_RIFORD", RowDB.RifOrd, 0, 11, "ID Ordine" & vbCrLf & "Riferimento interno all'ordine di lavorazione", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_PRIORITA", RowDB.Priorita, "", 5, "Priorità" & vbCrLf & "Indicare un valore o una sigla che identifica la priorità di esecuzione della lavorazione", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_DALRIVIK", RowDB.DALRIVIK, "", 5, "DALRIVIK" & vbCrLf & "Centro di costo incaricato della produzione", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_TERZISTA", RowDB.Terzista, "", 5, "Terzista" & vbCrLf & "Lavorante incaricato della produzione", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_DATA_PIANIFICAZIONE", RowDB.Data_Pianificazione, Now.Date, 10, "Data Pianificazione" & vbCrLf & "Data in cui è stata pianificata la produzione" & vbCrLf & "Definisce anche la data massima in cui eseguire la lavorazione per non incorrere in ritardi di consegna", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_DATA_PRODUZIONE", RowDB.Data_Produzione, Now.Date, 10, "Data Produzione" & vbCrLf & "Data in cui è prevista o è stata eseguita la lavorazione", , , , , , )
                ' The flag fields take False as default and pass no length.
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_ORDINE_TERZISTA", RowDB.OrdineTerzista, False, , "Inviato Ordine di Lavorazione" & vbCrLf & "Indica che è stata definita la lavorazione attraverso un Ordine di produzione", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_DDT_TERZISTA", RowDB.DDTTerzista, False, , "Inviata Merce" & vbCrLf & "Indica che la merce è stata inviata al lavorante esterno", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_ESEGUITO", RowDB.Eseguito, False, , "Eseguito" & vbCrLf & "Indica che la lavorazione è stata eseguita", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_AGGIORNARE_QTAPRONTA_SUORDINE", RowDB.AggiornareQtaPronta, False, , "Aggiornare stato su Ordine" & vbCrLf & "Indica che al termine della lavorazione deve essere aggiornata la quantità pronta sull'ordine", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_RIFMOVMAG", RowDB.RifMovMag, 0, 11, "ID Mov.Mag." & vbCrLf & "Riferimento interno al movimento di magazzino con carichi e scarichi della lavorazione", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_ARTICOLI_ACCESSORI", RowDB.ComponentiAccessori, "", 32000, "Articoli Accessori" & vbCrLf & "Elenco degli articoli accessori al prodotto venduto o prodotto" & vbCrLf & "Sulle vendite/acquisti gli accessori non vengono caricati/scaricati dal magazzino," & vbCrLf & "se si desidera movimentare il magazzino inserire gli accessori su un'altra riga, come se si trattasse di articolo autonomo." & vbCrLf & "In produzione invece gli accessori vengono scalati dal magazzino come fossero componenti facente parte la distinta base", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_NOTE", RowDB.Note, "", 32000, "Note" & vbCrLf & "Note di produzione", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_OPERATORE", RowDB.OperatoreAddettoProduzione, "", 2, "Responsabile di Produzione" & vbCrLf & "Sigla dell'Operatore Addetto alla Produzione", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_COD_PART_PROGRAM", RowDB.PartProgram, "", 50, "PartProgram" & vbCrLf & "Programma per la lavorazione caricato su CNC", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_AGGQTAPRO_QTAGIAINLAV", RowDB.QtaPP_GiaInLavorazione.Qta, 0, 9, "Quantità In Lavorazione" & vbCrLf & "Quantità già pronta o in lavorazione al momento dell'acquisizione dell'Ordine" & vbCrLf & "oppure quantità già trattata in Lavorazioni Parziali precedenti", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_AGGQTAPRO_QTAGIAINLAV_TC", RowDB.QtaPP_GiaInLavorazione.Qta_TC, "", 32000, "?", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_AGGQTAPRO_QTATOTORD", RowDB.QtaPP_TotaleOrdine.Qta, 0, 9, "Quantità in Ordine" & vbCrLf & "Quantità totale indicata sulla riga dell'ordine trattata" & vbCrLf & "Serve per identificare la riga ordine trattata nel caso di più righe con lo stesso articolo", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_AGGQTAPRO_QTATOTORD_TC", RowDB.QtaPP_TotaleOrdine.Qta_TC, "", 32000, "?", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_LOTTO1_ORDCLI", RowDB.LottoOrdine, "", 30, "Lotto Ordine" & vbCrLf & "Lotto indicato sulla riga dell'ordine trattata" & vbCrLf & "Serve per identificare la riga ordine trattata nel caso di più righe con lo stesso articolo", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_DATAPCONS_ORDCLI", RowDB.DataConsegnaOrdine, #1/1/2000#, 10, "Data Prevista Consegna" & vbCrLf & "Data Prevista Consegna della riga ordine trattata" & vbCrLf & "Serve per identificare la riga ordine trattata nel caso di più righe con lo stesso articolo", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_CQ_DATAVERIFICA", RowDB.CQ_DATAVERIFICA, #1/1/2000#, 10, "CQ Data Verifica" & vbCrLf & "Data in cui è stato eseguito il controllo qualità", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_CQ_QTAOK", RowDB.CQ_QtaOK.Qta, 0, 9, "CQ Quantità OK" & vbCrLf & "Quantità conforme riscontrata dal controllo qualità", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_CQ_QTAOK_TC", RowDB.CQ_QtaOK.Qta_TC, "", 32000, "?", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_CQ_QTASCARTATA", RowDB.CQ_QtaScartata.Qta, 0, 9, "CQ Quantità Scartata" & vbCrLf & "Quantità NON conforme riscontrata dal controllo qualità e scartata", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_CQ_QTASCARTATA_TC", RowDB.CQ_QtaScartata.Qta_TC, "", 32000, "?", , , , , , )
                If TIPO = DBClass.TipoTrattaCampi.LoadGridWpf_AddColumn Then
                    CurrentWPF_ListView.AddQty_TC("MM_CODART", "MM_CQ_QTASCARTATA", "MM_CQ_QTASCARTATA_TC", False)
                End If
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_CQ_DESCRI", RowDB.CQ_Descri, "", 50, "CQ Descrizione" & vbCrLf & "Descrizione del processo di controllo qualità", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_CQ_NOTE", RowDB.CQ_Note, "", 32000, "CQ Note" & vbCrLf & "Note segnalate dal controllo qualità", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_CQ_CONTROLLORE", RowDB.CQ_Controllore, "", 20, "CQ Controllore" & vbCrLf & "Addetto o Responsabile del controllo qualità", , , , , , )
                TrattaDettagliCampi(TIPO, ListFields_Details, "MM_CQ_TIPODIFETTO", RowDB.CQ_TipoNC, "", 2, "CQ Difetto" & vbCrLf & "Difetto riscontrato durante il controllo qualità", , , , , , )

                ' The row goes back to the caller through the ByRef parameter, so a newly created
                ' row reaches it as well.
                CurrentObject = RowDB
        End Select
    End Sub
#End Region


#Region "Codice Autogenerato EsportaXml_SetRelation PianiProduzione_Riga"
    ''' <summary>
    ''' Links the header and the rows in the exported DataSet through TM_NUMERO on the header and MM_NUMERO on the rows.
    ''' </summary>
    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As DataSet)
        EsportaXML_SetRelation_TabDetail(DS, Table_Details_Righe, "MM_NUMERO", "TM_NUMERO")
    End Sub
#End Region

#Region "Codice Autogenerato Load PianiProduzione_Righe"
    ''' <summary>
    ''' NumInp = 0 leaves W_Numero as it is. EleCampi lists the columns to select, and "*" takes
    ''' them all.
    ''' </summary>
    Public Sub LoadPianiProduzione_Righe(Optional ByVal NumInp As Long = 0, _
                                      Optional ByVal EleCampi As String = "*")
        If NumInp <> 0 Then W_Numero = NumInp

        Dim SQLSTR As String = ""
        ' With no WhereClause, the query reads SELECT <EleCampi> FROM <rows joined to header and,
        ' if needed, MA_ANAG> WHERE MM_NUMERO = <CSQL(Numero)> ORDER BY MM_PROGR. The ordering
        ' keeps rows in their progressive sequence.
        SQLSTR = SQLSTR & "SELECT " & EleCampi & " " & ComponiFromJoinPianiProduzione_Righe(True, False) & " " & WherePianiProduzione_Righe() & " ORDER BY MM_PROGR"
        ' The rows fill PianiProduzione_Righe, and PianiProduzione_Riga_Current is passed along;
        ' the same pair is what SavePianiProduzione_Righe writes back.
        Call ReadTableDetails(SQLSTR, PianiProduzione_Righe, PianiProduzione_Riga_Current, Table_Details_Righe)
    End Sub
    ''' <summary>
    ''' Shared by load, delete and save, so all three act on the same set of rows.
    ''' </summary>
    Private Function WherePianiProduzione_Righe() As String
        ' A non-empty WhereClause replaces the plan-number filter outright rather than being
        ' combined with it. It then also decides which rows delete and save touch.
        If WhereClause = "" Then
            Return "WHERE MM_NUMERO = " & CSQL(Numero)
        Else
            Return WhereClause
        End If
    End Function

    Public Function ComponiFromJoinPianiProduzione_Righe(Optional ByVal IsDetails As Boolean = False, _
                                                         Optional ByVal ForceJoin As Boolean = False) As String
        Dim StrFromJoin As String = Table_Details_Righe
        ' The header join is added only when IsDetails is True, matching MM_NUMERO to TM_NUMERO;
        ' the load passes True. Without it, the FROM starts from the rows table alone.
        If IsDetails Then StrFromJoin = DBCreaJoin(StrFromJoin, Table, Table_Details_Righe & ".MM_NUMERO = " & Table & ".TM_NUMERO")
        ' Whether MA_ANAG is joined is left to ComponiFromJoin_TestLinkTable_Details, and
        ' ForceJoin is passed through to it.
        StrFromJoin = ComponiFromJoin_TestLinkTable_Details(Table_Details_Righe, StrFromJoin, "MA_ANAG", Table_Details_Righe & ".MM_CODART = MA_ANAG.MA_COD", ForceJoin)
        Return "FROM " & StrFromJoin
    End Function

    ''' <summary>
    ''' Uses the same WHERE as loading, so setting NumInp or WhereClause first changes which rows
    ''' are removed. It returns whatever DeleteRecordsDetails returns.
    ''' </summary>
    Private Function DeletePianiProduzione_Righe(Optional ByVal NumInp As Long = 0) As Integer
        If NumInp <> 0 Then W_Numero = NumInp
        Return DeleteRecordsDetails(Table_Details_Righe, WherePianiProduzione_Righe, "Dettagli non eliminati")
    End Function

    ''' <summary>
    ''' Writes the collection back, keyed by plan number and progressive number, within the same
    ''' WHERE used for loading.
    ''' </summary>
    Public Function SavePianiProduzione_Righe(Optional ByVal NumInp As Long = 0) As Integer
        If NumInp <> 0 Then W_Numero = NumInp
        Dim W_Where As String = WherePianiProduzione_Righe()
        Dim W_ListFieldsKey As New Collection
        ' Cls_ListFields is used without New, so it is a value type. Each Add therefore stores its
        ' own copy, and reusing WRK_Fld for MM_PROGR does not change the MM_NUMERO entry.
        Dim WRK_Fld As Cls_ListFields
        WRK_Fld.FieldName = "MM_NUMERO"
        WRK_Fld.FieldObject = Numero
        W_ListFieldsKey.Add(WRK_Fld)
        WRK_Fld.FieldName = "MM_PROGR"
        ' MM_PROGR is keyed with the literal text "*PROGR*" rather than a row value;
        ' WriteRecordsDetails decides how it is handled.
        WRK_Fld.FieldObject = "*PROGR*"
        W_ListFieldsKey.Add(WRK_Fld)

        ' Returns the result of WriteRecordsDetails.
        Return WriteRecordsDetails(PianiProduzione_Righe, PianiProduzione_Riga_Current, W_ListFieldsKey, Table_Details_Righe, W_Where)
    End Function
#End Region

    Public Sub CaricaDettagliPianoProduzione_Riga()
        Try

        Catch ex As Exception
            Dim errDesc As String = ""
            Return
        End Try
        Return
    End Sub

    ''' <summary>
    ''' Prints with a one-off form without changing the stored one. For example, with sModuloStampa
    ''' = "A", Stampa("B") prints with "B" and leaves "A" set afterwards, while Stampa() prints with
    ''' "A".
    ''' </summary>
    Public Overloads Sub Stampa(Optional ByVal TipoStampa As String = "")
        Dim sTipoStampa As String = sModuloStampa
        If TipoStampa <> "" Then sModuloStampa = TipoStampa
        MyBase.Print(sModuloStampa, Table_Details_Righe, PianiProduzione_Righe)
        ' Restores the form saved before the print, whether or not TipoStampa overrode it.
        sModuloStampa = sTipoStampa
    End Sub


End Class
