Imports System.Xml.Linq

Imports ClsB_Base
Imports ClsB_Base.Global
Imports LormeTo.Gea

Partial Public Class Documenti
    Inherits DBClass

#Region "Importazione fattura elettronica (FatturaPA) da file XML"

    ''' <summary>
    ''' Imports the invoices of an e-invoice file (one per FatturaElettronicaBody). AttPass "A"
    ''' imports customer invoices (the counterpart is CessionarioCommittente), any other value
    ''' supplier invoices (the counterpart is CedentePrestatore). The counterpart is looked up by
    ''' VAT number and created when missing, as Importa_OrdiniNSO_DaXML does. With
    ''' AncheRigheArticoli each DettaglioLinee becomes a row with its article (created when
    ''' missing); without it each VAT summary (DatiRiepilogo) becomes one row. Returns the
    ''' numbers of the invoices saved.
    ''' </summary>
    Public Function Importa_EFATT_DaXML(ByVal FileXML As String, _
                                        Optional ByVal wDataReg As Date = Nothing, _
                                        Optional ByVal AncheRigheArticoli As Boolean = False, _
                                        Optional ByVal AttPass As String = "P") As ArrayList

        Dim ElencoDocumenti As New ArrayList
        ' An omitted date arrives as the Date default, which equals Nothing, so the invoices are
        ' registered with today's date.
        If wDataReg = Nothing Then wDataReg = Now.Date

        ' Any exception, including an unreadable file or a failure partway through the bodies,
        ' ends the import here; the returned list still holds the numbers of invoices already
        ' saved.
        Try
            Dim XDoc As XDocument = XDocument.Load(FileXML)
            Dim Header As XElement = EFATT_Nodo(XDoc.Root, "FatturaElettronicaHeader")
            ' EFATT_Nodo searches all descendants of the header, so the first matching party
            ' element anywhere under it is used; when it is missing, Parte is Nothing and every
            ' EFATT_Valore read from it gives an empty string.
            Dim Parte As XElement = EFATT_Nodo(Header, If(AttPass = "A", "CessionarioCommittente", "CedentePrestatore"))

            ' Anagrafica della controparte
            ' ****************************
            Dim PIVA As String = EFATT_Valore(Parte, "IdFiscaleIVA", "IdCodice")
            Dim CodFisc As String = EFATT_Valore(Parte, "CodiceFiscale")
            If CodFisc = "" Then CodFisc = PIVA
            Dim CliFor As New Anag
            ' The lookup uses the VAT number, and the tax code only when the VAT number is empty.
            Dim CodCliFor As String = CliFor.GetCodiceFromPIVA(If(PIVA <> "", PIVA, CodFisc))
            If CodCliFor = "" Then
                Dim DatiAnag As New Global_DatiAnag
                DatiAnag.SetDefault()
                Dim RagSoc As String = EFATT_Valore(Parte, "Anagrafica", "Denominazione")
                If RagSoc = "" Then RagSoc = Trim(EFATT_Valore(Parte, "Anagrafica", "Cognome") & " " & EFATT_Valore(Parte, "Anagrafica", "Nome"))
                ' The name fills two 30-character fields, so a 70-character name keeps characters
                ' 1–30 and 31–60 and drops 61–70; the address is split the same way.
                DatiAnag.RagSoc = Mid(RagSoc, 1, 30)
                DatiAnag.RagSoc2 = Mid(RagSoc, 31, 30)
                Dim Indi As String = EFATT_Valore(Parte, "Sede", "Indirizzo")
                DatiAnag.Indi = Mid(Indi, 1, 30)
                DatiAnag.Indi2 = Mid(Indi, 31, 30)
                DatiAnag.Zip = EFATT_Valore(Parte, "Sede", "CAP")
                DatiAnag.Com = EFATT_Valore(Parte, "Sede", "Comune")
                DatiAnag.Prov = EFATT_Valore(Parte, "Sede", "Provincia")
                CliFor.DatiAnag = DatiAnag
                ' A counterpart created while importing customer invoices is flagged as not a
                ' supplier; for any other AttPass it is flagged as not a customer.
                Select Case AttPass
                    Case "A"
                        CliFor.Fornitore = False
                    Case Else
                        CliFor.Cliente = False
                End Select
                CliFor.PartitaIva = PIVA
                CliFor.CodFiscale = CodFisc
                CliFor.Pagam = GetGBL_PAGAM_COMECONVENUTO()
                CliFor.Pagam_F = GetGBL_PAGAM_COMECONVENUTO()
                CliFor.Salva(True)
                ' The code read back after saving is the one used for the VAT lookup and for every
                ' invoice in the file.
                CodCliFor = CliFor.Codice
            Else
                CliFor = GetAnag(CodCliFor)
            End If

            ' The counterpart's sales or purchase account, or the global default when it has none,
            ' is shared by every row of every body.
            Dim wControp As String
            If AttPass = "A" Then
                wControp = CliFor.CONTRVEN
                If wControp = "" Then wControp = GetGBL_CONTRVEN()
            Else
                wControp = CliFor.CONTRACQ
                If wControp = "" Then wControp = GetGBL_CONTRACQ()
            End If

            ' Un documento per ogni FatturaElettronicaBody
            ' ********************************************
            For Each Body As XElement In XDoc.Root.Elements().Where(Function(x) x.Name.LocalName = "FatturaElettronicaBody")
                Dim DatiDoc As XElement = EFATT_Nodo(Body, "DatiGenerali", "DatiGeneraliDocumento")
                Dim DataDoc As Date = Conv(EFATT_Valore(DatiDoc, "Data"), VariantType.Date, "")
                Dim NumDoc As String = EFATT_Valore(DatiDoc, "Numero")
                Dim wValuta As String = EFATT_Valore(DatiDoc, "Divisa")
                ' A missing currency or EUR maps to the program's euro code; any other code is
                ' passed through unchanged.
                If wValuta = "" Or wValuta = "EUR" Then wValuta = GetGBL_EURO()
                Dim TipoDoc As String = GetGBL_TIPOFATTURA_FATTURA()
                ' Only TD04 becomes a credit note; every other document type is saved as an
                ' invoice.
                If EFATT_Valore(DatiDoc, "TipoDocumento") = "TD04" Then TipoDoc = GetGBL_TIPOFATTURA_NOTACREDITO()

                ' Righe: dettaglio articoli o riepilogo per aliquota
                ' **************************************************
                Dim Righe As New List(Of Documenti_Riga)
                ' When DatiBeniServizi is missing, EFATT_Figli yields nothing and the invoice is
                ' saved without rows.
                Dim BeniServizi As XElement = EFATT_Nodo(Body, "DatiBeniServizi")
                If AncheRigheArticoli Then
                    For Each Linea As XElement In EFATT_Figli(BeniServizi, "DettaglioLinee")
                        Dim P As New Documenti_Riga
                        P.SetDefault()
                        P.Art = EFATT_Valore(Linea, "CodiceArticolo", "CodiceValore")
                        P.DescrArt = Mid(EFATT_Valore(Linea, "Descrizione"), 1, 50)
                        ' A 70-character description puts characters 1–50 in DescrArt and 51–70,
                        ' followed by a line break, in Note.
                        If Len(EFATT_Valore(Linea, "Descrizione")) > 50 Then P.Note = Mid(EFATT_Valore(Linea, "Descrizione"), 51) & vbCrLf
                        P.Qta.Qta = EFATT_Numero(EFATT_Valore(Linea, "Quantita"))
                        ' A missing or unparsable quantity parses to 0 and becomes 1, so the unit
                        ' price alone gives the row amount.
                        If P.Qta.Qta = 0 Then P.Qta.Qta = 1
                        P.Qta.Qta_TC = Conv(P.Qta.Qta, VariantType.String, "")
                        P.Pre.Prezzo = EFATT_Numero(EFATT_Valore(Linea, "PrezzoUnitario"))
                        ' Only the first ScontoMaggiorazione percentage is read, and its type is
                        ' not checked.
                        P.Pre.Sc1 = EFATT_Numero(EFATT_Valore(Linea, "ScontoMaggiorazione", "Percentuale"))
                        P.Iva.PercIVA = EFATT_Numero(EFATT_Valore(Linea, "AliquotaIVA"))
                        ' Rows with an article code not yet in the warehouse create that article
                        ' with the row's description; rows without a code create nothing.
                        If P.Art <> "" Then
                            Dim Art As New MagaRead(P.Art, "*")
                            If Art.Exist = False Then
                                Dim NuovoArt As New Maga(P.Art, False, False)
                                NuovoArt.Descri = P.DescrArt
                                NuovoArt.Salva(True)
                            End If
                        End If
                        Righe.Add(P)
                    Next
                Else
                    ' Quantity 1 and price equal to ImponibileImporto make each row's amount the
                    ' taxable total for that rate, e.g. 1000 at 22 gives a row "Riepilogo IVA 22%
                    ' " of 1000.
                    For Each Riep As XElement In EFATT_Figli(BeniServizi, "DatiRiepilogo")
                        Dim P As New Documenti_Riga
                        P.SetDefault()
                        P.Iva.PercIVA = EFATT_Numero(EFATT_Valore(Riep, "AliquotaIVA"))
                        P.DescrArt = "Riepilogo IVA " & Conv(P.Iva.PercIVA, VariantType.String, "") & "% " & EFATT_Valore(Riep, "Natura")
                        P.Qta.Qta = 1
                        P.Qta.Qta_TC = "1"
                        P.Pre.Prezzo = EFATT_Numero(EFATT_Valore(Riep, "ImponibileImporto"))
                        Righe.Add(P)
                    Next
                End If

                ' Rows from either branch pass through here; each is copied into P, completed and
                ' written back into the list.
                For i As Integer = 0 To Righe.Count - 1
                    Dim P As Documenti_Riga = Righe(i)
                    P.Contropartita = wControp
                    ' The VAT code is the counterpart's/article's usual one when its rate matches the file's.
                    Dim IvaStd As GEA_IVA = GetIVA(CodCliFor, P.Art, wControp)
                    ' The file's rate is kept apart because P.Iva may be replaced; with a file
                    ' rate of 10 and a usual rate of 22, the exemption code is cleared and the
                    ' rate stays 10.
                    Dim Perc As Single = P.Iva.PercIVA
                    If IvaStd.PercIVA = Perc Then P.Iva = IvaStd Else P.Iva.Esenz = ""
                    P.Iva.PercIVA = Perc
                    ' The amount comes from price, quantity and the row's discount, then is
                    ' converted to euro with the document's currency.
                    P.Importo = CalcolaImporto(P.Pre, P.Qta.Qta, 0)
                    P.Importo_InEuro = ConvertiValutaEuro(P.Importo, wValuta)
                    Righe(i) = P
                Next

                ' Salvataggio documento
                ' *********************
                If AttPass = "A" Then
                    ' For customer invoices the file's number is kept only in VsRif; no series or
                    ' number is set from it.
                    Dim Fatt As New FatturaClienti
                    Fatt.TipoDocumento = TipoDoc
                    Fatt.Num_Es.Data = DataDoc
                    Fatt.DataReg = wDataReg
                    Fatt.VsRif = NumDoc
                    Fatt.CliForFat = CodCliFor
                    Fatt.CambioCliForFat(CodCliFor)
                    Fatt.Valuta = wValuta
                    For Each P As Documenti_Riga In Righe
                        Dim R As New FattureCliente_Riga
                        R.SetDefault()
                        R.Prodotto = P
                        Fatt.FattureCliente_Righe.Add(R)
                    Next
                    ' A return of 0 from Salva counts as success, and only then is the invoice
                    ' number listed.
                    If Fatt.Salva(True, Nothing, Nothing, 0, True) = 0 Then ElencoDocumenti.Add(Fatt.Numero)
                Else
                    Dim Fatt As New FatturaFornitore
                    Fatt.TipoDocumento = TipoDoc
                    Fatt.Num_Es.Data = DataDoc
                    ' The supplier's number as the program writes one, series then number ("A123/24" gives A and 123).
                    Dim NumFile As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(NumDoc, "^(\D*)(\d+)")
                    Fatt.Num_Es.Serie = Left(NumFile.Groups(1).Value, 1)
                    Fatt.Num_Es.Numero = Conv(NumFile.Groups(2).Value, VariantType.Long, "")
                    Fatt.DataReg = wDataReg
                    Fatt.VsRif = NumDoc
                    Fatt.CliForFat = CodCliFor
                    Fatt.CambioCliForFat(CodCliFor)
                    Fatt.Valuta = wValuta
                    For Each P As Documenti_Riga In Righe
                        Dim R As New FattureFornitore_Riga
                        R.SetDefault()
                        R.Prodotto = P
                        Fatt.FattureFornitore_Righe.Add(R)
                    Next
                    If Fatt.Salva(True, Nothing, Nothing, 0, True) = 0 Then ElencoDocumenti.Add(Fatt.Numero)
                End If
            Next

        Catch ex As Exception
            ' The message is shown to the user and then the error is also logged.
            Messaggio("Non caricato file " & FileXML & vbCrLf & ex.Message)
            Dim appErr As New Errore
            appErr.UnExpectedError(ErrInt.IO_InputNotRead, "Non caricato file " & FileXML & vbCrLf & "Il file potrebbe essere non formalmente corretto")
        End Try

        Return ElencoDocumenti

    End Function

    ' The e-invoice elements are matched by local name: the root carries a namespace prefix.
    Private Function EFATT_Nodo(ByVal Padre As XElement, ByVal ParamArray Percorso() As String) As XElement
        ' Each path step searches all descendants of the current node, not only its children, and
        ' takes the first in document order; a missing step returns Nothing for the rest of the
        ' path.
        Dim N As XElement = Padre
        For Each Nome As String In Percorso
            If N Is Nothing Then Return Nothing
            N = N.Descendants().FirstOrDefault(Function(x) x.Name.LocalName = Nome)
        Next
        Return N
    End Function

    Private Function EFATT_Figli(ByVal Padre As XElement, ByVal Nome As String) As IEnumerable(Of XElement)
        ' Unlike EFATT_Nodo, only direct children are matched; a Nothing parent gives an empty
        ' list so callers' loops simply skip.
        If Padre Is Nothing Then Return New List(Of XElement)
        Return Padre.Elements().Where(Function(x) x.Name.LocalName = Nome)
    End Function

    Private Function EFATT_Valore(ByVal Padre As XElement, ByVal ParamArray Percorso() As String) As String
        Dim N As XElement = EFATT_Nodo(Padre, Percorso)
        If N Is Nothing Then Return ""
        ' Value joins the text of all nested elements, so a path ending on a container element
        ' returns their concatenated text, trimmed.
        Return Trim(N.Value)
    End Function

    ' Numbers in the file use a dot as decimal separator whatever the culture.
    Private Function EFATT_Numero(ByVal Valore As String) As Double
        Dim D As Double = 0
        ' A failed parse leaves 0: "12.50" gives 12.5, while an empty value or "1.234,5" (commas
        ' are not allowed by this style) gives 0.
        Double.TryParse(Valore, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, D)
        Return D
    End Function

#End Region

End Class
