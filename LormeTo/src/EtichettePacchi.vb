' Builds and prints parcel labels for one customer document. The caller fills the public document
' fields, adds one entry per product row through AddRiga, then calls StampaEtichette.
' StampaEtichette picks a label layout from its argument, from the configured default or by asking
' the user, gets PrinterOffice from Stampa_DbClassSetPrinter, and calls one layout routine. Each
' layout routine fills in missing customer data from the customer record, walks RigheDoc page by
' page with AddAfterPage, and ends with StXEtich, which sends the job to the printer. The two
' small label layouts print in label mode, while the Maxi, Odette and GS1 logistic layouts print
' as full pages.
Imports ClsB_Base

''' <summary>
''' One instance holds the header fields and rows for one document. RigheDoc grows with each AddRiga
''' call, and nothing here empties it after printing.
''' </summary>
Public Class EtichettePacchi
    Inherits DBClass

    '--------------------- STAMPA DI TIPO LABEL

    'Dati del Documento da Stampare 
    Public CodCli As String = "" '                              ' CodCliente (Per DatiAnag)
    ''' <summary>
    ''' The layout routines fill this from the customer record of CodCli only when its RagSoc is
    ''' empty, so a caller can preset a different name and address.
    ''' </summary>
    Public CodCli_DatiAnag As Global_DatiAnag
    ''' <summary>
    ''' Only Numero is read. The Odette layout leaves the delivery notice box empty when it is 0.
    ''' </summary>
    Public NumDoc_Es As GEA_Numero_Esterno
    ''' <summary>
    ''' Defaults to the moment the instance is created. The small and Maxi layouts print it through
    ''' Conv, and the Odette layout prints it as day.month.year.
    ''' </summary>
    Public DataDoc As Date = Now
    ''' <summary>
    ''' Serial shipping container code for the GS1 logistic layout. If it is empty when that layout
    ''' runs, a new progressive is assigned and kept here, so later runs on the same instance reuse
    ''' it.
    ''' </summary>
    Public SSCC As String = ""

    'Righe Documento.
    ' Elenco di Prodotti (Etichette_RigaDoc) 
    Public RigheDoc As New Collection

    '----------------------

    'Attributi per Stampare Come PDF
    Private PrintPDF As Boolean = False
    ''' <summary>
    ''' Passed unchanged to Stampa_DbClassSetPrinter, together with PrintPDF and PrintPDF_ViewFile,
    ''' when StampaEtichette opens the printer.
    ''' </summary>
    Private PrintPDF_FileName As String = ""
    Private PrintPDF_ViewFile As Boolean = True

    ''' <summary>
    ''' Only stores the PDF options and resets customer data and rows. The caller must set CodCli,
    ''' NumDoc_Es, DataDoc and any SSCC before printing.
    ''' </summary>
    Public Sub New(Optional ByVal PDF As Boolean = False, Optional ByVal PDF_FileName As String = "", Optional ByVal PDF_ViewFile As Boolean = True)
        PrintPDF = PDF
        PrintPDF_FileName = PDF_FileName
        PrintPDF_ViewFile = PDF_ViewFile
        'Inizializza Tutto
        CodCli_DatiAnag.SetDefault()
        ' A fresh Collection replaces the one from the field initializer and is then passed to
        ' ClearCollection, so a new instance starts with no rows.
        RigheDoc = New Collection
        ClearCollection(RigheDoc)
    End Sub


    ''' <summary>
    ''' Wraps one document row with its lot, customer order number and expiry date. NumOrd 0 means
    ''' no order for the Odette layout, and an expiry not after today is left off the GS1 layout.
    ''' </summary>
    Public Sub AddRiga(ByVal Prodotto As Documenti_Riga, ByVal Lotto As String, ByVal NumOrd As Long, ByVal DataScad As Date)
        Dim NewRow As Etichette_RigaDoc
        '
        NewRow.SetDefault()
        NewRow.Prodotto = Prodotto
        NewRow.Lotto = Lotto
        NewRow.NumOrd = NumOrd
        NewRow.DataScad = DataScad

        ' Rows are printed in the order they were added, and adding the same row twice prints it
        ' twice.
        RigheDoc.Add(NewRow)
    End Sub

    Private Testo As String = "" ' Byref con PrinterOffice, non può essere locale ma deve necessariamente rimanere IN MEMORIA
    Public Sub StampaEtichette(ByVal iTipoStampa As String)
        Dim QuantiPerRiga As String
        Dim TipoStampa As String

        ' With no rows there is nothing to print, so the user is told to select rows and no
        ' printer is opened.
        If RigheDoc.Count = 0 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        ' The configured default is stored as a translated description, so it is compared with the
        ' same strings passed through Traduci. A value that matches none of them, such as an Ask
        ' setting, leaves iTipoStampa empty and reaches the prompt loop below.
        If iTipoStampa = "" Then
            TipoStampa = GBL_BARCODE_ETICPACCHIDEFAULT
            If TipoStampa = Traduci("Per Riga") Then
                iTipoStampa = "R"
            ElseIf TipoStampa = Traduci("Per Quantità") Then
                iTipoStampa = "Q"
            ElseIf TipoStampa = Traduci("Maxi (Per Quantità)") Then
                iTipoStampa = "M"
            ElseIf TipoStampa = Traduci("Maxi (Odette, Per Riga)") Then
                iTipoStampa = "O"
            ElseIf TipoStampa = Traduci("Maxi (Imballi Logistici GS1 e GDO, Per Riga)") Then
                iTipoStampa = "I"
            End If
        End If

        ' Repeats until one of the five codes is set, and an unknown letter is asked again. Only
        ' the prompt's answer is upper-cased, so a lowercase code passed by a caller also fails
        ' this test.
        Do While iTipoStampa <> "R" And iTipoStampa <> "Q" And _
            iTipoStampa <> "M" And iTipoStampa <> "O" And iTipoStampa <> "I"
            ' In a web project no input box is shown and the row layout R is used.
            If IsWebProject() Or IsWebProject() Then 'Non Gestito
                iTipoStampa = "R"
            Else
                'Parametro non configurato (o messo a "Ask"): Domanda
                QuantiPerRiga = Traduci("Quale modello di etichetta per Pacco si vuole utilizzare ?") & vbCrLf
                QuantiPerRiga = QuantiPerRiga & "  'R' = " & Traduci("Una etichetta per Riga") & vbCrLf
                QuantiPerRiga = QuantiPerRiga & "  'Q' = " & Traduci("Una etichetta per Quantità") & vbCrLf
                QuantiPerRiga = QuantiPerRiga & "  'M' = " & Traduci("Maxi (una per qta)") & vbCrLf
                QuantiPerRiga = QuantiPerRiga & "  'O' = " & Traduci("Maxi Odette (una per riga) ") & vbCrLf
                QuantiPerRiga = QuantiPerRiga & "  'I' = " & Traduci("Maxi Imballi Logistici GS1 e GDO (una per riga) ") & vbCrLf
                QuantiPerRiga = QuantiPerRiga & Traduci("per non rispondere più volte a questa domanda è possibile impostarlo nella 'Configurazione Etichette'") & vbCrLf & vbCrLf

                ' The prompt offers R as its default answer. The answer is converted to a string
                ' and upper-cased before the loop test, so r and R are treated alike.
                iTipoStampa = UCase(Conv(Wpf_InputBox(QuantiPerRiga, "Stampa Etichette", "R"), VariantType.String))

                ' An empty answer ends printing before any printer is opened.
                If iTipoStampa = "" Then
                    Exit Sub
                End If
            End If
        Loop

        '/////////////////////////////////////////////////////////////////
        Dim AskAddTextPrinterChoise As String = "ASK"
        ' The small-label layouts R and Q ask for a printer with ASK_NOPDF. Every other layout
        ' passes ASK.
        Select Case iTipoStampa
            Case "R", "Q", "X" 'label per pezzo (quantità) e x usato da wms in ambienti senza carta
                AskAddTextPrinterChoise = "ASK_NOPDF"
        End Select

        ' PrinterOffice receives the chosen label printer. Nothing means no printer was chosen,
        ' and the method returns before any page is built.
        PrinterOffice = Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Label, PrintPDF, PrintPDF_FileName, PrintPDF_ViewFile, AskAddTextPrinterChoise)
        If (PrinterOffice Is Nothing) Then Exit Sub

        PrinterOffice.PDoc.DocumentName = "Stampa Etichette"

        ' O is printed without barcode prefixes, and M reuses the Maxi routine in one-per-unit
        ' mode.
        Select Case iTipoStampa
            Case "R"
                Call Stampa_Label_RigheDoc(False)
            Case "Q"
                Call Stampa_Label_RigheDoc(True)
            Case "O"
                Call Stampa_Maxi_Odette(False)
            Case "M"
                Call Stampa_Maxi_RigheDoc(True)
            Case "I"
                Call Stampa_Maxi_ImballiLogistici()
            Case "X"
                Call Stampa_Maxi_OLD_NuovaEuro()
        End Select

    End Sub

    ''' <summary>
    ''' Lays out one small label per row or, with UnaPerQta, one per unit of the row quantity. Each
    ''' label shows customer, article, document number and date. The quantity is shown only in
    ''' per-row mode, because in per-unit mode each label stands for one piece.
    ''' </summary>
    Public Sub Stampa_Label_RigheDoc(ByVal UnaPerQta As Boolean)

        ' The customer record is read here and used only when the preset customer name is empty.
        Dim AnagCli As AnagRead = GetAnagRead(CodCli)
        Dim RowDoc As Etichette_RigaDoc
        '
        If Conv(CodCli_DatiAnag.RagSoc, VariantType.String) = "" Then
            CodCli_DatiAnag = AnagCli.DatiAnag
        End If

        For Each RowDoc In RigheDoc
            Dim PezziStampati As Integer = 0
            ' CInt rounds to the nearest integer, with halves going to the even number: a quantity
            ' of 3.6 gives 4 labels and 2.5 gives 2. A quantity of 0 or less gives no labels for
            ' that row, because the For loop below does not run.
            Dim PezziPerStampa As Integer = CInt(RowDoc.Prodotto.Qta.Qta)
            If UnaPerQta = False Then PezziPerStampa = 1

            For PezziStampati = 1 To PezziPerStampa

                'Stampa AZIENDA
                Testo = Traduci("Cliente")
                ' Each field is a small caption with its bold value 0.3 below it. The third
                ' argument is 0, 1 and 2 for the customer, article and document bands.
                PrinterOffice.AddText(Testo, 0.1, 0, , , "Arial", 6)
                Testo = Conv(CodCli, VariantType.String) & " - " & Conv(CodCli_DatiAnag.RagSoc, VariantType.String)
                PrinterOffice.AddText(Testo, 0.1, 0.3, , , "Arial", , True)

                'Riga Documento
                Testo = Traduci("Articolo")
                PrinterOffice.AddText(Testo, 0.1, 1, , , "Arial", 6)
                Testo = Conv(RowDoc.Prodotto.Art, VariantType.String) & " - " & Conv(RowDoc.Prodotto.DescrArt, VariantType.String)
                PrinterOffice.AddText(Testo, 0.1, 1.3, , , "Arial", , True)

                'Numero e Data Doc
                Testo = Traduci("Doc.N.")
                PrinterOffice.AddText(Testo, 0.1, 2, , , "Arial", 6)
                Testo = Conv(NumDoc_Es.Numero, VariantType.String)
                PrinterOffice.AddText(Testo, 0.1, 2.3, , , "Arial", , True)

                Testo = Traduci("Del")
                ' The date shares the document number's band, shifted right to 2.1. In per-row
                ' mode the quantity sits further right, at 7.1.
                PrinterOffice.AddText(Testo, 2.1, 2, , , "Arial", 6)
                Testo = Conv(DataDoc, VariantType.String)
                PrinterOffice.AddText(Testo, 2.1, 2.3, , , "Arial", , True)

                'Quantità
                If UnaPerQta = False Then
                    Testo = Traduci("Q.ta'")
                    PrinterOffice.AddText(Testo, 7.1, 2, , , "Arial", 6)
                    Testo = Conv(RowDoc.Prodotto.Qta.Qta, VariantType.String)
                    PrinterOffice.AddText(Testo, 7.1, 2.3, , , "Arial", , True)
                End If

                ' Ends this label, so the next piece or row starts on a new one.
                PrinterOffice.AddAfterPage()

            Next

        Next

        ' With the default False, StXEtich prints in label mode.
        StXEtich()

    End Sub

    ''' <summary>
    ''' Full-page version of the small label. Each page shows customer code, full address, document
    ''' number and date, article code and description, and then the article's label notes and
    ''' barcode taken from the warehouse item.
    ''' </summary>
    Public Sub Stampa_Maxi_RigheDoc(ByVal UnaPerQta As Boolean)

        Dim AnagCli As AnagRead = GetAnagRead(CodCli)
        Dim RowDoc As Etichette_RigaDoc
        '
        If Conv(CodCli_DatiAnag.RagSoc, VariantType.String) = "" Then
            CodCli_DatiAnag = AnagCli.DatiAnag
        End If

        For Each RowDoc In RigheDoc
            Dim PezziStampati As Integer = 0
            ' Uses the same rounding as the small labels, one page per unit: a quantity of 3 gives
            ' three identical pages.
            Dim PezziPerStampa As Integer = CInt(RowDoc.Prodotto.Qta.Qta)
            If UnaPerQta = False Then PezziPerStampa = 1

            Dim NewMagaOAR As Maga
            Dim tStr As String
            Dim tContaRige As Integer
            Dim tRiga As Integer
            Dim tPosX As Single

            For PezziStampati = 1 To PezziPerStampa

                Testo = Traduci("Codice Cliente") & " : " & Conv(CodCli, VariantType.String)
                PrinterOffice.AddText(Testo, 3, 4.0, , , "Arial", , True)

                Testo = Conv(CodCli_DatiAnag.RagSoc, VariantType.String) & " " & Conv(CodCli_DatiAnag.RagSoc2, VariantType.String)
                PrinterOffice.AddText(Testo, 3, 4.4, , , "Arial", , True)

                Testo = Conv(CodCli_DatiAnag.Indi, VariantType.String) & " " & Conv(CodCli_DatiAnag.Indi2, VariantType.String)
                PrinterOffice.AddText(Testo, 3, 4.8, , , "Arial", , True)

                Testo = Conv(CodCli_DatiAnag.Zip, VariantType.String) & " " & Conv(CodCli_DatiAnag.Com, VariantType.String)
                ' The province is put in brackets and the nation appended only when each is
                ' present. For example, a zip, a city and province XX print as the zip, then the
                ' city, then (XX).
                If Conv(CodCli_DatiAnag.Prov, VariantType.String) <> "" Then Testo &= " (" & Conv(CodCli_DatiAnag.Prov, VariantType.String) & ") "
                If Conv(CodCli_DatiAnag.Naz, VariantType.String) <> "" Then Testo &= " " & Conv(CodCli_DatiAnag.Naz, VariantType.String)
                PrinterOffice.AddText(Testo, 3, 5.2, , , "Arial", , True)

                'Numero e Data Doc
                Testo = Traduci("Doc.N.") & " " & Conv(NumDoc_Es.Numero, VariantType.String)
                PrinterOffice.AddText(Testo, 15, 4, , , "Arial", , True)

                Testo = Traduci("Del") & " " & Conv(DataDoc, VariantType.String)
                PrinterOffice.AddText(Testo, 15, 4.4, , , "Arial", , True)

                Testo = Traduci("Codice Articolo") & " : " & Conv(RowDoc.Prodotto.Art, VariantType.String)
                PrinterOffice.AddText(Testo, 3, 7, , , "Arial", , True)
                Testo = Conv(RowDoc.Prodotto.DescrArt, VariantType.String)
                PrinterOffice.AddText(Testo, 3, 7.4, , , "Arial", , True)

                'Note Articolo
                NewMagaOAR = New Maga(RowDoc.Prodotto.Art, False)
                If NewMagaOAR.Exist = True Then
                    tStr = Conv(NewMagaOAR.NOTEETICH, VariantType.String)
                    ' NOTEETICH is a multi-line memo, and each of its lines is printed in small
                    ' type. The position starts at 7.8 and moves 0.2 per line, so the third line
                    ' lands at 8.2.
                    tContaRige = NRigheCampoMemo(tStr)
                    For tRiga = 1 To tContaRige
                        tPosX = 7.8 + (0.2 * (tRiga - 1))
                        Testo = Conv(RigaCampoMemo(tStr, tRiga), VariantType.String)
                        PrinterOffice.AddText(Testo, 3, tPosX, , , "Arial", 6)
                    Next
                    ' The item barcode is printed as text at 7 and as a barcode at 7.4, and only
                    ' when the item has one.
                    If Conv(NewMagaOAR.CodBar, VariantType.String) <> "" Then
                        Testo = Conv(NewMagaOAR.CodBar, VariantType.String)
                        PrinterOffice.AddText(Testo, 13, 7, , , "Arial", , True)
                        Testo = Conv(NewMagaOAR.CodBar, VariantType.String)
                        PrinterOffice.AddBarCode(Testo, 13, 7.4)
                    End If
                End If

                PrinterOffice.AddAfterPage()

            Next

        Next

        ' True keeps the page format instead of switching to label mode.
        StXEtich(True)

    End Sub

    ''' <summary>
    ''' Prints one full page per row, with boxed sections for receiver and location, order
    ''' reference, supplier and weights, part number, quantity, description, supplier code, date,
    ''' label number and delivery notice. Most values appear as bold text plus a barcode. With
    ''' PrefissoSuBarCode, a section's prefix goes in front of its barcode data and is shown in
    ''' brackets in its caption. The date barcode never takes a prefix.
    ''' </summary>
    Public Sub Stampa_Maxi_Odette(Optional ByVal PrefissoSuBarCode As Boolean = False)
        Dim PrefAI As String = ""
        Dim PrefVIS As String = ""
        '
        Dim AnagCli As AnagRead = GetAnagRead(CodCli)
        '
        If Conv(CodCli_DatiAnag.RagSoc, VariantType.String) = "" Then
            CodCli_DatiAnag = AnagCli.DatiAnag
        End If
        ' Our code at the customer, printed in the Supplier Code box. When it is empty, that box
        ' shows only its caption.
        Dim CodPressoCli As String = AnagCli.NsCodPressoCliente
        '
        Dim NumRiga As Integer = 0
        Dim RigaDoc As Etichette_RigaDoc
        '
        For Each RigaDoc In RigheDoc
            NumRiga += 1
            Dim NewMagaOAR As Maga
            NewMagaOAR = New Maga(RigaDoc.Prodotto.Art, , , , , , , , ) 'no imballo

            'Formattazione -----
            ' Sottopari/Dispari -> Colori Diversi
            ' No Righe Penzolanti.
            'NB: Quantitè e Prezzo non hanno quadro (per permettere correzione sugli originali)
            '--------------------------------------

            'RIQUADRI---------------------------------------------------------------------------------------------------------------
            'Dimensioni Mm. se A4.(orizzontale 29-id.A5)
            'Col 1-33  mm dx0-13     (mm prec.0)
            'Col 54 -105 mm dx13-32 (mm prec.33)

            'SX --------------------------------------------------------------------------------------------------------------------------------------
            'Riquadro Labels Vendor
            'Riquadro Part/Item N.
            'Riquadro Quantity
            'Riquadro Date
            'Riquadro DOX.
            'Rights + GEA

            'DX --------------------------------------------------------------------------------------------------------------------------------------
            'Destinazione Merce
            'PO N.Line - PO N.Order
            'Description
            'Fornitore
            'Identificativo Grezzo
            'Riquadro Code Number

            'CONTENUTO ------------------------------------------------------------------------------------------------------------------------------
            'La Carta è Alta 29.5 (15 - 11) righe
            'Per ogni Riga si deve ottenere (lasciando un 1/2 riga di frazionamento)
            '-Descr.Prodotto, -PO N.Line (PAC), -NumOrd (VsRIF_ORDINE), -Fornitore, -Cod.Fornitore, -Lotto (GTIN)
            '-Qta, -Date, -N.Odette, -N.Doc (FornitoMateriale)

            'Per ogni Articolo dovremmo avere:
            '-Part/Item   (NomeArt)
            '-Quantity    (Qta)
            '-Location    (UBIACart + UbicaMatr)
            '-Date        (Data_Documento)
            '-Codice BAR  (N.Doc/ N.Odette)  - Devono uscire come label già predisposte

            Dim Ordine As OrdineClienti
            Dim VsRIF_ORDINE As String

            'Letter / A4 (Max: 20 h 29.7) W=orizzontale + Trasversale
            'Riquadri
            PrinterOffice.AddRect(1, 1, 20, 3)
            PrinterOffice.AddRect(1, 1, 10.5, 3)
            '
            Testo = "Receiver/Destinatario"
            PrinterOffice.AddText(Testo, 1, 1, , , "Arial", 5)
            Testo = Conv(CodCli_DatiAnag.RagSoc, VariantType.String) & " " & Conv(CodCli_DatiAnag.RagSoc2, VariantType.String)
            PrinterOffice.AddText(Testo, 1.5, 1.2, , , "Arial", 14, True)
            Testo = Conv(CodCli_DatiAnag.Indi, VariantType.String) & " " & Conv(CodCli_DatiAnag.Indi2, VariantType.String)
            PrinterOffice.AddText(Testo, 1.5, 1.7, , , "Arial", 14, True)
            Testo = Conv(CodCli_DatiAnag.Zip, VariantType.String) & " " & Conv(CodCli_DatiAnag.Com, VariantType.String)
            If Conv(CodCli_DatiAnag.Prov, VariantType.String) <> "" Then Testo &= " (" & Conv(CodCli_DatiAnag.Prov, VariantType.String) & ") "
            If Conv(CodCli_DatiAnag.Naz, VariantType.String) <> "" Then Testo &= " " & Conv(CodCli_DatiAnag.Naz, VariantType.String)
            PrinterOffice.AddText(Testo, 1.5, 2.2, , , "Arial", 14, True)
            ' PrefAI and PrefVIS are assigned only when PrefissoSuBarCode is True. Otherwise they
            ' stay empty, so captions and barcodes carry no prefix. Once set, a prefix also
            ' applies to later sections until the next assignment.
            If PrefissoSuBarCode = True Then PrefAI = "2L" : PrefVIS = "(" & PrefAI & ") "
            Testo = "Location " & PrefVIS & " / Ubicazione " & PrefVIS
            PrinterOffice.AddText(Testo, 10.5, 1, , , "Arial", 5)
            ' The location comes from the warehouse item. When it is empty, only the caption is
            ' printed.
            If NewMagaOAR.Ubicazione <> "" Then
                Testo = Conv(NewMagaOAR.Ubicazione, VariantType.String)
                PrinterOffice.AddText(Testo, 11, 1.2, , , "Arial", 14, True)
                PrinterOffice.AddBarCode(PrefAI & Testo, 11, 1.9, , 1)
            End If

            'Riquadros
            If PrefissoSuBarCode = True Then PrefAI = "K" : PrefVIS = "(" & PrefAI & ") "
            PrinterOffice.AddRect(1, 3, 20, 5)
            PrinterOffice.AddRect(1, 3, 10.5, 5)
            '
            Testo = "P.O. N.Line " & PrefVIS & "/ N.Ordine " & PrefVIS
            PrinterOffice.AddText(Testo, 1, 3, , , "Arial", 5)

            ' An order number of 0 leaves the order box with only its caption. Otherwise the
            ' customer's own reference on the order is printed, or the order's number when that
            ' reference is empty.
            If RigaDoc.NumOrd <> 0 Then
                Ordine = New OrdineClienti(RigaDoc.NumOrd, False)
                VsRIF_ORDINE = Conv(Ordine.VsRif, VariantType.String)
                If VsRIF_ORDINE = "" Then VsRIF_ORDINE = Conv(Ordine.Num_Es.Numero, VariantType.String)
                Testo = Conv(VsRIF_ORDINE, VariantType.String)
                Testo = "" & Testo
                PrinterOffice.AddText(Testo, 1.5, 3.2, , , "Arial", 14, True)
                PrinterOffice.AddBarCode(PrefAI & Testo, 1.5, 3.9, , 1)
            End If

            'Riquadros Fornitore e Cod.Fornitore
            PrinterOffice.AddRect(10.5, 4, 13.7, 5)
            PrinterOffice.AddRect(13.7, 4, 16.9, 5)
            PrinterOffice.AddRect(16.9, 4, 20, 5)
            '
            Testo = "Supplier / Fornitore"
            PrinterOffice.AddText(Testo, 10.5, 3, , , "Arial", 5)
            ' The supplier is the own company name. The net weight, gross weight and box type
            ' boxes get captions only.
            Testo = Conv(GetCOMPANY_NAME, VariantType.String)
            PrinterOffice.AddText(Testo, 11, 3.2, , , "Arial", 14, True)
            Testo = "Net Weight / Peso Netto"
            PrinterOffice.AddText(Testo, 10.5, 4, , , "Arial", 5)
            Testo = "Gross Weight / Peso Lordo"
            PrinterOffice.AddText(Testo, 13.7, 4, , , "Arial", 5)
            Testo = "Box Type / Tipo Imballo"
            PrinterOffice.AddText(Testo, 16.9, 4, , , "Arial", 5)

            'Riquadros PartItem N. e Lotto
            If PrefissoSuBarCode = True Then PrefAI = "P" : PrefVIS = "(" & PrefAI & ") "
            PrinterOffice.AddRect(1, 5, 20, 7)
            Testo = "Part N. " & PrefVIS & "/ Codice Materiale " & PrefVIS
            PrinterOffice.AddText(Testo, 1, 5, , , "Arial", 5)
            Testo = Conv(RigaDoc.Prodotto.Art, VariantType.String)
            PrinterOffice.AddText(Testo, 4, 5, , , "Arial", 20, True)
            PrinterOffice.AddBarCode(PrefAI & Testo, 4, 5.9, , 1, 0.05)

            'Riquadros QuantityLotto
            If PrefissoSuBarCode = True Then PrefAI = "Q" : PrefVIS = "(" & PrefAI & ") "
            PrinterOffice.AddRect(1, 7, 10.5, 9)
            PrinterOffice.AddRect(1, 9, 10.5, 11)
            PrinterOffice.AddRect(10.5, 7, 20, 8)
            PrinterOffice.AddRect(10.5, 8, 20, 10)
            PrinterOffice.AddRect(10.5, 10, 20, 11)
            '
            Testo = "Quantity " & PrefVIS & "/ Quantità " & PrefVIS
            PrinterOffice.AddText(Testo, 1, 7, , , "Arial", 5)
            ' This is the row's full quantity, because this layout prints one page per row rather
            ' than per unit.
            Testo = Conv(RigaDoc.Prodotto.Qta.Qta, VariantType.String)
            PrinterOffice.AddText(Testo, 1.5, 7.2, , , "Arial", 18, True)
            PrinterOffice.AddBarCode(PrefAI & Testo, 1.5, 7.9, , 1)

            'Riquadros Descrizione + Dati Diversi
            Testo = "Description / Descrizione"
            PrinterOffice.AddText(Testo, 10.5, 7, , , "Arial", 5)
            Testo = Conv(RigaDoc.Prodotto.DescrArt, VariantType.String)
            PrinterOffice.AddText(Testo, 10.5, 7.2, , , "Arial", 12, True)
            ' The 2W prefix only labels the Raw Identification caption, where no value is printed.
            ' V replaces it before the supplier code barcode is drawn.
            If PrefissoSuBarCode = True Then PrefAI = "2W" : PrefVIS = "(" & PrefAI & ") "
            Testo = "Raw Identification " & PrefVIS & "/ Identificativo Grezzo " & PrefVIS
            PrinterOffice.AddText(Testo, 10.5, 8, , , "Arial", 5)
            If PrefissoSuBarCode = True Then PrefAI = "V" : PrefVIS = "(" & PrefAI & ") "
            Testo = "Supplier Code " & PrefVIS & "/ Codice Fornitore " & PrefVIS
            PrinterOffice.AddText(Testo, 1, 9, , , "Arial", 5)
            If CodPressoCli <> "" Then
                Testo = Conv(CodPressoCli, VariantType.String)
                PrinterOffice.AddText(Testo, 1.5, 9.2, , , "Arial", 14, True)
                PrinterOffice.AddBarCode(PrefAI & Testo, 1.5, 9.8, , 1)
            End If

            'Dati Diversi
            Testo = "Date / Data"
            PrinterOffice.AddText(Testo, 11, 10, , , "Arial", 5)
            ' Day and month are not zero-padded, so day 5 of month 3 prints as 5.3. followed by
            ' the year. The same text is encoded as a barcode with no prefix.
            Testo = Conv(DataDoc.Day, VariantType.String) & "." & Conv(DataDoc.Month, VariantType.String) & "." & Conv(DataDoc.Year, VariantType.String)
            PrinterOffice.AddText(Testo, 11, 10.2, , , "Arial", 10, True)
            PrinterOffice.AddBarCode(Testo, 13, 10, , 1)

            'Riquadros Del (Van insieme al Cod A Bar)
            If PrefissoSuBarCode = True Then PrefAI = "S" : PrefVIS = "(" & PrefAI & ") "
            PrinterOffice.AddRect(1, 11, 20, 13)
            PrinterOffice.AddRect(1, 11, 10.5, 13)
            Testo = "Label Number " & PrefVIS & "/ Numero di Odette " & PrefVIS
            PrinterOffice.AddText(Testo, 1, 11, , , "Arial", 5)
            ' S only marks the Label Number caption. H replaces it before the delivery notice
            ' barcode.
            If PrefissoSuBarCode = True Then PrefAI = "H" : PrefVIS = "(" & PrefAI & ") "
            Testo = "Delivery Notice " & PrefVIS & "/ Dettagli Spedizione " & PrefVIS
            PrinterOffice.AddText(Testo, 11, 11, , , "Arial", 5)
            ' A document number of 0 leaves the delivery notice box with only its caption.
            If NumDoc_Es.Numero <> 0 Then
                Testo = Conv(NumDoc_Es.Numero, VariantType.String)
                PrinterOffice.AddText(Testo, 11, 11.2, , , "Arial", 14, True)
                PrinterOffice.AddBarCode(PrefAI & Testo, 11, 11.9, , 1)
            End If

            PrinterOffice.AddAfterPage()

        Next

        StXEtich(True)

    End Sub

    ''' <summary>
    ''' Prints one GS1 logistic label per row on a full page. Each page has a company header,
    ''' destination, description, SSCC and GTIN, package count, best-before date and lot. It then
    ''' adds up to three GS1-128 barcodes built from application identifiers: 02 for the contained
    ''' GTIN with 37 for the count, 15 for best-before with 10 for the lot, and 00 for the SSCC. A
    ''' cut line closes the page.
    ''' </summary>
    Public Sub Stampa_Maxi_ImballiLogistici()
        Dim QtaColo As Single
        Dim TestoBarcode As String
        Dim TestoPrintable As String
        '
        If Conv(SSCC, VariantType.String) = "" Then
            Dim Imballo As New ImballoSSCC("")
            SSCC = Imballo.AssegnaProgr()
        End If

        Dim AnagCli As AnagRead = GetAnagRead(CodCli)
        If Conv(CodCli_DatiAnag.RagSoc, VariantType.String) = "" Then
            CodCli_DatiAnag = AnagCli.DatiAnag
        End If
        Dim CodPressoCli As String = AnagCli.NsCodPressoCliente
        '
        Dim NumRiga As Integer = 0
        Dim RigaDoc As Etichette_RigaDoc
        '
        For Each RigaDoc In RigheDoc
            NumRiga += 1
            Dim NewMagaOAR As Maga
            NewMagaOAR = New Maga(RigaDoc.Prodotto.Art, , , , , , , , ) 'no imballo

            'Formattazione -----
            '
            'Variabili:
            '(GTIN) Art.Codice a Barre
            'Qta
            'Lotto (Il Bar Code col lotto è un po' sacrificato perchè il testo
            'non è riportabile in HRI e quindi dovrà essere scritto a mano.
            'Dovremo escludere il bar code Lotto et hc quello Data se è solo fa
            'mese anno anziche Gg Mm AA.
            '
            '--------------------------------------

            TestoBarcode = Conv(NewMagaOAR.CodBar, VariantType.String)

            ' The GTIN must have 14 digits. A 13-digit EAN gets a leading zero. Any other length
            ' blanks the GTIN, so both its text and the 02 part of the first barcode are left out.
            Select Case Len(TestoBarcode)
                Case 13
                    TestoBarcode = "0" & TestoBarcode
                Case 14
                    'ok
                Case Else
                    TestoBarcode = ""
            End Select

            'Intestazione (rahmen)
            PrinterOffice.AddText(GetCOMPANY_NAME, 1, 0.2, , , "Arial")
            PrinterOffice.AddText(GetCOMPANY_ADDRESS & " - " & GetCOMPANY_CAP & " " & GetCOMPANY_CITY & " " & GetCOMPANY_PROV, 1, 0.6, , , "Arial", 8)

            'Spazio non servito
            Dim MyTopMargin As Single : MyTopMargin = 0

            '1 RIGA : Destinazione
            Dim TestoIndirizzo As String : TestoIndirizzo = CodCli_DatiAnag.IndirizzoPerBuste()
            PrinterOffice.AddRect(0.9, 1, 12, 2.6)
            PrinterOffice.AddText("Destinazione Merce", 1, 1.1, , , "Arial", 6)
            PrinterOffice.AddText(RigaCampoMemo(TestoIndirizzo, 1) & " " & RigaCampoMemo(TestoIndirizzo, 2), 1, 1.4, , , "Arial", 12, True)
            PrinterOffice.AddText(RigaCampoMemo(TestoIndirizzo, 3) & " " & RigaCampoMemo(TestoIndirizzo, 4), 1, 1.75, , , "Arial", 12, True)
            PrinterOffice.AddText(RigaCampoMemo(TestoIndirizzo, 5), 1, 2.1, , , "Arial", 12, True)

            '2 RIGA: Art.Num - Descrizione
            If RigaDoc.Prodotto.DescrArt <> "" Then
                PrinterOffice.AddRect(0.9, 2.7, 12, 3.9)
                PrinterOffice.AddText("Descrizione Articolo", 1, 2.8, , , "Arial", 6)
                PrinterOffice.AddText(RigaDoc.Prodotto.DescrArt, 1, 3.1, , , "Arial", 12, True)
            End If

            '3 RIGA: SSCC - Fornitore
            PrinterOffice.AddRect(0.9, 4, 6.8, 4.9)
            PrinterOffice.AddRect(6.9, 4, 12, 4.9)
            PrinterOffice.AddText("SSCC", 1, 4.1, , , "Arial", 6)
            PrinterOffice.AddText(SSCC, 1, 4.4, , , "Arial", 12, True)
            PrinterOffice.AddText("Cod.Articolo (GTIN)", 7, 4.1, , , "Arial", 6)
            PrinterOffice.AddText(TestoBarcode, 7, 4.4, , , "Arial", 12, True)

            '4 RIGA : Q.tà - - Prod.Pro
            QtaColo = Conv(RigaDoc.Prodotto.Qta.Qta, VariantType.Single)
            If RigaDoc.Prodotto.QtaContenitore2 <> 0 Then QtaColo = Conv(RigaDoc.Prodotto.QtaContenitore2, VariantType.Single)
            If RigaDoc.Prodotto.QtaContenitore3 <> 0 Then QtaColo = Conv(RigaDoc.Prodotto.QtaContenitore3, VariantType.Single)
            If RigaDoc.Prodotto.QtaContenitore4 <> 0 Then QtaColo = Conv(RigaDoc.Prodotto.QtaContenitore4, VariantType.Single)
            If RigaDoc.Prodotto.QtaContenitore5 <> 0 Then QtaColo = Conv(RigaDoc.Prodotto.QtaContenitore5, VariantType.Single)
            If RigaDoc.Prodotto.QtaContenitore1 <> 0 Then QtaColo = Conv(RigaDoc.Prodotto.QtaContenitore1, VariantType.Single)
            PrinterOffice.AddRect(0.9, 5, 2.8, 5.9)
            PrinterOffice.AddRect(2.9, 5, 6.8, 5.9)
            PrinterOffice.AddRect(6.9, 5, 12, 5.9)
            ' A count of 0 or less prints neither caption nor value here, and also leaves 37 out
            ' of the first barcode.
            If Conv(QtaColo, VariantType.Double) > 0 Then
                TestoPrintable = "Colli"
                If Conv(QtaColo, VariantType.Single) <> Conv(RigaDoc.Prodotto.Qta.Qta, VariantType.Single) Then
                    TestoPrintable &= "  (Qta: " & Conv(RigaDoc.Prodotto.Qta.Qta, VariantType.String) & " )"
                End If
                PrinterOffice.AddText(TestoPrintable, 1, 5.1, , , "Arial", 6)
                PrinterOffice.AddText(Conv(QtaColo, VariantType.String), 1, 5.4, , , "Arial", 12, True)
            End If

            '6 RIGA
            'Date_Cons_pref_entro          in 4 RIGA: Q.tà - - Prod.Pro
            '7 RIGA : Lotto - 
            If RigaDoc.DataScad.Date > Now.Date Then
                PrinterOffice.AddText("Da cons.pref.entro", 3, 5.1, , , "Arial", 6)
                PrinterOffice.AddText(ConvDS(RigaDoc.DataScad.Date), 3, 5.4, , , "Arial", 12, True)

            End If
            PrinterOffice.AddText("Lotto", 7, 5.1, , , "Arial", 6)
            PrinterOffice.AddText(Conv(RigaDoc.Lotto, VariantType.String), 7, 5.4, , , "Arial", 12, True)

            'BarCode GTIN
            Dim TestoEtic As New EANUCC128
            Dim Testo As String = ""
            Dim TestoVis As String = ""
            Dim TipoEtic As String
            ' Testo holds the raw element string for the encoder, and TestoVis the readable form
            ' with the identifiers in brackets. For example, GTIN 01234567890128 with count 6
            ' gives 0201234567890128376 and (02)01234567890128(37)6.
            If TestoBarcode <> "" Then
                Testo &= "02" & TestoBarcode
                TestoVis &= "(02)" & TestoBarcode
            End If
            If Conv(QtaColo, VariantType.Double) > 0 Then
                Testo &= "37" & Conv(QtaColo, VariantType.String)
                TestoVis &= "(37)" & Conv(QtaColo, VariantType.String)
            End If
            If Testo <> "" Then
                ' GetEANUCC128 returns a suffix that completes the barcode type name passed to
                ' AddBarCode.
                TipoEtic = TestoEtic.GetEANUCC128(Testo)
                PrinterOffice.AddBarCode(Testo, 1, 6, "EANUCC_128" & TipoEtic)
                PrinterOffice.AddText(TestoVis, 1, 9.3)
            End If

            'BarCode Scad - Lotto
            Testo = ""
            TestoVis = ""
            If RigaDoc.DataScad.Date > Now.Date Then
                'AIs Standard
                Testo &= "15" & ConvD_AAMMGG(RigaDoc.DataScad)
                TestoVis &= "(15)" & ConvD_AAMMGG(RigaDoc.DataScad)
            End If
            If Conv(RigaDoc.Lotto, VariantType.String) <> "" Then
                Testo &= "10" & Conv(RigaDoc.Lotto, VariantType.String)
                TestoVis &= "(10)" & Conv(RigaDoc.Lotto, VariantType.String)
            End If
            If Testo <> "" Then
                TipoEtic = TestoEtic.GetEANUCC128(Testo)
                PrinterOffice.AddBarCode(Testo, 1, 10, "EANUCC_128" & TipoEtic)
                PrinterOffice.AddText(TestoVis, 1, 13.3)
            End If

            'Etichetta SSCC (fondo Pag)
            Testo = "00" & SSCC
            TestoVis = "(00)" & SSCC
            TipoEtic = TestoEtic.GetEANUCC128(Testo)
            PrinterOffice.AddBarCode(Testo, 1, 14, "EANUCC_128" & TipoEtic)
            PrinterOffice.AddText(TestoVis, 1, 17.3)

            'Tagli
            Dim tPosY As Single : tPosY = 18
            PrinterOffice.AddLine(1, tPosY, 12, tPosY)
            PrinterOffice.AddAfterPage()


        Next

        ' True prints as full pages, not in label mode.
        StXEtich(True)

    End Sub

    ''' <summary>
    ''' Sends the accumulated pages to the printer. For the label format, the printer is put in
    ''' label mode only for this print and switched back afterwards, so a later full-page print on
    ''' the same PrinterOffice is not affected. A Log object of type Stampa is created after the
    ''' print call.
    ''' </summary>
    Private Sub StXEtich(Optional ByVal FormatoPaginaIntera As Boolean = False)

        If FormatoPaginaIntera = False Then PrinterOffice.SetIsLabel(True)
        Stampa_DbClassEseguiStampa(PrinterOffice, False, True)

        Dim MyLog As New ClsB_Base.Log("Stampa Etichette Pacchi", ClsB_Base.Log.LogType.Stampa)
        If FormatoPaginaIntera = False Then PrinterOffice.SetIsLabel(False)

    End Sub

    Public Sub Stampa_Maxi_OLD_NuovaEuro()
    End Sub

End Class
