' Imports supplier invoices from a text file in which each line is a record whose first field's
' first letter marks its kind: a "T" line opens a document header and the "D" lines after it are
' its rows. ImportaDaCSV reads all lines into a list and walks them with one shared counter,
' conta. The outer loop finds each header and builds a FatturaFornitore from it. An inner loop
' advances the same counter to collect the rows, saves the document when the next header or the
' end of file is reached, then hands control back to the outer loop. Counts of saved documents and
' added rows go to an optional progress label.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports System
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.IO

Partial Public Class FatturaFornitore
	Inherits Documenti


	''' <summary>
	''' Returns how many documents were saved with a zero result from Salva. LabelCounter is only
	''' passed through to LabelEstr_SetText, so it can stay Nothing.
	''' </summary>
	Public Function ImportaDaCSV(FileCSV As String, Optional LabelCounter As Object = Nothing) As Integer
		' Every Exit Function below returns this 0; the normal end and an unknown document type
		' return TRigheReg.
		ImportaDaCSV = Nothing
		' A missing file returns 0 before anything is read or shown.
		If Not IOExist(FileCSV) Then Exit Function


		Dim ElencoRighe As New System.Collections.ArrayList		' Memorizza l'elenco delle righe nel file
		' Element conta - 1 of this list is the line being processed, because conta is 1-based and
		' is incremented before each read.
		ElencoRighe = IOReadTextFile_ArrayList(FileCSV)
		Dim conta As Integer
		Dim i As Integer
		Dim TRighe As Integer
		Dim TRigheReg As Integer
		Dim TRighePos As Integer
		Dim SingRiga As String				' Riga del file che verra' processata
		Dim Variante As String
		Dim TipoDoc As String
		Dim Lotto As String
		Dim DataDoc As Date
		Dim NumDoc As Long
		Dim SerieDoc As String
		Dim ExtDoc As String
		Dim Cod_Clien As String
		Dim Cod_ClienDest As String
		Dim RagSoc As String
		Dim Indi As String
		Dim zip As String
		Dim Com As String
		Dim Prov As String
		Dim PartitaIVA As String
		Dim CodFiscale As String
		Dim Telefono As String
		Dim Fax As String
		Dim Email As String
		Dim CodEsenz As String
		Dim TipoPag As String
		Dim Valuta As String
		Dim IBAN As String
		Dim BancaAppoggio As String
		Dim Vs_Rif As String
		Dim ScontoAgg As Single
		Dim DataCons As Date
		Dim PercIva As Single
		Dim CodAgente As String
		Dim CodSubAgente As String
		Dim CodProgetto As String
		Dim SpTrasporto As Double
		Dim SpImballo As Double
		Dim SpMontaggio As Double
		Dim SpIncasso As Double
		Dim SpBolli As Double
		Dim Note As String
		Dim Jolly(10) As String
		Dim CodNatura As String
		Dim DataBolloNatura As Date
		Dim NumBolloNatura As String
		Dim CapaBolloNatura As String
		Dim MezzoNatura As String
		Dim ExtraNatura As String

		Dim RifB_Data As Date
		Dim RifB_Num As Long
		Dim RifB_Tip As String
		Dim RifB_TipoBolExt As String
		Dim DataScadLotto As Date
		Dim Qta As Single
		Dim Prezzo As Double
		Dim Sc1 As Single
		Dim Sc2 As Single
		Dim Sc3 As Single
		Dim PercIvaRiga As Single
		Dim ProvvAg As Single
		Dim ProvvSub As Single

		Dim IsNC As Boolean
		Dim Riga As FattureFornitore_Riga
		Dim Art_Cod As String
		Dim Art_Descr As String
		Dim LabelText As String
		Dim oMaga As Maga


		' Every loop bound, the first-record checks and the skipped-line figure in the progress
		' text are based on this line count.
		TRighe = ElencoRighe.Count

		Dim blocco As String
		conta = 0
		TRigheReg = 0
		TRighePos = 0
		' Lines that are neither a header nor inside a header's row block fall through this loop
		' untouched, for example "D" lines before the first "T" line or blank lines.
		Do While conta < TRighe
			conta = conta + 1
			SingRiga = ElencoRighe(conta - 1)

			Try
				' Field 1 of the line holds the record kind in its first character; for a header,
				' characters 2 and 3 hold the document type, so a first field of "tab" gives
				' TipoDoc "AB".
				blocco = Conv(CampoMemoRigaColonna(SingRiga, 1, 1), VariantType.String)


				If UCase(Mid(blocco, 1, 1)) = "T" Then
					'Intercetta sempre il tipo doc
					TipoDoc = ""
					' A header whose first field is just "T" leaves TipoDoc empty, and the new
					' document keeps whatever type FatturaFornitore sets by default.
					If Not Mid(UCase(blocco), 2, 2) = "" Then
						TipoDoc = Mid(UCase(blocco), 2, 2)
						Dim oTipo As TipoFatture
						oTipo = GetTipoFat(TipoDoc)
						If Not oTipo.Exist Then
							Messaggio("Il tipo documento " & TipoDoc & " non esiste" & vbCrLf & "Il processo è stato interrotto", "", True, False, False)
							' Unlike the Exit Function paths, this returns the documents already
							' saved, so an unknown type partway through the file keeps and reports
							' the earlier imports.
							Return TRigheReg
						End If
					End If

					' Header values are read by fixed column position. Columns 36 to 39 are not
					' read, column 40 is the note and 41 to 50 are the ten free fields.
					DataDoc = Conv(CampoMemoRigaColonna(SingRiga, 1, 2), VariantType.Date)
					NumDoc = Conv(CampoMemoRigaColonna(SingRiga, 1, 3), VariantType.Long)
					SerieDoc = Conv(CampoMemoRigaColonna(SingRiga, 1, 4), VariantType.String)
					ExtDoc = Conv(CampoMemoRigaColonna(SingRiga, 1, 5), VariantType.String)
					Cod_Clien = Conv(CampoMemoRigaColonna(SingRiga, 1, 6), VariantType.String)
					Cod_ClienDest = Conv(CampoMemoRigaColonna(SingRiga, 1, 7), VariantType.String)
					RagSoc = Conv(CampoMemoRigaColonna(SingRiga, 1, 8), VariantType.String)
					Indi = Conv(CampoMemoRigaColonna(SingRiga, 1, 9), VariantType.String)
					zip = Conv(CampoMemoRigaColonna(SingRiga, 1, 10), VariantType.String)
					Com = Conv(CampoMemoRigaColonna(SingRiga, 1, 11), VariantType.String)
					Prov = Conv(CampoMemoRigaColonna(SingRiga, 1, 12), VariantType.String)
					PartitaIVA = Conv(CampoMemoRigaColonna(SingRiga, 1, 13), VariantType.String)
					' An all-digit VAT number shorter than 11 characters goes through a Long,
					' which drops any leading zeros, and is then rebuilt by ConvNSConZero at width
					' 11.
					If PartitaIVA <> "" Then
						If Len(PartitaIVA) < 11 AndAlso IsNumeric(PartitaIVA) Then
							PartitaIVA = ConvNSConZero(Conv(PartitaIVA, VariantType.Long), 11)
						End If
					End If
					CodFiscale = Conv(CampoMemoRigaColonna(SingRiga, 1, 14), VariantType.String)
					Telefono = Conv(CampoMemoRigaColonna(SingRiga, 1, 15), VariantType.String)
					Fax = Conv(CampoMemoRigaColonna(SingRiga, 1, 16), VariantType.String)
					Email = Conv(CampoMemoRigaColonna(SingRiga, 1, 17), VariantType.String)
					IsNC = False
					' Only an exact "S" marks a credit note; any other value, including "s",
					' leaves IsNC False.
					If Conv(CampoMemoRigaColonna(SingRiga, 1, 18), VariantType.String) = "S" Then IsNC = True
					TipoPag = Conv(CampoMemoRigaColonna(SingRiga, 1, 19), VariantType.String)
					Valuta = Conv(CampoMemoRigaColonna(SingRiga, 1, 20), VariantType.String)
					IBAN = Conv(CampoMemoRigaColonna(SingRiga, 1, 21), VariantType.String)
					BancaAppoggio = Conv(CampoMemoRigaColonna(SingRiga, 1, 22), VariantType.String)
					Vs_Rif = Conv(CampoMemoRigaColonna(SingRiga, 1, 23), VariantType.String)
					ScontoAgg = Conv(CampoMemoRigaColonna(SingRiga, 1, 24), VariantType.Single)
					PercIva = Conv(CampoMemoRigaColonna(SingRiga, 1, 25), VariantType.Single)
					CodEsenz = Conv(CampoMemoRigaColonna(SingRiga, 1, 26), VariantType.String)
					DataCons = Conv(CampoMemoRigaColonna(SingRiga, 1, 27), VariantType.Date)
					CodAgente = Conv(CampoMemoRigaColonna(SingRiga, 1, 28), VariantType.String)
					CodSubAgente = Conv(CampoMemoRigaColonna(SingRiga, 1, 29), VariantType.String)
					CodProgetto = Conv(CampoMemoRigaColonna(SingRiga, 1, 30), VariantType.String)
					SpTrasporto = Conv(CampoMemoRigaColonna(SingRiga, 1, 31), VariantType.Double)
					SpImballo = Conv(CampoMemoRigaColonna(SingRiga, 1, 32), VariantType.Double)
					SpMontaggio = Conv(CampoMemoRigaColonna(SingRiga, 1, 33), VariantType.Double)
					SpIncasso = Conv(CampoMemoRigaColonna(SingRiga, 1, 34), VariantType.Double)
					SpBolli = Conv(CampoMemoRigaColonna(SingRiga, 1, 35), VariantType.Double)
					Note = Conv(CampoMemoRigaColonna(SingRiga, 1, 40), VariantType.String)

					' Index 0 of Jolly is never used; slots 1 to 10 match the document's
					' free-field numbers.
					For i = 1 To 10
						Jolly(i) = Conv(CampoMemoRigaColonna(SingRiga, 1, 40 + i), VariantType.String)
					Next

					CodNatura = Conv(CampoMemoRigaColonna(SingRiga, 1, 51), VariantType.String)
					DataBolloNatura = Conv(CampoMemoRigaColonna(SingRiga, 1, 52), VariantType.Date)
					NumBolloNatura = Conv(CampoMemoRigaColonna(SingRiga, 1, 53), VariantType.String)
					CapaBolloNatura = Conv(CampoMemoRigaColonna(SingRiga, 1, 54), VariantType.String)
					MezzoNatura = Conv(CampoMemoRigaColonna(SingRiga, 1, 55), VariantType.String)
					ExtraNatura = Conv(CampoMemoRigaColonna(SingRiga, 1, 56), VariantType.String)

					Dim oDestDiv As New ClsB_Base.Global.Global_DatiAnag
					' Long names and addresses are split into two 30-character halves. A
					' 45-character name gives 30 characters in RagSoc and 15 in RagSoc2, and
					' anything past 60 characters is dropped.
					oDestDiv.RagSoc = Conv(Mid(RagSoc, 1, 30), VariantType.String)
					oDestDiv.RagSoc2 = Conv(Mid(RagSoc, 31, 30), VariantType.String)
					oDestDiv.Indi = Conv(Mid(Indi, 1, 30), VariantType.String)
					oDestDiv.Indi2 = Conv(Mid(Indi, 31, 30), VariantType.String)
					oDestDiv.Zip = Conv(zip, VariantType.String)
					oDestDiv.Com = Conv(Com, VariantType.String)
					oDestDiv.Prov = Conv(Prov, VariantType.String)
					oDestDiv.Naz = ""
					oDestDiv.Telefono = Conv(Telefono, VariantType.String)
					oDestDiv.Fax = Conv(Fax, VariantType.String)
					oDestDiv.EMail = Conv(Email, VariantType.String)
					oDestDiv.Web = ""
					oDestDiv.Cell = ""

					' conta is 1 only when the file's very first line is a header, so the
					' confirmation appears once and only in that case. Answering No returns 0
					' before anything has been saved.
					If conta = 1 Then
						' Verifica sulla prima registrazione, verifica che tutto sia stato riconosciuto, in particolare 
						' la Cod_Clie, il codice pagamento, il codice Valuta etc... perche' facendo N.P per ogni creazione di registraz 
						' ci mette una vita.
						If Not IsWebProject() Then
							LabelText = Traduci("Verificare che la prima registrazione sia stata riconosciuta correttamente") & vbCrLf
							LabelText &= vbCrLf
							LabelText &= "Numero : " & NumDoc & vbCrLf
							LabelText &= "Data : " & DataDoc & vbCrLf
							LabelText &= "Codice : " & Cod_Clien & vbCrLf
							LabelText &= "Provenienza Merce (Opzionale) : " & RagSoc & vbCrLf
							LabelText &= vbTab & Indi & vbCrLf
							LabelText &= vbTab & zip & " " & Com & " " & Prov & " " & vbCrLf
							LabelText &= "Codice Pagamento : " & TipoPag & vbCrLf
							LabelText &= "Divisa : " & Conv(Valuta, VariantType.String) & vbCrLf
							LabelText &= vbCrLf
							LabelText &= Traduci("Si vuole procedere ?") & vbCrLf
							If Wpf_MessageBox(LabelText, Traduci("Conferma"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.No Then
								Exit Function
							End If
						End If
					End If

					' The code read from the file is replaced by the value returned here. The
					' address data built above, the VAT number and the fiscal code are passed
					' along with it.
					Cod_Clien = GetCodiceClienteOrInsertAnag(Cod_Clien, oDestDiv, PartitaIVA, CodFiscale, "", "")
					' An empty destination code makes the supplier its own destination.
					If Conv(Cod_ClienDest, VariantType.String) = "" Then Cod_ClienDest = Cod_Clien
					Dim oRegistraz As New FatturaFornitore
					If Not TipoDoc = "" Then oRegistraz.TipoDocumento = TipoDoc
					oRegistraz.Num_Es.Data = Conv(DataDoc, VariantType.Date)
					' The year of the numbering comes from the document date, not from today.
					oRegistraz.Num_Es.Anno = oRegistraz.Num_Es.Data.Year
					oRegistraz.Num_Es.Numero = NumDoc
					oRegistraz.Num_Es.Serie = Conv(SerieDoc, VariantType.String)
					oRegistraz.Num_Es.Ext = Conv(ExtDoc, VariantType.String)

					' Registration, competence and VAT settlement dates are all today's date,
					' whatever the document date is.
					oRegistraz.DataReg = Now.Date
					oRegistraz.DataComp = Now.Date
					oRegistraz.DataLiqIVA = Now.Date
					oRegistraz.CliForFat = Cod_Clien
					oRegistraz.CliForDest = Cod_ClienDest
					' These run after CliForFat and CliForDest are assigned. Every field set from
					' the file below comes after them, so file values are applied last.
					oRegistraz.CambioCliForFat(Cod_Clien)
					oRegistraz.CambioCliForDest(Cod_ClienDest)

					' Inserimento Dest_Div ( Folder Indirizzo di spedizione )
					If Not RagSoc = "" Then
						oRegistraz.DatiAnagSped.RagSoc = Conv(Mid(RagSoc, 1, 30), VariantType.String)
						oRegistraz.DatiAnagSped.RagSoc2 = Conv(Mid(RagSoc, 31, 30), VariantType.String)
					End If
					If Not Indi = "" Then
						oRegistraz.DatiAnagSped.Indi = Conv(Mid(Indi, 1, 30), VariantType.String)
						oRegistraz.DatiAnagSped.Indi2 = Conv(Mid(Indi, 31, 30), VariantType.String)
						oRegistraz.DatiAnagSped.Zip = Conv(zip, VariantType.String)
						oRegistraz.DatiAnagSped.Com = Conv(Com, VariantType.String)
						oRegistraz.DatiAnagSped.Prov = Conv(Prov, VariantType.String)
					End If

					If IsNC Then
						' The credit-note flag takes precedence over the type read from the
						' header's first field.
						oRegistraz.TipoDocumento = GetGBL_TIPOFATTURA_NOTACREDITO()
					End If

					' Payment, currency, bank, agent, sub-agent and project are only overwritten
					' when the file gives a value, so empty columns keep the values already on the
					' document.
					If Not Conv(TipoPag, VariantType.String) = "" Then
						oRegistraz.Pagam = Conv(TipoPag, VariantType.String)
					End If
					If Not Conv(Valuta, VariantType.String) = "" Then
						oRegistraz.Valuta = Conv(Valuta, VariantType.String)
					End If
					If Not Conv(IBAN, VariantType.String) = "" Then
						oRegistraz.BancaAppoggio.IBAN = Conv(IBAN, VariantType.String)
					End If
					If Not Conv(BancaAppoggio, VariantType.String) = "" Then oRegistraz.BancaAppoggio.Banca = Conv(BancaAppoggio, VariantType.String)
					oRegistraz.VsRif = Vs_Rif
					oRegistraz.ScontoAgg = ScontoAgg
					oRegistraz.Iva.PercIVA = PercIva
					oRegistraz.Iva.Esenz = CodEsenz
					' Delivery dates on or before the cut-off literal, including any empty column
					' that converts to an early date, leave DataCons unchanged.
					If DataCons > #1/1/2020# Then oRegistraz.DataCons = Conv(DataCons, VariantType.Date)
					If Not Conv(CodAgente, VariantType.String) = "" Then
						oRegistraz.Agente = Conv(CodAgente, VariantType.String)
					End If
					If Not Conv(CodSubAgente, VariantType.String) = "" Then
						oRegistraz.SubAgente = Conv(CodSubAgente, VariantType.String)
					End If
					If Not Conv(CodProgetto, VariantType.String) = "" Then
						oRegistraz.Progetto = Conv(CodProgetto, VariantType.String)
					End If
					oRegistraz.SpTrasp = SpTrasporto
					oRegistraz.SpImb = SpImballo
					oRegistraz.SpMontaggio = SpMontaggio
					oRegistraz.SpIncasso = SpIncasso
					oRegistraz.SpBolli = SpBolli
					oRegistraz.Note = Note
					For i = 1 To 10
						If Not Conv(Jolly(i), VariantType.String) = "" Then
							oRegistraz.Jolly.SetJolly(i, Conv(Jolly(i), VariantType.String))
						End If
					Next


					' The rows collection is emptied before the inner loop fills it with this
					' header's rows.
					oRegistraz.FattureFornitore_Righe.Clear()

					' This loop shares conta with the outer loop, so every line it consumes is not
					' visited again by the outer loop.
					Do
						conta = conta + 1
						If conta > TRighe Then
							'Se ho già finito il file esco
							Exit Do
						End If
						SingRiga = ElencoRighe(conta - 1)
						blocco = Conv(CampoMemoRigaColonna(SingRiga, 1, 1), VariantType.String)

						If UCase(Mid(blocco, 1, 1)) = "T" Then
							' Fine di questa testata e passo alla prossima
							conta = conta - 1
							Exit Do
						End If

						' Lines inside a block that are neither "T" nor "D" are passed over
						' without counting as rows.
						If UCase(Mid(blocco, 1, 1)) = "D" Then

							' Gestione della Riga
							Art_Cod = Conv(CampoMemoRigaColonna(SingRiga, 1, 2), VariantType.String)
							Art_Descr = Conv(CampoMemoRigaColonna(SingRiga, 1, 3), VariantType.String)
							Variante = Conv(CampoMemoRigaColonna(SingRiga, 1, 4), VariantType.String)
							Qta = Conv(CampoMemoRigaColonna(SingRiga, 1, 5), VariantType.Single)
							Prezzo = Conv(CampoMemoRigaColonna(SingRiga, 1, 6), VariantType.Double)
							Sc1 = Conv(CampoMemoRigaColonna(SingRiga, 1, 7), VariantType.Single)
							Sc2 = Conv(CampoMemoRigaColonna(SingRiga, 1, 8), VariantType.Single)
							Sc3 = Conv(CampoMemoRigaColonna(SingRiga, 1, 9), VariantType.Single)
							PercIvaRiga = Conv(CampoMemoRigaColonna(SingRiga, 1, 10), VariantType.Single)
							CodEsenz = Conv(CampoMemoRigaColonna(SingRiga, 1, 11), VariantType.String)
							' An exemption code that GetEsenz does not find is cleared rather than
							' stopping the import.
							If Not Conv(CodEsenz, VariantType.String) = "" Then
								Dim oEsenz As Esenzione = GetEsenz(CodEsenz)
								If Not oEsenz.Exist Then CodEsenz = ""
							End If
							RifB_Data = Conv(CampoMemoRigaColonna(SingRiga, 1, 12), VariantType.Date)
							RifB_Num = Conv(CampoMemoRigaColonna(SingRiga, 1, 13), VariantType.Long)
							RifB_Tip = Conv(CampoMemoRigaColonna(SingRiga, 1, 14), VariantType.String)
							RifB_TipoBolExt = Conv(CampoMemoRigaColonna(SingRiga, 1, 15), VariantType.String)
							Lotto = Conv(CampoMemoRigaColonna(SingRiga, 1, 16), VariantType.String)
							DataScadLotto = Conv(CampoMemoRigaColonna(SingRiga, 1, 17), VariantType.Date)
							ProvvAg = Conv(CampoMemoRigaColonna(SingRiga, 1, 18), VariantType.Single)
							ProvvSub = Conv(CampoMemoRigaColonna(SingRiga, 1, 19), VariantType.Single)

							Dim Informaz_ As String
							' This column is stored as the row's note.
							Informaz_ = Conv(CampoMemoRigaColonna(SingRiga, 1, 20), VariantType.String)

							' Row free fields are in columns 21 to 30, reusing the same Jolly
							' array as the header after the header values were applied.
							For i = 1 To 10
								Jolly(i) = Conv(CampoMemoRigaColonna(SingRiga, 1, 20 + i), VariantType.String)
							Next

							If conta = 2 Then
								' Verifica sulla prima riga, verifica che tutto sia stato riconosciuto, in particolare 
								' la Cod_Art
								If Not IsWebProject() Then
									LabelText = Traduci("Verificare che la prima riga sia stata riconosciuta correttamente") & vbCrLf
									LabelText &= vbCrLf
									LabelText &= "Codice : " & Art_Cod & vbCrLf
									LabelText &= "Descrizione : " & Art_Descr & vbCrLf
									LabelText &= "Variante : " & Variante & vbCrLf
									LabelText &= "Quantita : " & Qta & " " & vbCrLf
									LabelText &= "Prezzo : " & Prezzo & vbCrLf
									LabelText &= "% IVA (0=IVA Ordinaria) : " & Conv(PercIvaRiga, VariantType.String) & vbCrLf
									LabelText &= "Cod.Esenzione : " & Conv(CodEsenz, VariantType.String) & vbCrLf
									LabelText &= vbCrLf
									LabelText &= Traduci("Si vuole procedere ?") & vbCrLf
									If Wpf_MessageBox(LabelText, Traduci("Conferma"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = System.Windows.Forms.DialogResult.No Then
										Exit Function
									End If
								End If
							End If

							Riga = New FattureFornitore_Riga
							Riga.Prodotto.Art = Art_Cod
							Riga.Prodotto.DescrArt = Art_Descr

							' An article code not yet in the warehouse is created with only the
							' description from the file, so later rows with the same code find it.
							oMaga = New Maga(Art_Cod)
							If Not oMaga.Exist Then
								oMaga.Descri = Art_Descr
								oMaga.Salva()
							End If

							Riga.Prodotto.Qta.Qta = Conv(Qta, VariantType.Single)
							' Qta_TC keeps the quantity as text next to the numeric value.
							Riga.Prodotto.Qta.Qta_TC = Conv(Qta, VariantType.String)
							' The unit of measure always comes from the article record, never from
							' the file.
							Riga.Prodotto.Qta.UnMis = Conv(oMaga.UnMis1, VariantType.String)

							Riga.Prodotto.Pre.Prezzo = Conv(Prezzo, VariantType.Double)
							Riga.Prodotto.Pre.Sc1 = Conv(Sc1, VariantType.Single)
							Riga.Prodotto.Pre.Sc2 = Conv(Sc2, VariantType.Single)
							Riga.Prodotto.Pre.Sc3 = Conv(Sc3, VariantType.Single)
							Riga.Prodotto.Iva.PercIVA = PercIvaRiga
							Riga.Prodotto.Iva.Esenz = CodEsenz

							' The purchase account and free fields start from the article record.
							' The row's non-empty free-field columns then override them slot by
							' slot below.
							Riga.Prodotto.Contropartita = oMaga.ContrAcq
							Riga.Prodotto.Jolly = oMaga.Jolly

							Riga.RifBol.Data = Conv(RifB_Data, VariantType.Date)
							Riga.RifBol.Num = RifB_Num
							Riga.RifBol.Tipo = Conv(RifB_Tip, VariantType.String)
							Riga.RifBol.TipoBolExt = Conv(RifB_TipoBolExt, VariantType.String)
							Riga.Prodotto.Lotto = Lotto
							Riga.Prodotto.Pre.ProvvAg = ProvvAg
							Riga.Prodotto.Pre.ProvvSub = ProvvSub
							Riga.Prodotto.Note = Informaz_

							For i = 1 To 10
								If Not Conv(Jolly(i), VariantType.String) = "" Then
									Riga.Prodotto.Jolly.SetJolly(i, Conv(Jolly(i), VariantType.String))
								End If
							Next

							' CalcolaConai runs after all product values are set and before the
							' row is added to the document.
							CalcolaConai(Riga.Prodotto)

							oRegistraz.FattureFornitore_Righe.Add(Riga)
							' TRighePos counts rows added in memory, even if the document is later
							' not saved.
							TRighePos = TRighePos + 1
						End If
					Loop

					Dim RtnSalva As Integer
					' A return of 0 from Salva counts as a saved document; any other value leaves
					' the count unchanged.
					RtnSalva = oRegistraz.Salva(True, Nothing, Nothing, 0, True)
					If RtnSalva = 0 Then TRigheReg = TRigheReg + 1

					LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " : " & TRigheReg & " e " & TRighePos & " righe, Saltate : " & conta - TRigheReg - TRighePos & " (Tot." & TRighe & ")", True)
				End If
			Catch ex As Exception
				' Any error is logged with the current line number and the loop goes on from the
				' next line. If it happens inside a row block, that document is not saved and its
				' remaining "D" lines are passed over by the outer loop.
				Dim Errore As New ClsB_Base.Errore
				Errore.ManagedInternalError("", MyBase.GetType.ToString, ErrInt.DbInsertFailed, Traduci("Operazione fallita") & " Errore sulla riga " & conta)
			End Try
		Loop

		' The final label shows only the count of saved documents, replacing the detailed progress
		' text.
		LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate") & " : " & TRigheReg, True)
		Return TRigheReg
	End Function

End Class
