' Handles moving a customer delivery note's data in and out: it adds a line from a product,
' renumbers notes during XML import, fills a Word template, writes the note's lines to a
' semicolon-separated text file, and pulls open customer orders into the note. During XML import,
' ImportaXML_PK_SetRenum runs for each header row and records the new number against the old one
' in ImportaXML_collNewPK. ImportaXML_PK_GetRenum then uses that map to rewrite the note number on
' line rows. ImportaXML_PK_SalvaTuttiIRecord saves each note in the map, so it only works after
' SetRenum has filled it. Several methods read or overwrite the shared DataRow_Salva row.
Imports ClsB_Base
Imports DorroVo
Imports System.ServiceModel
Imports System.IO
Imports System.Web
Imports System.Windows.MessageBoxResult
Imports System.Windows.MessageBoxImage

Partial Public Class DDTClienti
	Inherits Documenti

#Region "Variables & constructor "

#End Region

	''' <summary>
	''' Appends a line that is not tied to any order (NumOrd 0) and returns 0 on success or 212 if
	''' any step throws; on failure nothing is added, because the Add call comes last.
	''' </summary>
	Public Function AggiungiRigaDaProdotto(Prodotto As Documenti_Riga) As Long

		Try
			Dim w_NuovaRigaFatCli As DDTCliente_Riga
			w_NuovaRigaFatCli = New DDTCliente_Riga
			w_NuovaRigaFatCli.Prodotto = Prodotto
			' The expiry date is today plus the configured number of days; for example, with 30
			' days the line expires 30 days from today.
			w_NuovaRigaFatCli.DataScadenza = Now.Date.AddDays(Gea.GetGBL_MAXGG_DATASCAD)
			w_NuovaRigaFatCli.NumOrd = 0

			CalcolaConai(w_NuovaRigaFatCli.Prodotto)

			DDTCliente_Righe.Add(w_NuovaRigaFatCli)
		Catch ex As Exception
			Return 212
		End Try

		Return 0

	End Function

	''' <summary>
	''' Decides the note number for an imported header row by matching on external number, date,
	''' series and extension. On a match, the existing note's TB_NUMERO is reused, so the import
	''' overwrites that note. Otherwise a new number is taken from the progressive counter. The
	''' row's old number is first mapped to the chosen one so later line rows and the final save can
	''' find it.
	''' </summary>
	Protected Overloads Overrides Sub ImportaXML_PK_SetRenum(bDeleteDetails As Boolean)

		Dim OldPK As Long
		Dim w_NewPK As Long = 0
		Dim currGEA_Riferimento As GEA_Numero_Esterno
		Dim MySQL As String
		Dim rsChk As DBReader

		OldPK = Conv(DataRow_Salva("TB_NUMERO"), VariantType.Long, "")
		currGEA_Riferimento.Anno = Conv(DataRow_Salva("TB_ANNO_ES"), VariantType.Long, "")
		currGEA_Riferimento.Serie = Conv(DataRow_Salva("TB_TIPO_ES"), VariantType.String, "")
		currGEA_Riferimento.Numero = Conv(DataRow_Salva("TB_NUMERO_ES"), VariantType.Long, "")
		currGEA_Riferimento.Ext = Conv(DataRow_Salva("TB_TIPOEXT_ES"), VariantType.String, "")
		currGEA_Riferimento.Data = Conv(DataRow_Salva("TB_DATABOL_ES"), VariantType.Date, "")

		' Both ends of the BETWEEN use the same date value, and the year read above is not part of
		' the filter.
		MySQL = "SELECT * FROM " & Me.Table
		MySQL = MySQL & " WHERE TB_NUMERO_ES = " & CSQL(currGEA_Riferimento.Numero, ConvSQL.SQLInteger, False)
		MySQL = MySQL & " AND ( TB_DATABOL_ES BETWEEN " & CSQL(currGEA_Riferimento.Data, ConvSQL.SQLDate, False) & " AND " & CSQL(currGEA_Riferimento.Data, ConvSQL.SQLDate, False) & " ) "
		MySQL = MySQL & " AND TB_TIPO_ES = " & CSQL(currGEA_Riferimento.Serie, ConvSQL.SQLString, False)
		MySQL = MySQL & " AND TB_TIPOEXT_ES = " & CSQL(currGEA_Riferimento.Ext, ConvSQL.SQLString, False)

		rsChk = New DBReader(Nothing, Nothing, MySQL, False, Nothing, True)
		If rsChk.Read Then

			w_NewPK = Conv(rsChk.FieldValue("TB_NUMERO"), VariantType.Long, "")
			DataRow_Salva("TB_NUMERO") = w_NewPK

			' The found note's lines are deleted so the imported lines do not add to them. If the
			' delete fails, the note is not imported.
			If bDeleteDetails Then
				Try
					If ExecuteSQL_MultipleRows({"DELETE FROM " & Table_Details_Righe & " WHERE DB_NUMERO = " & CSQL(w_NewPK, ConvSQL.SQLLong, False)}, Nothing, "", Nothing, True, False) <> ErrInt.NoErr Then Throw New Exception("Righe DDT " & w_NewPK & " non eliminate")
				Catch ex As Exception
					Dim prova As String = ""
					' The reader is closed before rethrowing so an open reader is not left behind
					' when the delete fails.
					rsChk.Close()
					Throw
				End Try
			End If

		Else
			' With no existing note, the counter supplies a fresh number, and TB_RIFMOVMAG is
			' reset to 0 instead of keeping the imported value.
			w_NewPK = LeggiScriviTabellaProgressivi("TA_PRGEST", "BO", True, 0, 0)
			DataRow_Salva("TB_NUMERO") = w_NewPK
			DataRow_Salva("TB_RIFMOVMAG") = 0
		End If
		rsChk.Close() : rsChk = Nothing

		' The new number is stored with the old number as key; a zero number is skipped, and a
		' second header with the same old number would make Collection.Add throw on the duplicate
		' key.
		If w_NewPK Then ImportaXML_collNewPK.Add(w_NewPK, OldPK)

	End Sub

	''' <summary>
	''' Only rows of the line table are changed: their DB_NUMERO is looked up as a string key in the
	''' map. Any exception, including a key that is not in the map, is swallowed, so such a line
	''' keeps its imported number.
	''' </summary>
	Protected Overloads Overrides Sub ImportaXML_PK_GetRenum()
		Try
			If DataRow_Salva.Table.TableName = Table_Details_Righe Then
				Dim w_NewPK As Long
				w_NewPK = Conv(ImportaXML_collNewPK(CStr(DataRow_Salva("DB_NUMERO"))), VariantType.Long, "")
				DataRow_Salva("DB_NUMERO") = w_NewPK
			End If
		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Iterating the Collection yields its items, the new note numbers. Each note is reloaded by
	''' number and saved again, and the first failing save stops the rest.
	''' </summary>
	Protected Overloads Overrides Sub ImportaXML_PK_SalvaTuttiIRecord()
		Dim k As Long
		Try
			For Each k In ImportaXML_collNewPK
				Dim myOggi As New DDTClienti(k, True, Nothing, Nothing, Nothing, Nothing)
				myOggi.Salva(True, Nothing, Nothing, 0, True, True)
			Next
		Catch ex As Exception
			Throw
		End Try
	End Sub

	''' <summary>
	''' Builds the Word document path in the DOCUMENTI archive folder, copies the template there,
	''' fills the note and its print data, applies the text replacements and opens the result.
	''' Valorizza and Print run before the replacement step, which reads WordCollReplaceText.
	''' </summary>
	Public Sub GeneraFileDoc(FileDocTemplate As String)

		Dim sNumero As String
		Dim NewFileDoc As String
		Dim WordReplaceText As OFFICE_WORD_ReplaceText


		sNumero = Conv(W_Numero, VariantType.String, "")

		NewFileDoc = GetPath_Archivio("DOCUMENTI") & "\" & GetGEDNomeFile("")
		' The replace is case-sensitive, so only an upper-case ".PDF" extension becomes ".DOCX".
		NewFileDoc = NewFileDoc.Replace(".PDF", ".DOCX")
		IOFileCopy(FileDocTemplate, NewFileDoc, True)

		Me.Valorizza()
		MyBase.Print(Me.sModuloStampa, Me.Table_Details_Righe, DDTCliente_Righe, WordReplaceText)

		Word_DocX_ReplaceTextAndSave(NewFileDoc, WordCollReplaceText)

		ExecuteWinCmd(NewFileDoc, "", False, True)


	End Sub

	''' <summary>
	''' Writes one header row plus one row per line of note CodInput as semicolon-separated text to
	''' FileXLS. Lines are sorted by order number, then article. Each row loads the line through
	''' DataRow_Salva and DDTCliente_Riga_Current, so both are left holding the last line read.
	''' </summary>
	Public Sub EsportaDettagliSuExcel(Optional FileXLS As String = "", Optional CodInput As String = "")

		Dim collTMP As ArrayList
		Dim t As String

		'Creo il file per l'esportazione dei dettagli verso office 
		collTMP = New ArrayList : collTMP.Clear()
		t = ""
		t = t & "Ordine;"
		t = t & "Data Ordine;"
		t = t & "Codice Art.;"
		t = t & "Descrizione Articolo;"
		t = t & "Un.Mis.;"
		t = t & "Quantità;"
		t = t & "Prezzo;"
		t = t & "Sconti;"
		' The two empty headings sit above the second and third discount columns, keeping the
		' header at the same 12 columns as each data row.
		t = t & ";"
		t = t & ";"
		t = t & "Ns.ID Ord.;"
		t = t & "Vs.Rif.;"
		collTMP.Add(t)


		Dim MySQL As String
		MySQL = "SELECT * FROM " & Table_Details_Righe
		MySQL = MySQL & " WHERE DB_NUMERO = " & CSQL(CodInput, ConvSQL.SQLInteger, False)
		MySQL = MySQL & " ORDER BY DB_NUMORD, DB_ART"
		Dim rsDettagliDoc As DBMaster
		rsDettagliDoc = New DBMaster(Nothing, Nothing, MySQL, False, Nothing, True)

		' The loop runs MaxRows times and advances the cursor at the end; with no lines, only the
		' header is written.
		For i As Integer = 1 To rsDettagliDoc.MaxRows
			DataRow_Salva = rsDettagliDoc.DataRow

			Me.TrattaDettagliListaCampi(TipoTrattaCampi.Lettura, DDTCliente_Riga_Current, "")
			' The line's order is loaded to fill the order reference, date and customer reference
			' columns.
			Dim OrdCliPrec As New OrdineClienti(DDTCliente_Riga_Current.NumOrd, False, Nothing, Nothing, Nothing, Nothing)

			t = ""
			' Series and number are joined with no separator, so series "A" and number 15 give
			' "A15".
			t = t & Conv(OrdCliPrec.Num_Es.Serie, VariantType.String, "")
			t = t & Conv(OrdCliPrec.Num_Es.Numero, VariantType.String, "")
			t = t & ";"
			t = t & Conv(OrdCliPrec.Num_Es.Data, VariantType.String, "")
			t = t & ";"
			t = t & Conv(DDTCliente_Riga_Current.Prodotto.Art, VariantType.String, "")
			t = t & ";"
			t = t & Conv(DDTCliente_Riga_Current.Prodotto.DescrArt, VariantType.String, "")
			t = t & ";"
			t = t & Conv(DDTCliente_Riga_Current.Prodotto.Qta.UnMis, VariantType.String, "")
			t = t & ";"
			t = t & Conv(DDTCliente_Riga_Current.Prodotto.Qta.Qta, VariantType.String, "")
			t = t & ";"
			t = t & Conv(DDTCliente_Riga_Current.Prodotto.Pre.Prezzo, VariantType.String, "")
			t = t & ";"
			t = t & Conv(DDTCliente_Riga_Current.Prodotto.Pre.Sc1, VariantType.String, "")
			t = t & ";"
			t = t & Conv(DDTCliente_Riga_Current.Prodotto.Pre.Sc2, VariantType.String, "")
			t = t & ";"
			t = t & Conv(DDTCliente_Riga_Current.Prodotto.Pre.Sc3, VariantType.String, "")
			t = t & ";"
			t = t & Conv(DDTCliente_Riga_Current.NumOrd, VariantType.String, "")
			t = t & ";"
			t = t & Conv(OrdCliPrec.VsRif, VariantType.String, "")
			t = t & ";"

			collTMP.Add(t)

			rsDettagliDoc.MoveNextRow()
		Next
		rsDettagliDoc.Close()
		rsDettagliDoc = Nothing

		IOWriteTextFile(FileXLS, collTMP, False, False)

	End Sub

	''' <summary>
	''' Lets the user pick one open order of this customer, or all of them, and copies their
	''' remaining quantities into the note. It marks the order lines as delivered, saves the orders
	''' and then the note. It returns 0 only when the final save reports a positive result. Every
	''' early exit returns W_Numero instead, and problems with single orders are collected in
	''' ImportazioneOrdini_Warning.
	''' </summary>
	Public Function ImportaOrdiniClientiCompleti() As Long

		Dim m_Cliente As Anag
		Dim MySQL As String
		Dim rs As DBReader
		Dim DDTRiga As DDTCliente_Riga
		Dim RigaOrdCli As OrdiniCliente_Riga
		Dim MyListStr As String
		Dim MsgText As String
		Dim MsgTextBox As String
		Dim MyIDX As Integer
		Dim IDOrd As String
		Dim NumOrd As Long
		Dim NumOrdSel As Long
		Dim w_Ordine As OrdineClienti
		Dim bPrimaRiga As Boolean
		Dim coll As Collection

		ImportazioneOrdini_Warning = ""

		If CliForFat = "" Then
			Wpf_MessageBox("Cliente mancante", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.MessageBoxImage.None, System.Windows.MessageBoxResult.None, False, False)
			Return W_Numero
		End If

		m_Cliente = GetAnag(CliForFat)
		If m_Cliente.Exist = False Then
			Messaggio("Anagrafica non riconosciuta", "", True, False, False)
			Return W_Numero
		End If

		MySQL = "SELECT * FROM OR_TESTATA "
		MySQL = MySQL & " WHERE TO_CLIFAT = " & CSQL(CliForFat, ConvSQL.SQLString, False)
		MySQL = MySQL & " AND TO_TIPO = " & CSQL(Gea.GetGBL_TIPOORDINE_ORDINE_PERRICERCA, ConvSQL.SQLString, False)
		' Only orders of the search type that are not yet fully delivered are offered.
		MySQL = MySQL & " AND TO_EVASO = " & CSQL(False, ConvSQL.SQLBoolean, False)

		MyListStr = ""
		MyIDX = 0
		MsgText = Traduci("Inserire l'ID dell'ordine da importare", GlobalLanguage.Corrente, True, True, False)
		MsgTextBox = MsgText & vbCrLf
		MsgTextBox = MsgTextBox & "T - " & Traduci("Tutti", GlobalLanguage.Corrente, True, True, False) & vbCrLf

		rs = New DBReader(Nothing, Nothing, MySQL, False, Nothing, True)
		Do While rs.Read
			MyListStr = ""
			MyListStr = MyListStr + Conv(rs.FieldValue("TO_NUMERO"), VariantType.String, "") + " - "
			' Each menu line starts with the internal number the user must type; for example,
			' internal order 42 with external number 7 shows as "42 - Ord.N.7 del <date>".
			MyListStr = MyListStr & Traduci("Ord.N.", GlobalLanguage.Corrente, True, True, False) + Conv(rs.FieldValue("TO_NUMERO_ES"), VariantType.String, "") + " del " + Conv(rs.FieldValue("TO_DATAORD"), VariantType.String, "")
			MsgTextBox = MsgTextBox & MyListStr & vbCrLf
			MyIDX += 1
		Loop
		rs.Close()
		rs = Nothing

		If MyIDX = 0 Then
			Messaggio("Nessun documento trovato", "", True, False, False)
			Return W_Numero
		End If

		Dim w_ErrMsg As String
		w_ErrMsg = MsgText & vbCrLf & "Deve essere selezionato il numero sulla sinistra della riga oppure 'T' per evadere tutti gli ordini"

		NumOrdSel = -1
		IDOrd = Wpf_InputBox(MsgTextBox, "Importa Ordini", "T", False)
		If IDOrd = "" Then Return W_Numero

		' A positive number must appear as "n - " in the menu, and "t" or "T" keeps the query for
		' all orders. Anything else, including 0 or a negative number, shows the error and stops.
		If Conv(IDOrd, VariantType.Long, "") > 0 Then
			If InStr(MsgTextBox, IDOrd & " - ") = 0 Then
				Messaggio(w_ErrMsg, "", True, False, False)
				Return W_Numero
			End If
			NumOrdSel = Conv(IDOrd, VariantType.Long, "")
		ElseIf UCase(IDOrd) <> "T" Then
			Messaggio(w_ErrMsg, "", True, False, False)
			Return W_Numero
		End If

		If NumOrdSel > 0 Then
			' The filter is added to the same query, so the second read returns only the chosen
			' order.
			MySQL = MySQL & " AND TO_NUMERO = " & CSQL(NumOrdSel, ConvSQL.SQLLong, False)
		End If

		MyIDX = 0
		rs = New DBReader(Nothing, Nothing, MySQL, False, Nothing, True)
		Do While rs.Read

			MyIDX += 1

			NumOrd = Conv(rs.FieldValue("TO_NUMERO"), VariantType.Long, "")

			' An error on one order removes the rows already added for it, restores its charges
			' and lists it in the warnings; the next order is still read.
			Dim NumRigheDDT As Integer = DDTCliente_Righe.Count
			' The line count and the three charges are captured so a failing order can be undone
			' in the Catch block below.
			Dim SpImb_Prec As Double = SpImb, SpTrasp_Prec As Double = SpTrasp, SpMontaggio_Prec As Double = SpMontaggio
			Try
				w_Ordine = New OrdineClienti(NumOrd, True, Nothing, Nothing, Nothing, Nothing)
				If w_Ordine.Exist Then

					If Conv(w_Ordine.Pagam, VariantType.String, "") <> Conv(Me.Pagam, VariantType.String, "") Then
						ImportazioneOrdini_Warning = ImportazioneOrdini_Warning & "Ord.n." + Conv(w_Ordine.Num_Es.Numero, VariantType.String, "") + " : Pagamento diverso" + vbCrLf
					End If

					SpImb = SpImb + Conv(w_Ordine.SpImb, VariantType.Double, "")
					SpTrasp = SpTrasp + Conv(w_Ordine.SpTrasp, VariantType.Double, "")
					SpMontaggio = SpMontaggio + Conv(w_Ordine.SpMontaggio, VariantType.Double, "")

					' Carico le righe
					DDTRiga = New DDTCliente_Riga
					' When the setting is on, a description-only line with the order reference and
					' no unit is placed before that order's lines.
					If Gea.GetGBL_DDT_STAMPA_RIGARIFORDINE Then
						DDTRiga.SetDefault()
						DDTRiga.Prodotto.DescrArt = getDescrizioneRifOrdine(w_Ordine)
						DDTRiga.Prodotto.Qta.UnMis = ""
						DDTRiga.NumOrd = NumOrd
						DDTCliente_Righe.Add(DDTRiga)
					End If

					DDTRiga.SetDefault()

					bPrimaRiga = False
					coll = New Collection : ClearCollection(coll)
					For Each RigaOrdCli In w_Ordine.OrdiniCliente_Righe

						' With MAIRIGHEACORPO set on the customer, each order line with remaining
						' quantity becomes its own note line, and its VAT is recalculated from the
						' order's VAT.
						If m_Cliente.MAIRIGHEACORPO Then
							' Caso in cui non bisogna considerare le righe ascorpo delle anagrafiche / articolo
							' Carico le righe non evase o parzialmente evase
							If RigaOrdCli.QtaRim.Qta > 0 Then

								DDTRiga.Prodotto = RigaOrdCli.Prodotto
								DDTRiga.Prodotto.Qta = RigaOrdCli.QtaRim
								DDTRiga.NumOrd = NumOrd

								' Controllo le aliquote iva
								DDTRiga.Prodotto.Iva = CalcolaIVAdaRigaDocImportato(RigaOrdCli.Prodotto, w_Ordine.Iva)

								DDTCliente_Righe.Add(DDTRiga)
							End If

						ElseIf RigaOrdCli.QtaRim.Qta > 0 Then
							Dim ArtAnag As Maga
							ArtAnag = New Maga(RigaOrdCli.Prodotto.Art, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
							' Otherwise the first line with remaining quantity, and any line whose
							' article has RIGHEACORPO, starts a new pending line. Before that, the
							' previous pending line is added. Other lines are merged into the
							' pending one.
							If ArtAnag.RIGHEACORPO Or bPrimaRiga = False Then

								' Il primo elemento sommo gli importi e faccio l'unica riga nel DDT
								If bPrimaRiga = True Then
									DDTRiga.NumOrd = NumOrd
									DDTCliente_Righe.Add(DDTRiga)
								End If

								bPrimaRiga = True
								DDTRiga.SetDefault()

								' Carico le righe non evase o parzialmente evase
								DDTRiga.Prodotto = RigaOrdCli.Prodotto
								DDTRiga.Prodotto.Qta = RigaOrdCli.QtaRim


							Else
								' Sommo l'importo della riga da accorpare
								Dim ImpRiga As Double
								Dim ImpRigaImportata As Double
								ImpRiga = CalcolaImporto(DDTRiga.Prodotto.Pre, DDTRiga.Prodotto.Qta.Qta, 0)
								ImpRigaImportata = CalcolaImporto(RigaOrdCli.Prodotto.Pre, RigaOrdCli.QtaRim.Qta, 0)
								Dim ImpTotRiga As Double = Conv(ImpRiga, VariantType.Double, "") + Conv(ImpRigaImportata, VariantType.Double, "")

								If DDTRiga.Prodotto.Qta.Qta = 0 Then DDTRiga.Prodotto.Qta.Qta = 1

								' The merged amount is spread over the pending quantity, treated
								' as 1 when it is 0. For example, if the pending line (quantity 2)
								' comes to 100 and the merged line to 30, the new unit price is
								' 130 / 2 = 65.
								ImpTotRiga = Arrotonda(Conv(ImpTotRiga, VariantType.Double, "") / Conv(DDTRiga.Prodotto.Qta.Qta, VariantType.Single, ""), GBL_ARROTONDAMENTO_EURO, False)

								' Inserisco il prezzo della singola unita
								DDTRiga.Prodotto.Pre.Prezzo = Conv(ImpTotRiga, VariantType.Double, "")
								' Carico l'imposta
								DDTRiga.Prodotto.Iva = w_Ordine.Iva

								' Azzero le percentuali inserite sull'Ordine in quanto ho ricalcolato il prezzo unitario
								' anche scorporando dall'ordine le percentuali inserite
								DDTRiga.Prodotto.Pre.Sc1 = 0
								DDTRiga.Prodotto.Pre.Sc2 = 0
								DDTRiga.Prodotto.Pre.Sc3 = 0


								DDTRiga.Prodotto.Pre.ProvvAg = RigaOrdCli.Prodotto.Pre.ProvvAg
								DDTRiga.Prodotto.Pre.ProvvSub = RigaOrdCli.Prodotto.Pre.ProvvSub

								' Commission percentages come from the merged line, while the
								' commission amounts accumulate.
								DDTRiga.Prodotto.Pre.ImpProvvAg += RigaOrdCli.Prodotto.Pre.ImpProvvAg
								DDTRiga.Prodotto.Pre.ImpProvvSub += RigaOrdCli.Prodotto.Pre.ImpProvvSub

								DDTRiga.Prodotto.Importo = CalcolaImporto(DDTRiga.Prodotto.Pre, DDTRiga.Prodotto.Qta.Qta, 0)
								DDTRiga.Prodotto.Importo_InEuro = ConvertiValutaEuro(DDTRiga.Prodotto.Importo, Valuta)

							End If

						End If

						' Aggiorno le righe evase
						RigaOrdCli.QtaCons = RigaOrdCli.Prodotto.Qta
						coll.Add(RigaOrdCli)
					Next
					' The last pending line is still unsaved after the loop and is added here.
					If bPrimaRiga Then
						' A questo punto aggiungo l'ultima riga creata
						' nel caso le aliquote dell'ordine di provenienza siano tutte ad aliquota 0
						DDTRiga.NumOrd = NumOrd
						DDTCliente_Righe.Add(DDTRiga)
					End If
					w_Ordine.OrdiniCliente_Righe = coll
					w_Ordine.Salva(True, Nothing, Nothing, 0, True)
				End If

			Catch ex As Exception
				' Lines added for this order are removed from the end until the count matches the
				' value captured before it.
				Do While DDTCliente_Righe.Count > NumRigheDDT
					DDTCliente_Righe.Remove(DDTCliente_Righe.Count)
				Loop
				SpImb = SpImb_Prec : SpTrasp = SpTrasp_Prec : SpMontaggio = SpMontaggio_Prec
				ImportazioneOrdini_Warning = ImportazioneOrdini_Warning & "Ord.n." + Conv(NumOrd, VariantType.String, "") + " : non importato - " + ex.Message + vbCrLf
			End Try

		Loop
		rs.Close()
		rs = Nothing

		' When the save does not report success and no order row was read, the selection error is
		' shown again.
		If Salva(True, Nothing, Nothing, 0, True, True) > 0 Then
			Return 0
		ElseIf MyIDX = 0 Then
			Wpf_MessageBox(w_ErrMsg, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.MessageBoxImage.None, System.Windows.MessageBoxResult.None, False, False)
			Return W_Numero
		End If

		Return W_Numero

	End Function

End Class
