' Builds printed documents for warehouse articles on a printer object: QR-code labels, paginated
' barcode lists and work sheets. The public list methods take a Collection of semicolon-separated
' records and check that it is not empty. They then get PrinterOffice from
' Stampa_DbClassSetPrinter, add the content, close the last page, run Stampa_DbClassEseguiStampa
' and create a Report log entry. StampaSchedeLavorazione sends each record to
' StampaSchedaConImmagine or StampaSchedaAssLav, on this instance or on a Maga loaded for that
' record. Every element is placed by absolute coordinates, and AddAfterPage ends each page.
Imports ClsB_Base
Imports ClsB_Base.Printer
Imports Microsoft.VisualBasic.Strings
Imports System.IO.Directory
Imports ClsB_Base.BrowseView
Imports System.Windows
Imports System.Windows.Controls
Imports System.Drawing.Image
Imports System.Web
Imports System.Drawing.Imaging

Partial Public Class Maga
    Inherits ClsB_Base.DBClass

    ''' <summary>Stampa l'etichetta dell'articolo con il QRCode</summary>
    ''' <param name="PrinterOffice"></param>
    ''' <param name="PrezzoVendita_INPUT">Compilalo in casi particolari quando NON devi leggerlo dal DB (ES # NOTA CREDITO)</param>
    ''' <param name="NETIC">Numero etichette da stampare</param>
    ''' <param name="iDIVISA">Vuoto = prendi la divisa di GetGBL_EURO() (€ di default)</param>
    ''' <remarks></remarks>
    Private Sub StampaEtichettaQRCode(ByVal PrinterOffice As Object, Optional ByVal PrezzoVendita_INPUT As Double = 0, Optional ByVal NETIC As Integer = 1, Optional ByVal iDIVISA As String = "")


        'x ogni etichetta inseribile allo stesso modo 
        '1) descrizione etichetta
        '2) PREZZO ARTICOLI  non tutti (ES. barrette di metallo x occhiali NO PREZZO !!!!
        '3) conto/codice articolo
        '4) QRCODE
        '***************************************************************************************************
        Dim ArrayQRCodeByte As String

        ' The currency text is kept in the PRZETIC_DIVISA field. It defaults to GetGBL_EURO() and
        ' is replaced only when the caller passes a non-empty iDIVISA.
        PRZETIC_DIVISA = GetGBL_EURO()

        If iDIVISA <> "" Then
            PRZETIC_DIVISA = iDIVISA
        End If

        'creazione ARRAY BYTE QRCODE separata dalla stampa
        ArrayQRCodeByte = QRCode_CreaFileNote(PrezzoVendita_INPUT, iDIVISA)

        ' A failure on any copy ends the loop and shows the error. Labels already added stay in the
        ' document.
        Try
            'NETIC = numero etichette impostate a video (1+)
            '------------------------------------------------------------
            For iCopiaEtich = 1 To NETIC

                ' The QR image is built once, before the loop, so every copy reuses the same
                ' ArrayQRCodeByte. With NETIC of 0 or less, the loop body never runs and no label
                ' is added.
                Dim STESTO As String

                'DESCRIZIONE ARTICOLO 
                '---------------------------------------------------------------'
                STESTO = Conv(Descri, VariantType.String) + " (" + Conv(Codice, VariantType.String) + ")"

                ' Line one holds the description followed by the code in brackets, for example
                ' "Lens (A12)", in bold 6-point type at the top of the label.
                PrinterOffice.AddText(STESTO, 0.1, 0, , , "Arial", 6, True)

                'PREZZO DI VENDITA
                '---------------------------------------------------
                'se passato .lt.0 <nulla>
                '---------------------------------------------------
                If Conv(PrezzoVendita_INPUT, VariantType.Double) > 0 Then
                    ' The price block appears only when the price is above zero, so the default of
                    ' 0 prints no price. The currency sits at x 0.1 and the larger bold amount at
                    ' x 0.6, on the same row 0.25.
                    PrinterOffice.AddText(PRZETIC_DIVISA, 0.1, 0.25, , , "Arial", 6)

                    ' The amount is formatted with the global number of price decimals from
                    ' GetGBL_DECIMALI_PREZZI.
                    PrinterOffice.AddText(Conv(PrezzoVendita_INPUT, VariantType.Double).ConvNSFormat(GetGBL_DECIMALI_PREZZI, 0, True, True, False), 0.6, 0.25, , , "Arial", 10, True)

                End If

                'originale con quadrato
                PrinterOffice.AddImage(ArrayQRCodeByte, 0.1, 0.6, 2.8, 3.3, 50)

                ' Each copy closes its own page, so NETIC copies give NETIC label pages.
                PrinterOffice.AddAfterPage()

            Next

        Catch ex As Exception
            Messaggio(ex.Message)
        End Try

    End Sub

    '''<summary>Stampa una lista di codici a barre degli articoli passati</summary>
    Public Sub StampaListaBarCode(ByVal ListaArticoli As Collection, Optional ByVal PDF As Boolean = False, Optional ByVal PDF_FileName As String = "", Optional ByVal PDF_ViewFile As Boolean = True)
        Dim Rec As String
        Dim Titolo As String, i As Integer

        ' An empty selection only shows the hint and returns, before any printer is set up.
        If ListaArticoli.Count = 0 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        Titolo = "Stampa Elenco Codici a Barre"
        PrinterOffice = Stampa_DbClassSetPrinter(TypePrint.Laser, PDF, PDF_FileName, PDF_ViewFile, , Titolo & vbCrLf)

        ' When no printer object comes back, nothing is printed and no log entry is created.
        If PrinterOffice Is Nothing Then Exit Sub

        PrinterOffice.PDoc.DocumentName = Titolo
        ' i counts the rows placed on the current page. It is incremented before the page check.
        i = 0
        PrinterOffice.AddText(Titolo, 1, 1, , , "Arial", 15)
        For Each Rec In ListaArticoli
            Dim DescAlibi As String
            Dim Y As Single
            Dim NomeAlibi As String, CodBarAlibi As String

            ' Each record holds three ';'-separated fields. The first is shown as the description
            ' and is also used as the article key when the barcode is missing.
            DescAlibi = Conv(CampoMemoRigaColonna(Rec, 1, 1, ";"), VariantType.String)
            NomeAlibi = Conv(CampoMemoRigaColonna(Rec, 1, 2, ";"), VariantType.String)
            CodBarAlibi = Conv(CampoMemoRigaColonna(Rec, 1, 3, ";"), VariantType.String)

            ' Records with an empty first field are skipped without using a row slot.
            If DescAlibi = "" Then Continue For

            ' When the record has no barcode, the article is loaded using the first field. Both
            ' the name and the barcode are then taken from it, and any name in the record is
            ' replaced.
            If CodBarAlibi = "" Then
                With New Maga(DescAlibi, False, False)
                    NomeAlibi = .Descri
                    CodBarAlibi = .CodBar
                End With
            End If

            i += 1
            ' Pages hold 17 rows. Rows 1 to 17 fill the first page, and the 18th record opens a
            ' new page with the title repeated. There i restarts at 1, so that record takes the
            ' first row slot.
            If i >= 18 Then
                PrinterOffice.AddAfterPage()
                PrinterOffice.AddText(Titolo, 1, 1, , , "Arial", 15)
                i = 1
            End If
            ' The rows are 1.5 apart, starting at 1.8 for i=1. Row i=17 starts at 25.8, and its
            ' separator line is at 27.0.
            Y = i * 1.5 + 0.3
            PrinterOffice.AddText(DescAlibi, 1, Y, , , "Arial", 15)

            ' Only the first 30 characters of the name are printed, in the default font, under the
            ' 15-point description.
            PrinterOffice.AddText(Mid(NomeAlibi, 1, 30), 1, Y + 0.5)
            PrinterOffice.AddText(CodBarAlibi, 1, Y + 0.8)
            ' The barcode graphic is drawn at x 10 on the row's top line, to the right of the
            ' texts.
            PrinterOffice.AddBarCode(CodBarAlibi, 10, Y)
            PrinterOffice.AddLine(1, Y + 1.2, 20, Y + 1.2)
        Next
        ' Closes the last page, which may be partly filled, before the document is sent to print.
        PrinterOffice.AddAfterPage()
        Stampa_DbClassEseguiStampa(PrinterOffice)
        Dim Lg As New Log(Titolo, Log.LogType.Report)
    End Sub

    ''' <param name="iTipoStampa">A=Assemblaggio, L=Cicli di Lavorazione, AL=entrambi, I=Scheda con Immagine</param>
    Public Sub StampaSchedeLavorazione(ByVal iTipoStampa As String, ByVal ListaArticoli As Collection, Optional ByVal PDF As Boolean = False, Optional ByVal PDF_FileName As String = "", Optional ByVal PDF_ViewFile As Boolean = True)
        Dim Rec As String, Titolo As String, Avviso As String

        If ListaArticoli.Count = 0 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        ' Keeps asking until the type is A, L, AL or I. In a web project there is no prompt, so AL
        ' is forced. On the desktop the answer is upper-cased, so lowercase input is accepted. An
        ' empty answer cancels, and any other answer asks again.
        While Not (iTipoStampa = "A" Or iTipoStampa = "L" Or iTipoStampa = "AL" Or iTipoStampa = "I")
            'richiesta esplicita all'utente 

            If IsWebProject() Or IsWebProject() Then
                iTipoStampa = "AL"
            Else

                Dim InfoTipoStampa As String
                InfoTipoStampa = Traduci("Quale tipo di stampa si vuole utilizzare ?", [Global].GlobalLanguage.Italiano) & vbCrLf

                InfoTipoStampa = InfoTipoStampa & "  '" & "A" & "'" & " = " & Traduci("Solo Assemblaggio", [Global].GlobalLanguage.Italiano) & vbCrLf
                InfoTipoStampa = InfoTipoStampa & "  '" & "L" & "'" & " = " & Traduci("Solo Cicli di Lavorazione", [Global].GlobalLanguage.Italiano) & vbCrLf
                InfoTipoStampa = InfoTipoStampa & "  '" & "AL" & "'" & " = " & Traduci("Assemblaggio e Cicli di Lavorazione", [Global].GlobalLanguage.Italiano) & vbCrLf
                InfoTipoStampa = InfoTipoStampa & "  '" & "I" & "'" & " = " & Traduci("Scheda con Immagine", [Global].GlobalLanguage.Italiano) & vbCrLf

                ' The input box proposes AL as its default answer.
                iTipoStampa = UCase(Conv(GlobalF35.Wpf_InputBox(InfoTipoStampa, Traduci("Stampa Schede Lavorazione", [Global].GlobalLanguage.Italiano), "AL"), VariantType.String))
                If iTipoStampa = "" Then Exit Sub
            End If
        End While

        Avviso = Traduci("Sarà stampata una scheda lavorazione per ogni riga selezionata contenente un articolo presente a magazzino", [Global].GlobalLanguage.Italiano) & vbCrLf
        ' With one selected record, the plural notice is replaced by the singular one.
        If ListaArticoli.Count = 1 Then
            Avviso = Traduci("Sarà stampata la scheda lavorazione", [Global].GlobalLanguage.Italiano)
        End If
        PrinterOffice = Stampa_DbClassSetPrinter(TypePrint.Laser, PDF, PDF_FileName, PDF_ViewFile, , Avviso)
        If PrinterOffice Is Nothing Then Exit Sub


        Titolo = Traduci("Stampa Schede", [Global].GlobalLanguage.Italiano)
        PrinterOffice.PDoc.DocumentName = Titolo

        For Each Rec In ListaArticoli
            Dim iCodar As String, Q1 As Single, Vv As String, L As String, AParam As String, P As String
            Dim A_Assulta As Long
            Dim G1 As Date, G2 As Date


            ' Nine ';'-separated fields are read by position and converted to the types
            ' StampaSchedaAssLav expects. They are passed on in that method's parameter order.
            iCodar = Conv(CampoMemoRigaColonna(Rec, 1, 1, ";"), VariantType.String)
            Q1 = Conv(CampoMemoRigaColonna(Rec, 1, 2, ";"), VariantType.Single)
            Vv = Conv(CampoMemoRigaColonna(Rec, 1, 3, ";"), VariantType.String)
            L = Conv(CampoMemoRigaColonna(Rec, 1, 4, ";"), VariantType.String)
            AParam = Conv(CampoMemoRigaColonna(Rec, 1, 5, ";"), VariantType.String)
            G1 = Conv(CampoMemoRigaColonna(Rec, 1, 6, ";"), VariantType.Date)
            G2 = Conv(CampoMemoRigaColonna(Rec, 1, 7, ";"), VariantType.Date)
            P = Conv(CampoMemoRigaColonna(Rec, 1, 8, ";"), VariantType.String)
            A_Assulta = Conv(CampoMemoRigaColonna(Rec, 1, 9, ";"), VariantType.Long)

            Dim M0 As Maga = Me
            ' The current instance is reused when the code matches, ignoring case. Any other code
            ' loads its own Maga, which then prints its own sheet.
            If UCase(iCodar) <> UCase(_Codice) Then
                M0 = New Maga(iCodar, True, True)
            End If
            If iTipoStampa = "I" Then
                M0.StampaSchedaConImmagine(PrinterOffice)
            Else
                Dim L_Ass As Boolean = True
                Dim L_Lav As Boolean = True

                ' A clears the work-cycle flag and L clears the assembly flag. AL leaves both set,
                ' so both parts are printed.
                If iTipoStampa = "A" Then L_Lav = False
                If iTipoStampa = "L" Then L_Ass = False

                M0.StampaSchedaAssLav(Q1, Vv, PrinterOffice, L, AParam, G1, G2, L_Ass, P, L_Lav, A_Assulta)
            End If
            ' Every record ends its page, so each article gets a sheet of its own whatever its
            ' type.
            PrinterOffice.AddAfterPage()
        Next
        Stampa_DbClassEseguiStampa(PrinterOffice)
        Dim Lg As New Log("Schede di Lavorazione", Log.LogType.Report)
    End Sub


    Private Sub StampaSchedaConImmagine(Optional ByVal Printer As ClsB_Base.Printer = Nothing)
        Dim Y As Single = 0
        Dim MaxRighe As Integer = 0
        Dim J As Integer = 0
        Dim RigaDaStampare As String = ""
        Dim RigaLetta As String = ""
        Dim TESTO As String = ""

        ' The subcontractor block is printed only when PPROD_Terzista is set and the contact found
        ' by GetAnagFromList exists. Otherwise the top of the page stays empty.
        If Conv(PPROD_Terzista, VariantType.String) <> "" Then

            Dim ANAG_TERZISTA = GetAnagFromList(PPROD_Terzista)

            If ANAG_TERZISTA.Exist Then
                'dati terzista
                TESTO = Conv(ANAG_TERZISTA.DatiAnag.RagSoc, VariantType.String) + " " + Conv(ANAG_TERZISTA.DatiAnag.RagSoc2, VariantType.String) + " (Cod." + Conv(ANAG_TERZISTA.Codice, VariantType.String) + ")"
                ' Name and code go at Y 1.5, the address at 2.1 and postcode and town at 2.5. The
                ' province in brackets is added only when present, and the country goes at 2.9
                ' only when present.
                Printer.AddText(TESTO, 1, 1.5, , , "Arial", 12, True)

                TESTO = Conv(ANAG_TERZISTA.DatiAnag.Indi, VariantType.String) + " " + Conv(ANAG_TERZISTA.DatiAnag.Indi2, VariantType.String)
                Printer.AddText(TESTO, 1, 2.1, , , "Arial", 0, False)

                TESTO = Conv(ANAG_TERZISTA.DatiAnag.Zip, VariantType.String) + " " + Conv(ANAG_TERZISTA.DatiAnag.Com, VariantType.String)
                If Conv(ANAG_TERZISTA.DatiAnag.Prov, VariantType.String) <> "" Then
                    TESTO = TESTO + " (" + Conv(ANAG_TERZISTA.DatiAnag.Prov, VariantType.String) + ")"
                End If
                Printer.AddText(TESTO, 1, 2.5, , , "Arial", 0, False)

                If Conv(ANAG_TERZISTA.DatiAnag.Naz, VariantType.String) <> "" Then
                    TESTO = Conv(ANAG_TERZISTA.DatiAnag.Naz, VariantType.String)
                    Printer.AddText(TESTO, 1, 2.9, , , "Arial", 0, False)
                End If


                'NOTE TERZISTA PARTENDO DA Y ASSOLUTA 4 con MAX N righe x non scontrarle con righe sottostanti partendo da y 9 
                Y = 4
                RigaLetta = Conv(ANAG_TERZISTA.Note, VariantType.String)
                MaxRighe = NRigheCampoMemo(RigaLetta)
                ' Exactly five note lines are printed, at Y 4.0, 4.4, 4.8, 5.2 and 5.6. This keeps
                ' them above the code box at Y 7, and any further note lines are not printed.
                For J = 1 To 5
                    RigaDaStampare = RigaCampoMemo(RigaLetta, J)

                    Printer.AddText(RigaDaStampare, 1, Y, , , "Arial", 0, False)
                    Y += 0.4
                Next

            End If

        End If


        'codice stampato a parte grosso in posizione
        Y = 7

        ' The code box runs from Y 7 to 8.6. Its labels sit at Y 7.2, and the large code and
        ' description values at Y 7.7.
        Printer.AddRect(0.5, Y, 20.5, Y + 1.6)
        Printer.AddText("Codice", 1, Y + 0.2, , , "Arial", 8, False)
        Printer.AddText("Articolo", 6, Y + 0.2, , , "Arial", 8, False)
        TESTO = Conv(Codice, VariantType.String)
        Printer.AddText(TESTO, 1, Y + 0.7, , , "Arial", 14, True)
        TESTO = Conv(Descri, VariantType.String)
        Printer.AddText(TESTO, 6, Y + 0.7, , , "Arial", 12, True)

        Y = 9
        ' The text box spans Y 8.8 to 20.8 and encloses both memo sections printed below.
        Printer.AddRect(0.5, Y - 0.2, 20.5, Y + 11.8)

        'DesAgg
        'fino a max 20 righe
        '--------------------------------------------------
        RigaLetta = Conv(DesAgg, VariantType.String)
        MaxRighe = NRigheCampoMemo(RigaLetta)
        ' Always 20 rows of DesAgg, from Y 9.0 to 16.6, which leaves Y at 17.0. Lines after the
        ' twentieth are not printed.
        For J = 1 To 20
            RigaDaStampare = RigaCampoMemo(RigaLetta, J)

            Printer.AddText(RigaDaStampare, 1, Y, , , "Arial", 0, False)
            Y += 0.4
        Next

        ' One blank row separates the sections, so NOTEETICH starts at Y 17.4.
        Y += 0.4
        'NOTEETICH
        'fino a max 5 righe
        '--------------------------------------------------
        RigaLetta = Conv(NOTEETICH, VariantType.String)
        MaxRighe = NRigheCampoMemo(RigaLetta)
        ' Five rows, from 17.4 to 19.0, still inside the box that ends at 20.8.
        For J = 1 To 5
            RigaDaStampare = RigaCampoMemo(RigaLetta, J)

            Printer.AddText(RigaDaStampare, 1, Y, , , "Arial", 0, False)
            Y += 0.4
        Next

        ' The article image is read as bytes and drawn in the area from (1, 21) to (10, 27), below
        ' the text box.
        Dim ArrayImage() As Byte

        '------------------------------------------------------------------------
        '#Region /* PRENDE I DATI DAL DB x andare + veloci SOPRATTUTTO SE CON ENTER E SE WEB (TRAFFICO !!!!) */
        '------------------------------------------------------------------------
        ArrayImage = GetNomeFile_Immagini_ToByteArray()
        '------------------------------------------------------------------------

        Printer.AddImageFromByteArray(ArrayImage, "IMAGE1", 1, 21, 10, 27, 100)

    End Sub

End Class
