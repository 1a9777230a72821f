Option Strict Off
Imports ClsB_Base
Imports ClsB_Base.Aziende
Imports ClsB_Base.Global

Partial Public Class Documenti
    Inherits DBClass
    '----------------------------------------
    'TESTATA
    '----------------------------------------

    '----------------------------------------
    '---
    '
    '---
    '---
    '---
    '---
    '---

    'NB se viene modificata questa procedura NON DIMENTICARSI DI VALUTARE LE CONSEGUENZE IN GEA_BOR_ENG E NELLA FATTURAZIONE DIFFERITA
    Public Sub CaricaCollScadenze(ByVal ImpoTot As Double)
        ' Fills CollScadenze and the printable instalment text, plus the agent and sub-agent
        ' commission schedules. Num_Es, Pagam, TotProvvAg and TotProvvSub must be set before the
        ' call.
        Dim cploopScadVar As Documenti_Scadenza
        Dim cplooscads As Scadenze
        Dim tPayment As Pagamento
        Dim tPayment_RIMDIR As Pagamento

        ' Emptied first so instalments from an earlier call are not carried over. With an empty
        ' Pagam the collection stays empty.
        ClearCollection(CollScadenze)

        'PagamConv= 'CONVENUTO CON IL CLIENTE SECONDO LE SCADENZE: , e 1.855.800 30gg FINE MESEB.B 30gg FINE MESE'+CHR(13)+CHR(10)+CHR(13)+CHR(10)+'1.567.700 60gg FINE MESEB.B 60gg FINE MESE'
        'ATTENZIONE IL PARAMENTO PAGAM PUO' CONTENERE ANCHE IL TESTO!!!
        'quindi:
        '1)leggo la tabella dei pagamenti per verificare se il modo di pagamento (Pagam) ha carattere vario, cioe`
        '  se Pagam e` in 'VAR','VAR1','VAR2','VAR3'
        'A)se è in 'VAR','VAR1','VAR2','VAR3',allora estraggo il valore di PagamConv e lo inserisco al posto del paragrafo delle scadenze in centro pagina
        '  N.B: lo faccio mentre scrivo...perche che devo rivaluare le scadenze per mettere poi il cambio in calce pagina?????  :(
        'L'errore che puo' generare il CONVENUTO è nel fatto che uno stampa le scadenze in calce pagina che sono sbagliate (ma coerenti con i precedenti), 
        'ovvero 
        'CONVENUTO CON IL CLIENTE SECONDO LE SCADENZE: 2.712.250 30/04/2012
        'quando in realta' si ora è anche scritto 
        'CONVENUTO CON IL CLIENTE TRA 180 E 210 GIORNI DAL RICEVIMENTO DELLA MERCE
        '
        'B)se Pagam non è in 'VAR','VAR1','VAR2','VAR3',allora leggo calcolo le scadenze e quando scrivo nel paragrafo
        'delle scadenze in calce pagina

        If Pagam <> "" Then
            ' For agreed-with-customer payment codes the instalments are not computed. They are
            ' copied as given from Documenti_Scadenze, and ImpoTot is not used to build them.
            If IsPagamentoComeConvenuto(UCase(Pagam)) Then
                'A)se è in 'VAR','VAR1','VAR2','VAR3',allora estraggo il valore di PagamConv
                tPayment = GetPagam(Pagam)
                ' The SDI payment mode is overwritten only when the table gives one. Otherwise it
                ' keeps whatever value it already had.
                ModalitaPagamento = Conv(tPayment.Modalita, VariantType.String)
                If (Conv(tPayment.FPA_Modalita, VariantType.String) <> "") Then
                    ModalitaPagamento_SDI = Conv(tPayment.FPA_Modalita, VariantType.String)
                End If

                'scorro la collezione
                sELENCOSCADENZE = ""
                For Each cploopScadVarTmp As Documenti_Scadenza In Documenti_Scadenze
                    'a) ricalcolo le scadenze con il mio importo_aggiornati e le scadenze date...aggiungendole alla collezione in CollScadenze
                    cploopScadVar = cploopScadVarTmp
                    ' Scadenze is filled field by field without New, so it is a value type. Add
                    ' stores a boxed copy, which is why one variable can be reused on every pass.
                    cplooscads.ImpRata = cploopScadVar.ImpRata
                    cplooscads.DataScad = cploopScadVar.ScadRata
                    CollScadenze.Add(cplooscads)
                    ' Each instalment adds one line of "date amount" ended by CR+LF.
                    sELENCOSCADENZE = sELENCOSCADENZE + Conv(cplooscads.DataScad, VariantType.String) + " " + ConvNSFormat(cplooscads.ImpRata, 2, 11, True, True, False, False) + Chr(13) + Chr(10)
                Next


                ' Non-empty PagamConv free text replaces the printed list of instalments.
                ' CollScadenze still holds the copied instalments, so printed text and collection
                ' can differ.
                If (Conv(PagamConv, VariantType.String) <> "") Then
                    'se è un pagamento del tipo come convenuto con il cliente, e se lento questo campo testo...
                    'allora estraggo il valore di PagamConv e lo inserisco al posto del paragrafo delle scadenze in centro pagina
                    sELENCOSCADENZE = PagamConv
                End If

                'per come sono fatte attualmente le tabelle dovrei avere solamente 1 codice pagamento in percentuale (ad es.30,60,90) in centro pagina
                'in calce dovrebbe far vedere anche i pagamenti per le provvigioni agenti/subagenti i quali sono in percentuale al 60 giorni d.f.
                '
                'Pulisco le scadenze provvigioni
                ClearCollection(CollScadenze_ProvvAg)
                ClearCollection(CollScadenze_ProvvSub)

                ' In this branch commission dates always follow the GetGBL_PAGAM_RIMDIR payment
                ' term, not the document's own code.
                tPayment_RIMDIR = GetPagam(GetGBL_PAGAM_RIMDIR)
                CollScadenze_ProvvAg = tPayment_RIMDIR.CalcolaScadenze(TotProvvAg, Num_Es.Data, sAnag_SpScadAgo, sAnag_SpScadDic, True)
                CollScadenze_ProvvSub = tPayment_RIMDIR.CalcolaScadenze(TotProvvSub, Num_Es.Data, sAnag_SpScadAgo, sAnag_SpScadDic, True)

            Else
                'Pulisco le scadenze provvigioni
                ClearCollection(CollScadenze_ProvvAg)
                ClearCollection(CollScadenze_ProvvSub)

                'Calcolo le scadenze ordinarie rispetto al documento
                tPayment = GetPagam(Pagam)
                ModalitaPagamento = Conv(tPayment.Modalita, VariantType.String)
                If (Conv(tPayment.FPA_Modalita, VariantType.String) <> "") Then
                    ModalitaPagamento_SDI = Conv(tPayment.FPA_Modalita, VariantType.String)
                End If
                ' The returned collection replaces CollScadenze. The ClearCollection at the start
                ' only empties the previous one.
                CollScadenze = tPayment.CalcolaScadenze(ImpoTot, Num_Es.Data, sAnag_SpScadAgo, sAnag_SpScadDic, False)
                'Richiamo il pagamento della ritenuta d'acconto per trovare le scadenze provvigioni
                CollScadenze_ProvvAg = tPayment.CalcolaScadenze(TotProvvAg, Num_Es.Data, sAnag_SpScadAgo, sAnag_SpScadDic, True)
                CollScadenze_ProvvSub = tPayment.CalcolaScadenze(TotProvvSub, Num_Es.Data, sAnag_SpScadAgo, sAnag_SpScadDic, True)

                ' If CalcolaScadenze returns Nothing, sELENCOSCADENZE is left unchanged instead of
                ' being emptied.
                If Not CollScadenze Is Nothing Then
                    sELENCOSCADENZE = ""
                    For Each cplooscads In CollScadenze
                        sELENCOSCADENZE = sELENCOSCADENZE + Conv(cplooscads.DataScad, VariantType.String) + " " + ConvNSFormat(cplooscads.ImpRata, 2, 11, True, True, False, False) + Chr(13) + Chr(10)
                    Next
                End If
            End If
        End If


        'se è un FORNITORE ed ha la scadenza forzata...
        If DataScadenza > Num_Es.Data And DataScadenza > #1/1/2000# And W_Tipo = GEA_TipoDocumento.FatturaFornitori Then
            'prevale sul resto
            Dim cplooscadsForzata As Scadenze
            ' Only supplier invoices get this, and only when the forced date is after both the
            ' document date and 1/1/2000. An unset Date never passes the second test. The full
            ' total is added as one more instalment next to any already in CollScadenze.
            cplooscadsForzata.ImpRata = ImpoTot
            cplooscadsForzata.DataScad = DataScadenza
            CollScadenze.Add(cplooscadsForzata)
        End If
    End Sub
    '
    Private Sub Valorizza_LeggiDatiValuta()
        Dim tCambi As Valuta

        ' For euro, the rate and rounding are not read, so both keep their earlier values (zero at
        ' first).
        If Valuta <> GetGBL_EURO() Then
            tCambi = GetValuta(Valuta)
            sValuta_Cambio = tCambi.Cambio
            sValuta_Arrotondamento = tCambi.Arrotondamento
        End If
    End Sub
    '
    Private Sub Valorizza_LeggiDatiAnag(ByVal ClsAnag As Anag)
        ' Builds the printable address blocks: sender, goods destination, billing header,
        ' registered office, agents and carrier. It also loads the customer's tax codes, contacts
        ' and due-date settings.
        Dim tVettore As AnagRead
        '
        'Prima definisco le variabili che rappresentano le stringhe contenenti gli indirizzi
        sAnag_Mittente = ""
        ' The "di surname name" line is written when GetCOMPANY_DITTAIND is False and a surname
        ' exists.
        If False = GetCOMPANY_DITTAIND() And GetCOMPANY_DITTAIND_COGNOME() <> "" Then
            sAnag_Mittente = sAnag_Mittente + "di " + GetCOMPANY_DITTAIND_COGNOME() + " " + GetCOMPANY_DITTAIND_NOME() + Chr(13) + Chr(10)
        End If

        sAnag_Mittente = sAnag_Mittente + GetCOMPANY_ADDRESS() + Chr(13) + Chr(10)
        sAnag_Mittente = sAnag_Mittente + GetCOMPANY_CAP() + " " + GetCOMPANY_CITY()
        If Conv(GetCOMPANY_PROV(), VariantType.String) <> "" Then
            sAnag_Mittente = sAnag_Mittente + " (" + GetCOMPANY_PROV() + ")"
        End If
        If Conv(GetCOMPANY_NAZ(), VariantType.String) <> "" Then
            sAnag_Mittente = sAnag_Mittente + " - " + GetCOMPANY_NAZ()
        End If
        sAnag_Mittente = sAnag_Mittente + Chr(13) + Chr(10)

        sAnag_Mittente = sAnag_Mittente + Traduci("Partita IVA", GlobalLanguage.Italiano, True, True, False) + " : " + GetCOMPANY_PIVA() + Chr(13) + Chr(10)
        sAnag_Mittente = sAnag_Mittente + Traduci("Codice Fiscale", GlobalLanguage.Italiano, True, True, False) + " : " + GetCOMPANY_CFISC() + Chr(13) + Chr(10)
        'REA:BG n.000456789    Cap.Soc.:Eur800000
        If GetCOMPANY_REA_UFFICIO_PROV() <> "" Then
            sAnag_Mittente = sAnag_Mittente + "REA:" + GetCOMPANY_REA_UFFICIO_PROV() + " n." + GetCOMPANY_REA_NUMERO() + " "
        End If
        If GetCOMPANY_REA_CAPITALE_SOCIALE() <> "" Then
            sAnag_Mittente = sAnag_Mittente + "Cap.Soc.:Eur" + GetCOMPANY_REA_CAPITALE_SOCIALE() + " "
        End If
        If GetCOMPANY_ALTRIDATIFISC() <> "" Then
            sAnag_Mittente = sAnag_Mittente + GetCOMPANY_ALTRIDATIFISC() + " "
        End If
        sAnag_Mittente = sAnag_Mittente + Chr(13) + Chr(10)
        If GetCOMPANY_INLIQUIDAZIONE() Then
            sAnag_Mittente = sAnag_Mittente + Traduci("IN LIQUIDAZIONE", GlobalLanguage.Italiano, True, True, False) + Chr(13) + Chr(10)
        End If
        If GetCOMPANY_TEL() <> "" Then
            sAnag_Mittente = sAnag_Mittente + "Tel. " + GetCOMPANY_TEL() + Chr(13) + Chr(10)
        End If
        If GetCOMPANY_FAX() <> "" Then
            sAnag_Mittente = sAnag_Mittente + "Fax " + GetCOMPANY_FAX() + Chr(13) + Chr(10)
        End If
        ' An address equal to "@." is treated like an empty one and not printed.
        If GetCOMPANY_EMAIL() <> "" And GetCOMPANY_EMAIL() <> "@." Then
            sAnag_Mittente = sAnag_Mittente + "Email " + GetCOMPANY_EMAIL() + Chr(13) + Chr(10)
        End If
        If GetCOMPANY_SITE() <> "" Then
            sAnag_Mittente = sAnag_Mittente + "Web " + GetCOMPANY_SITE() + Chr(13) + Chr(10)
        End If

        ' Every address block starts with an empty line and always writes both name and both
        ' address lines, even when blank. The blocks therefore keep the same number of lines and
        ' stay aligned.
        sAnag_DestMerce = Chr(13) + Chr(10)
        'PASS 2
        sAnag_DestMerce = sAnag_DestMerce + DatiAnagSped.RagSoc + Chr(13) + Chr(10)
        sAnag_DestMerce = sAnag_DestMerce + DatiAnagSped.RagSoc2 + Chr(13) + Chr(10)
        sAnag_DestMerce = sAnag_DestMerce + DatiAnagSped.Indi + Chr(13) + Chr(10)
        sAnag_DestMerce = sAnag_DestMerce + DatiAnagSped.Indi2 + Chr(13) + Chr(10)
        If DatiAnagSped.Zip = "" Then
            ' With no foreign Zip, the Italian CAP is padded to five digits, e.g. 2100 becomes
            ' "02100". A Zip, when present, wins over the CAP.
            sAnag_DestMerce = sAnag_DestMerce + Format(DatiAnagSped.CAP, "00000") + " " + DatiAnagSped.Com
        Else
            sAnag_DestMerce = sAnag_DestMerce + Conv(DatiAnagSped.Zip, VariantType.String) + " " + DatiAnagSped.Com
        End If
        If Conv(DatiAnagSped.Prov, VariantType.String) <> "" Then
            sAnag_DestMerce = sAnag_DestMerce + " (" + DatiAnagSped.Prov + ")"
        End If
        sAnag_DestMerce = sAnag_DestMerce + Chr(13) + Chr(10)
        sAnag_DestMerce = sAnag_DestMerce + DatiAnagSped.Naz + Chr(13) + Chr(10)

        'PASS 3
        'Inizializzo a ""
        sAnag_IntFatturaFattAcc = ""
        sAnag_IntFattura = ""
        sAnag_SedeLegale = ""
        sAnag_PartitaIVA = ""
        sAnag_CodFiscale = ""
        sAnag_SpScadAgo = ""
        sAnag_SpScadDic = ""
        sAnag_Agente = ""
        sAnag_Subagente = ""
        sAnag_DestMerce_SoloRagSocSeDiversa = ""

        ' A short "Dest.Merce" label is made only when the delivery name differs from the customer
        ' name.
        If Conv(DatiAnagSped.RagSoc, VariantType.String) <> Conv(ClsAnag.DatiAnag.RagSoc, VariantType.String) Then
            sAnag_DestMerce_SoloRagSocSeDiversa = "Dest.Merce " + Conv(DatiAnagSped.RagSoc, VariantType.String)
        End If

        ' The customer block is filled when a record was read or a name is present, even at EOF.
        If Not ClsAnag.EOF Or Conv(ClsAnag.DatiAnag.RagSoc, VariantType.String) <> "" Then

            sAnag_IntFattura = sAnag_IntFattura + Chr(13) + Chr(10)
            sAnag_IntFattura = sAnag_IntFattura + ClsAnag.DatiAnag.RagSoc + Chr(13) + Chr(10)
            sAnag_IntFattura = sAnag_IntFattura + ClsAnag.DatiAnag.RagSoc2 + Chr(13) + Chr(10)
            sAnag_IntFattura = sAnag_IntFattura + ClsAnag.DatiAnag.Indi + Chr(13) + Chr(10)
            sAnag_IntFattura = sAnag_IntFattura + ClsAnag.DatiAnag.Indi2 + Chr(13) + Chr(10)
            If ClsAnag.DatiAnag.Zip = "" Then
                sAnag_IntFattura = sAnag_IntFattura + Format(ClsAnag.DatiAnag.CAP, "00000") + " " + ClsAnag.DatiAnag.Com
            Else
                sAnag_IntFattura = sAnag_IntFattura + Conv(ClsAnag.DatiAnag.Zip, VariantType.String) + " " + ClsAnag.DatiAnag.Com
            End If

            'Provincia scritta anche su indirizzo di spedizione
            If Conv(ClsAnag.DatiAnag.Prov, VariantType.String) <> "" Then
                sAnag_IntFattura = sAnag_IntFattura + " (" + Conv(ClsAnag.DatiAnag.Prov, VariantType.String) + ")"
            End If

            sAnag_IntFattura = sAnag_IntFattura + Chr(13) + Chr(10)
            sAnag_IntFattura = sAnag_IntFattura + ClsAnag.DatiAnag.Naz + Chr(13) + Chr(10)

            'Valorizzo i dati su sede legale
            If ClsAnag.DatiAnagSL.Indi <> "" And ClsAnag.DatiAnagSL.Com <> "" Then
                sAnag_SedeLegale = Conv(sAnag_SedeLegale, VariantType.String) + Chr(13) + Chr(10)

                ' With no registered-office name, the customer's own two name lines are used.
                If ClsAnag.DatiAnagSL.RagSoc = "" Then
                    sAnag_SedeLegale = sAnag_SedeLegale + ClsAnag.DatiAnag.RagSoc + Chr(13) + Chr(10)
                    sAnag_SedeLegale = sAnag_SedeLegale + ClsAnag.DatiAnag.RagSoc2 + Chr(13) + Chr(10)
                Else
                    sAnag_SedeLegale = sAnag_SedeLegale + ClsAnag.DatiAnagSL.RagSoc + Chr(13) + Chr(10)
                    sAnag_SedeLegale = sAnag_SedeLegale + ClsAnag.DatiAnagSL.RagSoc2 + Chr(13) + Chr(10)
                End If
                sAnag_SedeLegale = sAnag_SedeLegale + ClsAnag.DatiAnagSL.Indi + Chr(13) + Chr(10)
                sAnag_SedeLegale = sAnag_SedeLegale + ClsAnag.DatiAnagSL.Indi2 + Chr(13) + Chr(10)
                If ClsAnag.DatiAnagSL.Zip = "" Then
                    sAnag_SedeLegale = sAnag_SedeLegale + Format(ClsAnag.DatiAnagSL.CAP, "00000") + " " + ClsAnag.DatiAnagSL.Com
                Else
                    sAnag_SedeLegale = sAnag_SedeLegale + Conv(ClsAnag.DatiAnagSL.Zip, VariantType.String) + " " + ClsAnag.DatiAnagSL.Com
                End If

                If Conv(ClsAnag.DatiAnagSL.Prov, VariantType.String) <> "" Then
                    sAnag_SedeLegale = sAnag_SedeLegale + " (" + Conv(ClsAnag.DatiAnagSL.Prov, VariantType.String) + ")"
                End If

                sAnag_SedeLegale = sAnag_SedeLegale + Chr(13) + Chr(10)
                sAnag_SedeLegale = sAnag_SedeLegale + ClsAnag.DatiAnagSL.Naz + Chr(13) + Chr(10)

                sAnag_IntFatturaFattAcc = sAnag_SedeLegale
            Else
                sAnag_SedeLegale = "*_*_* DONTPRINT *_*_*"
                sAnag_IntFatturaFattAcc = sAnag_IntFattura
            End If

            'CODICE FISCALE: se manca riporto la Partita IVA...
            sAnag_PartitaIVA = Conv(ClsAnag.PartitaIva, VariantType.String)
            sAnag_CodFiscale = Conv(ClsAnag.CodFiscale, VariantType.String)
            ' If the tax code is missing, the VAT number is used in its place.
            If sAnag_CodFiscale = "" Then sAnag_CodFiscale = sAnag_PartitaIVA

            ' The August/December settings are read by CaricaCollScadenze. This method must run
            ' first, or those settings stay empty or belong to an earlier customer.
            sAnag_SpScadAgo = Conv(ClsAnag.SPSCADAGO, VariantType.String)
            sAnag_SpScadDic = Conv(ClsAnag.SPSCADDIC, VariantType.String)
            '
            sAnag_Tel = Conv(ClsAnag.DatiAnag.Telefono, VariantType.String)
            sAnag_Fax = Conv(ClsAnag.DatiAnag.Fax, VariantType.String)
            sAnag_EMail = Conv(ClsAnag.DatiAnag.EMail, VariantType.String)
            '
            sAnag_PEC = Conv(ClsAnag.EmailFattCli, VariantType.String)
            sAnag_CodSDI = Conv(ClsAnag.CodDestinatarioFatturaPA, VariantType.String)
        End If

        'AGENTE - SE PRESENTE
        If Agente = "" Then
            sAnag_Agente = ""
        Else
            Dim ClsAutoAgente As AnagRead
            ClsAutoAgente = GetAnagReadFromList(Agente)
            ' The two name parts are joined with no separator.
            sAnag_Agente = Conv(ClsAutoAgente.DatiAnag.RagSoc, VariantType.String) +
                           Conv(ClsAutoAgente.DatiAnag.RagSoc2, VariantType.String)
        End If

        'SUBAGENTE - SE PRESENTE
        If SubAgente = "" Then
            sAnag_Subagente = ""
        Else
            Dim ClsAutoSubagente As AnagRead
            ClsAutoSubagente = GetAnagReadFromList(SubAgente)
            sAnag_Subagente = Conv(ClsAutoSubagente.DatiAnag.RagSoc, VariantType.String) +
                              Conv(ClsAutoSubagente.DatiAnag.RagSoc2, VariantType.String)
        End If

        If Vettore = "" Then
            sAnag_Vettore = ""
        Else
            tVettore = GetAnagReadFromList(Vettore)
            sAnag_Vettore = Conv(tVettore.DatiAnag.RagSoc, VariantType.String) +
                            Conv(tVettore.DatiAnag.RagSoc2, VariantType.String)
            ' The VAT number is appended only when the carrier has a name.
            If Conv(tVettore.DatiAnag.RagSoc, VariantType.String) <> "" Then
                sAnag_Vettore = sAnag_Vettore + "/P.IVA:" + tVettore.PartitaIva
            End If
            sAnag_Vettore = sAnag_Vettore + Chr(13) + Chr(10)
            sAnag_Vettore = sAnag_Vettore +
                            Conv(tVettore.DatiAnag.Indi, VariantType.String) +
                            Conv(tVettore.DatiAnag.Indi2, VariantType.String) + " "
            If tVettore.DatiAnag.Zip = "" Then
                ' A CAP or Zip that converts to zero is left out, leaving only the city.
                If Conv(tVettore.DatiAnag.CAP, VariantType.Integer) = 0 Then
                Else
                    sAnag_Vettore = sAnag_Vettore + Format(tVettore.DatiAnag.CAP, "00000")
                End If
            Else
                If Conv(tVettore.DatiAnag.Zip, VariantType.Integer) = 0 Then
                Else
                    sAnag_Vettore = sAnag_Vettore + Conv(tVettore.DatiAnag.Zip, VariantType.String)
                End If
            End If
            sAnag_Vettore = sAnag_Vettore + " " + tVettore.DatiAnag.Com
            If Conv(tVettore.DatiAnag.Prov, VariantType.String) <> "" Then
                sAnag_Vettore = sAnag_Vettore + " (" + Conv(tVettore.DatiAnag.Prov, VariantType.String) + ")"
            End If
            If Conv(tVettore.DatiAnag.Naz, VariantType.String) <> "" Then
                sAnag_Vettore = sAnag_Vettore + " " + tVettore.DatiAnag.Naz
            End If
            sAnag_Vettore = sAnag_Vettore + Chr(13) + Chr(10)
            ' Foreign-invoice notes always end the carrier block, even when empty, adding a final
            ' line.
            sAnag_Vettore = sAnag_Vettore + tVettore.NOTEFATTURAESTERO + Chr(13) + Chr(10)
        End If
    End Sub


End Class
