' Prints item labels in several layouts from a list of selected rows, each a ';'-separated text
' giving item code, price, copy count and currency. StampaEtichette picks the layout code from its
' argument, the configured default or a prompt. It asks once for a copy count when some row lacks
' one, opens the label printer, then builds each row's item instance and hands it to one layout
' method that adds one page per copy. The shared printer object, the global barcode bar height and
' the PRZETIC fields carry state between the driver and the layout methods. The driver restores
' the bar height and the label flag after the print run.
Imports ClsB_Base
Imports System.Linq

Partial Public Class Maga
    Inherits DBClass

#Region "Stampa Etichette"
    ''' <summary>
    ''' The PDF arguments are passed unchanged to the printer setup, so the labels can go to a file
    ''' instead of the label printer.
    ''' </summary>
    Public Sub StampaEtichette(ByVal iTipoStampa As String, ListaArticoli As Collection, Optional ByVal PDF As Boolean = False, Optional ByVal PDF_FileName As String = "", Optional ByVal PDF_ViewFile As Boolean = True)
        If ListaArticoli.Count = 0 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If
        Dim rigaarticolo As String
        Dim NETIC As Integer

        ' An empty code takes the layout from the configured default, compared with the translated
        ' names. A default that matches none of them leaves the code empty for the check below.
        If iTipoStampa = "" Then
            Select Case [Global].GBL_BARCODE_ETICMAGADEFAULT
                Case Traduci("Standard")
                    iTipoStampa = "S"
                Case Traduci("Piccola")
                    iTipoStampa = "P"
                Case Traduci("QR Code")
                    iTipoStampa = "Q"
                Case Traduci("Personalizzata")
                    iTipoStampa = "X"
            End Select
        End If
        ' Repeats until the code is one of the four built-in layouts or names a specific label
        ' according to StampaEtichette_NomeEtichSpecifiche, such as 'Y2'. The answer is
        ' uppercased, so 'p' is accepted as 'P'.
        Do While iTipoStampa <> "S" And iTipoStampa <> "P" And iTipoStampa <> "Q" And iTipoStampa <> "X" And StampaEtichette_NomeEtichSpecifiche(iTipoStampa) = ""
            ' Web projects cannot show the prompt, so they fall back to the Standard layout.
            If IsWebProject() Or IsWebProject() Then
                iTipoStampa = "S"
            Else
                Dim s As String = Traduci("Quale modello di etichetta Articolo si vuole utilizzare ?") & vbNewLine
                s &= "  'S' = " & Traduci("Standard") & vbNewLine
                s &= "  'P' = " & Traduci("Piccola") & vbNewLine
                s &= "  'Q' = " & Traduci("QR Code") & vbNewLine
                s &= "  'X' = " & Traduci("Personalizzata") & vbNewLine
                s &= "  'Yn' = " & Traduci("Specifiche, altre Personalizzate ( 'n' può valere 1,2,3  )") & vbNewLine

                s &= vbNewLine
                s &= Traduci("per non rispondere più volte a questa domanda è possibile impostarlo nella 'Configurazione Etichette'") & vbNewLine
                s &= vbNewLine
                iTipoStampa = UCase([Global].Conv(Wpf_InputBox(s, Traduci("Stampa Etichette"), "S"), VariantType.String))
                ' An empty answer aborts before anything is printed.
                If iTipoStampa = "" Then Exit Sub
                If StampaEtichette_NomeEtichSpecifiche(iTipoStampa) <> "" Then
                    Exit Do
                End If
            End If
        Loop

        ' NETIC is the copy count for rows whose own count is 0. Only the first such row triggers
        ' the question, hence the Exit For, so one answer serves them all. Answering 0 returns
        ' before the printer or the bar height is touched.
        NETIC = 1
        For Each rigaarticolo In ListaArticoli
            Dim iCampoC As Integer = [Global].Conv([Global].CampoMemoRigaColonna(rigaarticolo, 1, 3, ";"), VariantType.Integer)
            If iCampoC = 0 Then
                If IsWebProject() Or IsWebProject() Then
                    NETIC = 1
                Else
                    Dim s As String = Traduci("Quante etichette si vogliono stampare ?")
                    NETIC = [Global].Conv(Wpf_InputBox(s, Traduci("Stampa Etichette"), "1"), VariantType.Integer)
                    If NETIC = 0 Then Return
                End If
                Exit For
            End If
        Next

        ' The Small layout needs shorter bars, so the global height is lowered to 0.5. The saved
        ' value is put back on both exits below.
        Dim iSaveAlt As Single = GBL_BARCODE_ALTEZZABARRE

        Select Case iTipoStampa
            Case "P"
                GBL_BARCODE_ALTEZZABARRE = 0.5
        End Select

        PrinterOffice = Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Etichette, PDF, PDF_FileName, PDF_ViewFile)
        If PrinterOffice Is Nothing Then
            GBL_BARCODE_ALTEZZABARRE = iSaveAlt
            Exit Sub
        End If

        ' All rows are added to this one document, which is printed once after the loop.
        PrinterOffice.PDoc.DocumentName = "Stampa Etichette"

        Dim iArt_Codice As String
        Dim iArt_Prezzo As Double
        Dim iArt_NETIC As Integer
        Dim iArt_Divise As String
        Dim iArt_DbClass As LormeTo.Maga

        For Each rigaarticolo In ListaArticoli
            ' Example: the row 'A1;12.5;3;USD' gives code A1, price 12.5, 3 copies and currency
            ' USD. With 'A1;-1;0;' the price comes from the item's selling price, the currency
            ' becomes the euro setting and the copy count falls back to NETIC.
            iArt_Codice = [Global].Conv([Global].CampoMemoRigaColonna(rigaarticolo, 1, 1, ";"), VariantType.String)
            iArt_Prezzo = [Global].Conv([Global].CampoMemoRigaColonna(rigaarticolo, 1, 2, ";"), VariantType.Double)
            iArt_NETIC = [Global].Conv([Global].CampoMemoRigaColonna(rigaarticolo, 1, 3, ";"), VariantType.Integer)
            If iArt_NETIC = 0 Then iArt_NETIC = NETIC
            iArt_Divise = [Global].Conv([Global].CampoMemoRigaColonna(rigaarticolo, 1, 4, ";"), VariantType.String)
            iArt_DbClass = Me
            ' A row for this same item, compared ignoring case, reuses the loaded instance instead
            ' of reloading it, unless its price is -1, which needs the item's prices loaded.
            If UCase(iArt_Codice) = UCase(_Codice) And iArt_Prezzo <> -1 Then
                iArt_DbClass = Me
            Else
                ' A price of -1 asks for the item's own selling price, so the item is loaded with
                ' the constructor taking the extra flags. The row's currency is replaced by the
                ' euro setting.
                If iArt_Prezzo = -1 Then
                    iArt_DbClass = New Maga(iArt_Codice, False, True)
                    iArt_Prezzo = iArt_DbClass.PrezzoVendita.Importo
                    iArt_Divise = Gea.GetGBL_EURO
                Else
                    iArt_DbClass = New Maga(iArt_Codice)
                End If
            End If

            ' Each layout method appends iArt_NETIC pages to the shared printer. Nothing is sent
            ' to the printer until after the loop.
            Select Case iTipoStampa
                Case "S"
                    iArt_DbClass.StampaEtichettaStandard(PrinterOffice, iArt_Prezzo, iArt_NETIC, iArt_Divise)
                Case "P"
                    iArt_DbClass.StampaEtichettaPiccola(PrinterOffice, iArt_Prezzo, iArt_NETIC, iArt_Divise)
                Case "Q"
                    iArt_DbClass.StampaEtichettaQRCode(PrinterOffice, iArt_Prezzo, iArt_NETIC, iArt_Divise)
                Case "X"
                    iArt_DbClass.StampaEtichettaPersonalizzata(PrinterOffice, iArt_Prezzo, iArt_NETIC, iArt_Divise)
            End Select

            ' Specific labels pass the code without its first letter as the label name, so 'Y2'
            ' prints label '2' through the custom path.
            If StampaEtichette_NomeEtichSpecifiche(iTipoStampa) <> "" Then
                iArt_DbClass.StampaEtichettaPersonalizzata(PrinterOffice, iArt_Prezzo, iArt_NETIC, iArt_Divise, Mid(iTipoStampa, 2))
            End If

        Next

        Select Case iTipoStampa
            Case "X"
                PrinterOffice_StampaMultipla = False
        End Select

        If StampaEtichette_NomeEtichSpecifiche(iTipoStampa) <> "" Then
            PrinterOffice_StampaMultipla = False
        End If

        ' The label flag is set only around the print run and cleared afterwards, so it does not
        ' stay on for later uses of the printer object.
        PrinterOffice.SetIsLabel(True)
        Stampa_DbClassEseguiStampa(PrinterOffice)

        Dim iLog As Log = New Log("Stampa Etichette Articoli", Log.LogType.STAMPA, "")
        PrinterOffice.SetIsLabel(False)

        GBL_BARCODE_ALTEZZABARRE = iSaveAlt
    End Sub


    ''' <summary>
    ''' PRZETIC is the price formatted with 2 decimals, taken from the given price or, when that is
    ''' 0, from the item's stored selling price via Gea.CalcolaImporto. Any error there is ignored
    ''' and leaves PRZETIC empty.
    ''' </summary>
    Private Sub StampaEtichettaPersonalizzata(ByVal PrinterOffice As Object, Optional ByVal PrezzoVendita_INPUT As Double = 0, Optional ByVal NETIC As Integer = 1, Optional ByVal iDIVISA As String = "", Optional ByVal iNOMESTAMPA As String = "")
        'Paramentri di stampa
        PRZETIC_DIVISA = Gea.GetGBL_EURO
        If iDIVISA <> "" Then PRZETIC_DIVISA = iDIVISA

        Try
            PRZETIC = ""
            If PrezzoVendita_INPUT <> 0 Then
                PRZETIC = ConvNSFormat(PrezzoVendita_INPUT, 2)
            Else
                If [Global].Conv(PrezzoVendita.Prezzo, VariantType.Single) <> 0 Then
                    PrezzoVendita_INPUT = Gea.CalcolaImporto(PrezzoVendita)
                    PRZETIC = ConvNSFormat(PrezzoVendita_INPUT, 2)
                End If
            End If
        Catch ex As Exception
        End Try
        ' Field values are filled and the printer attached once before the loop. PrintLabel is
        ' then called once per copy, so a NETIC of 0 or less prints nothing.
        ValorizzaCollectionValue_Private()
        SetPrinterOffice(PrinterOffice)

        Dim i As Integer
        For i = 1 To NETIC
            PrintLabel(iNOMESTAMPA)
        Next
    End Sub

    ''' <summary>
    ''' Each copy is one page with the code, the description and the first three lines of NOTEETICH
    ''' in small text. It adds the barcode with its digits beneath when CodBar is set. The currency
    ''' and price appear only when the price is above 0, formatted with the configured price
    ''' decimals rather than the fixed 2 of the custom layout.
    ''' </summary>
    Private Sub StampaEtichettaStandard(ByVal PrinterOffice As Object, Optional ByVal PrezzoVendita_INPUT As Double = 0, Optional ByVal NETIC As Integer = 1, Optional ByVal iDIVISA As String = "")
        'Paramentri di stampa
        PRZETIC_DIVISA = Gea.GetGBL_EURO
        If iDIVISA <> "" Then PRZETIC_DIVISA = iDIVISA

        Dim i As Integer
        For i = 1 To NETIC
            PrinterOffice.AddText([Global].Conv(Codice, VariantType.String), 0.1, 0)
            PrinterOffice.AddText([Global].Conv(Descri, VariantType.String), 0.1, 0.2, , , "Arial", 12)
            Dim rTesto As String = [Global].Conv([Global].RigaCampoMemo(NOTEETICH, 1), VariantType.String)
            PrinterOffice.AddText(rTesto, 0.1, 0.65, 10, 2, "Arial", 6)
            rTesto = [Global].Conv([Global].RigaCampoMemo(NOTEETICH, 2), VariantType.String)
            PrinterOffice.AddText(rTesto, 0.1, 0.85, 10, 2, "Arial", 6)
            rTesto = [Global].Conv([Global].RigaCampoMemo(NOTEETICH, 3), VariantType.String)
            PrinterOffice.AddText(rTesto, 0.1, 1.05, 10, 2, "Arial", 6)
            Dim iCodBarra As String = [Global].Conv(CodBar, VariantType.String)
            If iCodBarra <> "" Then
                PrinterOffice.AddBarCode(iCodBarra, 0.1, 1.3)
                PrinterOffice.AddText(iCodBarra, 0.1, 2.3,,,, 10)
            End If
            If [Global].Conv(PrezzoVendita_INPUT, VariantType.Double) > 0 Then
                PrinterOffice.AddText(PRZETIC_DIVISA, 5, 2.3,,,, 6)
                PrinterOffice.AddText(ConvNSFormat([Global].Conv(PrezzoVendita_INPUT, VariantType.Double), Gea.GetGBL_DECIMALI_PREZZI), 5, 2.5,,,, 15)
            End If
            PrinterOffice.AddAfterPage()
        Next

    End Sub

    ''' <summary>
    ''' A smaller page than the standard one: description, barcode and price only, with no code or
    ''' notes. It is called only for the 'P' code, after StampaEtichette has lowered the bar height
    ''' to 0.5.
    ''' </summary>
    Private Sub StampaEtichettaPiccola(ByVal PrinterOffice As Object, Optional ByVal PrezzoVendita_INPUT As Double = 0, Optional ByVal NETIC As Integer = 1, Optional ByVal iDIVISA As String = "")
        'Paramentri di stampa
        PRZETIC_DIVISA = Gea.GetGBL_EURO
        If iDIVISA <> "" Then PRZETIC_DIVISA = iDIVISA

        ' An error skips the remaining copies of this item and shows the error. The other items
        ' still print.
        Try
            Dim i As Integer
            For i = 1 To NETIC
                Dim rTesto As String = [Global].Conv(Descri, VariantType.String)
                PrinterOffice.AddText(rTesto, 0.1, 0.1, , , "Arial", 8, True)

                rTesto = [Global].Conv(CodBar, VariantType.String)
                If rTesto <> "" Then
                    PrinterOffice.AddBarCode(rTesto, 0.1, 0.4)
                    PrinterOffice.AddText(rTesto, 0.1, 0.9, , , "Arial", 6)
                End If

                ' A price of 0 or less, including an item with no price, prints the label without
                ' currency or price.
                If [Global].Conv(PrezzoVendita_INPUT, VariantType.Double) > 0 Then
                    rTesto = PRZETIC_DIVISA
                    PrinterOffice.AddText(rTesto, 0.4, 1.2, , , "Arial", 6)
                    rTesto = ConvNSFormat([Global].Conv(PrezzoVendita_INPUT, VariantType.Double), Gea.GetGBL_DECIMALI_PREZZI)
                    PrinterOffice.AddText(rTesto, 0.9, 1.2, , , "Arial", 15, True)
                End If

                PrinterOffice.AddAfterPage()
            Next

        Catch ex As Exception
            Messaggio(ex.Message)
        End Try
    End Sub
#End Region

End Class
