' Moves a customer transport document between its business object (ClsObj) and this window's
' controls, in the direction given by the caller. On Read it builds ClsObj from KeyID and the row
' list, applies the profile's fixed customer and project to new documents, fills every control,
' and then sets the series, causale and read-only progress fields. On Write it asks for
' confirmation, copies the controls back into ClsObj in the same order, and calls Salva. Salva is
' told to rewrite the rows when their count has changed since the last Read. The row count kept in
' AssociaControlli_Read_NRighe at Read time links the two directions, so Write is expected to
' follow a Read on the same window.
Partial Public Class DdtDocumentWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Returns True after a Read, or after a Write whose Salva reports no errors. It returns False
    ''' when the user declines to save, when Salva returns a positive code, or when
    ''' SaltaScritturaRecord is set. In that last case the controls and ClsObj have already been
    ''' exchanged in the chosen direction, but nothing is saved and the menu bar is not linked.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As Global.ClsB_Base.Global.GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True, Optional ByVal SaltaScritturaRecord As Boolean = False) As Boolean
        ' Left at its default False, so each early Exit Function returns False.
        Dim RV As Boolean

        '   ******************************
        '   Carica dati dell'oggetto ClsObj
        '   ******************************
        If Direction = ClsB_Base.Global.GlobalIOMode.Read Then
            ' Every Read replaces ClsObj with a new instance loaded for KeyID, which drops any
            ' unsaved changes held by the previous object; the row list control is handed to it.
            ClsObj = New LormeTo.DDTClienti(KeyID, True, Nothing, Nothing, Nothing, UC_ListWiewRighe)
            ' Kept for the Write path, which compares it with the current row count to decide
            ' whether the rows must be rewritten.
            AssociaControlli_Read_NRighe = ClsObj.DDTCliente_Righe.Count
            '   .. gestisco cliente di riferimento
            If KeyID = 0 Then
                ' When the profile is tied to one customer, the same code becomes both the
                ' invoicing and the destination customer.
                If LormeTo.Gea.Profili_GestisciSoloClienteDiRiferimento <> "" Then
                    Dim CodCliente As String = LormeTo.Gea.Profili_GestisciSoloClienteDiRiferimento
                    ClsObj.CliForFat = CodCliente
                    ' Each code is assigned before its change method is called, and the invoicing
                    ' pair runs before the destination pair.
                    ClsObj.CambioCliForFat(CodCliente)
                    ClsObj.CliForDest = CodCliente
                    ClsObj.CambioCliForDest(CodCliente)
                End If
                '   .. gestisco progetto di riferimento
                If LormeTo.Gea.Profili_ProgettoDiRiferimento <> "" Then
                    ' InStr returns 0 when there is no ';', so only a single project is forced and
                    ' its combo locked; for example "P1" is set and locked, while "P1;P2" leaves
                    ' the project empty and editable.
                    If InStr(LormeTo.Gea.Profili_ProgettoDiRiferimento, ";") = 0 Then
                        ClsObj.Progetto = LormeTo.Gea.Profili_ProgettoDiRiferimento
                        UC_Documenti_DatiFatt1.Combo_Progetto.IsEnabled = False
                    End If
                End If
            End If
        End If

        If Direction = ClsB_Base.Global.GlobalIOMode.Write Then
            '   ***********************************
            '   [NUOVO DOCUMENTO] Genero un nuovo ID
            '   ***********************************
            If IsInsert Then
                ' Reset to 0, the same value the Read branch uses to mark a new document.
                KeyID = 0
            End If

            '   **************************
            '   Messaggio di Conferma Dati
            '   **************************
            If ChiediConferma Then
                ' Button2 (No) is the default answer. Declining exits before any control value is
                ' written into ClsObj.
                If ClsB_Base.GlobalF35.Wpf_MessageBox(ClsB_Base.Global.Traduci("Si vuole salvare la registrazione ?"), Title,
                                                System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
                Else
                    Exit Function
                End If
            End If
        End If


        '   ***************
        '   Dati Principali
        '   ***************
        ClsB_Base.Global.BindControl(Direction, ClsObj.Causale, ComboCausale, 2, , "TB_CAUSALE")
        '   .. numero documento
        ClsB_Base.Global.BindControl(Direction, ClsObj.Num_Es.Serie, UC_NumDoc.TxtSerie, 1, , "TB_TIPO_ES")
        ' Unlike the neighbouring calls, no numeric argument is passed here.
        ClsB_Base.Global.BindControl(Direction, ClsObj.Num_Es.Numero, UC_NumDoc.TxtNumero, , , "TB_NUMERO_ES")
        ClsB_Base.Global.BindControl(Direction, ClsObj.Num_Es.Ext, UC_NumDoc.TxtExt, 50, , "TB_TIPOEXT_ES")
        ClsB_Base.Global.BindControl(Direction, ClsObj.Num_Es.Data, UC_NumDoc.DateDataDoc, , , "TB_DATABOL_ES")
        ' The hint is shown only when the loaded number is 0.
        If Direction = ClsB_Base.Global.GlobalIOMode.Read And ClsObj.Num_Es.Numero = 0 Then
            UC_NumDoc.TxtNumero.ToolTip = ClsB_Base.Global.Traduci("Lasciando '0' il numero progressivo sarà assegnato in automatico al momento della stampa del documento (Consigliato)")
        End If
        '   .. destinatario
        ClsB_Base.Global.BindControl(Direction, ClsObj.CliForFat, UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod, 5, , "TB_CLIFAT")
        ' The destination code is bound separately from the invoicing code, so the two can differ
        ' after the profile default.
        ClsB_Base.Global.BindControl(Direction, ClsObj.CliForDest, UC_Documenti_CliFor1.LinkTableCliForDest.TxtCod, 5, , "TB_CLISPED")
        ClsB_Base.Global.BindControl(Direction, ClsObj.CodSedeOp, UC_Documenti_CliFor1.TextCodSedeOp, 3, , "TB_CODSEDEOP")
        '   .. dati spedizione
        ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnagSped.RagSoc, UC_Documenti_CliFor1.UC_DatiAnag1.TxtRagSoc, 30, , "TB_RAGSOC")
        ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnagSped.RagSoc2, UC_Documenti_CliFor1.UC_DatiAnag1.TxtRagSoc2, 30, , "TB_RAGSOC2")
        ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnagSped.Indi, UC_Documenti_CliFor1.UC_DatiAnag1.TxtIndi, 30, , "TB_INDI")
        ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnagSped.Indi2, UC_Documenti_CliFor1.UC_DatiAnag1.TxtIndi2, 30, , "TB_INDI2")
        ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnagSped.Zip, UC_Documenti_CliFor1.UC_DatiAnag1.TxtCAP, 10, , "TB_ZIP")
        ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnagSped.Com, UC_Documenti_CliFor1.UC_DatiAnag1.TxtCom, 30, , "TB_COM")
        ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnagSped.Prov, UC_Documenti_CliFor1.UC_DatiAnag1.TxtProv, 2, , "TB_PROV")
        ClsB_Base.Global.BindControl(Direction, ClsObj.DatiAnagSped.Naz, UC_Documenti_CliFor1.UC_DatiAnag1.ComboNaz, 30, , "TB_NAZ")
        '   .. rif. cliente        
        ClsB_Base.Global.BindControl(Direction, ClsObj.VsRif, TxtVsRif, 50, , "TB_VSRIF")
        '   . modulo stampa
        ClsB_Base.Global.BindControl(Direction, ClsObj.ModuloStampaAlternativa, ComboModuloStampa, 20, , "TB_MODULO_STAMPA")
        '   .. magazzino
        ClsB_Base.Global.BindControl(Direction, ClsObj.Magaz, LinkTable_Magaz, , , "TB_MAGAZ")
        '   .. dipendente
        ClsB_Base.Global.BindControl(Direction, ClsObj.Dipendente, ComboDipendente, , , "TB_DIPENDENTE")
        ClsB_Base.Global.BindControl(Direction, ClsObj.InizioTrasp, DateTimePicker_OraInizTrasp, , , "TB_INIZIOTRASP")
        ' The label here is plain text rather than a TB_ key, as it also is for the SSCC code
        ' below.
        ClsB_Base.Global.BindControl(Direction, ClsObj.DurataIntervento, TextDurata, , , "Durata Prevista del Trasporto/Intervento")

        '   **********
        '   Dati Fatt.
        '   **********
        '   .. anticipo pagato
        ClsB_Base.Global.BindControl(Direction, ClsObj.AnticipoPagato, UC_Documenti_DatiFatt1.TxtAnticipoPagato, , , "TB_PAGATO")
        '   .. modalita' di pagamento
        ClsB_Base.Global.BindControl(Direction, ClsObj.Pagam, UC_Documenti_DatiFatt1.Combo_Pagam, 3, , "TB_PAGAM")
        '   .. modalita' di pagamento formato convenzionale
        ClsB_Base.Global.BindControl(Direction, ClsObj.PagamConv, UC_Documenti_DatiFatt1.TxtPagamConv, 250, , "TB_PAGAMCONV")
        ' banca d'appoggio
        ClsB_Base.Global.BindControl(Direction, ClsObj.BancaAppoggio.Banca, UC_Documenti_DatiFatt1.TxtBancaAppoggio, 70, , "TB_BANCAAPP")
        '   .. valuta
        ClsB_Base.Global.BindControl(Direction, ClsObj.Valuta, UC_Documenti_DatiFatt1.Combo_Divisa, 4, , "TB_VALUTA")
        '   .. esenzione
        ClsB_Base.Global.BindControl(Direction, ClsObj.Iva.Esenz, UC_Documenti_DatiFatt1.Combo_Esenz, 3, , "TB_ESENZ")
        ' The VAT percentage is bound right after the exemption, with no numeric argument.
        ClsB_Base.Global.BindControl(Direction, ClsObj.Iva.PercIVA, UC_Documenti_DatiFatt1.TxtPercIVA, , , "TB_PERCIVA")
        '   .. progetto di riferimento
        ClsB_Base.Global.BindControl(Direction, ClsObj.Progetto, UC_Documenti_DatiFatt1.Combo_Progetto, 10, , "TB_PROGETTO")
        ClsB_Base.Global.BindControl(Direction, ClsObj.Lingua, UC_Documenti_DatiFatt1.SuperRadioButton_Lingua, , , "TB_LINGUA")
        '   .. raggruppamento bolle
        ClsB_Base.Global.BindControl(Direction, ClsObj.RAGGRBOLLE, UC_Documenti_DatiFatt1.SuperRadioButton_RaggrBolle, , , "TB_RAGGRBOLLE")
        ClsB_Base.Global.BindControl(Direction, ClsObj.Agente, UC_Documenti_DatiFatt1.Combo_Agente, 5, , "TB_AGENTE")
        ClsB_Base.Global.BindControl(Direction, ClsObj.SubAgente, UC_Documenti_DatiFatt1.Combo_SubAgente, 5, , "TB_SUBAGENTE")
        ClsB_Base.Global.BindControl(Direction, ClsObj.SEGNALATORE, UC_Documenti_DatiFatt1.Combo_Segnalatore, 5, , "TB_SEGNALATORE")
        '   .. sconto aggiuntivo
        ClsB_Base.Global.BindControl(Direction, ClsObj.ScontoAgg, UC_Documenti_DatiFatt1.TxtScontoAgg, , , "TB_SCONTOAGG")
        '   .. altre spese
        ClsB_Base.Global.BindControl(Direction, ClsObj.SpTrasp, UC_Documenti_DatiFatt1.TxtSpTrasp, , , "TB_SPTRASP")
        ClsB_Base.Global.BindControl(Direction, ClsObj.SpImb, UC_Documenti_DatiFatt1.TxtSpImb, , , "TB_SPIMB")
        ClsB_Base.Global.BindControl(Direction, ClsObj.SpMontaggio, UC_Documenti_DatiFatt1.TxtSpMontaggio, , , "TB_SPMONTAGGIO")
        ClsB_Base.Global.BindControl(Direction, ClsObj.SpIncasso, UC_Documenti_DatiFatt1.TxtSpIncasso, , , "TB_SPINCASSO")

        '   *************
        '   Dati Sped
        '   *************
        '   .. mezzo
        ClsB_Base.Global.BindControl(Direction, ClsObj.Mezzo, UC_Documenti_DatiSped1.SuperRadioButton_TrasportoACura, , , "TB_MEZZO")
        '   .. vettore
        ClsB_Base.Global.BindControl(Direction, ClsObj.Vettore, UC_Documenti_DatiSped1.Combo_Vettore, 5, , "TB_VETTORE")
        '   .. porto
        ClsB_Base.Global.BindControl(Direction, ClsObj.Porto, UC_Documenti_DatiSped1.ComboPorto, 20, , "TB_PORTO")
        '   .. resa
        ClsB_Base.Global.BindControl(Direction, ClsObj.Resa, UC_Documenti_DatiSped1.ComboResa, 20, , "TB_RESA")
        ' Bound before the "I" block below, which on Write overwrites ClsObj.Resa regardless of
        ' what the user chose in ComboResa.
        ClsB_Base.Global.BindControl(Direction, ClsObj.Via, UC_Documenti_DatiSped1.TxtVia, 30, , "TB_VIA")
        ClsB_Base.Global.BindControl(Direction, ClsObj.DataCons, UC_Documenti_DatiSped1.DateTimePicker_DatiSped, , , "TB_DATACONS")
        ClsB_Base.Global.BindControl(Direction, ClsObj.AspettoBeni, UC_Documenti_DatiSped1.TxtAspetto, , , "TB_ASPETTO")
        ClsB_Base.Global.BindControl(Direction, ClsObj.NColli, UC_Documenti_DatiSped1.TxtColli, , , "TB_NCOLLI")
        ClsB_Base.Global.BindControl(Direction, ClsObj.Peso, UC_Documenti_DatiSped1.TxtPeso, , , "TB_PESO")
        ' Free-text label again, no numeric argument.
        ClsB_Base.Global.BindControl(Direction, ClsObj.CodSSCC, UC_Documenti_DatiSped1.TxtCodSSCC, , , "Codice SSCC Trasporto Merce")
        ClsB_Base.Global.BindControl(Direction, ClsObj.PercConai, UC_Documenti_DatiSped1.TxtPercConai, , , "TB_PERCCONAI")

        '   *******************
        '   Informazioni Extra
        '   *******************
        '   . trasporto a cura del committente
        ClsB_Base.Global.BindControl(Direction, ClsObj.Trasp_Committente, TextTrasp_Committente, , , "TB_TRASP_COMMITTENTE")
        '   . caricatore
        ClsB_Base.Global.BindControl(Direction, ClsObj.Trasp_Caricatore, TextTrasp_Caricatore, , , "TB_TRASP_CARICATORE")
        '   . proprietario della merce
        ClsB_Base.Global.BindControl(Direction, ClsObj.Trasp_ProprMerce, TextTrasp_ProprietarioMerce, , , "TB_TRASP_PROPR_MERCE")
        '   . conducente
        ClsB_Base.Global.BindControl(Direction, ClsObj.Trasp_Conducente, TextTrasp_Conducente, , , "TB_TRASP_CONDUCENTE")
        '     compilatore
        ClsB_Base.Global.BindControl(Direction, ClsObj.Trasp_Compilatore, TextTrasp_Compilatore, , , "TB_TRASP_COMPILATORE")
        '     luogo, data formazione
        ClsB_Base.Global.BindControl(Direction, ClsObj.Trasp_LuogoData_Compilazione, TextTrasp_LuogoData_Compilazione, , , "TB_TRASP_LUOGODATA_COMPILAZIONE")

        '   ******
        '   Jolly
        '   ******
        ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J1, UC_Documenti_Jolly1.TxtANJolly1, 50, , "TB_AN_JOLLY1")
        ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J2, UC_Documenti_Jolly1.TxtANJolly2, 50, , "TB_AN_JOLLY2")
        ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J3, UC_Documenti_Jolly1.TxtANJolly3, 50, , "TB_AN_JOLLY3")
        ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J4, UC_Documenti_Jolly1.TxtANJolly4, 50, , "TB_AN_JOLLY4")
        ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J5, UC_Documenti_Jolly1.TxtANJolly5, 50, , "TB_AN_JOLLY5")
        ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J6, UC_Documenti_Jolly1.TxtANJolly6, 50, , "TB_AN_JOLLY6")
        ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J7, UC_Documenti_Jolly1.TxtANJolly7, 50, , "TB_AN_JOLLY7")
        ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J8, UC_Documenti_Jolly1.TxtANJolly8, 50, , "TB_AN_JOLLY8")
        ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J9, UC_Documenti_Jolly1.TxtANJolly9, 50, , "TB_AN_JOLLY9")
        ClsB_Base.Global.BindControl(Direction, ClsObj.Jolly.J10, UC_Documenti_Jolly1.TxtANJolly10, 50, , "TB_AN_JOLLY10")

        '   *************
        '   Dati Append.
        '   *************
        ClsB_Base.Global.BindControl(Direction, ClsObj.Note, TxtNote, , , "TB_NOTE")
        ClsB_Base.Global.BindControl(Direction, ClsObj.NoteDoc, TxtNoteDoc, , , "TB_NOTEDOC")
        ' The three print-option checkboxes reuse the notes label "TB_NOTEDOC".
        ClsB_Base.Global.BindControl(Direction, ClsObj.StNoteTesta, CheckBoxStNoteTesta, , , "TB_NOTEDOC")
        ClsB_Base.Global.BindControl(Direction, ClsObj.StNoteCoda, CheckBoxStNoteCoda, , , "TB_NOTEDOC")
        ClsB_Base.Global.BindControl(Direction, ClsObj.NonStampareNoteRighe, CheckBoxNonStampareNoteRighe, , , "TB_NOTEDOC")

        '   ***************
        '   Dati Avanzamento
        '   ***************
        If TIPO_FORM = "I" Then
            ' In the "I" form the DaFatturare checkbox is bound in both directions; elsewhere it
            ' is bound only on Read, further down.
            ClsB_Base.Global.BindControl(Direction, ClsObj.DaFatturare, CheckBoxDaFatturare, , , "")
            If Direction = ClsB_Base.Global.GlobalIOMode.Write Then
                ' This runs after InizioTrasp and DurataIntervento have been written back, so Resa
                ' becomes the start and end of the interval. For example, a start of 09:00 with 90
                ' minutes gives "09:00 - 10:30" (in ConvOS's format).
                ClsObj.Resa = ClsB_Base.Global.ConvOS(ClsObj.InizioTrasp) & " - " & ClsB_Base.Global.ConvOS(ClsObj.InizioTrasp.AddMinutes(ClsObj.DurataIntervento))
            End If
        End If

        ' These steps come after the main binding, so they can read the causale already placed in
        ' ComboCausale.
        If Direction = ClsB_Base.Global.GlobalIOMode.Read Then
            '   .. nuovo documento
            If IsInsert Then
                '   .. mantengo la serie predefinita 
                Dim CausaleMagazzino As LormeTo.CausaleMagazzino = LormeTo.Gea.GetCausaleMagazzino(ClsB_Base.Form.GetComboBox_Value(ComboCausale))
                ' The series is copied only when the selected causale exists; otherwise the series
                ' that was bound is kept.
                If CausaleMagazzino.Exist Then
                    UC_NumDoc.TxtSerie.Text = ClsB_Base.Global.Conv(CausaleMagazzino.SERIE, VariantType.String, "")
                End If
            End If

            '   **************
            '   Dati Avanzam.
            '   **************
            ClsB_Base.Global.BindControl(Direction, ClsObj.DocumentoStampato, CheckBoxStampata, , , "")
            ' Progress and technical fields are bound only on Read, so a Write never pushes them
            ' back into ClsObj.
            ClsB_Base.Global.BindControl(Direction, ClsObj.DaFatturare, CheckBoxDaFatturare, , , "")
            ClsB_Base.Global.BindControl(Direction, ClsObj.Fatturata, CheckBoxFatturata, , , "")
            '   *************
            '   Dati Tecnici
            '   *************
            ClsB_Base.Global.BindControl(Direction, ClsObj.RifMovMag, TxtRifMovMag, , , "")
            ' The operator and last-change time are shown but never taken back from the window.
            ClsB_Base.Global.BindControl(Direction, ClsObj.Operatore, TxtOperatore, , , "")
            ClsB_Base.Global.BindControl(Direction, ClsObj.DataUltMod, DateTimeDataUltMod, , , "")

            ' The "I" form forces the services series after the causale-based series above, so
            ' this value wins, and it disables the field.
            If TIPO_FORM = "I" Then
                ' Runs on every Read in the "I" form, including existing documents, replacing the
                ' series shown for them.
                UC_NumDoc.TxtSerie.Text = LormeTo.Gea.GBL_TIPODDT_PRESTAZIONI
                UC_NumDoc.TxtSerie.IsEnabled = False
                '   .. nuovo documento
                If IsInsert Then
                    '   .. imposto la causale predefinita 
                    ClsB_Base.Form.SetComboBox_Value(ComboCausale, LormeTo.Gea.GBL_CAUSALI_PRESTAZIONI)
                End If
            End If
        End If

        '   *************
        '   Salva record
        '   *************
        If SaltaScritturaRecord Then
            ' Returns False even though binding has completed.
            RV = False
            Exit Function
        End If

        If Direction = ClsB_Base.Global.GlobalIOMode.Write Then
            ' Starts from the object's own flag for whether the row list was accessed.
            Dim LoadListView_RowManagement_Accesso_Avvenuto As Boolean = ClsObj.LoadListView_RowManagement_Accesso_Avvenuto
            If Me.AssociaControlli_Read_NRighe <> ClsObj.DDTCliente_Righe.Count Then
                ' Any change in the row count since the Read forces a full row rewrite; for
                ' example, 3 rows loaded and 4 rows now sets the flag to True.
                LoadListView_RowManagement_Accesso_Avvenuto = True
            End If
            If LormeTo.Gea.GBL_DB_RISCRIVISEMPRERIGHEDOC Then
                ' A global setting can force the row rewrite on every save.
                LoadListView_RowManagement_Accesso_Avvenuto = True
            End If
            ' TxtCod.Text is converted to a String, with "" as the fallback, and the menu bar
            ' decides whether validation checks are skipped. A positive return code means errors.
            Dim RC As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, ClsB_Base.Global.Conv(TxtCod.Text, VariantType.String, ""), LoadListView_RowManagement_Accesso_Avvenuto)
            If RC > 0 Then
                ' The error message is shown before the faulty rows are highlighted.
                ClsObj.WPF_VisuaErrore()
                'Evidenzio i dettagli in errore
                UC_ListWiewRighe.Righe_Evidenzia(ClsObj.Salva_ValidaClasseDettagli_ErroriRiga)
                ' Returning here skips the signature write and the menu bar link, so a failed save
                ' leaves both untouched.
                Return False
            End If
            '   .. scrittura della firma
            ClsObj.Signature_LoadAndSave(FirmaCompilatore, FirmaConducente, FirmaDestinatario, False)
        End If

        ' Reached after a successful Write or after any Read, so the menu bar always holds the
        ' ClsObj just loaded or saved.
        UC_MenuBar.SetClsLink(ClsObj)
        RV = True

        Return RV
    End Function
End Class
