' Moves an order between its editing window and an OrdineClienti object, in the direction set by
' the GlobalIOMode argument. Loading (ObjToUC) rebuilds the object from KeyID, applies the
' defaults for a new document, and fills every control through Global.BindControl. Saving
' (UCToObj) asks for confirmation, reads the same controls back into the object, then calls Salva
' and reports row errors on the list view. The row count stored while loading is compared when
' saving, so a load must come before any save. In both directions, unless the write step is
' skipped, the current object is passed to the menu bar at the end.
Imports System.Windows
Imports System.Windows.Forms
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi

Partial Public Class CustomerOrderWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Returns True when the transfer, and in save mode the write, succeeded. It returns False when
    ''' the user declines the save, when SaltaScritturaRecord is set, or when Salva reports errors,
    ''' so callers cannot tell these cases apart from the result alone.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As [Global].GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True, Optional ByVal SaltaScritturaRecord As Boolean = False) As Boolean

        If Direction = [Global].GlobalIOMode.ObjToUC Then

            ' Each load builds a new OrdineClienti instance from KeyID, so any unsaved state held
            ' by the previous ClsObj is dropped; the row list view is handed in so the object can
            ' fill it.
            ClsObj = New OrdineClienti(Me.KeyID, True, Nothing, Nothing, Nothing, UC_ListWiewRighe)
            ' The row count is kept as the baseline the save branch compares against; the save
            ' branch never updates it, so it stays at the count from the last load.
            Me.AssociaControlli_Read_NRighe = ClsObj.OrdiniCliente_Righe.Count()

            ' KeyID 0 marks a new document, and only then are these defaults applied; an existing
            ' order keeps its stored type and causale.
            If Me.KeyID = 0 Then
                ' When AttiviPassivi is "P", the new document starts as a supplier order with the
                ' purchase causale instead of the object's own defaults.
                If AttiviPassivi = "P" Then
                    'Ordine Fornitore
                    ClsObj.TipoDocumento = Gea.GetGBL_TIPOORDINE_ORDFOR
                    ClsObj.Causale = Gea.GetGBL_CAUSALI_ACQUISTO
                End If
            End If

            If Me.KeyID = 0 Then
                ' A profile bound to a single customer code uses that code for both the billing
                ' and shipping customer, and calls the change methods after each assignment so
                ' both sides are set up from the same code.
                If Gea.Profili_GestisciSoloClienteDiRiferimento <> "" Then
                    Dim cf As String = Gea.Profili_GestisciSoloClienteDiRiferimento
                    Me.ClsObj.CliForFat = cf
                    Me.ClsObj.CambioCliForFat(cf)
                    Me.ClsObj.CliForDest = cf
                    Me.ClsObj.CambioCliForDest(cf)
                End If

                If Gea.Profili_ProgettoDiRiferimento <> "" Then
                    ' Only a single project code (no ';') is forced and locks the project combo; a
                    ' list such as "A;B" leaves the project unset and the combo enabled for the
                    ' user to choose.
                    If InStr(Gea.Profili_ProgettoDiRiferimento, ";") = 0 Then
                        ClsObj.Progetto = Gea.Profili_ProgettoDiRiferimento
                        UC_Documenti_DatiFatt1.Combo_Progetto.IsEnabled = False
                    End If
                End If

            End If

            '!!!!NOTA BENE: NON ha senso ereditare le condizioni legate ai gruppi in AssociaControlli PERCHE' DIVERSE PER OGNI ORDINE

        End If

        If Direction = [Global].GlobalIOMode.UCToObj Then
            ' In insert mode KeyID is reset to 0 before the fields are read back, the same value
            ' the load branch treats as a new document.
            If IsInsert = True Then
                KeyID = 0
            End If
            If ChiediConferma = True Then
                Dim Msg As String = ""
                ' The flag is tested with a bitwise And whose nonzero result counts as True, so
                ' the warning block runs only when the size-colour parent-code option bit is set
                ' and the document is a plain order.
                If (Gea.GBL_TAGLIECOLORI And Gea.GBL_TAGLIECOLORI_COD1044) Then
                    'Cod. Padre Art. Taglia-colore
                    If ClsObj.TipoDocumento = Gea.GBL_TIPOORDINE_ORDINE Then
                        ' A True result from the conversion check adds the multi-line warning
                        ' about parent codes ahead of the closing question; otherwise only the
                        ' question is shown.
                        If ClsObj.ConvertiTC_Cod1044(True) Then
                            Msg += [Global].Traduci("Attenzione !!") & " " & [Global].Traduci("Sul documento sono presenti Codici Padre anzichè Codici Figli Composti (10+4+4).") & vbCrLf
                            Msg += [Global].Traduci("La configurazione del software prevede che a magaazzino vengano archiviati solo Codici Composti.") & vbCrLf
                            Msg += [Global].Traduci("Si consiglia di salvare solo dopo avere eseguito il comando che converte tali codici disponibile nel menu 'Funzioni'.") & vbCrLf
                            Msg += [Global].Traduci("In caso contrario potrebbero essere compromessi i calcoli su fabbisogno, impegnato, disponibilità e stato d'avanzamento della Produzione.") & vbCrLf
                            Msg += [Global].Traduci("Per mantenare la gestione su griglia al fine di riportarlo sui DDT e Fatture si consiglia di attivare la doppia gestione degli ordini Attivi / Commerciali (OC+OR).") & vbCrLf
                        End If
                    End If
                End If
                Msg += [Global].Traduci("Si vuole salvare la registrazione ?")
                ' The dialog defaults to the second button (No). Any answer other than Yes returns
                ' False before a single control is read, so the object stays unchanged.
                If GlobalF35.Wpf_MessageBox(Msg, Title, MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxDefaultButton.Button2) = Forms.DialogResult.Yes Then
                Else
                    Return False
                End If
            End If
        End If

        ' From here on, each BindControl call serves both directions: it either writes the object
        ' field into the control or reads the control back into the field, as Direction says. The
        ' numeric argument differs per field and is left out for some dates and amounts.
        [Global].BindControl(Direction, ClsObj.Num_Es.Serie, UC_NumDoc.TxtSerie, 1, "", "TO_TIPO_ES")
        [Global].BindControl(Direction, ClsObj.Num_Es.Numero, UC_NumDoc.TxtNumero, 0, "", "TO_NUMERO_ES")
        [Global].BindControl(Direction, ClsObj.Num_Es.Ext, UC_NumDoc.TxtExt, 50, "", "TO_TIPOEXT_ES")
        [Global].BindControl(Direction, ClsObj.Num_Es.Data, UC_NumDoc.DateDataDoc, , "", "TO_DATAORD")

        ' Uses And, not AndAlso, so Numero is read in both directions; the tooltip is set only
        ' while loading an order whose number is still 0.
        If Direction = [Global].GlobalIOMode.ObjToUC And ClsObj.Num_Es.Numero = 0 Then
            UC_NumDoc.TxtNumero.ToolTip = [Global].Traduci("Lasciando '0' il numero progressivo sarà assegnato in automatico al momento della stampa del documento (Consigliato)")
        End If

        [Global].BindControl(Direction, ClsObj.TipoDocumento, Me.ComboTipoOrdine, 2, , "TO_TIPO")
        [Global].BindControl(Direction, ClsObj.Causale, Me.ComboCausale, 2, , "TO_CAUSALE")
        [Global].BindControl(Direction, ClsObj.Stato, Me.ComboStato, 20, , "TO_STATO")
        [Global].BindControl(Direction, ClsObj.CliForFat, Me.UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod, 5, , "TO_CLIFAT")
        [Global].BindControl(Direction, ClsObj.CliForDest, Me.UC_Documenti_CliFor1.LinkTableCliForDest.TxtCod, 5, , "TO_CLISPED")
        [Global].BindControl(Direction, ClsObj.Magaz, Me.LinkTable_Magaz, , , "TO_MAGAZ")
        [Global].BindControl(Direction, ClsObj.DatiAnagSped.RagSoc, Me.UC_Documenti_CliFor1.UC_DatiAnag1.TxtRagSoc, 30, , "TO_RAGSOC")
        [Global].BindControl(Direction, ClsObj.DatiAnagSped.RagSoc2, Me.UC_Documenti_CliFor1.UC_DatiAnag1.TxtRagSoc2, 30, , "TO_RAGSOC2")
        [Global].BindControl(Direction, ClsObj.DatiAnagSped.Indi, Me.UC_Documenti_CliFor1.UC_DatiAnag1.TxtIndi, 30, , "TO_INDI")
        [Global].BindControl(Direction, ClsObj.DatiAnagSped.Indi2, Me.UC_Documenti_CliFor1.UC_DatiAnag1.TxtIndi2, 30, , "TO_INDI2")
        [Global].BindControl(Direction, ClsObj.DatiAnagSped.Zip, Me.UC_Documenti_CliFor1.UC_DatiAnag1.TxtCAP, 10, , "TO_ZIP")
        [Global].BindControl(Direction, ClsObj.DatiAnagSped.Com, Me.UC_Documenti_CliFor1.UC_DatiAnag1.TxtCom, 30, , "TO_COM")
        [Global].BindControl(Direction, ClsObj.DatiAnagSped.Prov, Me.UC_Documenti_CliFor1.UC_DatiAnag1.TxtProv, 2, , "TO_PROV")
        [Global].BindControl(Direction, ClsObj.DatiAnagSped.Naz, Me.UC_Documenti_CliFor1.UC_DatiAnag1.ComboNaz, 30, , "TO_NAZ")
        [Global].BindControl(Direction, ClsObj.CodSedeOp, Me.UC_Documenti_CliFor1.TextCodSedeOp, 3, , "TO_CODSEDEOP")
        [Global].BindControl(Direction, ClsObj.NomeFileCliFor, Me.SuperTextNomeFileCliFor, 90, , "TO_NOMEFILE_CLIFOR")
        [Global].BindControl(Direction, ClsObj.VsRif, Me.TxtVsRif, 50, , "TO_VSRIF")
        [Global].BindControl(Direction, ClsObj.Note, Me.TxtNote, , , "TO_NOTE")
        [Global].BindControl(Direction, ClsObj.NoteDoc, Me.TxtNoteDoc, , , "TO_NOTEDOC")
        [Global].BindControl(Direction, ClsObj.StNoteTesta, Me.CheckBoxStNoteTesta, , , "TO_NOTEDOC")
        [Global].BindControl(Direction, ClsObj.StNoteCoda, Me.CheckBoxStNoteCoda, , , "TO_NOTEDOC")
        [Global].BindControl(Direction, ClsObj.NonStampareNoteRighe, Me.CheckBoxNonStampareNoteRighe, , , "TO_NOTEDOC")
        [Global].BindControl(Direction, ClsObj.AnticipoPagato, Me.UC_Documenti_DatiFatt1.TxtAnticipoPagato, , , "TO_PAGATO")
        [Global].BindControl(Direction, ClsObj.Pagam, Me.UC_Documenti_DatiFatt1.Combo_Pagam, 3, , "TO_PAGAM")
        [Global].BindControl(Direction, ClsObj.PagamConv, Me.UC_Documenti_DatiFatt1.TxtPagamConv, 250, , "TO_PAGAMCONV")
        [Global].BindControl(Direction, ClsObj.BancaAppoggio.Banca, Me.UC_Documenti_DatiFatt1.TxtBancaAppoggio, 70, , "TO_BANCAAPP")
        [Global].BindControl(Direction, ClsObj.Valuta, Me.UC_Documenti_DatiFatt1.Combo_Divisa, 4, , "TO_VALUTA")
        [Global].BindControl(Direction, ClsObj.Iva.Esenz, Me.UC_Documenti_DatiFatt1.Combo_Esenz, 3, , "TO_ESENZ")
        [Global].BindControl(Direction, ClsObj.Iva.PercIVA, Me.UC_Documenti_DatiFatt1.TxtPercIVA, , , "TO_PERCIVA")
        [Global].BindControl(Direction, ClsObj.Progetto, Me.UC_Documenti_DatiFatt1.Combo_Progetto, 10, , "TO_PROGETTO")
        [Global].BindControl(Direction, ClsObj.Lingua, Me.UC_Documenti_DatiFatt1.SuperRadioButton_Lingua, , , "TO_LINGUA")
        [Global].BindControl(Direction, ClsObj.RAGGRBOLLE, Me.UC_Documenti_DatiFatt1.SuperRadioButton_RaggrBolle, , , "TO_RAGGRBOLLE")
        [Global].BindControl(Direction, ClsObj.Agente, Me.UC_Documenti_DatiFatt1.Combo_Agente, 5, , "TO_AGENTE")
        [Global].BindControl(Direction, ClsObj.SubAgente, Me.UC_Documenti_DatiFatt1.Combo_SubAgente, 5, , "TO_SUBAGENTE")
        [Global].BindControl(Direction, ClsObj.SEGNALATORE, Me.UC_Documenti_DatiFatt1.Combo_Segnalatore, 5, , "TO_SEGNALATORE")
        [Global].BindControl(Direction, ClsObj.ScontoAgg, Me.UC_Documenti_DatiFatt1.TxtScontoAgg, , , "TO_SCONTOAGG")
        [Global].BindControl(Direction, ClsObj.SpTrasp, Me.UC_Documenti_DatiFatt1.TxtSpTrasp, , , "TO_SPTRASP")
        [Global].BindControl(Direction, ClsObj.SpImb, Me.UC_Documenti_DatiFatt1.TxtSpImb, , , "TO_SPIMB")
        [Global].BindControl(Direction, ClsObj.SpMontaggio, Me.UC_Documenti_DatiFatt1.TxtSpMontaggio, , , "TO_SPMONTAGGIO")
        [Global].BindControl(Direction, ClsObj.SpIncasso, Me.UC_Documenti_DatiFatt1.TxtSpIncasso, , , "TO_SPINCASSO")
        [Global].BindControl(Direction, ClsObj.Mezzo, Me.UC_Documenti_DatiSped1.SuperRadioButton_TrasportoACura, , , "TO_MEZZO")
        [Global].BindControl(Direction, ClsObj.Vettore, Me.UC_Documenti_DatiSped1.Combo_Vettore, 5, , "TO_VETTORE")
        [Global].BindControl(Direction, ClsObj.Porto, Me.UC_Documenti_DatiSped1.ComboPorto, 20, , "TO_PORTO")
        [Global].BindControl(Direction, ClsObj.Resa, Me.UC_Documenti_DatiSped1.ComboResa, 20, , "TO_RESA")
        [Global].BindControl(Direction, ClsObj.Via, Me.UC_Documenti_DatiSped1.TxtVia, 30, , "TO_VIA")
        [Global].BindControl(Direction, ClsObj.DataCons, Me.UC_Documenti_DatiSped1.DateTimePicker_DatiSped, , , "TO_DATACONS")
        [Global].BindControl(Direction, ClsObj.DataRCons, Me.UC_DataRCons, , , "TO_DATARCONS")
        [Global].BindControl(Direction, ClsObj.DataEvasione, Me.UC_DataEvasione, , , "TO_DATA_EVASIONE")
        ' These public-administration bindings pass a descriptive text in the last argument, where
        ' the other bindings pass a column-style code.
        [Global].BindControl(Direction, ClsObj.FPA_OrdAcq_Num, Me.TextPA_ORDACQ_NUM, 20, , "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbCrLf &
                           "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        [Global].BindControl(Direction, ClsObj.FPA_OrdAcq_Data, Me.TextPA_ORDACQ_DATA, 10, , "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbCrLf &
                           "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        [Global].BindControl(Direction, ClsObj.FPA_NumItem, Me.TextPA_NUMITEM, 20, , "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbCrLf &
                           "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        [Global].BindControl(Direction, ClsObj.FPA_CodiceCommessaConvenzione, Me.TextPA_COD_COMMESSA_CONVENZIONE, 100, , "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbCrLf &
                           "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        [Global].BindControl(Direction, ClsObj.FPA_CodiceCUP, Me.TextPA_CUP, 15, , "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbCrLf &
                           "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        [Global].BindControl(Direction, ClsObj.FPA_CodiceCIG, Me.TextPA_CIG, 15, , "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbCrLf &
                           "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        [Global].BindControl(Direction, ClsObj.FPA_CodiceContratto, Me.TextPA_Contratto, 20, , "Codici e informazioni di riferimento su operazioni di vendita verso la Pubblica Amministrazione" & vbCrLf &
                           "Se utilizzata come Endpoint ID NSO, la cella 'Commessa/Convenzione' deve contenere il simbolo '#' in testa e in coda")
        [Global].BindControl(Direction, ClsObj.Jolly.J1, Me.UC_Documenti_Jolly1.TxtANJolly1, 50, , "TO_AN_JOLLY1")
        [Global].BindControl(Direction, ClsObj.Jolly.J2, Me.UC_Documenti_Jolly1.TxtANJolly2, 50, , "TO_AN_JOLLY2")
        [Global].BindControl(Direction, ClsObj.Jolly.J3, Me.UC_Documenti_Jolly1.TxtANJolly3, 50, , "TO_AN_JOLLY3")
        [Global].BindControl(Direction, ClsObj.Jolly.J4, Me.UC_Documenti_Jolly1.TxtANJolly4, 50, , "TO_AN_JOLLY4")
        [Global].BindControl(Direction, ClsObj.Jolly.J5, Me.UC_Documenti_Jolly1.TxtANJolly5, 50, , "TO_AN_JOLLY5")
        [Global].BindControl(Direction, ClsObj.Jolly.J6, Me.UC_Documenti_Jolly1.TxtANJolly6, 50, , "TO_AN_JOLLY6")
        [Global].BindControl(Direction, ClsObj.Jolly.J7, Me.UC_Documenti_Jolly1.TxtANJolly7, 50, , "TO_AN_JOLLY7")
        [Global].BindControl(Direction, ClsObj.Jolly.J8, Me.UC_Documenti_Jolly1.TxtANJolly8, 50, , "TO_AN_JOLLY8")
        [Global].BindControl(Direction, ClsObj.Jolly.J9, Me.UC_Documenti_Jolly1.TxtANJolly9, 50, , "TO_AN_JOLLY9")
        [Global].BindControl(Direction, ClsObj.Jolly.J10, Me.UC_Documenti_Jolly1.TxtANJolly10, 50, , "TO_AN_JOLLY10")

        [Global].BindControl(Direction, ClsObj.ModuloStampaAlternativa, Me.ComboModuloStampa, 20, , "TO_MODULO_STAMPA")

        ' The plate and km fields pass empty strings in both trailing arguments, unlike the
        ' document fields above.
        [Global].BindControl(Direction, ClsObj.CLERK_TARGA, Me.TxtTarga, 15, "", "")
        [Global].BindControl(Direction, ClsObj.CLERK_KM, Me.TxtKM, , "", "")

        ' Fulfilment flag, operator and last-change date are only shown: they are never read back,
        ' so edits to these controls never reach the object.
        If Direction = [Global].GlobalIOMode.ObjToUC Then
            [Global].BindControl(Direction, ClsObj.Evaso, Me.CheckBoxEvaso, , "", "")
            [Global].BindControl(Direction, ClsObj.Operatore, Me.TxtOperatore, , "", "")
            [Global].BindControl(Direction, ClsObj.DataUltMod, Me.DateTimeDataUltMod, , "", "")
        End If

        ' The skip happens after all bindings, so in save mode the object already holds the
        ' control values but Salva is not called, and the menu bar is not updated either.
        If SaltaScritturaRecord = True Then
            Return False
        End If

        If Direction = [Global].GlobalIOMode.UCToObj Then

            ' The last argument to Salva starts as the flag for access to the row list view. It is
            ' forced True when the row count differs from the load baseline (for example 5 rows
            ' loaded, 6 now) or when the global always-rewrite-rows setting is on.
            Dim Prima_DBStatus = ClsObj.LoadListView_RowManagement_Accesso_Avvenuto
            If AssociaControlli_Read_NRighe <> ClsObj.OrdiniCliente_Righe.Count() Then Prima_DBStatus = True
            If Gea.GBL_DB_RISCRIVISEMPRERIGHEDOC = True Then Prima_DBStatus = True
            ' The skip-validation choice comes from the menu bar, and the code text is converted
            ' to a String with "" as the fallback for an empty or invalid value.
            Dim Ris As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , [Global].Conv(TxtCod.Text, VariantType.String, ""), Prima_DBStatus)
            ' A positive result from Salva means validation or write errors: the messages are
            ' shown, the offending rows are highlighted in the list view, and False is returned
            ' with the window still open on the data.
            If Ris > 0 Then
                ClsObj.WPF_VisuaErrore()
                UC_ListWiewRighe.Righe_Evidenzia(ClsObj.Salva_ValidaClasseDettagli_ErroriRiga)
                Return False
            Else
                ' The signature for the recipient is handled only after Salva returns zero or
                ' less, so a failed save never reaches it.
                ClsObj.Signature_LoadAndSave(Nothing, Nothing, FirmaDestinatario)
            End If

        End If

        ' ObjToUC replaces ClsObj on every load, so the menu bar must get the current instance
        ' each time, or its actions would act on an older object.
        UC_MenuBar.SetClsLink(ClsObj)

        Return True

    End Function

End Class
