' Exports issued and received invoices in a registration-date range as DatiFattura XML files, and
' can also write a cancellation file that names an earlier file's IdFile. Spesometro_2017 reads
' invoice headers and filters them by invoice-type flags and by per-party or per-invoice
' overrides. For each kept invoice it writes the counterparty block and the VAT summary lines into
' a file that Testata opened and Coda later closes. Testata, Annullamento and Coda share the
' module-level web file name and memory stream, so each opened file must be finished by Coda
' before the next one starts. A path starting with "WEB" sends each finished file as an HTTP
' download instead of writing it to disk, and the four public totals are summed again on every
' run.
Imports System.Web

Module Spesometro2017
   ''' <summary>
   ''' Running taxable and VAT totals over the issued (DTE) invoices that pass the filters. They are
   ''' reset at the start of each Spesometro_2017 run and left for callers to read after it returns.
   ''' </summary>
   Public SP2017_TotImpon_DTE As Double = 0
   Public SP2017_TotIVA_DTE As Double = 0
   ''' <summary>
   ''' Same totals for received (DTR) invoices, reset and summed the same way in the second pass.
   ''' </summary>
   Public SP2017_TotImpon_DTR As Double = 0
   Public SP2017_TotIVA_DTR As Double = 0

   ''' <summary>
   ''' Set by Testata or Annullamento to the bare file name when the path starts with WEB, and to
   ''' empty otherwise. Coda treats a non-empty value as the signal to send MyStream as a download.
   ''' </summary>
   Private Spesometro_2017_NomefileWeb As String = ""
   ''' <summary>
   ''' Buffer that the web-mode writer targets. Every Testata or Annullamento call replaces it, so
   ''' the writer from the previous call must already have been closed by Coda.
   ''' </summary>
   Private Spesometro_2017_MyStream As System.IO.MemoryStream = Nothing


   ''' <summary>
   ''' Runs the full export: it loads the type lists, then makes a DTE pass over client invoices and
   ''' a DTR pass over supplier invoices. Each pass is split into files of at most MaxNFatt
   ''' invoices. Per-invoice failures go into ListaErrori instead of stopping the run, and the
   ''' return value is always 0. The first DTE file uses NBloccoFattTratt as given, and each later
   ''' file takes the next block number.
   ''' </summary>
   Public Function Spesometro_2017(ByVal NomePath As String,
                                   ByVal DaDataReg As Date,
                                   ByVal ADataReg As Date,
                                   ByVal CFDichiarante As String,
                                   ByVal CaricaDichiarante As String,
                                   ByVal MaxNFatt As Integer,
                                   ByVal EstraiDTE As Boolean,
                                   ByVal EstraiDTR As Boolean,
                                   ByVal ProgressBar As Object, Optional NBloccoFattTratt As Integer = 0) As Integer
      ClsB_Base.Global.ProgressBar_SetValue(ProgressBar, 0, True)

      Dim SQL As String = ""

      ' Both lists start with ";" and get each code followed by ";", giving the form ";A;B;". If
      ' reading TA_TIPOFATTURA fails, the error is added to the error list and the lists stay ";". In that case
      ' only credit notes and forced-inclusion invoices pass the filters below.
      Dim wTFATTURACONT_Da_GBL_PAR As String = ";"
      ' Reused: first for each type code while loading the lists, then for each invoice's TF_TIPO
      ' in the DTE pass.
      Dim CurTipo_Value As String
      Dim wTFATTURACONT_Da_GBL_CORRISPETTIVI_PAR As String = ";"
      ' Collects the messages from the type load and from both passes; they are written to the log
      ' file at the end when not in web mode.
      Dim ListaErrori As New ArrayList()
      Dim myDBR As ClsB_Base.DBReader = Nothing
      Try
         myDBR = New ClsB_Base.DBReader()
         ' Reads every invoice type once to build the two lookup strings that both passes test
         ' against.
         myDBR.Open("", Nothing, "SELECT * FROM TA_TIPOFATTURA")
         While myDBR.Read()
            CurTipo_Value = ClsB_Base.Global.Conv(myDBR.FieldValue("TA_COD"), VariantType.String)
            If ClsB_Base.Global.Conv(myDBR.FieldValue("TA_MOVCONT"), VariantType.Boolean) Then
               wTFATTURACONT_Da_GBL_PAR = wTFATTURACONT_Da_GBL_PAR & CurTipo_Value & ";"
            End If
            If ClsB_Base.Global.Conv(myDBR.FieldValue("TA_CORRISPETTIVI"), VariantType.Boolean) Then
               wTFATTURACONT_Da_GBL_CORRISPETTIVI_PAR = wTFATTURACONT_Da_GBL_CORRISPETTIVI_PAR & CurTipo_Value & ";"
            End If
         End While
         myDBR.Close()
         myDBR = Nothing
      Catch ex As Exception
         ListaErrori.Add("Si è verificato un errore nella lettura dei tipi fattura: " + ex.Message)
         ' On failure the reader is closed, and any codes added before the error stay in the
         ' lists.
         If myDBR IsNot Nothing Then myDBR.Close()
      End Try

      ' Totals are reset after the type lists load and before either pass, so a run with both
      ' passes off leaves them at zero.
      SP2017_TotImpon_DTE = 0 : SP2017_TotIVA_DTE = 0

      SP2017_TotImpon_DTR = 0 : SP2017_TotIVA_DTR = 0

      Dim TotRecDTE As Integer = 0
      Dim myXmlTextWriter As System.Xml.XmlTextWriter = Nothing
      Dim r As New ClsB_Base.DBReader
      Dim MaxRows As Integer = 0 : Dim RowCounter As Integer = 0

      If EstraiDTE = True Then
         ' Opens the first DTE file, which stays open across rows until a block fills or the pass
         ' ends.
         myXmlTextWriter = Spesometro_2017_Testata(NomePath,
                                                  ADataReg,
                                                  CFDichiarante,
                                                  CaricaDichiarante,
                                                  NBloccoFattTratt,
                                                  "E")

         ' Issued invoices are chosen by TF_DATAFAT_ES within the inclusive range and ordered by
         ' date, then number, so block boundaries fall in document order. The inner join drops
         ' invoices whose TF_CLIFAT has no party row.
         SQL = "SELECT FA_TFAT.*, AN_ANAG.AN_RAGSOC, AN_ANAG.AN_ITES, AN_ANAG.AN_CFIS, AN_ANAG.AN_PIVA, AN_ANAG.AN_NAZ, AN_ANAG.AN_ESCLUDIDASPESOMETRO FROM FA_TFAT "
         SQL = SQL & "INNER JOIN AN_ANAG ON FA_TFAT.TF_CLIFAT = AN_ANAG.AN_COD "
         SQL = SQL & "WHERE (TF_DATAFAT_ES Between " & ClsB_Base.DBFunct.CSQL(DaDataReg, ClsB_Base.ConvSQL._DateTime, False) _
                    & " And " & ClsB_Base.DBFunct.CSQL(ADataReg, ClsB_Base.ConvSQL._DateTime, False) & ") "
         SQL = SQL & " ORDER BY TF_DATAFAT_ES, TF_NUMERO_ES"
         r = New ClsB_Base.DBReader()
         r.Open("", Nothing, SQL)
         ' MaxRows is the divisor for the progress percentage, and RowCounter counts every row
         ' read, included or not.
         MaxRows = r.GetMaxRows() : RowCounter = 0
         While r.Read()

            ClsB_Base.Form.DoEvents()

            ' Read outside the Try so that the error message can still name the invoice's internal
            ' number.
            Dim pNumDocum As Long = ClsB_Base.Global.Conv(r.FieldValue("TF_NUMERO"), VariantType.Long)
            Try
               Dim wDATADOC As Date

               Dim w_TFAT_CLICF As String

               Dim w_ANAG_RAGSOC As String
               Dim w_ITES As String
               Dim w_CFIS As String
               Dim w_PIVA As String
               Dim w_NAZ As String
               Dim wEscludiDaSpesometro As Boolean

               Dim w_TF_IMPONLIRE As Double, w_TF_IMPOSLIRE As Double
               Dim wFatturaForzataPassaDaSpesometro As Boolean
               Dim wFatturaForzataNonPassaDaSpesometro As Boolean
               Dim w_NUMERO_ES As Long

               wDATADOC = ClsB_Base.Global.Conv(r.FieldValue("TF_DATAFAT_ES"), VariantType.Date)
               w_TFAT_CLICF = ClsB_Base.Global.Conv(r.FieldValue("TF_CLIFAT"), VariantType.String)
               CurTipo_Value = ClsB_Base.Global.Conv(r.FieldValue("TF_TIPO"), VariantType.String)
               w_ANAG_RAGSOC = ClsB_Base.Global.Conv(r.FieldValue("AN_RAGSOC"), VariantType.String)
               w_ITES = ClsB_Base.Global.Conv(r.FieldValue("AN_ITES"), VariantType.String)
               w_CFIS = ClsB_Base.Global.Conv(r.FieldValue("AN_CFIS"), VariantType.String)
               w_PIVA = ClsB_Base.Global.Conv(r.FieldValue("AN_PIVA"), VariantType.String)
               w_NAZ = ClsB_Base.Global.Conv(r.FieldValue("AN_NAZ"), VariantType.String)
               wEscludiDaSpesometro = ClsB_Base.Global.Conv(r.FieldValue("AN_ESCLUDIDASPESOMETRO"), VariantType.Boolean)
               w_TF_IMPONLIRE = ClsB_Base.Global.Conv(r.FieldValue("TF_IMPONLIRE"), VariantType.Double)
               w_TF_IMPOSLIRE = ClsB_Base.Global.Conv(r.FieldValue("TF_IMPOSLIRE"), VariantType.Double)
               If w_TF_IMPONLIRE = 0 Then w_TF_IMPONLIRE = ClsB_Base.Global.Conv(r.FieldValue("TF_IMPONVAL"), VariantType.Double)
               If w_TF_IMPOSLIRE = 0 Then w_TF_IMPOSLIRE = ClsB_Base.Global.Conv(r.FieldValue("TF_IMPOSVAL"), VariantType.Double)
               wFatturaForzataPassaDaSpesometro = ClsB_Base.Global.Conv(r.FieldValue("TF_SPESOMETRO_INCLUDI_SEMPRE"), VariantType.Boolean)
               wFatturaForzataNonPassaDaSpesometro = ClsB_Base.Global.Conv(r.FieldValue("TF_SPESOMETRO_TOGLI_SEMPRE"), VariantType.Boolean)
               w_NUMERO_ES = ClsB_Base.Global.Conv(r.FieldValue("TF_NUMERO_ES"), VariantType.Long)


               Dim wOKTFATTURACONT_Da_GBL_PAR As Boolean = False
               ' An empty type code counts as accounted.
               ' The corrispettivi check below excludes empty codes explicitly.
               If CurTipo_Value = "" Or InStr(wTFATTURACONT_Da_GBL_PAR, ";" & CurTipo_Value & ";") > 0 Then wOKTFATTURACONT_Da_GBL_PAR = True

               Dim wOKTFATTURACONT_Da_GBL_CORRISPETTIVI_PAR As Boolean = False
               If ClsB_Base.Global.Conv(CurTipo_Value, VariantType.String) <> "" Then
                  If InStr(wTFATTURACONT_Da_GBL_CORRISPETTIVI_PAR, ";" & CurTipo_Value & ";") > 0 Then wOKTFATTURACONT_Da_GBL_CORRISPETTIVI_PAR = True
               End If
               Dim wOKNOTACREDITO As Boolean = False

               ' A TF_TIPO equal to the configured credit-note type marks a credit note, which can
               ' pass the filter even when its type is not in the accounted list.
               Select Case CurTipo_Value
                  Case Gea.GetGBL_TIPOFATTURA_NOTACREDITO()
                     wOKNOTACREDITO = True
               End Select
               RowCounter += 1
               Try
                  Dim PercDone As Single
                  ' The DTE pass fills the first half of the bar: row 30 of 120 gives Int(0.25 *
                  ' 50) = 12.
                  PercDone = Int((RowCounter / MaxRows) * 50)
                  ClsB_Base.Global.ProgressBar_SetValue(ProgressBar, PercDone, True)
               Catch ex As Exception
                  Dim MyStr As String = ""
               End Try

               Dim OKx As Boolean = True

               ' The type settings for the invoice's TF_TIPO supply both the inclusion flag used
               ' below and the code written as TipoDocumento.
               Dim c As LormeTo.TipoFatture = Gea.GetTipoFat(ClsB_Base.Global.Conv(r.FieldValue("TF_TIPO"), VariantType.String))
               ' When the start date's year reaches the year tested here, the type's own
               ' INCLUDIINSPESOMETRO flag sets the starting verdict; for earlier periods every
               ' invoice starts out included.
               If Year(DaDataReg) >= 2019 Then OKx = c.INCLUDIINSPESOMETRO

               ' The filters run in a fixed order, and later lines override earlier ones: party
               ' exclusion, a type not accounted unless it is a credit note, a corrispettivi type,
               ' then the two per-invoice overrides. Example: a credit note whose party is flagged
               ' excluded stays out unless TF_SPESOMETRO_INCLUDI_SEMPRE is set.
               If ClsB_Base.Global.Conv(wEscludiDaSpesometro, VariantType.Boolean) = True Then OKx = False
               If wOKTFATTURACONT_Da_GBL_PAR = False And wOKNOTACREDITO = False Then OKx = False
               If wOKTFATTURACONT_Da_GBL_CORRISPETTIVI_PAR = True Then OKx = False

               If wFatturaForzataPassaDaSpesometro = True Then OKx = True
               ' Forced exclusion is applied last, so an invoice with both override flags set is
               ' left out.
               If wFatturaForzataNonPassaDaSpesometro = True Then OKx = False

               If OKx = True Then

                  Dim data_ok As Boolean = True

                  ' TotRecDTE counts the invoices in the current file. With MaxNFatt 500, invoice
                  ' 501 finishes the current block, opens block N+1 and becomes its first record.
                  TotRecDTE += 1

                  If TotRecDTE > MaxNFatt Then : TotRecDTE = 1

                     NBloccoFattTratt = NBloccoFattTratt + 1
                     ' The current file is finished by Coda before Testata replaces the shared
                     ' stream and file name.
                     Spesometro_2017_Coda(myXmlTextWriter, "E")
                     myXmlTextWriter = Spesometro_2017_Testata(NomePath,
                                                               ADataReg,
                                                               CFDichiarante,
                                                               CaricaDichiarante,
                                                               NBloccoFattTratt,
                                                              "E")

                  End If
                  Dim DatiAnag2 As LormeTo.AnagRead = New LormeTo.AnagRead(w_TFAT_CLICF, "*")

                  ' Opens CessionarioCommittenteDTE and leaves it open; the second WriteEndElement
                  ' after the invoice body closes it.
                  Spesometro_2017_DatiAnag_CliFor(myXmlTextWriter, "EC", DatiAnag2, w_ITES)

                  ' The totals and summary collections below come from this loaded invoice, not
                  ' from the row's TF_IMPON or TF_IMPOS columns.
                  Dim fatture1 As New LormeTo.FatturaClienti(pNumDocum)
                  fatture1.Valorizza(False)


                  SP2017_TotImpon_DTE += ClsB_Base.Global.Conv(fatture1.GetTotImponEuro(), VariantType.Double)
                  SP2017_TotIVA_DTE += ClsB_Base.Global.Conv(fatture1.GetTotImposEuro(), VariantType.Double)

                  ' The document number is series + number + extension, cut to 20 characters:
                  ' series "A", number 123 and extension "/24" give "A123/24".
                  Dim CurDocumento As String = ClsB_Base.Global.Conv(fatture1.Num_Es.Serie, VariantType.String) _
                                             + ClsB_Base.Global.Conv(fatture1.Num_Es.Numero, VariantType.String) _
                                             + ClsB_Base.Global.Conv(fatture1.Num_Es.Ext, VariantType.String)
                  CurDocumento = Microsoft.VisualBasic.Mid(CurDocumento, 1, 20)

                  Dim wOkDTE As Boolean = True
                  ' For issued invoices the TD code comes straight from the invoice type; the DTR
                  ' pass may remap it.
                  Dim wTD As String = ClsB_Base.Global.Conv(c.FPA_TIPO, VariantType.String)
                  myXmlTextWriter.WriteStartElement("DatiFatturaBodyDTE")

                  Dim Ok1DTE As Boolean = True

                  myXmlTextWriter.WriteStartElement("DatiGenerali")

                  myXmlTextWriter.WriteElementString("TipoDocumento", wTD)

                  myXmlTextWriter.WriteElementString("Data", Spesometro_2017_Date(ClsB_Base.Global.Conv(fatture1.Num_Es.Data, VariantType.Date)))
                  myXmlTextWriter.WriteElementString("Numero", ClsB_Base.Global.Conv(CurDocumento, VariantType.String))

                  myXmlTextWriter.WriteEndElement() 'DatiGenerali

                  Dim OkDTE2 As Boolean = True
                  Dim altriDati As Boolean = False

                  ' Writes one DatiRiepilogo for each VAT row with a non-zero taxable amount or
                  ' tax. All-zero rows are skipped and do not set altriDati.
                  For Each CurDocValoriva1 As LormeTo.Documenti_Valorizza_IVA In fatture1.GetColl_Valorizza_IVA
                     If CurDocValoriva1.Impon <> 0 Or CurDocValoriva1.Impos <> 0 Then
                        altriDati = True
                        Spesometro_2017_ScriviDatiRiepilogo(myXmlTextWriter, CurDocValoriva1.Impon, CurDocValoriva1.PercIVA, CurDocValoriva1.Impos, "")
                     ElseIf 1 = 1 Then
                        Dim daErrore As String = ""
                     End If
                  Next

                  ' Every exemption row counts, even with a zero amount, and is written with tax
                  ' and rate 0 and the Natura code of its Esenzione.
                  For Each CurDocValorEsen1 As LormeTo.Documenti_Valorizza_Esenz In fatture1.GetColl_Valorizza_Esenz
                     altriDati = True
                     Dim OkDTE3 As Boolean = True

                     Dim TEsenz As LormeTo.Esenzione
                     TEsenz = New LormeTo.Esenzione(CurDocValorEsen1.Esenz)

                     Spesometro_2017_ScriviDatiRiepilogo(myXmlTextWriter, CurDocValorEsen1.Impon, 0, 0, ClsB_Base.Global.Conv(TEsenz.FPA_Natura, VariantType.String))
                  Next
                  ' Without this line, a body with no VAT rows and no exemption rows would have no
                  ' DatiRiepilogo at all.
                  If altriDati = False Then ' AGGIUNGO VALORI FITTIZI PER VISUALIZZARE IL DR IN OUTPUT
                     Spesometro_2017_ScriviDatiRiepilogo(myXmlTextWriter, 0, 0.0, 0, "N2")
                  End If

                  ' Closes the body, then the counterparty element opened by DatiAnag_CliFor, so
                  ' each invoice gets its own counterparty block.
                  myXmlTextWriter.WriteEndElement() 'DatiFatturaBodyDTE
                  myXmlTextWriter.WriteEndElement() 'CessionarioCommittenteDTE

               End If

            Catch ex As Exception
               ' The message names only the internal number; the exception text is dropped and the
               ' row loop goes on.
               ListaErrori.Add("Si è verificato un errore sulla fattura attiva n. interno " + ClsB_Base.Global.Conv(pNumDocum, VariantType.String))
            End Try
         End While
         r.Close()
         r = Nothing

         ' Closes the last DTE file, even when it holds no invoices.
         Spesometro_2017_Coda(myXmlTextWriter, "E")

      End If
      '-------------------------------------------------------------------------------------------
      NBloccoFattTratt = NBloccoFattTratt + 1
      ' TotRecDTE becomes the DTR per-file counter. The block number has just been advanced, so
      ' DTR files never reuse a DTE name. Example: starting at 0, DTE blocks 0 and 1 are followed
      ' by a first DTR block of 2, and the advance happens even when the DTE pass is skipped.
      TotRecDTE = 0
      If EstraiDTR = True Then

         myXmlTextWriter = Spesometro_2017_Testata(NomePath,
                                                      ADataReg,
                                                      CFDichiarante,
                                                      CaricaDichiarante,
                                                      NBloccoFattTratt,
                                                      "R")

         ' Received invoices are chosen by the registration date TF_DATAFAT, not by the supplier's
         ' document date, and ordered by that date only. The inner join on TF_FORN drops rows with
         ' no party.
         SQL = "SELECT FF_TFAT.*, AN_ANAG.AN_RAGSOC, AN_ANAG.AN_ITES, AN_ANAG.AN_CFIS, AN_ANAG.AN_PIVA, AN_ANAG.AN_NAZ, AN_ANAG.AN_ESCLUDIDASPESOMETRO_F FROM FF_TFAT "
         SQL = SQL & "INNER JOIN AN_ANAG ON FF_TFAT.TF_FORN = AN_ANAG.AN_COD "
         SQL = SQL & "WHERE (TF_DATAFAT Between " & ClsB_Base.DBFunct.CSQL(DaDataReg, ClsB_Base.ConvSQL._DateTime, False) _
                    & " And " & ClsB_Base.DBFunct.CSQL(ADataReg, ClsB_Base.ConvSQL._DateTime, False) & ") "
         SQL = SQL & " ORDER BY TF_DATAFAT"
         r = New ClsB_Base.DBReader()
         r = New ClsB_Base.DBReader()
         r.Open("", Nothing, SQL)
         MaxRows = r.GetMaxRows() : RowCounter = 0
         While r.Read()

            ClsB_Base.Form.DoEvents()

            Dim pNumDocum1 As Long = ClsB_Base.Global.Conv(r.FieldValue("TF_NUMERO"), VariantType.Long)
            Try
               Dim wDATADOC1 As Date
               Dim w_DATA_NOSTRA1 As Date
               Dim w_TFAT_CLICF1 As String
               Dim w_TIPO1 As String
               Dim w_ANAG_RAGSOC1 As String
               Dim w_ITES1 As String
               Dim w_CFIS1 As String
               Dim w_PIVA1 As String
               Dim w_NAZ1 As String
               Dim wEscludiDaSpesometro1 As Boolean
               Dim w_NUMERO_ES1 As Long
               Dim RevCharge As Boolean
               Dim w_TF_IMPONLIRE1 As Double, w_TF_IMPOSLIRE1 As Double
               Dim wFatturaForzataPassaDaSpesometro As Boolean
               Dim wFatturaForzataNonPassaDaSpesometro As Boolean


               wDATADOC1 = ClsB_Base.Global.Conv(r.FieldValue("TF_DATAFAT_ES"), VariantType.Date)
               w_DATA_NOSTRA1 = ClsB_Base.Global.Conv(r.FieldValue("TF_DATAFAT"), VariantType.Date)
               w_TFAT_CLICF1 = ClsB_Base.Global.Conv(r.FieldValue("TF_FORN"), VariantType.String)
               w_TIPO1 = ClsB_Base.Global.Conv(r.FieldValue("TF_TIPO"), VariantType.String)
               w_ANAG_RAGSOC1 = ClsB_Base.Global.Conv(r.FieldValue("AN_RAGSOC"), VariantType.String)
               w_ITES1 = ClsB_Base.Global.Conv(r.FieldValue("AN_ITES"), VariantType.String)
               w_CFIS1 = ClsB_Base.Global.Conv(r.FieldValue("AN_CFIS"), VariantType.String)
               w_PIVA1 = ClsB_Base.Global.Conv(r.FieldValue("AN_PIVA"), VariantType.String)
               w_NAZ1 = ClsB_Base.Global.Conv(r.FieldValue("AN_NAZ"), VariantType.String)
               wEscludiDaSpesometro1 = ClsB_Base.Global.Conv(r.FieldValue("AN_ESCLUDIDASPESOMETRO_F"), VariantType.Boolean)
               w_NUMERO_ES1 = ClsB_Base.Global.Conv(r.FieldValue("TF_NUMERO_ES"), VariantType.Long)
               ' The reverse-charge flag drives both the FatturaFornitore option below and the N6
               ' split of the VAT rows.
               RevCharge = ClsB_Base.Global.Conv(r.FieldValue("TF_REVERSE_CHARGE"), VariantType.Boolean)
               w_TF_IMPONLIRE1 = ClsB_Base.Global.Conv(r.FieldValue("TF_IMPONLIRE"), VariantType.Double)
               w_TF_IMPOSLIRE1 = ClsB_Base.Global.Conv(r.FieldValue("TF_IMPOSLIRE"), VariantType.Double)
               If w_TF_IMPONLIRE1 = 0 Then w_TF_IMPONLIRE1 = ClsB_Base.Global.Conv(r.FieldValue("TF_IMPONVAL"), VariantType.Double)
               If w_TF_IMPOSLIRE1 = 0 Then w_TF_IMPOSLIRE1 = ClsB_Base.Global.Conv(r.FieldValue("TF_IMPOSVAL"), VariantType.Double)
               wFatturaForzataPassaDaSpesometro = ClsB_Base.Global.Conv(r.FieldValue("TF_SPESOMETRO_INCLUDI_SEMPRE"), VariantType.Boolean)
               wFatturaForzataNonPassaDaSpesometro = ClsB_Base.Global.Conv(r.FieldValue("TF_SPESOMETRO_TOGLI_SEMPRE"), VariantType.Boolean)

               Dim wOKTFATTURACONT_Da_GBL_PAR1 As Boolean = False
               ' Same type tests as the DTE pass, against the same two lists.
               If w_TIPO1 = "" Or InStr(wTFATTURACONT_Da_GBL_PAR, ";" & w_TIPO1 & ";") > 0 Then wOKTFATTURACONT_Da_GBL_PAR1 = True

               Dim wOKTFATTURACONT_Da_GBL_CORRISPETTIVI_PAR1 As Boolean = False
               If ClsB_Base.Global.Conv(w_TIPO1, VariantType.String) <> "" Then
                  If InStr(wTFATTURACONT_Da_GBL_CORRISPETTIVI_PAR, ";" & w_TIPO1 & ";") > 0 Then wOKTFATTURACONT_Da_GBL_CORRISPETTIVI_PAR1 = True
               End If


               Dim wOKNOTACREDITO1 As Boolean = False


               Select Case w_TIPO1
                  Case Gea.GetGBL_TIPOFATTURA_NOTACREDITO()
                     wOKNOTACREDITO1 = True
               End Select

               RowCounter += 1
               Try
                  Dim PercDone As Single
                  ' The DTR pass fills the second half of the bar: row 30 of 120 gives 50 + 12 =
                  ' 62.
                  PercDone = 50 + Int((RowCounter / MaxRows) * 50)
                  ClsB_Base.Global.ProgressBar_SetValue(ProgressBar, PercDone, True)
               Catch ex As Exception
                  Dim MyStr As String = ""
               End Try

               Dim OK1 As Boolean = True
               Dim c As LormeTo.TipoFatture = Gea.GetTipoFat(ClsB_Base.Global.Conv(r.FieldValue("TF_TIPO"), VariantType.String))
               ' Same filter order as the DTE pass, but the party exclusion comes from
               ' AN_ESCLUDIDASPESOMETRO_F.
               If Year(DaDataReg) >= 2019 Then OK1 = c.INCLUDIINSPESOMETRO
               If ClsB_Base.Global.Conv(wEscludiDaSpesometro1, VariantType.Boolean) = True Then OK1 = False
               If wOKTFATTURACONT_Da_GBL_PAR1 = False And wOKNOTACREDITO1 = False Then OK1 = False
               If wOKTFATTURACONT_Da_GBL_CORRISPETTIVI_PAR1 = True Then OK1 = False

               If wFatturaForzataPassaDaSpesometro = True Then OK1 = True
               If wFatturaForzataNonPassaDaSpesometro = True Then OK1 = False

               If OK1 = True Then
                  Dim data_ok As Boolean = True

                  TotRecDTE += 1

                  If TotRecDTE > MaxNFatt Then

                     TotRecDTE = 1

                     NBloccoFattTratt = NBloccoFattTratt + 1
                     Spesometro_2017_Coda(myXmlTextWriter, "R")
                     myXmlTextWriter = Spesometro_2017_Testata(NomePath,
                                                        ADataReg,
                                                        CFDichiarante,
                                                        CaricaDichiarante,
                                                        NBloccoFattTratt,
                                                        "R")
                  End If

                  ' Supplier party data comes from Gea.GetAnagRead, where the DTE pass builds an
                  ' AnagRead directly.
                  Dim DatiAnag2 As LormeTo.AnagRead = Gea.GetAnagRead(w_TFAT_CLICF1)
                  ' Opens CedentePrestatoreDTR, which is closed after the invoice body.
                  Spesometro_2017_DatiAnag_CliFor(myXmlTextWriter, "RP", DatiAnag2, w_ITES1)

                  Dim pEscludiDaRevCharge As Boolean = False

                  Dim wReversServizi As Boolean = False
                  ' Any AN_ITES value other than empty or "0" also sets the option, so the invoice
                  ' is loaded with pEscludiDaRevCharge True when either condition holds.
                  If (w_ITES1 <> "0" AndAlso w_ITES1 <> "") Then wReversServizi = True

                  If RevCharge Or wReversServizi Then pEscludiDaRevCharge = True


                  Dim fatture3 As New LormeTo.FatturaFornitore(pNumDocum1, pEscludiDaRevCharge)
                  fatture3.Valorizza(False)

                  SP2017_TotImpon_DTR += ClsB_Base.Global.Conv(fatture3.GetTotImponEuro(), VariantType.Double)
                  SP2017_TotIVA_DTR += ClsB_Base.Global.Conv(fatture3.GetTotImposEuro(), VariantType.Double)

                  Dim CurDocumento As String = ClsB_Base.Global.Conv(fatture3.Num_Es.Serie, VariantType.String) _
                                             + ClsB_Base.Global.Conv(fatture3.Num_Es.Numero, VariantType.String) _
                                             + ClsB_Base.Global.Conv(fatture3.Num_Es.Ext, VariantType.String)
                  CurDocumento = Microsoft.VisualBasic.Mid(CurDocumento, 1, 20)

                  Dim WOK2 As Boolean = True
                  Dim wTD As String = ClsB_Base.Global.Conv(c.FPA_TIPO, VariantType.String)

                  ' A TD01 type from a party whose AN_ITES is exactly "1" becomes TD11 when the
                  ' invoice is flagged as services and TD10 otherwise. Any other AN_ITES value
                  ' keeps the type's code.
                  If wTD = "TD01" And w_ITES1 = "1" Then
                     If fatture3.FattServizi Then
                        wTD = "TD11"
                     Else
                        wTD = "TD10"
                     End If
                  End If

                  myXmlTextWriter.WriteStartElement("DatiFatturaBodyDTR")

                  Dim Ok1DTR As Boolean = True
                  myXmlTextWriter.WriteStartElement("DatiGenerali")

                  myXmlTextWriter.WriteElementString("TipoDocumento", wTD)

                  myXmlTextWriter.WriteElementString("Data", Spesometro_2017_Date(ClsB_Base.Global.Conv(fatture3.Num_Es.Data, VariantType.Date)))
                  myXmlTextWriter.WriteElementString("Numero", ClsB_Base.Global.Conv(CurDocumento, VariantType.String))
                  ' Received invoices also carry DataRegistrazione, taken from the loaded invoice.
                  myXmlTextWriter.WriteElementString("DataRegistrazione", Spesometro_2017_Date(ClsB_Base.Global.Conv(fatture3.DataReg, VariantType.Date)))

                  myXmlTextWriter.WriteEndElement() 'DatiGenerali


                  Dim Ok2 As Boolean = True
                  ' SolaEsenzione turns True once any summary line is written. If it is still
                  ' False after both loops, the fallback below runs.
                  Dim SolaEsenzione As Boolean = False

                  For Each CurDocValoriva3 As LormeTo.Documenti_Valorizza_IVA In fatture3.GetColl_Valorizza_IVA
                     Dim pImpon As Double = CurDocValoriva3.Impon
                     Dim pImpostaIva As Double = CurDocValoriva3.Impos
                     Dim pImposINDED As Double = 0
                     Dim pImponINDED As Double = 0
                     ' Describes the VAT row (rate, indeductible percentage, and the grouping code
                     ' as Esenz) for the reverse-charge lookup.
                     Dim pIvaERRATO As LormeTo.GEA_IVA
                     pIvaERRATO = New LormeTo.GEA_IVA()

                     With pIvaERRATO
                        .PercIVA = CurDocValoriva3.PercIVA
                        .PercINDED = CurDocValoriva3.PercInded
                        .Esenz = CurDocValoriva3.RaggrIVA
                     End With

                     ' For reverse-charge invoices, the amount that
                     ' EscludiDaReverseCharge_GetValue returns becomes the normal summary line.
                     ' The rest is reported separately with Natura N6. Example: a row of 1000
                     ' with 220 tax, where the call returns 400 and 88, gives a main line of
                     ' 400/88 and an N6 line of 600/132. If the call returns zero for both, the
                     ' whole row stays in the N6 amounts, unrounded.
                     If RevCharge = True Then

                        pImponINDED = pImpon
                        pImposINDED = pImpostaIva

                        pImpon = fatture3.EscludiDaReverseCharge_GetValue(pIvaERRATO, "IMPON")
                        pImpostaIva = fatture3.EscludiDaReverseCharge_GetValue(pIvaERRATO, "IVA")

                        If pImpon <> 0 Or pImpostaIva <> 0 Then
                           pImponINDED = ClsB_Base.Global.Arrotonda(pImponINDED - pImpon, Gea.GBL_ARROTONDAMENTO_EURO)
                           pImposINDED = ClsB_Base.Global.Arrotonda(pImposINDED - pImpostaIva, Gea.GBL_ARROTONDAMENTO_EURO)
                        End If

                     End If

                     ' The main line is written only when the amount or the tax is non-zero after
                     ' the split.
                     If pImpon <> 0 Or pImpostaIva <> 0 Then
                        SolaEsenzione = True
                        Spesometro_2017_ScriviDatiRiepilogo(myXmlTextWriter, pImpon, CurDocValoriva3.PercIVA, pImpostaIva, "")
                     End If

                     ' Only a positive remainder produces the N6 line. A zero or negative
                     ' remainder writes nothing.
                     If pImponINDED > 0 Or pImposINDED > 0 Then

                        SolaEsenzione = True
                        Spesometro_2017_ScriviDatiRiepilogo(myXmlTextWriter, pImponINDED, CurDocValoriva3.PercIVA, pImposINDED, "N6")

                     End If

                  Next

                  ' Exemption rows are written as in the DTE pass, each with tax and rate 0 and
                  ' its Natura code.
                  For Each CurDocValorEsen3 As LormeTo.Documenti_Valorizza_Esenz In fatture3.GetColl_Valorizza_Esenz
                     SolaEsenzione = True

                     Dim TEsenz As LormeTo.Esenzione
                     TEsenz = New LormeTo.Esenzione(CurDocValorEsen3.Esenz)

                     Spesometro_2017_ScriviDatiRiepilogo(myXmlTextWriter, CurDocValorEsen3.Impon, 0, 0, ClsB_Base.Global.Conv(TEsenz.FPA_Natura, VariantType.String))
                  Next
                  If SolaEsenzione = False Then ' AGGIUNGO VALORI FITTIZI PER VISUALIZZARE IL DR IN OUTPUT
                     Dim OKOK As Boolean = False
                     ' The fallback reloads the invoice with the option True and writes one
                     ' summary per line. It uses the line amount and rate, or Gea.GetGBL_IVAORD
                     ' when the line rate is 0. Example: a line of 100 at rate 0, with an ordinary
                     ' rate of 22, gives tax 22.00 after rounding.
                     Dim fatture3a As New LormeTo.FatturaFornitore(pNumDocum1, True)
                     For Each MyFattRiga As LormeTo.FattureFornitore_Riga In fatture3a.FattureFornitore_Righe
                        OKOK = True
                        Dim pImpon2 As Double = MyFattRiga.Prodotto.Importo
                        Dim wiva3 As Double = MyFattRiga.Prodotto.Iva.PercIVA
                        If MyFattRiga.Prodotto.Iva.PercIVA = 0 Then
                           wiva3 = Gea.GetGBL_IVAORD
                        End If
                        Dim wimpos1 As Double = ClsB_Base.Global.Arrotonda(pImpon2 * wiva3 / 100, Gea.GBL_ARROTONDAMENTO_EURO)

                        Dim Ok4 As Boolean = True
                        Spesometro_2017_ScriviDatiRiepilogo(myXmlTextWriter, pImpon2, wiva3, wimpos1, "")
                     Next
                     ' The zero N2 line is written only when the reloaded invoice has no lines at
                     ' all.
                     If OKOK = False Then Spesometro_2017_ScriviDatiRiepilogo(myXmlTextWriter, 0, 0.0, 0, "N2")


                  End If
                  myXmlTextWriter.WriteEndElement() 'DatiFatturaBodyDTR
                  ' Closes the supplier's CedentePrestatoreDTR, so the next invoice opens its own
                  ' party block.
                  myXmlTextWriter.WriteEndElement() 'CedentePrestatoreDTR

               End If


            Catch ex As Exception
               ' As in the DTE pass, only the internal number is logged and the loop goes on to
               ' the next row.
               ListaErrori.Add("Si è verificato un errore sulla fattura Passiva n. interno " + ClsB_Base.Global.Conv(pNumDocum1, VariantType.String))
            End Try
         End While
         r.Close()
         r = Nothing

         ' Closes the last DTR file, which may hold only the header and the company block.
         Spesometro_2017_Coda(myXmlTextWriter, "R")

      End If

      ' Outside web mode, any collected errors are written to a log file beside the XML files; in
      ' web mode they are not written anywhere.
      If Mid(NomePath, 1, 3) <> "WEB" Then

         Dim w_anno As Integer
         Dim wmese As Integer
         w_anno = ADataReg.Year
         wmese = ADataReg.Month
         ' Month count from January of the base year: the year offset times 12, plus the month.
         ' Month 3 one year after the base gives 1 * 12 + 3 = 15.
         w_anno = w_anno - 2017

         Dim wNrMese As Integer = w_anno * 12 + wmese

         Dim wpathfile As String
         wpathfile = NomePath & "\"
         wpathfile = wpathfile & "IT" & ClsB_Base.Global.GetCOMPANY_PIVA()
         ' The log name has XX in the block-number slot, so one log covers every block of the
         ' month, e.g. IT<VAT>_DF_015XX.XML_LOG.TXT.
         wpathfile = wpathfile & "_DF_" & ClsB_Base.Global.ConvNSConZero(wNrMese, 3) & "XX"
         wpathfile = wpathfile & ".XML"

         wpathfile = wpathfile & "_LOG.TXT"
         ' Any older log for the same month is removed first, so a run without errors leaves no
         ' log behind.
         ClsB_Base.IO.IOKill(wpathfile)

         If ListaErrori.Count > 0 Then
            'errori presenti
            ClsB_Base.IO.IOWriteTextFile(wpathfile, ListaErrori)
            ' The log path is passed to ExecuteWinCmd right after the file is written.
            ClsB_Base.Global.ExecuteWinCmd(wpathfile, )
         End If

      End If

      ClsB_Base.Global.ProgressBar_SetValue(ProgressBar, 0, False)

      ' Returns 0 in every case; callers learn of errors only through the log file.
      Return 0
   End Function

   ''' <summary>
   ''' Writes a cancellation file holding one ANN/IdFile element that names the file to cancel. It
   ''' uses the same naming and the same web or disk choice as Testata, but writes no header and no
   ''' company block.
   ''' </summary>
   Public Function Spesometro_2017_Annullamento(ByVal NomePath As String,
                                                ByVal ADataReg As Date,
                                                ByVal CFDichiarante As String,
                                                ByVal CaricaDichiarante As String,
                                                ByVal NBlocco As Integer,
                                                ByVal IdFileDaAnnullare As String) As Integer

      Dim nomefile As String = ""

      Dim w_anno As Integer
      Dim wmese As Integer
      Dim wNrMese As Integer

      w_anno = ADataReg.Year
      wmese = ADataReg.Month
      w_anno = w_anno - 2017


      wNrMese = w_anno * 12 + wmese

      ' The name suffix is the month count at width 3 followed by the block number at width 2, as
      ' in Testata.
      Dim wAAMM As String = ClsB_Base.Global.ConvNSConZero(wNrMese, 3) & ClsB_Base.Global.ConvNSConZero(NBlocco, 2)
      nomefile = nomefile & "IT" & ClsB_Base.Global.GetCOMPANY_PIVA()
      nomefile = nomefile & "_DF_" & wAAMM & ".XML"
      nomefile = NomePath & "\" & nomefile

      Spesometro_2017_NomefileWeb = ""
      ' Replaces the shared buffer, so the previous writer must already be closed.
      Spesometro_2017_MyStream = New System.IO.MemoryStream

      Dim myXmlTextWriter As System.Xml.XmlTextWriter = Nothing
      If Mid(NomePath, 1, 3) = "WEB" Then
         myXmlTextWriter = New System.Xml.XmlTextWriter(Spesometro_2017_MyStream, System.Text.Encoding.UTF8)
         Spesometro_2017_NomefileWeb = nomefile
         ' Only the bare name is kept, for the download's Content-Disposition header.
         Spesometro_2017_NomefileWeb = Spesometro_2017_NomefileWeb.Replace(NomePath & "\", "")
      Else
         ClsB_Base.IO.IOPathCreate(NomePath)
         myXmlTextWriter = New System.Xml.XmlTextWriter(nomefile, System.Text.Encoding.UTF8)
      End If
      myXmlTextWriter.Formatting = System.Xml.Formatting.Indented

      myXmlTextWriter.WriteStartDocument(True)
      myXmlTextWriter.WriteStartElement("ns3:DatiFattura")
      myXmlTextWriter.WriteAttributeString("versione", "DAT20")
      myXmlTextWriter.WriteAttributeString("xmlns:ns2", "http://www.w3.org/2000/09/xmldsig#")
      myXmlTextWriter.WriteAttributeString("xmlns:ns3", "http://ivaservizi.agenziaentrate.gov.it/docs/xsd/fatture/v2.0")

      myXmlTextWriter.WriteStartElement("ANN")

      myXmlTextWriter.WriteElementString("IdFile", IdFileDaAnnullare)
      myXmlTextWriter.WriteEndElement() 'ANN

      ' With no DTE or DTR open, Coda's single WriteEndElement closes the root element.
      Spesometro_2017_Coda(myXmlTextWriter, "")

      Return 0
   End Function

   ''' <summary>
   ''' Opens a new output file and writes the root, the declarant header, the DTE or DTR element and
   ''' the company block. It returns the writer with the root and DTE/DTR still open, so the caller
   ''' can add invoices inside them until Coda closes the file.
   ''' </summary>
   Public Function Spesometro_2017_Testata(ByVal NomePath As String,
                                   ByVal ADataReg As Date,
                                   ByVal CFDichiarante As String,
                                   ByVal CaricaDichiarante As String,
                                   ByVal NBlocco As Integer,
                                   ByVal wEmesseRicevute As String) As System.Xml.XmlTextWriter


      Dim nomefile As String = ""

      Dim w_anno As Integer
      Dim wmese As Integer
      Dim wNrMese As Integer

      w_anno = ADataReg.Year
      wmese = ADataReg.Month
      w_anno = w_anno - 2017


      wNrMese = w_anno * 12 + wmese

      ' The month count and block number, at widths 3 and 2, make the names of different blocks in
      ' the same month differ.
      Dim wAAMM As String = ClsB_Base.Global.ConvNSConZero(wNrMese, 3) & ClsB_Base.Global.ConvNSConZero(NBlocco, 2)
      nomefile = nomefile & "IT" & ClsB_Base.Global.GetCOMPANY_PIVA()
      nomefile = nomefile & "_DF_" & wAAMM & ".XML"
      nomefile = NomePath & "\" & nomefile

      Spesometro_2017_NomefileWeb = ""
      ' A fresh stream is created even in disk mode; there the web name stays empty, so Coda will
      ' not send it.
      Spesometro_2017_MyStream = New System.IO.MemoryStream

      Dim myXmlTextWriter As System.Xml.XmlTextWriter = Nothing
      If Mid(NomePath, 1, 3) = "WEB" Then
         myXmlTextWriter = New System.Xml.XmlTextWriter(Spesometro_2017_MyStream, System.Text.Encoding.UTF8)
         Spesometro_2017_NomefileWeb = nomefile
         Spesometro_2017_NomefileWeb = Spesometro_2017_NomefileWeb.Replace(NomePath & "\", "")
      Else
         ' Creates the output folder before the writer opens the file inside it.
         ClsB_Base.IO.IOPathCreate(NomePath)
         myXmlTextWriter = New System.Xml.XmlTextWriter(nomefile, System.Text.Encoding.UTF8)
      End If
      myXmlTextWriter.Formatting = System.Xml.Formatting.Indented

      myXmlTextWriter.WriteStartDocument(True)
      myXmlTextWriter.WriteStartElement("ns3:DatiFattura")
      myXmlTextWriter.WriteAttributeString("versione", "DAT20")
      myXmlTextWriter.WriteAttributeString("xmlns:ns2", "http://www.w3.org/2000/09/xmldsig#")
      myXmlTextWriter.WriteAttributeString("xmlns:ns3", "http://ivaservizi.agenziaentrate.gov.it/docs/xsd/fatture/v2.0")

      ' The header holds only the declarant's fiscal code and role, as passed by the caller.
      myXmlTextWriter.WriteStartElement("DatiFatturaHeader")

      myXmlTextWriter.WriteStartElement("Dichiarante")
      myXmlTextWriter.WriteElementString("CodiceFiscale", CFDichiarante)
      myXmlTextWriter.WriteElementString("Carica", CaricaDichiarante)
      myXmlTextWriter.WriteEndElement() 'Dichiarante

      myXmlTextWriter.WriteEndElement() 'DatiFatturaHeader

      ' "E" opens DTE with the company as the issuing party; any other value opens DTR with the
      ' company as the receiving party.
      If wEmesseRicevute = "E" Then
         myXmlTextWriter.WriteStartElement("DTE")
         Spesometro_2017_DatiAnag_COMPANY(myXmlTextWriter, "EP")
      Else
         myXmlTextWriter.WriteStartElement("DTR")
         Spesometro_2017_DatiAnag_COMPANY(myXmlTextWriter, "RP")
      End If

      Return myXmlTextWriter

   End Function

   ''' <summary>
   ''' Closes the current DTE/DTR element, or the root after Annullamento, then flushes and closes
   ''' the writer. In web mode it sends the buffered bytes as an attachment named after the file and
   ''' ends the HTTP response.
   ''' </summary>
   Public Sub Spesometro_2017_Coda(ByRef myXmlTextWriter As System.Xml.XmlTextWriter,
                                   ByVal wEmesseRicevute As String)

      If wEmesseRicevute = "E" Then
      Else
      End If

      myXmlTextWriter.WriteEndElement() 'DTE / DTR

      myXmlTextWriter.Flush()
      myXmlTextWriter.Close()

      If Spesometro_2017_NomefileWeb <> "" Then
         'file che per ora e' nel MemoryStream lo distruggo e lo invio al DOWNLOAD
         Dim contenuto As Byte()

         ' The writer has already been flushed and closed, so the buffer holds the complete XML
         ' when it is turned into bytes.
         contenuto = ClsB_Base.Global.ConvMemoryStreamToByteArray(Spesometro_2017_MyStream)

         System.Web.HttpContext.Current.Response.Clear()
         System.Web.HttpContext.Current.Response.AddHeader("Content-Disposition", "attachment; filename=" & Spesometro_2017_NomefileWeb)
         System.Web.HttpContext.Current.Response.AddHeader("Content-Length", contenuto.Length.ToString())
         System.Web.HttpContext.Current.Response.ContentType = "application/octet-stream"
         System.Web.HttpContext.Current.Response.BinaryWrite(contenuto)
         ' Response.End stops the request once the download has been sent.
         System.Web.HttpContext.Current.Response.End()
      End If

   End Sub

   ''' <summary>
   ''' Writes the company's own party block, opened and closed here: "EP" opens
   ''' CedentePrestatoreDTE, and any other value opens CessionarioCommittenteDTR. The country is
   ''' always IT, and the data comes from the ClsB_Base.Global company getters.
   ''' </summary>
   Public Sub Spesometro_2017_DatiAnag_COMPANY(ByRef myXmlTextWriter As System.Xml.XmlTextWriter,
                                              ByVal w_EmesseRicetute_PrestatoreCommittente As String)

      Dim Ok1 As Boolean = True

      If w_EmesseRicetute_PrestatoreCommittente = "EP" Then
         myXmlTextWriter.WriteStartElement("CedentePrestatoreDTE")
      Else
         myXmlTextWriter.WriteStartElement("CessionarioCommittenteDTR")
      End If

      Dim Ok2 As Boolean = True

      myXmlTextWriter.WriteStartElement("IdentificativiFiscali")

      Dim Ok3 As Boolean = True
      myXmlTextWriter.WriteStartElement("IdFiscaleIVA")
      myXmlTextWriter.WriteElementString("IdPaese", "IT")
      ' The company's VAT number also appears in every output and log file name.
      myXmlTextWriter.WriteElementString("IdCodice", ClsB_Base.Global.GetCOMPANY_PIVA())
      myXmlTextWriter.WriteEndElement() 'IdFiscaleIVA

      myXmlTextWriter.WriteElementString("CodiceFiscale", ClsB_Base.Global.GetCOMPANY_CFISC())

      myXmlTextWriter.WriteEndElement() 'IdentificativiFiscali

      Dim Ok4 As Boolean = True

      myXmlTextWriter.WriteStartElement("AltriDatiIdentificativi")

      Dim Ok5 As Boolean = True
      myXmlTextWriter.WriteElementString("Denominazione", ClsB_Base.Global.GetCOMPANY_NAME())

      Dim Ok6 As Boolean = True
      myXmlTextWriter.WriteStartElement("Sede")
      myXmlTextWriter.WriteElementString("Indirizzo", ClsB_Base.Global.GetCOMPANY_ADDRESS())
      myXmlTextWriter.WriteElementString("CAP", ClsB_Base.Global.GetCOMPANY_CAP())
      myXmlTextWriter.WriteElementString("Comune", ClsB_Base.Global.GetCOMPANY_CITY())
      myXmlTextWriter.WriteElementString("Provincia", ClsB_Base.Global.GetCOMPANY_PROV())
      myXmlTextWriter.WriteElementString("Nazione", "IT")
      myXmlTextWriter.WriteEndElement() 'Sede

      myXmlTextWriter.WriteEndElement() 'AltriDatiIdentificativi

      myXmlTextWriter.WriteEndElement() 'CedentePrestatoreDTE / CessionarioCommittenteDTR
   End Sub

   ''' <summary>
   ''' Opens the counterparty element ("RP" gives CedentePrestatoreDTR, anything else
   ''' CessionarioCommittenteDTE) and writes the identifiers, name and seat. It leaves that element
   ''' open, so the caller must close it after the invoice body.
   ''' </summary>
   Public Sub Spesometro_2017_DatiAnag_CliFor(ByRef myXmlTextWriter As System.Xml.XmlTextWriter,
                                              ByVal w_EmesseRicetute_PrestatoreCommittente As String,
                                              ByVal ClsAnag As LormeTo.AnagRead,
                                              ByVal wITES As String)

      Dim Ok1 As Boolean = True

      If w_EmesseRicetute_PrestatoreCommittente = "RP" Then
         myXmlTextWriter.WriteStartElement("CedentePrestatoreDTR")
      Else
         myXmlTextWriter.WriteStartElement("CessionarioCommittenteDTE")
      End If

      Dim wNAZIONE As String = "IT"
      ' The country starts as IT; pNAZ is the first three characters of the party's country,
      ' upper-cased.
      Dim pNAZ As String = UCase(Mid(ClsB_Base.Global.Conv(ClsAnag.DatiAnag.Naz, VariantType.String, ""), 1, 3))
      If pNAZ = "" Or pNAZ = "ITA" Then
         ' For an Italian or blank country, a party with a non-empty AN_ITES other than "0" takes
         ' its country from the first two characters of its VAT number when they compare between
         ' "A" and "Z" as strings. "FR12345678901" gives FR, while a number starting with digits
         ' keeps IT.
         If wITES <> "0" And wITES <> "" Then
            If UCase(Mid(ClsB_Base.Global.Conv(ClsAnag.PartitaIva, VariantType.String, ""), 1, 2)) >= "A" And UCase(Mid(ClsB_Base.Global.Conv(ClsAnag.PartitaIva, VariantType.String, ""), 1, 2)) <= "Z" Then
               wNAZIONE = Mid(ClsB_Base.Global.Conv(ClsAnag.PartitaIva, VariantType.String, ""), 1, 2)
            End If
         End If
      Else
         ' Other countries use the Nazioni two-letter code, falling back to the VAT number's first
         ' two characters when that code is empty.
         Dim nazioni As New LormeTo.Nazioni(ClsB_Base.Global.Conv(ClsAnag.DatiAnag.Naz, VariantType.String, ""))
         wNAZIONE = ClsB_Base.Global.Conv(nazioni.Sigla_Int2, VariantType.String, "")
         If wNAZIONE = "" Then
            wNAZIONE = Mid(ClsB_Base.Global.Conv(ClsAnag.PartitaIva, VariantType.String, ""), 1, 2)
         End If
      End If

      Dim ok2 As Boolean = False

      ' An Italian party with no VAT number gets only CodiceFiscale, and ok2 marks this case for
      ' the name logic below.
      If wNAZIONE = "IT" And ClsB_Base.Global.Conv(ClsAnag.PartitaIva, VariantType.String, "") = "" Then

         ok2 = True

         myXmlTextWriter.WriteStartElement("IdentificativiFiscali")
         myXmlTextWriter.WriteElementString("CodiceFiscale", ClsAnag.CodFiscale)
         myXmlTextWriter.WriteEndElement() 'IdentificativiFiscali

      Else

         myXmlTextWriter.WriteStartElement("IdentificativiFiscali")

         Dim Ok2xID As Boolean = True
         Dim wID As String = ClsB_Base.Global.Conv(ClsAnag.PartitaIva, VariantType.String, "")


         ' The fiscal code is used when the VAT number is empty. A leading prefix equal to the
         ' country is stripped and the rest upper-cased: country DE and "de123456789" give IdPaese
         ' DE and IdCodice 123456789.
         If wID = "" Then wID = ClsB_Base.Global.Conv(ClsAnag.CodFiscale, VariantType.String, "")
         If UCase(wNAZIONE) = UCase(Mid(wID, 1, 2)) Then
            wID = UCase(Mid(wID, 3))
         End If

         myXmlTextWriter.WriteStartElement("IdFiscaleIVA")
         myXmlTextWriter.WriteElementString("IdPaese", wNAZIONE)
         myXmlTextWriter.WriteElementString("IdCodice", wID)
         myXmlTextWriter.WriteEndElement() 'IdFiscaleIVA


         ' Italian parties also get CodiceFiscale, with the VAT number used when the fiscal code
         ' is empty.
         If wNAZIONE = "IT" Then
            If ClsB_Base.Global.Conv(ClsAnag.CodFiscale, VariantType.String, "") <> "" Then
               myXmlTextWriter.WriteElementString("CodiceFiscale", ClsAnag.CodFiscale)
            Else
               myXmlTextWriter.WriteElementString("CodiceFiscale", ClsAnag.PartitaIva)
            End If
         End If

         myXmlTextWriter.WriteEndElement() 'IdentificativiFiscali

      End If

      Dim Ok3 As Boolean = True

      myXmlTextWriter.WriteStartElement("AltriDatiIdentificativi")

      ' Denominazione (RagSoc and RagSoc2 joined by a space) is used unless the party is Italian
      ' with no VAT number and a fiscal code of at least 16 characters; that case writes Nome and
      ' Cognome instead.
      If ok2 = False Or Len(ClsB_Base.Global.Conv(ClsAnag.CodFiscale, VariantType.String, "")) < 16 Then
         'tutti quelli italiani complete di codice
         myXmlTextWriter.WriteElementString("Denominazione", ClsAnag.DatiAnag.RagSoc & " " & ClsAnag.DatiAnag.RagSoc2)
      Else

         Dim RS As String = ClsB_Base.Global.Conv(ClsAnag.DatiAnag.RagSoc, VariantType.String, "")
         Dim RS2 As String = ClsB_Base.Global.Conv(ClsAnag.DatiAnag.RagSoc2, VariantType.String, "")
         ' With no RagSoc2, the party's Cognome and Nome fields, where set, replace the surname
         ' and the first name.
         If RS2 = "" Then
            'persona fisica
            If ClsB_Base.Global.Conv(ClsAnag.Cognome, VariantType.String, "") <> "" Then
               RS = ClsB_Base.Global.Conv(ClsAnag.Cognome, VariantType.String, "")
            End If
            If ClsB_Base.Global.Conv(ClsAnag.Nome, VariantType.String, "") <> "" Then
               RS2 = ClsB_Base.Global.Conv(ClsAnag.Nome, VariantType.String, "")
            End If
         End If

         ' If there is still no first name, RS is split at its first space: "AAA BBB CCC" gives
         ' Cognome "AAA" and Nome "BBB CCC". With no space, Nome is set to the original RagSoc, so
         ' both elements may carry the same text.
         If RS2 = "" Then
            'DITTA INDIVIDUALE
            Dim p1 As Integer = InStr(RS, " ")
            If p1 = 0 Then
               RS2 = ClsB_Base.Global.Conv(ClsAnag.DatiAnag.RagSoc, VariantType.String, "")
            Else
               RS2 = ClsB_Base.Global.Conv(Microsoft.VisualBasic.Mid(RS, p1 + 1), VariantType.String, "")
               RS = ClsB_Base.Global.Conv(Microsoft.VisualBasic.Mid(RS, 1, p1 - 1), VariantType.String, "")
            End If
         End If

         myXmlTextWriter.WriteElementString("Nome", RS2)
         myXmlTextWriter.WriteElementString("Cognome", RS)

      End If

      Dim Ok4 As Boolean = True

      myXmlTextWriter.WriteStartElement("Sede")

      ' Both address lines are joined with no separator.
      Dim D1 As String = ClsAnag.DatiAnag.Indi & ClsAnag.DatiAnag.Indi2
      myXmlTextWriter.WriteElementString("Indirizzo", D1)

      ' The postal code is passed through Gea.SetCapxAE before it is written.
      Dim CAP As String = Gea.SetCapxAE(ClsAnag.DatiAnag.Zip)
      myXmlTextWriter.WriteElementString("CAP", CAP)


      myXmlTextWriter.WriteElementString("Comune", ClsAnag.DatiAnag.Com)

      ' Provincia is written only for Italian parties; Nazione is always written.
      If wNAZIONE = "IT" Then
         myXmlTextWriter.WriteElementString("Provincia", ClsAnag.DatiAnag.Prov)
      End If

      myXmlTextWriter.WriteElementString("Nazione", wNAZIONE)

      myXmlTextWriter.WriteEndElement() 'Sede

      myXmlTextWriter.WriteEndElement() 'AltriDatiIdentificativi

   End Sub

   ''' <summary>
   ''' Writes one DatiRiepilogo: the taxable amount, then DatiIVA with the tax and the rate, then
   ''' Natura only when wNatura is non-empty. The tax and the rate use the same amount formatter, so
   ''' a rate of 22 is written like an amount.
   ''' </summary>
   Public Sub Spesometro_2017_ScriviDatiRiepilogo(ByRef myXmlTextWriter As System.Xml.XmlTextWriter,
                                          ByVal Wimpon As Double,
                                          ByVal wPercIva As Single,
                                          ByVal wImpos As Double,
                                          ByVal wNatura As String)
      myXmlTextWriter.WriteStartElement("DatiRiepilogo")

      myXmlTextWriter.WriteElementString("ImponibileImporto", Spesometro_2017_Importi(Wimpon))

      Dim Ok2DTE As Boolean = True
      myXmlTextWriter.WriteStartElement("DatiIVA")

      myXmlTextWriter.WriteElementString("Imposta", Spesometro_2017_Importi(wImpos))
      myXmlTextWriter.WriteElementString("Aliquota", Spesometro_2017_Importi(wPercIva))
      myXmlTextWriter.WriteEndElement() 'DatiIVA


      If wNatura <> "" Then
         myXmlTextWriter.WriteElementString("Natura", wNatura)
      End If

      myXmlTextWriter.WriteEndElement() 'DatiRiepilogo
   End Sub
   ''' <summary>
   ''' Formats every amount and rate written to the XML through one ConvNSFormat call with fixed
   ''' options, so all numbers share the same format.
   ''' </summary>
   Public Function Spesometro_2017_Importi(ByVal Value As Double) As String
      Return ClsB_Base.Global.ConvNSFormat(Value, 2, 0, False, True, False, True)
   End Function
   ''' <summary>
   ''' Builds year-month-day with the month and day passed through ConvNSConZero at width 2 and the
   ''' year written as is; the fifth day of the third month ends in -03-05.
   ''' </summary>
   Public Function Spesometro_2017_Date(ByVal DataIn As Date) As String
      Dim DataOut As String
      DataOut = Year(DataIn) & "-" & ClsB_Base.Global.ConvNSConZero(Month(DataIn), 2) & "-" & ClsB_Base.Global.ConvNSConZero(Day(DataIn), 2)
      Return DataOut
   End Function
End Module
