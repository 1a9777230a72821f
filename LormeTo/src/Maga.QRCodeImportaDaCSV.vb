' Handles QR label images, semicolon-delimited CSV import of items and bills of materials, a page
' break for a printed sheet, and the path of an item's technical-sheet PDF. ImportaDaCSV reads the
' file one line per record. It sends a file named DISTINTE.CSV to ImportaDaCSV_DistinteBase; for
' any other file it builds and saves one Maga per row, counting successful saves on an optional
' progress label. Outside web projects, both imports show the first parsed row for confirmation
' before saving anything. QRCode_CreaFileNote builds text from the current item and writes the
' image at the path given by QRCode_GetFileName.
Imports Microsoft.VisualBasic
Imports System.ServiceModel

Partial Public Class Maga
    Inherits ClsB_Base.DBClass



    ''' <summary>
    ''' Ends a page of the printed sheet: it writes the "** SEGUE **" continuation marker in Arial
    ''' 8, calls AddAfterPage, then draws a rectangle using the same coordinate arguments the
    ''' printer uses elsewhere.
    ''' </summary>
    Public Sub StampaSchedaAssLav_SaltoPagina(ByVal Printer As ClsB_Base.Printer)

        Call Printer.AddText("** SEGUE **", (18), (24), (0), (0), "Arial", (8), True, False, Nothing, Nothing)
        Call Printer.AddAfterPage(False)
        Call Printer.AddRect((1), (8.2), (19.8), (23.8), Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Builds the QR text and writes the image, returning its path, or "" if any step throws. The
    ''' currency is stored in PRZETIC_DIVISA on the object, so it stays set after the call; it comes
    ''' from the global euro setting unless iDivisa is non-empty.
    ''' </summary>
    Public Function QRCode_CreaFileNote(Optional ByVal PrezzoVendita As Double = 0, Optional ByVal iDivisa As String = "") As String
        Me.PRZETIC_DIVISA = Gea.GetGBL_EURO()
        If iDivisa <> "" Then
            Me.PRZETIC_DIVISA = iDivisa
        End If
        Try
            'creo QR-CODE per gestione PVC-Showroom con codice barre non in chiaro, ma puntamento a WebSala

            Dim iTesto As String = ""
            ' Only the first four characters are compared, case-insensitively, so notes starting
            ' with "http" or "HTTPS" both take this branch and the QR holds just that text;
            ' otherwise it gets a multi-line item summary.
            If UCase(Mid(CStr(ClsB_Base.Global.Conv(NOTEETICH, VariantType.String, "")), 1, 4)) = "HTTP" Then
                iTesto = iTesto + ClsB_Base.Global.Conv(NOTEETICH, VariantType.String, "") + vbNewLine
            Else
                ' Code, description and additional description always add a line, even when empty,
                ' so the summary keeps those three lines in a fixed order.
                iTesto = iTesto + ClsB_Base.Global.Conv(Me.Codice, VariantType.String, "") + vbNewLine
                iTesto = iTesto + ClsB_Base.Global.Conv(Me.Descri, VariantType.String, "") + vbNewLine
                iTesto = iTesto + ClsB_Base.Global.Conv(Me.DesAgg, VariantType.String, "") + vbNewLine
                ' The price line is added only for a positive price, formatted with
                ' GBL_DECIMALI_PREZZI decimals and followed by the currency; with the default of 0
                ' it is left out.
                If ClsB_Base.Global.Conv(PrezzoVendita, VariantType.Double, "") > 0 Then
                    iTesto += "Prezzo:" + ClsB_Base.Global.ConvNSFormat(CDbl(ClsB_Base.Global.Conv(PrezzoVendita, VariantType.Double, "")), Gea.GBL_DECIMALI_PREZZI, 0, True, True, False, False) + " " + Me.PRZETIC_DIVISA + vbNewLine
                End If
                ' These optional fields add a line only when non-empty, so missing notes, material
                ' or composition leave no blank lines.
                If ClsB_Base.Global.Conv(Me.NOTEETICH, VariantType.String, "") <> "" Then iTesto = iTesto + ClsB_Base.Global.Conv(Me.NOTEETICH, VariantType.String, "") + vbNewLine
                If ClsB_Base.Global.Conv(Me.TC_Materiale, VariantType.String, "") <> "" Then iTesto = iTesto + ClsB_Base.Global.Conv(Me.TC_Materiale, VariantType.String, "") + vbNewLine
                If ClsB_Base.Global.Conv(Me.TC_Composiz, VariantType.String, "") <> "" Then iTesto = iTesto + ClsB_Base.Global.Conv(Me.TC_Composiz, VariantType.String, "") + vbNewLine
            End If

            Dim MyFileName As String = Me.QRCode_GetFileName()
            ' Any previous image at the same path is deleted before the new one is created, so the
            ' returned path never points at text from an earlier call that is still in place.
            Call ClsB_Base.IO.IOKill(MyFileName, True, False)
            Call ClsB_Base.Reflection.QrCode_CreaFile(iTesto, MyFileName)
            Return MyFileName

        Catch ex As Exception
            Return "" 'errore di ritorno
        End Try
    End Function

    ''' <summary>
    ''' The file name is "QR_" plus the raw _Codice with a .jpg extension, inside the LABEL archive
    ''' folder; for code A100 it ends in \QR_A100.jpg.
    ''' </summary>
    Public Function QRCode_GetFileName() As String
        Return ClsB_Base.Global.GetPath_Archivio("LABEL") + "\" + "QR_" + Me._Codice + ".jpg"
    End Function

    ''' <summary>
    ''' Replaces "ø" with "D" and removes double quotes from a description; for example Tubo ø 40"
    ''' becomes Tubo D 40.
    ''' </summary>
    Public Function ImportaDaCSV_TogliCarSpeciali(ByVal IDesc As String) As String
        Dim DescTrasf As String

        DescTrasf = IDesc
        DescTrasf = DescTrasf.Replace("ø", "D")
        DescTrasf = DescTrasf.Replace("""", "")

        Return DescTrasf
    End Function


    ''' <summary>
    ''' Returns the number of rows saved successfully; it returns 0 when the file does not exist or
    ''' the user declines the first-row confirmation.
    ''' </summary>
    Public Function ImportaDaCSV(ByVal FileCSV As String, Optional ByVal LabelCounter As Object = Nothing) As Integer
        If ClsB_Base.IO.IOExist(FileCSV) = False Then Exit Function

        ' The file name alone decides the format, compared case-insensitively, so distinte.csv is
        ' also imported as bills of materials.
        If UCase(ClsB_Base.IO.IOFileProperty_Name(FileCSV)) = "DISTINTE.CSV" Then
            Return Me.ImportaDaCSV_DistinteBase(FileCSV, LabelCounter)
        Else
            '3300;Tubo ESS 47,6 int;;38;ml;16000000100133;VV;1,00;70,82;41,01;29;23,54;;;N;;;116;0;15;120;;;;;;;;;47,6;SI;NO;;;;;;;;;NO;0;0;0


            Dim PrimoMovimentoInApertura As Boolean = False
            Dim Contenuto As New ArrayList

            ' Every line is treated as a data record with no header skipping; the first-row
            ' confirmation is where a header line would be caught.
            Contenuto = ClsB_Base.IO.IOReadTextFile_ArrayList(FileCSV, False)
            Dim RecordCount As Integer = Contenuto.Count
            Dim I As Integer
            Dim Cont As Integer = 0
            For I = 1 To RecordCount
                Dim Riga As String = Contenuto.Item(I - 1)
                ' Fields are taken by column number: 1 code, 2 description, 3 additional
                ' description, 4 unit, 5 barcode, 6 usual supplier, 7 to 10 sale price and three
                ' discounts, 11 to 14 purchase price and three discounts.
                Dim Codice As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 1, ";"), VariantType.String, "")
                Dim Desc As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 2, ";"), VariantType.String, "")
                Desc = ImportaDaCSV_TogliCarSpeciali(Desc)
                Dim DescAgg As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 3, ";"), VariantType.String, "")
                Dim UM As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 4, ";"), VariantType.String, "")
                Dim CodBarre As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 5, ";"), VariantType.String, "")
                Dim CodForn As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 6, ";"), VariantType.String, "")
                Dim vPrezzoVendita As Double = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 7, ";"), VariantType.Double, "")
                Dim vSc1V As Double = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 8, ";"), VariantType.Double, "")
                Dim vSc2V As Double = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 9, ";"), VariantType.Double, "")
                Dim vSc3V As Double = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 10, ";"), VariantType.Double, "")
                Dim vPrezzoAcquisto As Double = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 11, ";"), VariantType.Double, "")
                Dim vSc1A As Double = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 12, ";"), VariantType.Double, "")
                Dim vSc2A As Double = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 13, ";"), VariantType.Double, "")
                Dim vSc3A As Double = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 14, ";"), VariantType.Double, "")

                ' A row that has a purchase price but no supplier gets the global GBL_MAGAZ value
                ' as supplier.
                If vPrezzoAcquisto > 0 And CodForn = "" Then CodForn = Gea.GetGBL_MAGAZ()
                Dim vTipoArt As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 15, ";"), VariantType.String, "")
                Dim vFamiglia As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 16, ";"), VariantType.String, "")
                Dim vCateg As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 17, ";"), VariantType.String, "")
                Dim vGgProd As Integer = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 18, ";"), VariantType.Integer, "")
                ' Column 19 is the quantity to load as opening stock, not a minimum; the minimum
                ' stock is column 29, which goes to GIACMIN.Qta.
                Dim vGiacMin As Single = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 19, ";"), VariantType.Single, "")
                Dim vUM2 As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 20, ";"), VariantType.String, "")
                Dim vCoeffConv As Single = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 21, ";"), VariantType.Single, "")
                Dim vGgEvas As Integer = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 22, ";"), VariantType.Integer, "")
                Dim vGgApprov As Integer = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 23, ";"), VariantType.Integer, "")
                Dim vGgScadenza As Integer = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 24, ";"), VariantType.Integer, "")
                Dim vUbica As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 25, ";"), VariantType.String, "")
                Dim vRFID As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 26, ";"), VariantType.String, "")
                Dim vDescrBreve As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 27, ";"), VariantType.String, "")
                Dim vNoteEtich As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 28, ";"), VariantType.String, "")
                Dim vGiacMin2 As Single = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 29, ";"), VariantType.Single, "")
                Dim vNote As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 30, ";"), VariantType.String, "")

                ' The array has indices 0 to 10 and index 0 is never used; columns 31 to 40 fill
                ' Jolly slots 1 to 10.
                Dim vJolly(10) As String
                Dim J As Integer = 1
                Do
                    vJolly(J) = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 30 + J, ";"), VariantType.String, "")
                    J += 1
                Loop Until J > 10


                ' The check runs once, on the first line, before that row is saved; No is the
                ' default button, and choosing it exits with 0 having saved nothing.
                If I = 1 Then
                    If ClsB_Base.Global.IsWebProject = False Then
                        Dim MSG As String
                        MSG = ClsB_Base.Global.Traduci("Verificare che la prima registrazione sia stata riconosciuta correttamente", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) + vbNewLine
                        MSG += vbNewLine
                        MSG += "Codice : " + Codice + vbNewLine
                        MSG += "Descrizione : " + Desc + vbNewLine
                        MSG += "Unità di misura : " + UM + vbNewLine
                        MSG += "Cod.Barre : " + CodBarre + vbNewLine
                        MSG += "Codice Fornitore Abituale : " + CodForn + vbNewLine
                        MSG = MSG + "Prezzo Vendita : " + ClsB_Base.Global.Conv(vPrezzoVendita, VariantType.String, "") + vbNewLine
                        MSG = MSG + "Prezzo Acquisto : " + ClsB_Base.Global.Conv(vPrezzoAcquisto, VariantType.String, "") + vbNewLine
                        MSG = MSG + "Quantità da caricare : " + ClsB_Base.Global.Conv(vGiacMin, VariantType.String, "") + vbNewLine
                        MSG += vbNewLine
                        ' A non-zero column 19 on the first row adds a warning that opening
                        ' movements will be created, plus an extra line when the trial check
                        ' reports a trial version.
                        If vGiacMin <> 0 Then
                            MSG += ClsB_Base.Global.Traduci("Attenzione !!", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) + " " + ClsB_Base.Global.Traduci("E' stata indicata una quantità da caricare a colonna 19 pertanto verranno creati movimenti di apertura scheda.", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) + vbNewLine
                            If GeaPRM.IsTrialVersion(False) Then
                                MSG += "Questo potrebbe inibire l'utilizzo delle funzioni Premium." + vbNewLine
                            End If
                            MSG += ClsB_Base.Global.Traduci("Interrompere l'operazione se questo non è il comportamento desiderato.", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) + vbNewLine
                        End If
                        MSG += vbNewLine
                        MSG += ClsB_Base.Global.Traduci("Si vuole procedere ?", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) + vbNewLine
                        If ClsB_Base.GlobalF35.Wpf_MessageBox(MSG, ClsB_Base.Global.Traduci("Conferma", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False), Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.No Then
                            Exit Function
                        End If
                    End If
                End If

                If Codice <> "" Then
                    Dim sMaga As Maga = New Maga(Codice, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing) 'non legge Giacenza, solo dati básici, il resto lo carica direttamente nella classe senza letture
                    sMaga.Descri = Desc
                    sMaga.DesAgg = DescAgg
                    sMaga.UnMis1 = UM
                    sMaga.CodBar = CodBarre
                    sMaga.Forn = CodForn

                    sMaga.PrezzoVendita.Prezzo = vPrezzoVendita
                    sMaga.PrezzoVendita.Sc1 = CSng(vSc1V)
                    sMaga.PrezzoVendita.Sc2 = CSng(vSc2V)
                    sMaga.PrezzoVendita.Sc3 = CSng(vSc3V)
                    sMaga.PrezzoAcquisto.Prezzo = vPrezzoAcquisto
                    sMaga.PrezzoAcquisto.Sc1 = CSng(vSc1A)
                    sMaga.PrezzoAcquisto.Sc2 = CSng(vSc2A)
                    sMaga.PrezzoAcquisto.Sc3 = CSng(vSc3A)

                    sMaga.TipoArt = vTipoArt
                    sMaga.Famiglia = vFamiglia
                    sMaga.Categ = vCateg
                    sMaga.GG_PRODUZIONE = vGgProd
                    sMaga.UnMis2 = vUM2
                    sMaga.CoeffConv = vCoeffConv
                    sMaga.GG_EVASIONE = vGgEvas
                    sMaga.GG_APPROVVIGIONAMENTO = vGgApprov
                    sMaga.GG_SCAD = vGgScadenza
                    sMaga.Ubicazione = vUbica
                    sMaga.CodRFID = vRFID
                    sMaga.DescrBreve = vDescrBreve
                    sMaga.NOTEETICH = vNoteEtich
                    sMaga.GIACMIN.Qta = vGiacMin2
                    sMaga.NOTE = vNote

                    J = 1
                    Do
                        ' Only non-empty Jolly values are set, so an empty column leaves that slot
                        ' unchanged on the item.
                        If ClsB_Base.Global.Conv(vJolly(J), VariantType.String, "") <> "" Then
                            sMaga.Jolly.SetJolly(J, ClsB_Base.Global.Conv(vJolly(J), VariantType.String, ""))
                        End If
                        J += 1
                    Loop Until J > 10
                    ' QtaDaCaricare is set only for a non-zero quantity, with the same number
                    ' passed both as a value and as its text.
                    If vGiacMin <> 0 Then
                        sMaga.QtaDaCaricare = Gea.GEAQTA_SetQta(sMaga.QtaDaCaricare, vGiacMin, CStr(vGiacMin))
                    End If

                    ' On the first negative quantity of the import, the opening reason from
                    ' GetGBL_CAUSALI_APERTURA is checked; if it does not allow unloading, a
                    ' warning is shown once. The flag keeps it to one message, and the row is
                    ' still saved.
                    If vGiacMin < 0 Then
                        If PrimoMovimentoInApertura = False Then
                            PrimoMovimentoInApertura = True

                            Dim ACM As CausaleMagazzino = New CausaleMagazzino(Gea.GetGBL_CAUSALI_APERTURA())
                            If ACM.Scarico = False Then
                                Dim LL As String
                                LL = ClsB_Base.Global.Traduci("La Causale di Magazzino '" + Gea.GetGBL_CAUSALI_APERTURA() + "' non prevede movimenti di scarico pertanto le quantità negative saranno ignorate.", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) + vbNewLine
                                LL += ClsB_Base.Global.Traduci("Se si desidera gestirle occorre reimportare il flusso per le sole righe negative una volta modificata la tabella.", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False)
                                Call ClsB_Base.Global.Messaggio(LL, "", True, False, False)
                            End If
                        End If
                    End If

                    If sMaga.Salva(True, Nothing, Nothing, "", False, True) = 0 Then Cont += 1
                    ClsB_Base.Global.LabelEstr_SetText(LabelCounter, ClsB_Base.Global.Traduci("Registrazioni importate", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) + " : " + CStr(Cont) + ", Saltate : " + CStr(I - Cont) + " (Tot." + CStr(RecordCount) + ")", True)
                End If
            Next I
            ' The final label shows only the imported count, without the skipped and total
            ' figures.
            ClsB_Base.Global.LabelEstr_SetText(LabelCounter, ClsB_Base.Global.Traduci("Registrazioni importate", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) + " : " + CStr(Cont), True)
            ImportaDaCSV = Cont
        End If
    End Function

    ''' <summary>
    ''' Each line is parent;child;quantity, and a blank parent continues the previous parent.
    ''' Children are collected until the parent code changes; the previous parent is then loaded,
    ''' its collected children are added to DistintaBases, and it is saved. The return value counts
    ''' parents saved, not lines.
    ''' </summary>
    Public Function ImportaDaCSV_DistinteBase(ByVal FileCSV As String, Optional ByVal LabelCounter As Object = Nothing) As Integer
        If ClsB_Base.IO.IOExist(FileCSV) = False Then Exit Function

        Dim OldArt As String = ""
        Dim DistBase As New ArrayList
        DistBase.Clear()

        Dim Contenuto As New ArrayList
        Contenuto = ClsB_Base.IO.IOReadTextFile_ArrayList(FileCSV, False)
        ' This extra line has a different parent code, which forces the last real parent to be
        ' flushed and saved. Its own buffered child is never saved because the loop ends first,
        ' but it is counted in RecordCount.
        Contenuto.Add("zzz1;zzz2;0;")
        Dim RecordCount As Integer = Contenuto.Count
        Dim I As Integer
        Dim Cont As Integer = 0
        For I = 1 To RecordCount
            Dim Riga As String = Contenuto.Item(I - 1)
            Dim Codice As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 1, ";"), VariantType.String, "")
            ' Reusing OldArt keeps a blank-parent line in the current group, so it does not
            ' trigger a flush.
            If Codice = "" Then
                Codice = OldArt
            End If
            Dim vCodFiglio As String = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 2, ";"), VariantType.String, "")
            Dim vQta As Double = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(Riga, 1, 3, ";"), VariantType.Double, "")
            ' OldArt is empty only before the first line, so nothing is flushed there; later, any
            ' change of parent code saves the group collected so far.
            If Codice <> OldArt And OldArt <> "" Then
                Dim MM As New Maga(OldArt, True, True, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                ' If the parent item does not exist, its children are dropped: the buffer is
                ' cleared below either way.
                If MM.Exist Then

                    For Each sR As String In DistBase
                        Dim iR As New Maga_DistintaBase
                        iR.SetDefault()
                        iR.CodFiglio = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(sR, 1, 1, ";"), VariantType.String, "")
                        ' Each child's description is read in Italian, using the "*" argument, and
                        ' copied into the bill-of-materials row.
                        Dim art As New MagaRead(iR.CodFiglio, "*", ClsB_Base.Global.GlobalLanguage.Italiano)
                        iR.Descri = ClsB_Base.Global.Conv(art.Descri, VariantType.String, "")
                        iR.Qta = ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(sR, 1, 2, ";"), VariantType.String, "")
                        MM.DistintaBases.Add(iR)
                    Next

                    If MM.Salva(True, Nothing, Nothing, "", True, True) = 0 Then Cont += 1
                End If
                DistBase.Clear()
            End If
            OldArt = Codice
            ' Children are buffered as "child;quantity" text and split again by column when the
            ' group is flushed.
            DistBase.Add(vCodFiglio + ";" + ClsB_Base.Global.Conv(vQta, VariantType.String, ""))
            ' The confirmation comes after the first line is buffered but before any save, so
            ' declining returns 0 with nothing written.
            If I = 1 Then
                If ClsB_Base.Global.IsWebProject() = False Then

                    Dim MSG As String
                    MSG = ClsB_Base.Global.Traduci("Verificare che la prima registrazione sia stata riconosciuta correttamente", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) + vbNewLine
                    MSG += vbNewLine
                    MSG += "Codice : " + Codice + vbNewLine
                    MSG += "Codice Figlio : " + vCodFiglio + vbNewLine
                    MSG += vbNewLine
                    MSG += ClsB_Base.Global.Traduci("Si vuole procedere ?", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) + vbNewLine
                    If ClsB_Base.GlobalF35.Wpf_MessageBox(MSG, ClsB_Base.Global.Traduci("Conferma", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False), Windows.Forms.MessageBoxButtons.YesNo, Windows.MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False) = Windows.Forms.DialogResult.No Then
                        Exit Function
                    End If
                End If
            End If
            ClsB_Base.Global.LabelEstr_SetText(LabelCounter, ClsB_Base.Global.Traduci("Registrazioni importate", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) + " : " + CStr(Cont) + ", Saltate : " + CStr(I - Cont) + " (Tot." + CStr(RecordCount) + ")", True)
        Next I
        ClsB_Base.Global.LabelEstr_SetText(LabelCounter, ClsB_Base.Global.Traduci("Registrazioni importate", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) + " : " + CStr(Cont), True)
        ImportaDaCSV_DistinteBase = Cont

    End Function

    ''' <summary>
    ''' Builds the path of the item's technical-sheet PDF. It removes the characters / \ &lt; &gt; ?
    ''' : * | and double quotes from the code, so AB/12*X becomes AB12X.PDF in the chosen folder.
    ''' </summary>
    Public Function GetNomeFile_SchedaTecnica() As String
        Dim NomeFile As String = _Codice
        NomeFile = NomeFile.Replace("/", "")
        NomeFile = NomeFile.Replace("\", "")
        NomeFile = NomeFile.Replace("<", "")
        NomeFile = NomeFile.Replace(">", "")
        NomeFile = NomeFile.Replace("?", "")
        NomeFile = NomeFile.Replace(":", "")
        NomeFile = NomeFile.Replace("*", "")
        NomeFile = NomeFile.Replace("|", "")
        NomeFile = NomeFile.Replace("""", "")

        Dim sFolder As String = Gea.GEA_APPL_SCHEDETECNICHE_FOLDER
        ' If no technical-sheet folder is configured, the MAGA\SCHEDETECNICHE archive path is used
        ' instead.
        If ClsB_Base.Global.Conv(sFolder, VariantType.String, "") = "" Then
            sFolder = ClsB_Base.Global.GetPath_Archivio("MAGA\SCHEDETECNICHE")
        End If

        Dim iDest As String = sFolder + "\" + NomeFile + ".PDF"

        GetNomeFile_SchedaTecnica = iDest
    End Function

End Class
