' Extends the customer order with three row operations: importing rows from a semicolon-separated
' text file, working out how much of each row can be covered from stock, and setting one field to
' the same value on every row. All three work on the OrdiniCliente_Righe collection. The import
' appends to it, while the other two rebuild it as a new collection and then set
' LoadListView_RowManagement_Accesso_Avvenuto to True. The import creates missing articles in the
' warehouse archive and takes prices from the price list when the file gives none. The stock
' calculation reads current stock and the quantities other open orders still hold in OR_DETTAGLIO,
' then hands out what remains to the rows in loop order.
Imports ClsB_Base

Partial Public Class OrdineClienti
    Inherits Documenti

    ''' <summary>
    ''' Returns the number of rows appended to the order. It returns 0 when the file is missing or
    ''' when the user declines the check on the first data row. Rows already in the order are kept,
    ''' and new ones are added after them.
    ''' </summary>
    Public Function ImportaRighe_DaCSV(Optional ByVal FileCSV As String = "") As Long
        If IOExist(FileCSV) = False Then
            ClsB_Base.Messaggio(FileCSV & " : " & Traduci("File non trovato"))
            Return 0
        End If

        Dim SrArray As New ArrayList
        SrArray = IOReadTextFile_ArrayList(FileCSV)
        Dim LastRow As Integer = SrArray.Count
        Dim iR As Integer
        Dim nRighe As Integer = 0
        ' The first line of the file is treated as a header, so the loop starts at the second line
        ' (index 1 of the zero-based list). Columns are separated by ';' and counted from 1, and
        ' columns 11 and 17 to 19 are not read. A file that is empty or has only a header adds
        ' nothing and returns 0.
        For iR = 2 To LastRow
            Dim R As String = SrArray(iR - 1)
            Debug.Print(iR)
            Dim CCod As String = Conv(CampoMemoRigaColonna(R, 1, 1, ";"), VariantType.String)
            Dim CDesc As String = Conv(CampoMemoRigaColonna(R, 1, 2, ";"), VariantType.String)
            Dim CQta As Single = Conv(CampoMemoRigaColonna(R, 1, 3, ";"), VariantType.Single)
            Dim CPre As Double = Conv(CampoMemoRigaColonna(R, 1, 4, ";"), VariantType.Double)
            ' The discount columns are converted as Single and then widened to Double.
            Dim CSc1 As Double = Conv(CampoMemoRigaColonna(R, 1, 5, ";"), VariantType.Single)
            Dim CSc2 As Double = Conv(CampoMemoRigaColonna(R, 1, 6, ";"), VariantType.Single)
            Dim CSc3 As Double = Conv(CampoMemoRigaColonna(R, 1, 7, ";"), VariantType.Single)
            Dim CLot As String = Conv(CampoMemoRigaColonna(R, 1, 8, ";"), VariantType.String)
            Dim CDataConsegna As Date = Conv(CampoMemoRigaColonna(R, 1, 9, ";"), VariantType.Date)
            Dim CQtaCons As Single = Conv(CampoMemoRigaColonna(R, 1, 10, ";"), VariantType.Single)
            Dim CQtaLan As Single = Conv(CampoMemoRigaColonna(R, 1, 12, ";"), VariantType.Single)
            Dim CQtaPro As Single = Conv(CampoMemoRigaColonna(R, 1, 13, ";"), VariantType.Single)
            Dim CVar As String = Conv(CampoMemoRigaColonna(R, 1, 14, ";"), VariantType.String)
            Dim CAliq As Single = Conv(CampoMemoRigaColonna(R, 1, 15, ";"), VariantType.Single)
            Dim CEsen As String = Conv(CampoMemoRigaColonna(R, 1, 16, ";"), VariantType.String)

            Dim CNote As String = Conv(CampoMemoRigaColonna(R, 1, 20, ";"), VariantType.String)

            Dim CJ1 As String = Conv(CampoMemoRigaColonna(R, 1, 21, ";"), VariantType.String)
            Dim CJ2 As String = Conv(CampoMemoRigaColonna(R, 1, 22, ";"), VariantType.String)
            Dim CJ3 As String = Conv(CampoMemoRigaColonna(R, 1, 23, ";"), VariantType.String)
            Dim CJ4 As String = Conv(CampoMemoRigaColonna(R, 1, 24, ";"), VariantType.String)
            Dim CJ5 As String = Conv(CampoMemoRigaColonna(R, 1, 25, ";"), VariantType.String)
            Dim CJ6 As String = Conv(CampoMemoRigaColonna(R, 1, 26, ";"), VariantType.String)
            Dim CJ7 As String = Conv(CampoMemoRigaColonna(R, 1, 27, ";"), VariantType.String)
            Dim CJ8 As String = Conv(CampoMemoRigaColonna(R, 1, 28, ";"), VariantType.String)
            Dim CJ9 As String = Conv(CampoMemoRigaColonna(R, 1, 29, ";"), VariantType.String)
            Dim CJ10 As String = Conv(CampoMemoRigaColonna(R, 1, 30, ";"), VariantType.String)

            ' Only the first data row is shown for confirmation, and this happens before anything
            ' is added, so answering No leaves the order unchanged. In a web project the check is
            ' skipped and the import goes ahead at once.
            If iR = 2 Then
                If IsWebProject() = False Then
                    Dim msg As String = Traduci("Verificare che la prima registrazione sia stata riconosciuta correttamente") & vbCrLf
                    msg &= "Codice : " & CCod & vbCrLf
                    msg &= "Descrizione : " & CDesc & vbCrLf
                    msg &= "Quantita : " & CQta & vbCrLf
                    msg &= "Prezzo : " & CPre & vbCrLf
                    msg &= "Sconti : " & CSc1 & " - " & CSc2 & " - " & CSc3 & vbCrLf
                    msg &= "Lotto : " & CLot & vbCrLf
                    msg &= "Data Consegna : " & CDataConsegna & vbCrLf
                    msg &= Traduci("Si vuole procedere ?") & vbCrLf
                    If Wpf_MessageBox(msg, Traduci("Conferma"), Windows.Forms.MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.No Then
                        Return 0
                    End If
                End If

            End If

            ' Lines with an empty code or a quantity of zero or less are skipped without notice
            ' and are not counted.
            If CCod <> "" And CQta > 0 Then
                ' An article code not yet in the archive is created on the spot with the file's
                ' description and saved, so the row refers to an article in the archive.
                Dim M As Maga = New Maga(CCod, False, True)
                If M.Exist = False Then
                    M.Descri = CDesc
                    M.Salva()
                End If

                ' An empty description in the file falls back to the article's own description.
                If Conv(CDesc, VariantType.String) = "" Then
                    CDesc = M.Descri
                End If

                Dim Riga As OrdiniCliente_Riga = Nothing
                Riga.SetDefault()

                Riga.Prodotto.Art = CCod
                Riga.Prodotto.DescrArt = CDesc
                Riga.Prodotto.Qta.Qta = Conv(CQta, VariantType.Single)
                Riga.Prodotto.Qta.Qta_TC = Conv(CQta, VariantType.String)
                ' The unit of measure comes from the article's first unit, never from the file.
                Riga.Prodotto.Qta.UnMis = Conv(M.UnMis1, VariantType.String)

                '***Listino
                Dim Prz As GEA_Prezzi = Nothing
                Prz.SetDefault()
                ' A non-zero price in the file is used together with the file's discounts. A zero
                ' price fetches price and discounts from LeggiListinoCompleto for that code and
                ' quantity instead.
                If CPre <> 0 Then
                    Prz.Prezzo = CPre
                    Prz.Sc1 = CSc1
                    Prz.Sc2 = CSc2
                    Prz.Sc3 = CSc3
                Else
                    Prz = LeggiListinoCompleto(Conv(CCod, VariantType.String), "", Conv(CQta, VariantType.Single), Nothing)
                End If

                ' Non-zero discounts from the file then override the list's discounts one by one.
                ' For example, price 0, Sc1 10 and Sc2 0 give the list price and the list's Sc2,
                ' with Sc1 set to 10.
                If CSc1 <> 0 Then
                    Prz.Sc1 = CSc1
                End If
                If CSc2 <> 0 Then
                    Prz.Sc2 = CSc2
                End If
                If CSc3 <> 0 Then
                    Prz.Sc3 = CSc3
                End If

                Riga.Prodotto.Pre = Prz

                ' The sales counterpart and the jolly fields start from the article's values. Each
                ' non-empty CJn column below then replaces only its own field.
                Riga.Prodotto.Contropartita = M.ContrVen
                Riga.Prodotto.Jolly = M.Jolly

                ' The delivered, launched and to-produce quantities are taken from columns 10, 12
                ' and 13 only when non-zero. Otherwise the values set by SetDefault remain.
                If Conv(CQtaCons, VariantType.Single) <> 0 Then
                    Riga.QtaCons.Qta = Conv(CQtaCons, VariantType.Single)
                    Riga.QtaCons.Qta_TC = Conv(CQtaCons, VariantType.String)
                End If
                If Conv(CQtaLan, VariantType.Single) <> 0 Then
                    Riga.QtaLan.Qta = Conv(CQtaLan, VariantType.Single)
                    Riga.QtaLan.Qta_TC = Conv(CQtaLan, VariantType.String)

                End If
                If Conv(CQtaPro, VariantType.Single) <> 0 Then
                    Riga.QtaPro.Qta = Conv(CQtaPro, VariantType.Single)
                    Riga.QtaPro.Qta_TC = Conv(CQtaPro, VariantType.String)
                End If
                If CVar <> "" Then
                    Riga.Prodotto.Var = CVar
                End If
                If CAliq <> 0 Then
                    Riga.Prodotto.Iva.PercIVA = CAliq
                End If
                If CEsen <> "" Then
                    Riga.Prodotto.Iva.Esenz = CEsen
                End If
                If CNote <> "" Then
                    ' Because ';' separates the columns, the file writes it inside notes as
                    ' '<tab>' and writes line breaks as '<br>'. Both are restored here.
                    CNote = CNote.Replace("<br>", vbCrLf)
                    CNote = CNote.Replace("<tab>", ";")
                    Riga.Prodotto.Note = CNote
                End If

                If CJ1 <> "" Then
                    Riga.Prodotto.Jolly.J1 = CJ1
                End If
                If CJ2 <> "" Then
                    Riga.Prodotto.Jolly.J2 = CJ2
                End If
                If CJ3 <> "" Then
                    Riga.Prodotto.Jolly.J3 = CJ3
                End If
                If CJ4 <> "" Then
                    Riga.Prodotto.Jolly.J4 = CJ4
                End If
                If CJ5 <> "" Then
                    Riga.Prodotto.Jolly.J5 = CJ5
                End If
                If CJ6 <> "" Then
                    Riga.Prodotto.Jolly.J6 = CJ6
                End If
                If CJ7 <> "" Then
                    Riga.Prodotto.Jolly.J7 = CJ7
                End If
                If CJ8 <> "" Then
                    Riga.Prodotto.Jolly.J8 = CJ8
                End If
                If CJ9 <> "" Then
                    Riga.Prodotto.Jolly.J9 = CJ9
                End If
                If CJ10 <> "" Then
                    Riga.Prodotto.Jolly.J10 = CJ10
                End If

                Riga.Prodotto.Lotto = Conv(CLot, VariantType.String)
                ' The file date is applied to both the planned and the actual delivery date only
                ' if it is not earlier than Num_Es.Data. An earlier date leaves the defaults in
                ' place.
                If CDataConsegna >= Num_Es.Data Then
                    Riga.DataPCons = Conv(CDataConsegna, VariantType.Date)
                    Riga.DataRCons = Conv(CDataConsegna, VariantType.Date)
                End If

                Me.OrdiniCliente_Righe.Add(Riga)
                nRighe += 1
            End If
        Next
        Return nRighe
    End Function

    ''' <summary>
    ''' Spreads the quantity available in stock for each article and variant over the order's rows
    ''' and writes each row's share into its QtaPro. The available quantity is the stock from the
    ''' day after GetGBL_DATACH_MAGAZ up to today in warehouse Magaz, minus the minimum stock
    ''' GIACMIN, minus what other open orders have reserved but not yet delivered. Example: stock
    ''' 100, minimum 10 and 30 reserved elsewhere give 60. A first row for 25 gets QtaPro 25 and
    ''' leaves 35, a second row for 50 gets 35 and leaves 0, and a third row keeps its existing
    ''' QtaPro.
    ''' </summary>
    Public Sub CalcolaQtaPronta()

        ' When the sizes-and-colours setting is on, the method returns at once and the rows stay
        ' untouched.
        If GetGBL_TAGLIECOLORI() = True Then Exit Sub

        Dim ColMAterialiACalcolati As New Collection
        ClearCollection(ColMAterialiACalcolati)
        Dim ColNew As New Collection

        For Each Riga As OrdiniCliente_Riga In OrdiniCliente_Righe


            Dim QtaPronta As GEA_Quantita = Nothing

            QtaPronta = GEAQTA_SetQta(QtaPronta, 0)
            ' Rows that share article and variant also share one running balance, stored under the
            ' key 'Art_Var' in ColMAterialiACalcolati. Stock taken by an earlier row is therefore
            ' no longer available to later ones.
            Dim K As String = Conv(Riga.Prodotto.Art, VariantType.String) + "_" + Conv(Riga.Prodotto.Var, VariantType.String)
            If ColMAterialiACalcolati.Contains(K) = True Then
                QtaPronta = ColMAterialiACalcolati(K)
            Else

                Dim M As Maga = New Maga(Riga.Prodotto.Art, False, False)
                If GetGBL_TAGLIECOLORI() = True Then
                    QtaPronta = M.GetGiacenza_GEAQTA(GetGBL_DATACH_MAGAZ.Date.AddDays(1), Now.Date, Riga.Prodotto.Var, Magaz)(0)
                    QtaPronta = GEAQTA_Sottrae(QtaPronta, M.GIACMIN)
                Else
                    ' Element 0 of the returned array is used as the stock quantity.
                    Dim VG() As Single = M.GetGiacenza(GetGBL_DATACH_MAGAZ.Date.AddDays(1), Now.Date, Riga.Prodotto.Var, Magaz)
                    QtaPronta.Qta = VG(0)
                    QtaPronta.Qta -= M.GIACMIN.Qta
                    QtaPronta.Qta_TC = Conv(QtaPronta.Qta, VariantType.String)
                End If

                '***Recupero Qta da Fare (Ordini Clienti da Fare)

                Try
                    '*** Aggiorna Qta Giacenti per Ordini Precedentemente inseriti e aperti (non Chiusi)
                    '*** Interrogazione dei Documenti (OR_DETTAGLIO)
                    Dim SQL As String = "SELECT SUM(DO_QTA - DO_QTACONS) AS QTARIM, SUM(DO_QTAPRO - DO_QTACONS) AS QTARISER "
                    If GetGBL_TAGLIECOLORI() = True Then
                        SQL = "SELECT DO_QTA_TC, DO_QTACONS_TC, DO_QTAPRO_TC  "
                    End If

                    SQL &= " FROM OR_DETTAGLIO LEFT JOIN OR_TESTATA ON OR_DETTAGLIO.DO_NUMERO = OR_TESTATA.TO_NUMERO "
                    ' Rows of this same order are excluded because the loop itself assigns their
                    ' share. Only order-type documents for the same article and variant are
                    ' counted.
                    SQL &= " WHERE DO_NUMERO <> " & CSQL(Me.W_Numero, ClsB_Base.ConvSQL.Numero)
                    SQL &= " AND TO_TIPO = " & CSQL(GetGBL_TIPOORDINE_ORDINE)
                    SQL &= " AND DO_ART = " & CSQL(Riga.Prodotto.Art)
                    SQL &= " AND DO_VAR = " & CSQL(Riga.Prodotto.Var)
                    ' Only lines that are still open (more ordered than delivered) and whose
                    ' to-produce quantity exceeds what has been delivered are counted. QTARISER
                    ' sums that outstanding part.
                    SQL &= " AND DO_QTA > DO_QTACONS "
                    SQL &= " AND DO_QTAPRO > DO_QTACONS "

                    Dim MyDbReader As New ClsB_Base.DBReader(, , SQL, False)
                    While MyDbReader.Read = True
                        If GetGBL_TAGLIECOLORI() = True Then
                            QtaPronta = GEAQTA_Sottrae(QtaPronta, Conv(MyDbReader.FieldValue("DO_QTAPRO_TC"), VariantType.String))
                            QtaPronta = GEAQTA_Somma(QtaPronta, Conv(MyDbReader.FieldValue("DO_QTACONS_TC"), VariantType.String))
                        Else
                            QtaPronta.Qta -= Conv(MyDbReader.FieldValue("QTARISER"), VariantType.Double)    '***Agg. Variabile
                            QtaPronta.Qta_TC = Conv(QtaPronta.Qta, VariantType.String)
                        End If
                    End While
                    MyDbReader.Close()
                    MyDbReader = Nothing

                Catch ex As Exception
                    ' Without the quantities reserved by other orders the ready quantity would be
                    ' overstated: the error is shown and the rows are left as they were.
                    Dim wErrore As New Errore : wErrore.ManagedInternalError("", Me.GetType.ToString, 212, ex.Message, Nothing, False)
                    Exit Sub
                End Try
                ' The balance is stored only after the query has succeeded.
                ColMAterialiACalcolati.Add(QtaPronta, K)
            End If

            ' The row's current QtaPro is kept unless the balance is positive.
            Dim QtaDaProdurre As GEA_Quantita = Riga.QtaPro
            If QtaPronta.Qta > 0 Then
                If GetGBL_TAGLIECOLORI() = True Then
                    If Riga.QtaCons.Qta = 0 And Riga.QtaLan.Qta = 0 Then
                        If Riga.Prodotto.Qta.Qta < QtaPronta.Qta Then
                            QtaDaProdurre = Riga.Prodotto.Qta
                        Else : QtaDaProdurre = QtaPronta
                        End If

                        QtaPronta = GEAQTA_Sottrae(QtaPronta, Conv(QtaDaProdurre, VariantType.String))
                    Else
                        If Riga.QtaPro.Qta > Riga.QtaCons.Qta Then
                            QtaPronta = GEAQTA_Sottrae(QtaPronta, Conv(Riga.QtaPro, VariantType.String))
                            QtaPronta = GEAQTA_Somma(QtaPronta, Conv(Riga.QtaCons, VariantType.String))
                        End If
                    End If

                Else
                    ' A row with nothing delivered or launched yet takes the smaller of its
                    ' ordered quantity and the balance, and that amount is taken off the balance.
                    If Riga.QtaCons.Qta = 0 And Riga.QtaLan.Qta = 0 Then
                        If Riga.Prodotto.Qta.Qta < QtaPronta.Qta Then
                            QtaDaProdurre.Qta = Riga.Prodotto.Qta.Qta
                        Else : QtaDaProdurre = QtaPronta
                        End If

                        QtaPronta.Qta -= QtaDaProdurre.Qta
                    Else
                        ' A row already delivered or launched keeps its QtaPro. Only the part not
                        ' yet delivered (QtaPro - QtaCons) is taken from the balance.
                        If Riga.QtaPro.Qta > Riga.QtaCons.Qta Then
                            QtaPronta.Qta -= (Riga.QtaPro.Qta - Riga.QtaCons.Qta)
                        End If

                    End If
                    QtaPronta.Qta_TC = Conv(QtaPronta.Qta, VariantType.String)
                    QtaDaProdurre.Qta_TC = Conv(QtaDaProdurre.Qta, VariantType.String)
                End If

            End If
            ' Collection offers no replace-by-key, so the updated balance is removed and added
            ' again. The key is always present at this point, because it is added the first time
            ' the article and variant are met.
            ColMAterialiACalcolati.Remove(K)
            ColMAterialiACalcolati.Add(QtaPronta, K)

            ' Rows are gathered in ColNew with their new QtaPro. That collection replaces the
            ' order's rows only once every row has been processed.
            Riga.QtaPro = QtaDaProdurre
            ColNew.Add(Riga)

        Next
        Me.OrdiniCliente_Righe = ColNew
        LoadListView_RowManagement_Accesso_Avvenuto = True
    End Sub

    ''' <summary>
    ''' Sets one field, named by Campo, to the same value on every row, then replaces the row
    ''' collection with the updated rows. The recognised names are Lotto, DataPCons, DataRCons and
    ''' QtaCons; any other name leaves the rows unchanged.
    ''' </summary>
    Public Sub Righe_ModificaValoreSuTutteLeRighe(ByVal Campo As String, ByVal Value As Object)

        Dim NewRighe As New Collection

        For Each R As OrdiniCliente_Riga In Me.OrdiniCliente_Righe

            Select Case Campo
                Case "Lotto"
                    ' A Value of '?' leaves each row's lot as it is.
                    If Value <> "?" Then
                        R.Prodotto.Lotto = Conv(Value, VariantType.String)
                    End If
                Case "DataPCons"
                    R.DataPCons = Conv(Value, VariantType.Date)
                Case "DataRCons"
                    R.DataRCons = Conv(Value, VariantType.Date)
                Case "QtaCons"
                    ' For QtaCons the passed Value is ignored. The delivered quantity is reset to
                    ' 0 and the remaining quantity is set back to the full ordered quantity.
                    Value = 0
                    R.QtaCons.Qta = Conv(Value, VariantType.Single)
                    R.QtaCons.Qta_TC = Conv(Value, VariantType.String)
                    R.QtaRim = R.Prodotto.Qta
            End Select
            NewRighe.Add(R)
        Next
        Me.OrdiniCliente_Righe = NewRighe
        LoadListView_RowManagement_Accesso_Avvenuto = True
    End Sub

End Class
