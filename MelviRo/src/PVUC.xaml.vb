' The partial class is a document window that runs user commands on one delivery document held in
' ClsObj, such as importing rows, duplicating, exporting, importing orders, invoicing, posting an
' advance payment, assembling, exploding bills of material and handling lots. Most commands follow
' one sequence. They capture ClsObj.Numero, call FSave(False), and take the number from ClsObj if
' the document had none before the save. Then they run one operation on ClsObj, set KeyID and call
' CaricaControlli to rebuild the window from that key. Several commands then call
' VerificaSottoScorta after the reload.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input


Partial Public Class DdtDocumentWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Document key used when the window is reloaded; each command sets it to the saved document
    ''' number just before calling CaricaControlli.
    ''' </summary>
    Dim KeyID As Long
    ''' <summary>
    ''' Business object for the document being edited; rows, numbering, customer, currency and
    ''' shipping data are read and written through it.
    ''' </summary>
    Dim ClsObj As LormeTo.DDTClienti


    ''' <summary>
    ''' Builds document rows from an .xlsx sheet. Column 1 is the article code, column 3 the package
    ''' count and column 4 the quantity. Each row with a code and a positive package count gets its
    ''' description, unit and VAT from the article record and its price from the price list. The one
    ''' lot code typed by the user is stamped on every imported row. Row 3 also supplies the package
    ''' and crate totals written to the shipping fields.
    ''' </summary>
    Public Sub ImportaRigheDaXLSPersonalizzato()
        ' The command runs only when the upper-cased company name contains this marker; any other
        ' company gets the "not allowed" message at the end.
        If InStr(UCase(ClsB_Base.Global.COMPANY_NAME), "RENRITIA") > 0 Then


            ' A customer code is required because it is copied into ClsObj.CliForFat for each row
            ' before the price-list lookup.
            Dim CodCli As String = ClsB_Base.Global.Conv(UC_Documenti_CliFor1.LinkTableCliForFatt.TxtCod.Text, VariantType.String, "")
            If CodCli = "" Then
                ClsB_Base.Global.Messaggio("Inserire il cliente prima di procedere")
                Exit Sub
            End If

            ' An empty result means the dialog was cancelled.
            Dim FileItem As String = ClsB_Base.GlobForm.OpenDialog(ClsB_Base.Global.APPLICATION_PATH + "\ordine.XLSX", "File da importare", ClsB_Base.Global.GlobalFileType.MicrosoftExcelAltroFormato)
            If FileItem = "" Then Exit Sub
            If Not ClsB_Base.IO.IOExist(FileItem) Then
                ClsB_Base.Global.Messaggio("File non trovato")
                Exit Sub
            Else
                ' The extension check ignores case, so "ordine.xlsx" passes while an older .xls
                ' file is refused.
                If UCase(ClsB_Base.IO.IOFileProperty_Extension(FileItem)) <> "XLSX" Then
                    ClsB_Base.Global.Messaggio("File non valido per questa operazione")
                    Exit Sub
                End If
            End If

            Try
                Dim Lotto As String = ""
                ' An empty answer leaves each row with its default lot, because the lot is
                ' assigned only when this value is not empty.
                Lotto = ClsB_Base.GlobalF35.Wpf_InputBox("Inserire il lotto di produzione")

                MyBase.Cursor = Input.Cursors.Wait
                Dim Colli As Single = 0
                Dim Cassette As Integer = 0
                ' The workbook stays open for the whole loop and is closed only after the totals
                ' have been written.
                Dim dbxls As New IxleTro.MsOffice_OOXML(FileItem)
                Dim Rw As Integer = 0
                Dim RigheNonImportate As String = ""
                Do

                    Try
                        ' The row counter advances before anything can throw. Because each row's
                        ' exception is caught by the inner Try, a bad row is skipped, listed in the
                        ' message after the loop, and the loop still moves on.
                        Rw += 1
                        Dim CodArt As String = ClsB_Base.Global.Conv(dbxls.Excel_GetCellValue(Rw, 1), VariantType.String, "")
                        ' Blank codes in rows 1 to 10 are passed over. The first blank code after
                        ' row 10 ends the import, so rows 11, 12 and a blank row 13 yield a stop
                        ' at 13.
                        If CodArt = "" And Rw > 10 Then Exit Do
                        ' Column 3 is converted as an Integer and then held in a Single. Only rows
                        ' where it is above zero become document rows.
                        Dim ShowColli As Single = ClsB_Base.Global.Conv(dbxls.Excel_GetCellValue(Rw, 3), VariantType.Integer, "")
                        Dim Qta As Double = ClsB_Base.Global.Arrotonda(ClsB_Base.Global.Conv(dbxls.Excel_GetCellValue(Rw, 4), VariantType.Double))
                        ' Row 3 supplies the totals whether or not it is imported itself: column 3
                        ' becomes the package count and column 4 the crate count. Assigning the
                        ' Double to the Integer rounds it, so 4.4 gives 4.
                        If Rw = 3 Then
                            Colli = ShowColli
                            Cassette = Qta
                        End If
                        If CodArt <> "" And ShowColli > 0 Then
                            ' The new row key follows the current row count; with 5 rows already
                            ' in the list the new one gets key 6.
                            Dim NewRowKey As Integer = ClsObj.DDTCliente_Righe.Count + 1


                            'Modalita BOM Normale
                            ClsObj.DDTCliente_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.DDTCliente_Riga_Current)
                            ' The current row has just been reset to its defaults, so no value
                            ' from the previously imported row carries over.
                            ClsObj.DDTCliente_Riga_Current.Prodotto.Art = CodArt
                            Dim ClsMag As New LormeTo.Maga(CodArt)
                            ClsObj.DDTCliente_Riga_Current.Prodotto.DescrArt = ClsMag.Descri
                            ClsObj.DDTCliente_Riga_Current.Prodotto.Qta.UnMis = ClsMag.UnMis1
                            ClsObj.DDTCliente_Riga_Current.Prodotto.Iva.PercIVA = ClsMag.IVA
                            ' The note records the package count, e.g. 3 packages gives "n.3
                            ' colli".
                            If ShowColli > 0 Then
                                ClsObj.DDTCliente_Riga_Current.Prodotto.Note = "n." + CStr(ShowColli) + " colli"
                            End If
                            'prezzo
                            If Qta = 0 Then Qta = ShowColli
                            ' When column 4 is empty or zero the package count is used as the
                            ' quantity: column 3 = 3 with column 4 blank gives quantity 3.
                            ClsObj.DDTCliente_Riga_Current.Prodotto.Qta.Qta = Qta
                            ClsObj.DDTCliente_Riga_Current.Prodotto.Qta.Qta_TC = CStr(Qta)
                            ' Customer and euro currency are set on ClsObj for each row before the
                            ' price-list lookup below, which receives article code and quantity.
                            ClsObj.CliForFat = ClsB_Base.Global.Conv(CodCli, VariantType.String, "")
                            ClsObj.Valuta = LormeTo.Gea.GetGBL_EURO()
                            Dim Listino As LormeTo.GEA_Prezzi = ClsObj.LeggiListinoCompleto(ClsB_Base.Global.Conv(CodArt, VariantType.String, ""), "", ClsB_Base.Global.Conv(Qta, VariantType.Single))
                            ClsObj.DDTCliente_Riga_Current.Prodotto.Pre = Listino
                            ' The same lot, if given, is applied to every imported row.
                            If Lotto <> "" Then
                                ClsObj.DDTCliente_Riga_Current.Prodotto.Lotto = Lotto
                            End If
                            'importo in Righe
                            ClsObj.DDTCliente_Righe = ClsObj.Load_WpfListView_RowManagement(ClsB_Base.Global.GlobalManagementFunction.Insert, NewRowKey, ClsObj.DDTCliente_Righe, ClsObj.DDTCliente_Riga_Current)

                        End If

                    Catch ex As Exception
                        ' Each failed row adds its number and error text, e.g. " 14 (message)",
                        ' and the list is shown once after the loop.
                        RigheNonImportate &= " " & ClsB_Base.Global.Conv(Rw, VariantType.String, "") & " (" & ex.Message & ")"
                    End Try

                Loop
                If RigheNonImportate <> "" Then ClsB_Base.Global.Messaggio("Righe non importate:" & RigheNonImportate)
                ' The package total always comes from row 3, even when it is 0. It is written both
                ' to ClsObj and to the shipping text box.
                ClsObj.NColli = ClsB_Base.Global.Conv(Colli, VariantType.Single)
                UC_Documenti_DatiSped1.TxtColli.Text = ClsB_Base.Global.Conv(ClsObj.NColli, VariantType.String)
                ' The goods appearance is set only for a positive crate count, e.g. 4 gives "n.4
                ' casse".
                If Cassette > 0 Then
                    ClsObj.AspettoBeni = "n." & ClsB_Base.Global.Conv(Cassette, VariantType.String) & " casse"
                    UC_Documenti_DatiSped1.TxtAspetto.Text = ClsB_Base.Global.Conv(ClsObj.AspettoBeni, VariantType.String)
                End If
                dbxls.Close()
            Catch ex As Exception
                ' Errors outside the row loop land here, such as failing to open the workbook.
                ' Rows already inserted stay, and the list is refreshed below in any case.
                ClsB_Base.Global.Messaggio(ex.Message)
            End Try

            ClsObj.RefreshListView_Righe(True, True)
        Else
            ClsB_Base.Global.Messaggio("Operazione non consentita")
        End If
        ' The early exits for a missing customer, cancelled dialog or bad file leave before the
        ' wait cursor is set, so they need no reset.
        MyBase.Cursor = Nothing
    End Sub

    ''' <summary>
    ''' Asks for confirmation with No as default and saves the current document first.
    ''' CreaNuovoDocumento returns the key of the copy, which the reload then shows.
    ''' </summary>
    Public Sub DuplicaDocumento()
        Dim T As String = ""
        T &= ClsB_Base.Global.Traduci("Questo comando crea una copia del documento corrente. Procedere alla duplicazione ?") & vbCrLf
        If ClsB_Base.GlobalF35.Wpf_MessageBox(T, MyBase.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
            If FSave(False) Then
                KeyID = ClsObj.CreaNuovoDocumento()
                CaricaControlli()
            End If
        End If
    End Sub
    ''' <summary>
    ''' The printed flag is cleared on ClsObj before FSave so the save writes it. The two check
    ''' boxes are cleared only when the save succeeds.
    ''' </summary>
    Public Sub AnnullaStampa()
        Dim T As String = ""
        T &= ClsB_Base.Global.Traduci("L'annullamento della stampa del documento comporta la cancellazione dei movimenti di magazzino") & vbCrLf
        T &= ClsB_Base.Global.Traduci("Si vuole procedere ?") & vbCrLf
        If ClsB_Base.GlobalF35.Wpf_MessageBox(T, MyBase.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
            ClsObj.DocumentoStampato = False
            If FSave(False) Then
                CheckBoxStampata.IsChecked = False
                CheckBoxDaFatturare.IsChecked = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Saves the document so a new one obtains a number, then opens the row-entry window modally,
    ''' passing document type, number, invoicing customer and currency. The window is reloaded
    ''' afterwards whatever the dialog did.
    ''' </summary>
    Public Sub InserRighe(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If UC_Documenti_CliFor1.LinkTableCliForDest.TxtCod.Text = "" Then
            ClsB_Base.GlobalF35.Wpf_MessageBox("Indicare il Cliente", "", System.Windows.Forms.MessageBoxButtons.OK)
            Exit Sub
        End If
        ' KeyRef is read before saving; a value of 0 means the document was new, so the number
        ' assigned by FSave is read afterwards. The other commands use the same pattern.
        Dim KeyRef As Long = ClsObj.Numero
        If FSave(False) Then
            If KeyRef = 0 Then KeyRef = ClsObj.Numero
            ' The window is dimmed only while the modal dialog is open.
            MyBase.Opacity = 0.5
            Dim frmSelect As New DocumentLineEntryWindow()
            frmSelect.Owner = Me
            frmSelect.TipoDoc = LormeTo.GEA_TipoDocumento.DDTClienti
            frmSelect.Numero = KeyRef
            frmSelect.CliFor = ClsObj.CliForFat
            frmSelect.Valuta = ClsObj.Valuta
            frmSelect.ShowDialog()
            MyBase.Opacity = 1
            KeyID = KeyRef
            CaricaControlli()
        End If
    End Sub
    ''' <summary>
    ''' The save dialog proposes the export folder with a name built from the code box, e.g. code
    ''' 125 gives "Righe_DDT_125.CSV". The export runs on a fresh DDTClienti loaded by ID, so it
    ''' reflects the data just saved, and the file is then opened with ExecuteWinCmd.
    ''' </summary>
    Public Sub EsportaDettagliSuExcel(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ID As String = Me.TxtCod.Text
        Dim FileItem As String = ClsB_Base.GlobForm.SaveDialog(ClsB_Base.Global.GetPath_Export() & "\Righe_DDT_" & ID & ".CSV", "Esporta Dettagli", ClsB_Base.Global.GlobalFileType.Testo_XLSColonneSeparatoDaVirgole)
        If FileItem <> "" Then
            If FSave(False) Then
                ' Val returns 0 for an empty or non-numeric code, so a new document uses the
                ' number assigned by the save.
                If Val(ID) = 0 Then ID = CStr(ClsObj.Numero)
                MyBase.Cursor = Input.Cursors.Wait
                Dim ClsDoc As New LormeTo.DDTClienti(ID)
                ClsDoc.EsportaDettagliSuExcel(FileItem, ID)
                ClsB_Base.Global.ExecuteWinCmd(FileItem)
                MyBase.Cursor = Nothing
            Else
                ClsB_Base.GlobalF35.Wpf_MessageBox(FileItem & " non generato.")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Both entry points share fImportaOrdini; only the document type offered for selection
    ''' differs.
    ''' </summary>
    Public Sub ImportaPreventivi()
        Call fImportaOrdini(True)
    End Sub
    Public Sub ImportaOrdiniNormali()
        Call fImportaOrdini(False)
    End Sub
    ''' <summary>
    ''' Requires the premium check and a destination customer. It saves the document, opens a
    ''' selection window filtered by ClsObj.CliForDest for customer orders, or quotes when
    ''' Preventivi is True, and imports the chosen documents. It shows any warning set by the
    ''' import, then reloads and checks stock even if the selection was cancelled.
    ''' </summary>
    Public Sub fImportaOrdini(Optional ByVal Preventivi As Boolean = False)
        If Not LormeTo.GeaPRM.IsPremiumVersion(False, True, "DDT01.ImportaOrdini") Then Exit Sub
        If UC_Documenti_CliFor1.LinkTableCliForDest.TxtCod.Text = "" Then
            ClsB_Base.GlobalF35.Wpf_MessageBox("Indicare il Cliente intesatario dell'ordine nel campo Destinazione Fattura.")
            Exit Sub
        End If
        Dim KeyRef As Long = ClsObj.Numero
        If FSave(False) Then
            If KeyRef = 0 Then KeyRef = ClsObj.Numero
            KeyID = KeyRef
            MyBase.Opacity = 0.5
            Dim frmSelect As New GarroNor.SelectDocument_WPF()
            frmSelect.TipoDocumento = LormeTo.GEA_TipoDocumento.OrdineClienti
            If Preventivi Then
                frmSelect.TipoDocumento = LormeTo.GEA_TipoDocumento.PreventivoClienti
            End If
            frmSelect.InputCodCli = ClsObj.CliForDest
            ' ShowDialog returns a nullable Boolean; a closed window without a result counts as
            ' False, so no import happens.
            If frmSelect.ShowDialog Then
                MyBase.Cursor = Input.Cursors.Wait
                ClsObj.ImportaOrdini(frmSelect.OutputSelected)
                If ClsObj.ImportazioneOrdini_Warning <> "" Then
                    ClsB_Base.Global.Messaggio(ClsObj.ImportazioneOrdini_Warning)
                End If
                MyBase.Cursor = Nothing
            End If
            MyBase.Opacity = 1
            KeyID = KeyRef
            CaricaControlli()
            VerificaSottoScorta()
        End If
    End Sub
    ''' <summary>
    ''' After the premium check and a detailed confirmation that defaults to No, it imports complete
    ''' open customer orders with no selection window. The choice of orders and the merging of rows
    ''' happen inside ImportaOrdiniClientiCompleti.
    ''' </summary>
    Public Sub ImportaOrdiniCompleti()
        If Not LormeTo.GeaPRM.IsPremiumVersion(False, True, "DDT01.ImportaOrdiniCompleti") Then Exit Sub
        Dim T As String = ""
        T &= ClsB_Base.Global.Traduci("Attenzione !!") & " " & ClsB_Base.Global.Traduci("Questa funzione è pensata per creare prevalentemente una riga per ogni ordine importato") & vbCrLf
        T &= vbCrLf
        T &= ClsB_Base.Global.Traduci("Importa tutte le righe presenti in un ordine cliente ancora da evadere ACCORPANDOLE con lo scopo di incorporare i costi di tutti i componenti riportati nell'ordine facenti parte di un unico prodotto") & vbCrLf
        T &= ClsB_Base.Global.Traduci("Se non diversamente specificato tutte le righe presenti in un blocco saranno accorpate acquisendo codice e descrizione della prima riga e sommando tutti i prezzi delle righe del blocco") & vbCrLf
        T &= ClsB_Base.Global.Traduci("Sono previste funzioni di accorpamento delle righe come indicato sulle schede articolo") & vbCrLf
        T &= ClsB_Base.Global.Traduci("Al termine dell'operazione l'ordine risulterà evaso") & vbCrLf
        T &= vbCrLf
        T &= ClsB_Base.Global.Traduci("Si vuole procedere ?") & vbCrLf
        If ClsB_Base.GlobalF35.Wpf_MessageBox(T, MyBase.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
            Dim KeyRef As Long = ClsObj.Numero
            If FSave(False) Then
                If KeyRef = 0 Then KeyRef = ClsObj.Numero
                KeyID = KeyRef
                MyBase.Cursor = Input.Cursors.Wait
                ClsObj.ImportaOrdiniClientiCompleti()
                If ClsObj.ImportazioneOrdini_Warning <> "" Then
                    ClsB_Base.Global.Messaggio(ClsObj.ImportazioneOrdini_Warning)
                End If
                KeyID = KeyRef
                CaricaControlli()
                MyBase.Cursor = Nothing
                VerificaSottoScorta()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Refuses when no customer is set or the invoiced box is ticked. Otherwise it saves and
    ''' creates an invoice from this single document, dated with the document's own date.
    ''' </summary>
    Public Sub CreaFattura(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If UC_Documenti_CliFor1.LinkTableCliForDest.TxtCod.Text = "" Then
            ClsB_Base.GlobalF35.Wpf_MessageBox("Indicare il Cliente per utilizzare questa funzione")
            Exit Sub
        End If
        If CheckBoxFatturata.IsChecked Then
            ClsB_Base.GlobalF35.Wpf_MessageBox("L'intervento è già stato fatturato")
            Exit Sub
        End If
        Dim KeyRef As Long = ClsObj.Numero
        If FSave(False) Then
            If KeyRef = 0 Then KeyRef = ClsObj.Numero

            KeyID = KeyRef
            Dim scelta As New Collection
            ClsB_Base.Global.ClearCollection(scelta)
            ' The collection holds only this document's key, so exactly one document is turned
            ' into an invoice.
            scelta.Add(KeyRef)
            ClsObj.GeneraFattureDaDDT_Veloce_CreaNewFatt(scelta, LormeTo.Gea.GetGBL_TIPOFATTURA_FATTURA(), ClsObj.Num_Es.Data)
            ' The last number created is read back; only a positive value opens the new invoice in
            ' its own window.
            Dim KeyNewFatt As Long = ClsObj.GeneraFattureDaDDT_Veloce_CreaNewFatt_UltimoNumero
            If KeyNewFatt > 0 Then 'ho creato una fattura
                GarroNor.ALRINO.FormGestioneFattureCliente(KeyNewFatt)
            End If

            KeyID = KeyRef
            CaricaControlli()
            VerificaSottoScorta()
        End If
    End Sub
    ''' <summary>
    ''' Allowed only when the reason combo matches the on-approval reason, compared ignoring case.
    ''' The selection window is filtered by document type, this document's number and destination
    ''' customer. The chosen documents are then processed first as returned and then as purchased.
    ''' </summary>
    Public Sub ImportaDDTVisione(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If UCase(ClsB_Base.Form.GetComboBox_Value(ComboCausale)) <> UCase(LormeTo.Gea.GetGBL_CAUSALI_VISIONE()) Then
            ClsB_Base.GlobalF35.Wpf_MessageBox("Questo non è un DDT di conto visione")
            Exit Sub
        End If
        If UC_Documenti_CliFor1.LinkTableCliForDest.TxtCod.Text = "" Then
            ClsB_Base.GlobalF35.Wpf_MessageBox("Indicare il Cliente per utilizzare questa funzione")
            Exit Sub
        End If
        Dim KeyRef As Long = ClsObj.Numero
        If FSave(False) Then
            If KeyRef = 0 Then KeyRef = ClsObj.Numero
            KeyID = KeyRef
            MyBase.Opacity = 0.5
            Dim frmSelect As New GarroNor.SelectDocument_WPF()
            frmSelect.TipoDocumento = LormeTo.GEA_TipoDocumento.DDTClienti
            frmSelect.InputNumero = ClsObj.Num_Es.Numero
            frmSelect.InputCodCli = ClsObj.CliForDest
            If frmSelect.ShowDialog Then
                ' Both processing calls are skipped when the dialog closes with nothing selected.
                If frmSelect.OutputSelected.Count > 0 Then
                    MyBase.Cursor = Input.Cursors.Wait
                    ClsObj.DDTVisione_Reso(frmSelect.OutputSelected)
                    KeyID = ClsObj.DDTVisione_Acquistato(frmSelect.OutputSelected)
                    MyBase.Cursor = Nothing
                End If
            End If
            MyBase.Opacity = 1
            KeyID = KeyRef
            CaricaControlli()
            VerificaSottoScorta()
        End If
    End Sub
    ''' <summary>
    ''' Needs a printed document number and a non-zero advance amount. A non-euro amount is divided
    ''' by the exchange rate and rounded, e.g. 110 at rate 1.1 gives 100 euro. After confirmation
    ''' the document is saved and a payment entry is created for the invoicing customer on the
    ''' document date and bank account.
    ''' </summary>
    Public Sub CreaMovcAnticipo(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ClsObj.Num_Es.Numero = 0 Then
            ClsB_Base.Global.Messaggio("Prima di procedere occorre stampare il documento")
            Exit Sub
        End If
        Dim Importo As Double = ClsB_Base.Global.Conv(UC_Documenti_DatiFatt1.TxtAnticipoPagato.Text, VariantType.Double, "")
        If ClsB_Base.Global.Conv(Importo, VariantType.Double) = 0 Then
            ClsB_Base.Global.Messaggio("Inserire l'importo pagato")
            Exit Sub
        Else
            Dim Divisa As String = ClsB_Base.Global.Conv(ClsB_Base.Form.GetComboBox_Value(UC_Documenti_DatiFatt1.Combo_Divisa), VariantType.String)
            If Divisa <> LormeTo.Gea.GetGBL_EURO() Then
                Dim ClsVal As LormeTo.Valuta = LormeTo.Gea.GetValuta(Divisa)
                Importo = ClsB_Base.Global.Arrotonda(Importo / ClsVal.Cambio, LormeTo.Gea.GBL_ARROTONDAMENTO_EURO)
            End If
            Dim T As String = ""
            T &= ClsB_Base.Global.Traduci("Sarà creato un movimento contabile di anticipo") & vbCrLf
            T &= ClsB_Base.Global.Traduci("Si vuole procedere ?") & vbCrLf
            If ClsB_Base.GlobalF35.Wpf_MessageBox(T, MyBase.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = System.Windows.Forms.DialogResult.Yes Then
                Dim KeyRef As Long = ClsObj.Numero
                If FSave(False) Then
                    If KeyRef = 0 Then KeyRef = ClsObj.Numero
                    ' The description joins series and number without a space, e.g. series "A" and
                    ' number 12 give "Anticipo su DDT n.A12 del " plus the date.
                    Dim Descrizione As String = "Anticipo su DDT n." & ClsB_Base.Global.Conv(ClsObj.Num_Es.Serie, VariantType.String, "") & ClsB_Base.Global.Conv(ClsObj.Num_Es.Numero, VariantType.String, "") & " del " & ClsB_Base.Global.Conv(ClsObj.Num_Es.Data, VariantType.String, "")
                    Dim KeyMovc As Long = LormeTo.Gea.Contabilita_CreaMovC_Pagamento(ClsObj.CliForFat, ClsObj.Num_Es.Data, Importo, Descrizione, ClsObj.ContoCorrente, Nothing)
                    ' A returned key of 0 means no entry was created; otherwise the new accounting
                    ' entry is opened.
                    If KeyMovc = 0 Then
                        ClsB_Base.Global.Messaggio("Il movimento non è stato generato")
                    Else
                        GarroNor.ALRINO.FormGestioneMovCont(KeyMovc)
                    End If
                    KeyID = KeyRef
                    CaricaControlli()
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Needs a printed document. After confirmation it saves and creates one level-1 assembly
    ''' movement for articles with a bill of material. A returned key of 0 means no article had one;
    ''' otherwise the movement window opens.
    ''' </summary>
    Public Sub Assemblaggio(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If ClsObj.Num_Es.Numero = 0 Then
            ClsB_Base.Global.Messaggio("Prima di procedere occorre stampare il documento")
            Exit Sub
        End If
        Dim T As String = ""
        T &= ClsB_Base.Global.Traduci("Sarà creato un movimento di Assemblaggio al Primo Livello di tutti gli articoli compresi nel documento che hanno distinta base") & vbCrLf
        T &= ClsB_Base.Global.Traduci("Si vuole procedere ?") & vbCrLf
        If ClsB_Base.GlobalF35.Wpf_MessageBox(T, MyBase.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = System.Windows.Forms.DialogResult.Yes Then
            Dim KeyRef As Long = ClsObj.Numero
            If FSave(False) Then
                If KeyRef = 0 Then KeyRef = ClsObj.Numero
                Dim KeyMovim As Long = ClsObj.CreaAssemblaggioLivello1()
                If KeyMovim = 0 Then
                    ClsB_Base.Global.Messaggio("Nessun Articolo possiede Distinta Base")
                Else
                    GarroNor.ALRINO.FormGestioneMovMag(KeyMovim)
                End If
                KeyID = KeyRef
                CaricaControlli()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Collects the article codes of the selected list rows. After a confirmation that defaults to
    ''' No, it saves, replaces those articles with their level-1 components and saves again. The
    ''' same code can appear more than once in ListArt when several selected rows share it.
    ''' </summary>
    Public Sub EvArtEsplodiDistintaBase()
        Try
            Dim ListArt As New ArrayList()
            ListArt.Clear()

            If UC_ListWiewRighe.ListView1.SelectedItems.Count < 1 Then
                ClsB_Base.Global.Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
                Exit Sub
            End If

            Try
                ' ToList copies the selection before the loop, so selection changes during
                ' DoEvents cannot alter the items being enumerated.
                For Each Item As System.Data.DataRowView In UC_ListWiewRighe.ListView1.SelectedItems.Cast(Of Object)().ToList()
                    ClsB_Base.Form.DoEvents()
                    Dim RowCodArt As String = ClsB_Base.Global.Conv(Item.Item("DB_ART"), VariantType.String, "")
                    ListArt.Add(RowCodArt)
                Next
            Catch ex As Exception
            End Try

            Dim T As String = ""
            T &= ClsB_Base.Global.Traduci("Questo comando sostituisce gli articoli delle righe selezionate con i componenti di livello 1 della sua distinta base (se presente). Saranno sostituiti anche articoli non selezionati con lo stesso codice di altre righe selezionate") & vbCrLf
            T &= ClsB_Base.Global.Traduci("Si vuole procedere ?") & vbCrLf
            If ClsB_Base.GlobalF35.Wpf_MessageBox(T, MyBase.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then

                ' The wait cursor is reset at the end of the method on every path, including the
                ' outer exception handler.
                MyBase.Cursor = Input.Cursors.Wait



                Dim KeyRef As Long = ClsObj.Numero
                If FSave(False) Then
                    If KeyRef = 0 Then KeyRef = ClsObj.Numero

                    ClsObj.EsplodiDistintaBase(ListArt)
                    ' The second save writes the exploded rows before the window is reloaded; its
                    ' result is not checked.
                    FSave(False)
                    KeyID = KeyRef



                    CaricaControlli()
                End If
            End If

        Catch ex As Exception
            ClsB_Base.Global.Messaggio(ex.Message)
        End Try
        MyBase.Cursor = Nothing
    End Sub
    ''' <summary>
    ''' The three lot commands share evGestioneLotti and differ only in the mode string they pass.
    ''' </summary>
    Public Sub EvEliminaLotti(ByVal sender As System.Object, ByVal e As System.EventArgs)
        evGestioneLotti("PUL")
    End Sub
    Public Sub EvInserisciLotti(ByVal sender As System.Object, ByVal e As System.EventArgs)
        evGestioneLotti("MAN")
    End Sub
    Public Sub EvInserisciLottiProgr(ByVal sender As System.Object, ByVal e As System.EventArgs)
        evGestioneLotti("STD")
    End Sub
End Class
