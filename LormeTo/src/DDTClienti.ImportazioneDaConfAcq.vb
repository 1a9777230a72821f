' Imports a delivery-note file into sales transport documents, driven by an acquisition
' configuration that maps file fields to named values. The configuration is loaded once. Each
' block of lines is parsed into that configuration. The named values are then copied into header
' and row variables. Consecutive blocks that share document number and date become rows of one
' document. A document is saved whenever the key changes and once more after the last block. All
' documents share one connection and transaction when requested, failures go to a log file, and
' the caller gets a count of saved documents and rows.
Imports ClsB_Base.DorroVo
Imports ClsB_Base
Imports System.Windows.Forms


Partial Public Class DDTClienti
    Inherits Documenti


#Region "Import"

    ''' <summary>
    ''' Returns either an error message when an input file or the configuration is missing, or a
    ''' summary of registered documents and articles. MoviventareMagazzino is passed to every save,
    ''' and FileLogDDT lets a caller share one log across several imports.
    ''' </summary>
    Function ImportazioneDDT_DaConfAcq(ByVal Nomefile As String,
                                   ByVal NomeFileConfig As String,
                                   ByVal Proven As String,
                                   Optional ByVal MoviventareMagazzino As Boolean = True,
                                   Optional ByVal SetTransaction As Boolean = True,
                                   Optional ByVal FileLogDDT As String = "") As String

        If Not IOExist(Nomefile) Then
            Return Traduci("File non trovato") & " : " & Conv(Nomefile, VariantType.String)
        End If
        If Not IOExist(NomeFileConfig) Then
            Return Traduci("File non trovato") & " : " & Conv(NomeFileConfig, VariantType.String)
        End If

        Dim ConfAcq As New ConfAcq ' gestione del file di config acquisizione : ClsB_Base\Acquisizione\ConfAcq
        Dim GBLconfAcq() As GBL_ConfAcq = ConfAcq.Carica("BO", Proven, NomeFileConfig)

        ' Fields are read from index 1 up, so an upper bound of zero means the configuration
        ' produced no fields for this origin.
        If UBound(GBLconfAcq) = 0 Then Return "Selezionare la provenienza del file"

        ' Only the default daily log is deleted before use, so a run starts with an empty file. A
        ' log path passed in by the caller is left as it is and written into.
        If FileLogDDT = "" Then
            FileLogDDT = GetPath_Log() & "\ImportaDDT_" & ClsB_Base.ConvD_AAAAMMGG(Now()) & ".txt"
            IOKill(FileLogDDT)
        End If

        Dim ConnDip As New DBClass
        ' With SetTransaction off the documents receive Nothing as connection and each save runs
        ' outside any shared transaction.
        If SetTransaction Then
            ConnDip.BeginTrans()
        Else
            ConnDip = Nothing
        End If

        Dim StrRes As String = "", Msg As String = ""
        Dim ErrWrite As Boolean = False
        Dim InfoBolla As String = ""
        Dim BolleRegistrate As Double = 0
        Dim RigheRegistrate As Double = 0
        Dim RigheNonRegistrate As Double = 0


        ' ------------------------------------------------------------
        ' Lettura di un file di file
        ' ------------------------------------------------------------
        Dim ConfermaValori As Boolean

        Try


            ' F O R   Document1 
            Dim Document1 As DDTClienti = Nothing
            ' Grouping key of the current document. Now() carries a time of day and the number
            ' starts at zero, so the first record read always opens a new document.
            Dim DataChiaveBolla As Date, NumeroDDTPrecedente As Long
            DataChiaveBolla = Now()
            NumeroDDTPrecedente = 0

            ' Passed unchanged to every Salva call.
            ConfermaValori = True

            Dim C_Euro As String = GetGBL_EURO()
            ' True until the first record has been confirmed, so the confirmation dialog appears
            ' at most once per import.
            Dim CercaCliente As Boolean
            CercaCliente = True


            Dim NumeroRpc As Integer
            Dim Linea As String
            Dim Linee() As String

            ' b) Copio il file nell’area di lavoro
            Linee = IOReadTextFile(Nomefile)

            ' NumeroRpc counts lines in the current block and LineaTmp accumulates them with line
            ' breaks, so a record can span several physical lines.
            NumeroRpc = 0
            Dim LineaTmp As String = ""
            For Each Linea In Linee
                ' Keeps the UI responsive while long files are processed.
                ClsB_Base.Form.DoEvents()

                ' Test
                NumeroRpc += 1
                LineaTmp &= Linea & vbCrLf
                If NumeroRpc = ConfAcq.RIGHETEST Then
                    ConfAcq.RIGHETEST = -1
                    NumeroRpc = 0
                    LineaTmp = ""
                End If

                ' Dettaglio
                If NumeroRpc = ConfAcq.RIGHEDETT Then


                    ' Fills the VALORE of each configured field from the accumulated block. The
                    ' Select below reads them back by NOMECAMPO.
                    ConfAcq.Leggi(LineaTmp, ConfAcq.RIGHEDETT, GBLconfAcq)


                    ' ---------------------------------------
                    ' Chiave per individuare inizio nuovo record
                    ' 
                    ' Chiave :CodTipoDocTrans/AnnoTrans/NumeroTrans
                    ' ---------------------------------------
                    ' a) prende dal file solo tipo documento  diverso da 1 
                    ' (1=ordine ; 
                    '  2=carico ; 4=prelievo; 5=conto Lavoro)
                    ' ELABORAZIONE FILE
                    ' ---------------------------------------


                    Dim GBL_NumeroDDT As String : GBL_NumeroDDT = ""
                    ' All header and row variables are reset here for every block, so a field
                    ' missing from the configuration takes the default below, not the value from
                    ' the previous record.
                    Dim GBL_NumeroDDT2 As Long : GBL_NumeroDDT2 = 0
                    Dim GBL_NumeroDDTExt As String : GBL_NumeroDDTExt = ""
                    Dim GBL_DataDDT As Date : GBL_DataDDT = Now.Date
                    Dim GBL_Magaz As String : GBL_Magaz = ""
                    Dim GBL_CliFor As String = ""
                    Dim GBL_ClifDest As String = ""
                    Dim GBL_Causale As String = ""
                    Dim GBL_Stampata As Boolean = True

                    Dim Cod_Articolo As String = ""
                    Dim Cod_Variante As String = ""
                    Dim DescrArt As String = ""
                    Dim Qta As Double = 0
                    Dim E_TaglieColori As String : E_TaglieColori = ""
                    Dim UnMis As String = ""
                    Dim Prezzo As Double = 0
                    Dim Sc1 As Single = 0, Sc2 As Single = 0, Sc3 As Single = 0
                    Dim PrAg As Single = 0
                    Dim PrSub As Single = 0
                    Dim ContrVend As String : ContrVend = ""
                    ' VAT percentage defaults to the general setting unless a PERCIVA field
                    ' overrides it.
                    Dim PercIVA As Single : PercIVA = Gea.GetGBL_IVAORD()
                    Dim Esenz As String : Esenz = ""
                    Dim Omaggio As Boolean = False

                    Dim i As Integer

                    ' Field names not listed in the Select are ignored. If a name appears twice,
                    ' the later entry wins.
                    For i = 1 To UBound(GBLconfAcq)
                        Select Case Conv(GBLconfAcq(i).NOMECAMPO, VariantType.String)

                            ' TIPOBOL becomes the document series. It is not part of the grouping
                            ' key, so records with equal number and date but different series end
                            ' up in the same document.
                            Case "TIPOBOL"
                                GBL_NumeroDDT = GBLconfAcq(i).VALORE

                            Case "NUMBOL"
                                GBL_NumeroDDT2 = Conv(GBLconfAcq(i).VALORE, VariantType.Long)

                            Case "TIPOBOLEXT"
                                GBL_NumeroDDTExt = Conv(GBLconfAcq(i).VALORE, VariantType.String)

                            Case "DATABOL"
                                GBL_DataDDT = Conv(GBLconfAcq(i).VALORE, VariantType.Date)

                            Case "MAGAZ"
                                GBL_Magaz = Conv(GBLconfAcq(i).VALORE, VariantType.String)

                            Case "CLIFAT"
                                GBL_CliFor = Conv(GBLconfAcq(i).VALORE, VariantType.String)

                            Case "CLISPED"
                                GBL_ClifDest = Conv(GBLconfAcq(i).VALORE, VariantType.String)

                            Case "CAUSALE"
                                GBL_Causale = Conv(GBLconfAcq(i).VALORE, VariantType.String)

                            Case "STAMPATA"
                                GBL_Stampata = Conv(GBLconfAcq(i).VALORE, VariantType.Boolean)


                                ' riga
                            Case "CODART"
                                Cod_Articolo = Conv(GBLconfAcq(i).VALORE, VariantType.String)
                            Case "VARIANTE"
                                Cod_Variante = Conv(GBLconfAcq(i).VALORE, VariantType.String)
                            Case "DESCRART"
                                DescrArt = Conv(GBLconfAcq(i).VALORE, VariantType.String)
                            Case "QTA"
                                Qta = ConvSN(GBLconfAcq(i).VALORE)
                                ' Quantity is rounded to two decimals before use.
                                Qta = ClsB_Base.Arrotonda(Qta, 0.01)
                                ' si cerca anche nel dettaglio e potebbe anvere valore ZERO 
                                If GetGBL_TAGLIECOLORI() Then
                                    ' With sizes/colours enabled, the plain quantity is also
                                    ' stored as the size/colour quantity string.
                                    E_TaglieColori = Qta ' default NO taglie colori
                                End If

                            Case "UNMIS"
                                UnMis = Conv(GBLconfAcq(i).VALORE, VariantType.String)
                            Case "PREZZO"
                                Prezzo = Conv(GBLconfAcq(i).VALORE, VariantType.Double)
                            Case "SCONTO1"
                                Sc1 = Conv(GBLconfAcq(i).VALORE, VariantType.Single)
                            Case "SCONTO2"
                                Sc2 = Conv(GBLconfAcq(i).VALORE, VariantType.Single)
                            Case "SCONTO3"
                                Sc3 = Conv(GBLconfAcq(i).VALORE, VariantType.Single)
                            Case "PROVVAG"
                                PrAg = Conv(GBLconfAcq(i).VALORE, VariantType.Single)
                            Case "PROVVSUB"
                                PrSub = Conv(GBLconfAcq(i).VALORE, VariantType.Single)
                            Case "CONTRVEN"
                                ContrVend = Conv(GBLconfAcq(i).VALORE, VariantType.String)
                            Case "PERCIVA"
                                PercIVA = Conv(GBLconfAcq(i).VALORE, VariantType.Single)
                            Case "ESENZ"
                                Esenz = Conv(GBLconfAcq(i).VALORE, VariantType.String)
                            Case "OMAGGIO"
                                ' Any value other than "OM" leaves the row as not free of charge.
                                If Conv(GBLconfAcq(i).VALORE, VariantType.String) = "OM" Then Omaggio = True

                        End Select
                    Next


                    ' configurazioni
                    If Conv(GBL_DataDDT, VariantType.Date) < Conv("01/01/1980", VariantType.Date) Then GBL_DataDDT = Now.Date
                    ' Dates earlier than the configured cutoff are treated as missing and replaced
                    ' by today. Empty warehouse and reason fall back to the general defaults.
                    If Conv(GBL_Magaz, VariantType.String) = "" Then GBL_Magaz = GetGBL_MAGAZ()
                    If Conv(GBL_Causale, VariantType.String) = "" Then GBL_Causale = GetGBL_CAUSALI_VENDITA()


                    ' richiesta si continuare
                    If CercaCliente Then
                        ' The dialog shows only the first record's number, date and article.
                        ' Answering No jumps to ExitFunction, which closes the connection without
                        ' committing, and nothing is saved.
                        If Not IsWebProject() Then

                            Msg &= Traduci(("Prima di proseguire verificare se i dati sotto riportati sono formalmente corretti")) & ControlChars.NewLine
                            Msg = Msg & "Numero DDT : " & Conv(GBL_NumeroDDT, VariantType.String) & " " & Conv(GBL_NumeroDDT2, VariantType.String) & " " & Conv(GBL_NumeroDDTExt, VariantType.String) & vbCrLf

                            Msg = Msg & "Data DDT : " & ConvDS(GBL_DataDDT) & vbCrLf
                            Msg = Msg & "Codice articolo : " & Conv(Cod_Articolo, VariantType.String) & vbCrLf

                            Msg &= Traduci(("Se i valori non sono corretti annullare l'esecuzione.")) & ControlChars.NewLine
                            Msg &= Traduci(("Si vuole procedere ?")) & ControlChars.NewLine
                            If Wpf_MessageBox(Msg, Traduci("Importazione DDT"),
                                      MessageBoxButtons.YesNo,
                                      System.Windows.MessageBoxImage.Question,
                                      MessageBoxDefaultButton.Button2) = DialogResult.No Then GoTo ExitFunction
                        End If
                        CercaCliente = False
                    End If


                    ' ---------------------------------------
                    ' controllo di cambi dati se ho nuovo record crea una nuova bolla
                    ' ---------------------------------------
                    Try
                        Dim Documenti_Riga As Documenti_Riga

                        ' A new document starts whenever number or date differs from the previous
                        ' record. Example: records numbered 5, 5 and 6 on the same date give two
                        ' documents with 2 rows and 1 row.
                        If GBL_DataDDT <> DataChiaveBolla Or GBL_NumeroDDT2 <> NumeroDDTPrecedente Then
                            ' if data lanaggio ATTENZIONE atroimenti EXCEPTION

                            ' salva la testata se nuova 
                            If Not Document1 Is Nothing Then
                                ' Salva returning a positive value is treated as failure.
                                ' InfoBolla still describes the previous record here, which is the
                                ' document being saved.
                                If Document1.Salva(ConfermaValori, , , , True, MoviventareMagazzino) > 0 Then ' l'estate = true - gestione movimento magazzino
                                    StrRes = InfoBolla & "Non è stato salvato il DDT"
                                    Dim g1 As New Log(StrRes, Log.LogType.GeneraleGea, FileLogDDT)
                                    ErrWrite = True
                                Else
                                    BolleRegistrate += 1
                                End If
                            End If

                            ' INIT
                            Document1 = New DDTClienti(0, False, Nothing, ConnDip, Nothing, Nothing) 'GEstione della ConnDip In corso

                            ' Header fields are set only when the document is created. Later
                            ' records of the same document contribute rows only, and their header
                            ' values are ignored.
                            Document1.Num_Es.Serie = GBL_NumeroDDT ' 1 carattere LETTERA
                            Document1.Num_Es.Numero = GBL_NumeroDDT2 ' 6 CARATTERI NUMERO 2 delle succ rest 3
                            Document1.Num_Es.Ext = GBL_NumeroDDTExt '  3 CARATTEI NUMERO 3 delle succ rest 3

                            Document1.Num_Es.Data = GBL_DataDDT
                            Document1.Magaz = GBL_Magaz
                            Document1.CliForFat = GBL_CliFor
                            ' The change methods are called after the codes are assigned, so data
                            ' tied to the invoice and delivery customers is loaded into the
                            ' header.
                            Document1.CambioCliForFat(GBL_CliFor)
                            Document1.CliForDest = GBL_ClifDest
                            Document1.CambioCliForDest(GBL_ClifDest)
                            Document1.Causale = GBL_Causale
                            Document1.Stampata = GBL_Stampata

                            ' Stores the key that later records are compared against.
                            DataChiaveBolla = GBL_DataDDT
                            NumeroDDTPrecedente = GBL_NumeroDDT2

                        End If

                        InfoBolla = "DDT N. " & Conv(GBL_NumeroDDT2, VariantType.String) & " del " & Conv(GBL_DataDDT, VariantType.String)

                        Documenti_Riga = New Documenti_Riga
                        Documenti_Riga.SetDefault()
                        Try
                            Documenti_Riga.Art = Conv(Cod_Articolo, VariantType.String)
                            Documenti_Riga.Var = Conv(Cod_Variante, VariantType.String)
                            Documenti_Riga.DescrArt = Conv(DescrArt, VariantType.String)
                            ' Article master record used as fallback for description, unit of
                            ' measure, counter-entry and extra notes when the file leaves them
                            ' empty.
                            Dim Maga As New Maga(Cod_Articolo)
                            If Conv(DescrArt, VariantType.String) = "" Then Documenti_Riga.DescrArt = Maga.Descri
                            Documenti_Riga.Qta.Qta = Conv(Qta, VariantType.Double)
                            Documenti_Riga.Qta.Qta_TC = Conv(E_TaglieColori, VariantType.String)
                            Documenti_Riga.Qta.UnMis = Conv(UnMis, VariantType.String)
                            If Conv(UnMis, VariantType.String) = "" Then Documenti_Riga.Qta.UnMis = Maga.UnMis1

                            Documenti_Riga.Pre.Prezzo = Conv(Prezzo, VariantType.Double)
                            Documenti_Riga.Pre.Sc1 = Conv(Sc1, VariantType.Single)
                            Documenti_Riga.Pre.Sc2 = Conv(Sc2, VariantType.Single)
                            Documenti_Riga.Pre.Sc3 = Conv(Sc3, VariantType.Single)
                            Documenti_Riga.Pre.ProvvAg = Conv(PrAg, VariantType.Single)
                            Documenti_Riga.Pre.ProvvSub = Conv(PrSub, VariantType.Single)

                            ' se il prezzo è zero, lo cerco nel listino

                            If Prezzo = 0 Then

                                ' A zero price triggers a sales price-list lookup by customer,
                                ' euro currency, article and variant. The lookup result replaces
                                ' the whole price block, including the discounts and commissions
                                ' read from the file.
                                Dim LI As New Listino(New Listino_Chiave With {.Tipo = GEA_TipoListino.Vendite,
                                                                               .CliFor = Conv(GBL_CliFor, VariantType.String),
                                                                               .Valuta = Conv(GetGBL_EURO(), VariantType.String),
                                                                               .CodArt = Conv(Cod_Articolo, VariantType.String),
                                                                               .Var = Conv(Cod_Variante, VariantType.String)},
                                                      Nothing, #1/1/2000#)
                                Documenti_Riga.Pre = LI.Pre

                            End If

                            Documenti_Riga.Contropartita = Conv(ContrVend, VariantType.String)
                            If Conv(ContrVend, VariantType.String) = "" Then Documenti_Riga.Contropartita = Maga.ContrVen

                            Documenti_Riga.Iva.PercIVA = Conv(PercIVA, VariantType.Single)
                            Documenti_Riga.Iva.Esenz = Conv(Esenz, VariantType.String)
                            Documenti_Riga.Iva.Omaggio = Conv(Omaggio, VariantType.String)

                            ' Additional description is copied into the row notes only when the
                            ' article is flagged for it.
                            If Maga.DESAGGINDOC Then Documenti_Riga.Note = Maga.DesAgg

                        Catch ex As Exception
                            ' A failure while filling the row is swallowed, so the row is still
                            ' added with whatever fields were set before the error.
                            Dim mess As String = ""
                        End Try
                        ' inserisce la riga 
                        If Document1.AggiungiRigaDaProdotto(Documenti_Riga) > 0 Then
                            StrRes = InfoBolla & "Non è stato inserita la riga."
                            Dim g3 As New Log(StrRes, Log.LogType.GeneraleGea, FileLogDDT)
                            ErrWrite = True
                        Else
                            RigheRegistrate += 1
                        End If

                    Catch ex As Exception
                        ' Any other error in this record is logged with the current document
                        ' reference, and processing moves on to the next block.
                        StrRes = InfoBolla & " : " & ex.Message
                        Dim g4 As New Log(StrRes, Log.LogType.GeneraleGea, FileLogDDT)
                        ErrWrite = True
                    End Try
                    'creo lo spazio per la riga successiva
                    NumeroRpc = 0
                    ' Reset inside the detail branch so the next block starts counting from zero.
                    LineaTmp = ""

                End If

            Next
            ' Fine ciclo sul file  
            If Not Document1 Is Nothing Then
                ' The last document is never saved inside the loop, because no following key
                ' change triggers it, so it is saved here.
                If Document1.Salva(ConfermaValori, , , , True, MoviventareMagazzino) > 0 Then ' l'estate = true - gestione movimento magazzino
                    StrRes = InfoBolla & "Non è stato salvato il DDT"
                    Dim g As New Log(StrRes, Log.LogType.GeneraleGea, FileLogDDT)
                    ErrWrite = True
                Else
                    BolleRegistrate += 1
                End If
            End If

            If SetTransaction Then
                ' Notes whose save or row insert failed, by return code or by exception, are logged
                ' and still committed along with the rest. Only an exception reaching the outer
                ' handler rolls everything back.
                ConnDip.Commit()
            End If
            ' APRE IL FILE DI LOG SE C'è QUALCOSA DI NON INSERITO
            If IsWebProject() Then
            Else
                ' On desktop the log is opened automatically when at least one document or row
                ' failed.
                If ErrWrite Then ExecuteWinCmd(FileLogDDT)
            End If


        Catch ex As Exception
            Dim err As New ClsB_Base.Errore
            ' Only an exception outside the per-record handlers reaches here, and it rolls back
            ' every document saved in this run.
            err.UnExpectedError(ClsB_Base.ErrInt.ERR_EXPECTED, "l'importazione flusso Documenti di Trasporto è terminato in modo anomalo.")
            If SetTransaction Then
                ConnDip.Rollback()
            End If
        End Try

' Reached normally, after the outer handler, or by the refusal jump from the confirmation dialog.
ExitFunction:

        If SetTransaction Then
            ConnDip.Close()
        End If


        ' Msg is rebuilt from scratch, dropping the confirmation text. The counters record
        ' successful Salva and AggiungiRigaDaProdotto calls made during the run.
        Msg = "Sono stati registrati :" & vbCrLf
        Msg = Msg & BolleRegistrate & " Bolle" & vbCrLf
        Msg = Msg & RigheRegistrate & " Articoli" & vbCrLf

        Return Msg

    End Function

#End Region


End Class
