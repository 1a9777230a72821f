' Lays out a printable production sheet for the current article on a Printer object, in fixed page
' coordinates. It writes a header with company data and article fields, then the raw material the
' article derives from, then order references. Depending on two flags, it then adds a components
' table (bill of materials plus accessory rows) and a table of processing cycles, each with its
' own page-break check. It finishes with notes and footer barcodes. When the caller supplies no
' Printer, the method builds its own Printer, asks whether to preview, and prints; when the caller
' supplies one, the method only adds items to it and the caller must print.
Imports System.Math
Imports ClsB_Base
Imports System.Data.SqlClient
Partial Public Class Maga
    Inherits Global.ClsB_Base.DBClass

#Region "Dichiarazione Proprietà"
#End Region

#Region "StampaSchedaAssLav"
    Public Sub StampaSchedaAssLav(Optional ByVal Qta As Single = 1,
                                  Optional ByVal Lotto1 As String = "", Optional ByVal Printer As Printer = Nothing,
                                  Optional ByVal NsRif As String = "", Optional ByVal VsRif As String = "", Optional ByVal DataOrd As Date = #1/1/1980#,
                                  Optional ByVal DataCons As Date = #1/1/1980#, Optional ByVal bAncheComponenti As Boolean = False, Optional ByVal Articoli_Accessori As String = "", Optional ByVal bAncheCicli As Boolean = True, Optional ByVal RifPP As Long = 0)

        ' Turns the markers into CRLF row breaks and ';' column separators, so the accessory loop
        ' can read each row as code;quantity. For example, "A1<tab>2<br>B7<tab>0.5" becomes the
        ' two rows "A1;2" and "B7;0.5", read by column 1 (code) and column 2 (quantity).
        Articoli_Accessori = Articoli_Accessori.Replace("<br>", vbCrLf)
        Articoli_Accessori = Articoli_Accessori.Replace("<tab>", ";")

        Dim j, NomeDoc As String
        Dim m, n As String
        Dim DatiArt As MagaRead
        Dim DMenuY, CMenuY, CommentoMenuY As Single
        Dim NRighe, NRigheAA As Integer
        Dim sRighe As String
        Dim InviatoAlla, bAncheStampante As Boolean
        Dim Doc As Microsoft.VisualBasic.Collection
        Dim DistintaBase As Maga_DistintaBase
        Dim NRCL, NR As Integer
        Dim DatiCompo As MagaRead
        Dim bRigaOk As Boolean
        Dim N2 As String
        Dim nQta2 As Single
        Dim DatiArt2 As MagaRead
        Dim bRigaOk2 As Boolean
        Dim err As Exception
        Dim errStr As String
        Dim CicloLavorazione As Maga_CicliLavorazione

        ' A zero quantity becomes 1, so the multiplied figures (raw material, component and
        ' accessory quantities, total minutes) and the quantity barcode are not all zero; negative
        ' values are left unchanged.
        If Qta = 0 Then Qta = 1
        ' bAncheStampante records whether the caller passed a Printer; at the end it decides
        ' whether this method prints the document itself or leaves that to the caller.
        bAncheStampante = True
        If Printer Is Nothing Then
            bAncheStampante = False
            Printer = New Global.ClsB_Base.Printer(Global.ClsB_Base.Printer.TypePrint.Normale, False)
        End If
        ' The Try covers everything from the title through the cycles table. An exception is only
        ' logged, so execution still reaches the notes and footer and, for an internally created
        ' Printer, the print step with a partly built sheet.
        Try

            ' Every branch below overwrites this default, so the title depends only on the two
            ' flags: cycles with components gives "Assemblaggio e Lavorazione", cycles only gives
            ' "Lavorazione", components only gives "Assemblaggio", and neither gives "Prodotto".
            NomeDoc = Global.ClsB_Base.Traduci("Stampa Scheda")
            If bAncheCicli = True Then
                If bAncheComponenti = True Then
                    NomeDoc = Global.ClsB_Base.Traduci("Stampa Scheda di Assemblaggio e Lavorazione")
                Else
                    NomeDoc = Global.ClsB_Base.Traduci("Stampa Scheda di Lavorazione")
                End If
            Else
                If bAncheComponenti = True Then
                    NomeDoc = Global.ClsB_Base.Traduci("Stampa Scheda di Assemblaggio")
                Else
                    NomeDoc = Global.ClsB_Base.Traduci("Stampa Scheda Prodotto")
                End If
            End If
            ' The same translated title names the print job and is printed as the page heading
            ' below.
            Printer.PDoc.DocumentName = NomeDoc

            Printer.AddText(Global.ClsB_Base.GetCOMPANY_NAME(), 1, 1.2, 0, 0, "Arial", 0, False, False, Nothing, Nothing)
            Printer.AddText(Global.ClsB_Base.GetCOMPANY_ADDRESS() & " - " & Global.ClsB_Base.GetCOMPANY_CAP() & " " & Global.ClsB_Base.GetCOMPANY_CITY() & " " & Global.ClsB_Base.GetCOMPANY_PROV(), 1, 1.6, 0, 0, "Arial", 8, False, False, Nothing, Nothing)

            Printer.AddText(NomeDoc, 6, 2, 0, 0, "Arial", 14, False, False, Nothing, Nothing)

            ' Each header field follows one pattern: a small 8pt label, a rectangle 0.8 high, and
            ' the value inside it offset by 0.1, all on rows starting at y 3, 4 and 5.
            Printer.AddText(Global.ClsB_Base.Traduci("Codice Articolo"), 1, 3.1, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
            Printer.AddRect(3, 3, 8.8, 3.8, Nothing, Nothing)
            Printer.AddText(Conv(_Codice, VariantType.String), 3.1, 3.1, 0, 0, "Arial", 14, False, False, Nothing, Nothing)

            Printer.AddText(Global.ClsB_Base.Traduci("Ubicazione"), 9, 3.1, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
            Printer.AddRect(10.5, 3, 14.8, 3.8, Nothing, Nothing)
            Printer.AddText(Conv(Ubicazione, VariantType.String), 10.6, 3.1, 0, 0, "Arial", 14, False, False, Nothing, Nothing)

            Printer.AddText(Global.ClsB_Base.Traduci("Famiglia"), 15, 3.1, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
            Printer.AddText(Global.ClsB_Base.Traduci("Categoria"), 15, 3.4, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
            Printer.AddRect(16.5, 3, 19.8, 3.8, Nothing, Nothing)
            Printer.AddText(Conv(Famiglia, VariantType.String), 16.6, 3.1, 0, 0, "Arial", 9, False, False, Nothing, Nothing)
            Printer.AddText(Conv(Categ, VariantType.String), 16.6, 3.4, 0, 0, "Arial", 9, False, False, Nothing, Nothing)

            Printer.AddText(Global.ClsB_Base.Traduci("Articolo"), 1, 4.1, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
            Printer.AddRect(3, 4, 19.8, 4.8, Nothing, Nothing)
            Printer.AddText(Conv(Descri, VariantType.String), 3.1, 4.1, 0, 0, "Arial", 14, False, False, Nothing, Nothing)


            Printer.AddText(Global.ClsB_Base.Traduci("Tipo Articolo"), 1, 5.1, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
            Printer.AddRect(3, 5, 10.8, 5.8, Nothing, Nothing)
            Printer.AddText(Conv(TipoArt, VariantType.String), 3.1, 5.1, 0, 0, "Arial", 14, False, False, Nothing, Nothing)

            Printer.AddText(Global.ClsB_Base.Traduci("Lotto") & " 1", 11, 5.1, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
            Printer.AddRect(12, 5, 14.8, 5.8, Nothing, Nothing)
            Printer.AddText(Conv(Lotto1, VariantType.String), 12.1, 5.1, 0, 0, "Arial", 14, False, False, Nothing, Nothing)

            Printer.AddText(Global.ClsB_Base.Traduci("Quantità da produrre"), 15, 5.1, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
            Printer.AddRect(18, 5, 19.8, 5.8, Nothing, Nothing)
            Printer.AddText(Conv(Qta, VariantType.String), 18.1, 5.1, 0, 0, "Arial", 14, False, False, Nothing, Nothing)
            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            n = Conv(Me.Cicli_Deriv_Qta * Conv(Qta, VariantType.Single), VariantType.String)
            ' n is the raw-material quantity, Cicli_Deriv_Qta times the quantity to produce; 0.25
            ' × 4 gives "1". When the result prints as "0", a blank line is shown instead so the
            ' figure can be written by hand.
            If n = "0" Then
                n = "______"
            End If
            ' Loads the derivation article only to show its description and first unit of measure
            ' beside its code.
            DatiArt = New MagaRead(Cicli_Deriv_Cod)
            Printer.AddRect(1, 6, 19.8, 8, Nothing, Nothing)
            Printer.AddText(Global.ClsB_Base.Traduci("Articolo di Derivazione (Materia Prima)"), 1, 6, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
            Printer.AddText(Conv(DatiArt.Descri, VariantType.String) & " [" & Conv(Cicli_Deriv_Cod, VariantType.String) & "]", 1, 6.5, 0, 0, "Arial", 12, False, False, Nothing, Nothing)
            Printer.AddText(Global.ClsB_Base.Traduci("Un.Misura"), 14, 6, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
            Printer.AddText(Conv(DatiArt.UnMis1, VariantType.String), 14, 6.5, 0, 0, "Arial", 12, False, False, Nothing, Nothing)
            Printer.AddText(Global.ClsB_Base.Traduci("Quantità"), 16, 6, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
            Printer.AddText(n, 16, 6.5, 0, 0, "Arial", 12, False, False, Nothing, Nothing)
            Printer.AddText(Global.ClsB_Base.Traduci("Fase/Variante"), 18, 6, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
            Printer.AddText(Conv(Cicli_Deriv_Var, VariantType.String), 18, 6.5, 0, 0, "Arial", 12, False, False, Nothing, Nothing)

            '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------
            If NsRif <> "" Then
                Printer.AddText(Global.ClsB_Base.Traduci("N.Ordine"), 1, 7, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                Printer.AddText(NsRif, 1, 7.5, 0, 0, "Arial", 12, False, False, Nothing, Nothing)
            End If
            ' Dates at or before 1/1/2000 are treated as not given, so the 1/1/1980 defaults leave
            ' the "Del" and delivery fields off the sheet; the same rule applies at the next date
            ' check.
            If DataOrd > #1/1/2000# Then
                Printer.AddText(Global.ClsB_Base.Traduci("Del"), 3.2, 7, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                Printer.AddText(Conv(DataOrd, VariantType.String), 3.2, 7.5, 0, 0, "Arial", 12, False, False, Nothing, Nothing)
            End If
            If VsRif <> "" Then
                Printer.AddText(Global.ClsB_Base.Traduci("Vs.Rif."), 5.6, 7, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                Printer.AddText(VsRif, 5.6, 7.5, 0, 0, "Arial", 12, False, False, Nothing, Nothing)
            End If
            If DataCons > #1/1/2000# Then
                Printer.AddText(Global.ClsB_Base.Traduci("Data Consegna"), 17.5, 7, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                Printer.AddText(Conv(DataCons, VariantType.String), 17.5, 7.5, 0, 0, "Arial", 12, False, False, Nothing, Nothing)
            End If
            ' CMenuY is the vertical cursor for the middle of the page. It stays at 8 when no
            ' components section is drawn, so the cycles box then starts just below the order row.
            CMenuY = 8
            If bAncheComponenti = True Then
                NRCL = DistintaBases.Count
                NRigheAA = NRigheCampoMemo(Articoli_Accessori)
                ' The components box and headings are drawn when there is at least one
                ' bill-of-materials line or at least one accessory row, even if every accessory
                ' row is later skipped.
                If NRCL > 0 Or NRigheAA > 0 Then
                    Printer.AddRect(1, 8.2, 19.8, 23.8, Nothing, Nothing)
                    Printer.AddText(Global.ClsB_Base.Traduci("Componente"), 1, 8.4, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                    Printer.AddText(Global.ClsB_Base.Traduci("Posizione Disegno"), 12, 8.4, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                    Printer.AddText(Global.ClsB_Base.Traduci("Ubicazione"), 16, 8.4, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                    Printer.AddText(Global.ClsB_Base.Traduci("Quantità"), 18, 8.4, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                    CMenuY = 8.5
                    For Each DistintaBase In DistintaBases
                        DatiCompo = New MagaRead(Conv(DistintaBase.CodFiglio, VariantType.String))
                        bRigaOk = True
                        ' The check runs before the row is added, and each row moves the cursor by
                        ' 0.4 from 8.5. That allows about 37 rows (the last near 23.3, inside the
                        ' box ending at 23.8) before StampaSchedaAssLav_SaltoPagina is called and
                        ' the cursor restarts at 8.5.
                        If CMenuY > 23 Then
                            StampaSchedaAssLav_SaltoPagina(Printer)
                            CMenuY = 8.5
                        End If
                        CMenuY += 0.4
                        Printer.AddText(Conv(DistintaBase.Descri, VariantType.String) & " [" & Conv(DistintaBase.CodFiglio, VariantType.String) & "]", 1, CMenuY, 0, 0, "Arial", 10, False, False, Nothing, Nothing)
                        Printer.AddText(Conv(DistintaBase.PosDis, VariantType.String), 12, CMenuY, 0, 0, "Arial", 10, False, False, Nothing, Nothing)
                        Printer.AddText(Conv(DatiCompo.Ubicazione, VariantType.String), 16, CMenuY, 0, 0, "Arial", 10, False, False, Nothing, Nothing)
                        ' The printed quantity is the per-unit bill-of-materials quantity times
                        ' the quantity to produce, after the component's unit; a line quantity of
                        ' 2 with Qta 5 prints the unit followed by "10".
                        Printer.AddText(DatiCompo.UnMis1 & " " & Conv(DistintaBase.Qta * Qta, VariantType.String), 18, CMenuY, 0, 0, "Arial", 10, False, False, Nothing, Nothing)
                        Printer.AddLine(1, CMenuY + 0.38, 19.8, CMenuY + 0.38, Nothing)
                    Next
                    NRigheAA = NRigheCampoMemo(Articoli_Accessori)
                    NR = 0
                    ' Each accessory row is read independently. Rows whose quantity column is not
                    ' above 0 are skipped, and any exception in a row is caught, so the loop
                    ' continues with the next row.
                    For NR = 1 To NRigheAA
                        Try
                            N2 = Conv(CampoMemoRigaColonna(Articoli_Accessori, NR, 1, ";"), VariantType.String, "")
                            nQta2 = Conv(CampoMemoRigaColonna(Articoli_Accessori, NR, 2, ";"), VariantType.Single, "")
                            DatiArt2 = New MagaRead(Conv(N2, VariantType.String, ""))
                            If nQta2 > 0 Then
                                bRigaOk2 = True
                                If CMenuY > 23 Then
                                    StampaSchedaAssLav_SaltoPagina(Printer)
                                    CMenuY = 8.5
                                End If
                                CMenuY += 0.4
                                ' Accessory rows use an 8pt font, leave the drawing-position and
                                ' location columns empty, and draw their rule 0.28 below the text
                                ' instead of 0.38.
                                Printer.AddText(Conv(DatiArt2.Descri, VariantType.String) & " [" & Conv(N2, VariantType.String) & "]", 1, CMenuY, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                                Printer.AddText("", 12, CMenuY, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                                Printer.AddText("", 16, CMenuY, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                                Printer.AddText(DatiArt2.UnMis1 & " " & Conv(nQta2 * Qta, VariantType.String), 18, CMenuY, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                                Printer.AddLine(1, CMenuY + 0.28, 19.8, CMenuY + 0.28, Nothing)
                            End If
                        Catch err
                            errStr = ""
                        End Try
                    Next
                    ' Adds a 0.5 gap between the last component or accessory row and the cycles
                    ' box.
                    CMenuY = CMenuY + 0.5
                End If
            End If
            ' The cycles section continues from wherever the components section ended, or from 8
            ' when it was skipped.
            CommentoMenuY = CMenuY
            If bAncheCicli = True Then

                ' The cycles box always runs down to 23.8, the same bottom as the components box.
                ' Its two time columns have two-line headings at offsets 0.2 and 0.5.
                Printer.AddRect(1, CommentoMenuY + 0.2, 19.8, 23.8, Nothing, Nothing)
                Printer.AddText(Global.ClsB_Base.Traduci("Tipo di Lavorazione"), 1, CommentoMenuY + 0.4, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                Printer.AddText(Global.ClsB_Base.Traduci("Centro di Lavorazione"), 13, CommentoMenuY + 0.4, 0, 0, "Arial", 8, False, False, Nothing, Nothing)

                Printer.AddText(Global.ClsB_Base.Traduci("Minuti"), 18, CommentoMenuY + 0.2, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                Printer.AddText(Global.ClsB_Base.Traduci("x Lav."), 18, CommentoMenuY + 0.5, 0, 0, "Arial", 8, False, False, Nothing, Nothing)

                Printer.AddText(Global.ClsB_Base.Traduci("Minuti"), 19, CommentoMenuY + 0.2, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
                Printer.AddText(Global.ClsB_Base.Traduci("Totali"), 19, CommentoMenuY + 0.5, 0, 0, "Arial", 8, False, False, Nothing, Nothing)

                For Each CicloLavorazione In CicliLavoraziones
                    ' Each cycle takes 1.5 and the box ends at 23.8. The threshold is 21.1 so a row
                    ' plus its barcode never crosses the box bottom.
                    If CommentoMenuY > 21.1 Then
                        StampaSchedaAssLav_SaltoPagina(Printer)
                        CommentoMenuY = 8.5
                    End If
                    CommentoMenuY += 1.5

                    ' The phase description is looked up in MA_VARIANTI by the cycle's variant
                    ' code, which CSQL formats as a SQL string literal.
                    Dim DescrizioneVariante As String = LeggiTabella("MA_VARIANTI", "WHERE MA_COD = " & CSQL(CicloLavorazione.Variante, ConvSQL.ConvertiPerStringa, False), "MA_DESCRI", Nothing, Nothing)

                    ' The work-centre record supplies only the description shown next to the
                    ' centre code.
                    Dim NomeCDL As DALRIVIK = Gea.GetDALRIVIK(CicloLavorazione.CDL)

                    ' Total minutes are the minutes per piece times the quantity; TLav 3 with Qta
                    ' 10 gives "30". A result printed as "0" is replaced by a blank line for
                    ' manual entry.
                    Dim TLavQ As String = Conv(CicloLavorazione.TLav * Conv(Qta, VariantType.Single), VariantType.String)
                    If TLavQ = "0" Then TLavQ = "___"

                    Printer.AddText(Conv(DescrizioneVariante, VariantType.String) & " [" & Conv(CicloLavorazione.Variante, VariantType.String) & "]", 1, CommentoMenuY, 0, 0, "Arial", 12, False, False, Nothing, Nothing)
                    ' The barcode encodes the variant code and sits 0.2 above the text row,
                    ' between the phase description and the work-centre column.
                    Printer.AddBarCode(Conv(CicloLavorazione.Variante, VariantType.String), 10, CommentoMenuY - 0.2, "", 1, 0.027)
                    Printer.AddText(Conv(NomeCDL.Descri, VariantType.String) & " [" & Conv(CicloLavorazione.CDL, VariantType.String) & "]", 13, CommentoMenuY, 0, 0, "Arial", 10, False, False, Nothing, Nothing)
                    Printer.AddText(Conv(CicloLavorazione.TLav, VariantType.String), 18, CommentoMenuY, 0, 0, "Arial", 12, False, False, Nothing, Nothing)
                    Printer.AddText(Conv(TLavQ, VariantType.String), 19, CommentoMenuY, 0, 0, "Arial", 12, False, False, Nothing, Nothing)

                    Printer.AddLine(1, CommentoMenuY + 1.2, 19.8, CommentoMenuY + 1.2, Nothing)
                Next
            End If
        Catch ex As Exception
            ' The failure is logged with the NoPrinter code and is not rethrown, so the caller
            ' gets no signal that the sheet is incomplete.
            Dim oErr As New Errore
            oErr.ManagedInternalError("", Me.GetType().ToString(), ErrInt.NoPrinter, "Stampa scheda lavorazione fallita")
        End Try
        '-------------------------------------------------------------------------------------------------------------------NOTE-------------------------------------------------------------------------------------------------------------------
        j = NOTE
        '------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------
        Printer.AddRect(3, 24, 19.8, 25.8, Nothing, Nothing)
        ' The notes box is fixed at y 24 to 25.8, just below the 23.8 limit the component and
        ' cycle sections keep to.
        Printer.AddText(Global.ClsB_Base.Traduci("Note"), 1, 24, 0, 0, "Arial", 8, False, False, Nothing, Nothing)

        Printer.AddText(RigaCampoMemo(j, 1), 3.1, 24, 0, 0, "Arial", 12, True, False, Nothing, Nothing)
        Printer.AddText(RigaCampoMemo(j, 2), 3.1, 24.4, 0, 0, "Arial", 12, True, False, Nothing, Nothing)
        Printer.AddText(RigaCampoMemo(j, 3), 3.1, 24.8, 0, 0, "Arial", 12, True, False, Nothing, Nothing)
        Printer.AddText(RigaCampoMemo(j, 4), 3.1, 25.2, 0, 0, "Arial", 12, True, False, Nothing, Nothing)
        Printer.AddText(RigaCampoMemo(j, 5), 3.1, 25.6, 0, 0, "Arial", 12, True, False, Nothing, Nothing)

        ' The footer holds barcodes with readable text for the article code, the quantity and,
        ' when given, the production plan ID, each barcode at y 27.3 with its caption at 28.3.
        Printer.AddBarCode(_Codice, 1, 27.3, "", 1, 0.027)
        Printer.AddText(Global.ClsB_Base.Traduci("Cod.Art.:"), 1, 28.3, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
        Printer.AddText(_Codice, 2.2, 28.3, 0, 0, "Arial", 12, True, False, Nothing, Nothing)

        ' The quantity barcode uses Qta after the zero-to-one substitution, so it never encodes 0.
        Printer.AddBarCode(Conv(Qta, VariantType.String), 12, 27.3, "", 1, 0.027)
        Printer.AddText(Global.ClsB_Base.Traduci("Qta:"), 12, 28.3, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
        Printer.AddText(Conv(Qta, VariantType.String), 12.6, 28.3, 0, 0, "Arial", 12, True, False, Nothing, Nothing)

        ' A RifPP of 0, the default, leaves the production plan barcode and ID off the sheet.
        If Conv(RifPP, VariantType.Long) <> 0 Then
            Printer.AddText(Traduci("Piano Prod."), 16, 27, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
            Printer.AddBarCode(CStr(RifPP), 16, 27.3, "", 1, 0.027)
            Printer.AddText(Traduci("ID:"), 16, 28.3, 0, 0, "Arial", 8, False, False, Nothing, Nothing)
            Printer.AddText(CStr(RifPP), 16.5, 28.3, 0, 0, "Arial", 12, True, False, Nothing, Nothing)
        End If

        ' Only a Printer created inside this method is printed here. The answer sets the global
        ' APPLICATION_PRINTPREVIEW before PrintDoc is called, so the preview choice has to be made
        ' before printing.
        If bAncheStampante = False Then
            Dim j2 As String = ""
            j2 = j2 & "Stampa Anteprima ?" & vbCrLf
            If Wpf_MessageBox(j2, "Stampa Scheda di Lavorazione", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.Forms.DialogResult.Yes Then
                APPLICATION_PRINTPREVIEW = True
            Else
                APPLICATION_PRINTPREVIEW = False
            End If
            Printer.PrintDoc()
        End If
    End Sub
#End Region

End Class
