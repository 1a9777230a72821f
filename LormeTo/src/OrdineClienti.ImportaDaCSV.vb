' Imports customer orders from a semicolon-separated text file in which column 1 of every line
' holds a record tag. A line starting with "T" opens an order: its header columns are mapped onto
' a new OrdineClienti, and the customer is resolved or created through
' GetCodiceClienteOrInsertAnag. The "D" lines that follow become order rows until the next "T"
' line or the end of the file, and a missing article is created on the way. One cursor, x, is
' shared by the outer header loop and the inner row loop. The inner loop steps it back one line so
' the outer loop rereads the next header. Each order is saved on its own, and a failing order is
' logged while the import goes on.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.IO
Partial Public Class OrdineClienti
    Inherits Documenti
    ''' <summary>
    ''' Apart from the unknown order type stop, every Exit Function returns 0, because the result is
    ''' otherwise only assigned at the end.
    ''' </summary>
    Public Function ImportaDaCSV(ByVal FileCSV As String, Optional ByVal LabelCounter As Object = Nothing) As Integer
        ' A missing file ends the import before anything is read, and the progress label is never
        ' touched.
        If Not IOExist(FileCSV) Then Exit Function
        Dim Righe As New ArrayList
        Righe = IOReadTextFile_ArrayList(FileCSV, False)
        Dim nRighe As Integer = Righe.Count
        ' x is the 1-based number of the current file line and is advanced by both loops. i counts
        ' orders whose save succeeded. CounterR counts every row added to any order, even one
        ' whose save later fails.
        Dim x As Integer = 0, i As Integer = 0, CounterR As Integer = 0
        ' x is incremented before it is read, so Righe(x - 1) is file line x, and the loop ends
        ' once x passes nRighe.
        Do While True
            x += 1
            If x > nRighe Then Exit Do
            Dim Riga As String = Righe(x - 1)
            Try


                ' The first character of column 1 picks the record kind, and characters 2 and 3
                ' carry an optional order type. For example, "Toc" gives "OC", while a bare "T"
                ' leaves TipoDoc empty and the new order keeps its default type.
                Dim c1 As String = Conv(CampoMemoRigaColonna(Riga, 1, 1, ";"), VariantType.String, "")

                Dim TesDoc As OrdineClienti = Nothing

                ' At this level only header lines are handled. A "D" line with no header before
                ' it, or any other line, is passed over without a message.
                If Mid(UCase(c1), 1, 1) = "T" Then
                    Dim TipoDoc As String = ""
                    If Mid(UCase(c1), 2, 2) <> "" Then
                        TipoDoc = Mid(UCase(c1), 2, 2)
                        Dim ObjType_TipoOrd As TipoOrdine = GetTipoOrd(TipoDoc)
                        If Not ObjType_TipoOrd.Exist Then
                            Messaggio("Il tipo documento " & TipoDoc & " non esiste" & vbCrLf & "Il processo è stato interrotto", , True)
                            ' An unknown type stops the whole import. Orders saved before this
                            ' point stay saved and are counted in the result.
                            ImportaDaCSV = i
                            Exit Function
                        End If
                    End If
                    ' Header layout: column 2 is the order date, column 3 the number, columns 4
                    ' and 5 the series and extension, column 6 the customer and column 7 the
                    ' destination.
                    Dim c2 As Date = Conv(CampoMemoRigaColonna(Riga, 1, 2, ";"), VariantType.Date, "")
                    Dim c3 As Long = Conv(CampoMemoRigaColonna(Riga, 1, 3, ";"), VariantType.Long, "")
                    Dim c4 As String = Conv(CampoMemoRigaColonna(Riga, 1, 4, ";"), VariantType.String, "")
                    Dim c5 As String = Conv(CampoMemoRigaColonna(Riga, 1, 5, ";"), VariantType.String, "")
                    Dim c6 As String = Conv(CampoMemoRigaColonna(Riga, 1, 6, ";"), VariantType.String, "")
                    Dim c7 As String = Conv(CampoMemoRigaColonna(Riga, 1, 7, ";"), VariantType.String, "")
                    Dim c8 As String = Conv(CampoMemoRigaColonna(Riga, 1, 8, ";"), VariantType.String, "")
                    Dim c9 As String = Conv(CampoMemoRigaColonna(Riga, 1, 9, ";"), VariantType.String, "")
                    Dim c10 As String = Conv(CampoMemoRigaColonna(Riga, 1, 10, ";"), VariantType.String, "")
                    Dim c11 As String = Conv(CampoMemoRigaColonna(Riga, 1, 11, ";"), VariantType.String, "")
                    Dim c12 As String = Conv(CampoMemoRigaColonna(Riga, 1, 12, ";"), VariantType.String, "")
                    Dim c13 As String = Conv(CampoMemoRigaColonna(Riga, 1, 13, ";"), VariantType.String, "")
                    If c13 <> "" Then
                        ' A short value in column 13 is converted to Long and passed to
                        ' ConvNSConZero with a width of 11. Values of 11 or more characters are
                        ' kept as read.
                        If Len(c13) < 11 Then c13 = ConvNSConZero(Conv(c13, VariantType.Long, ""), 11)
                    End If
                    Dim c14 As String = Conv(CampoMemoRigaColonna(Riga, 1, 14, ";"), VariantType.String, "")
                    Dim c15 As String = Conv(CampoMemoRigaColonna(Riga, 1, 15, ";"), VariantType.String, "")
                    Dim c16 As String = Conv(CampoMemoRigaColonna(Riga, 1, 16, ";"), VariantType.String, "")
                    Dim c17 As String = Conv(CampoMemoRigaColonna(Riga, 1, 17, ";"), VariantType.String, "")
                    ' Column 18 is never read.
                    Dim c19 As String = Conv(CampoMemoRigaColonna(Riga, 1, 19, ";"), VariantType.String, "")
                    Dim c20 As String = Conv(CampoMemoRigaColonna(Riga, 1, 20, ";"), VariantType.String, "")
                    Dim c21 As String = Conv(CampoMemoRigaColonna(Riga, 1, 21, ";"), VariantType.String, "")
                    Dim c22 As String = Conv(CampoMemoRigaColonna(Riga, 1, 22, ";"), VariantType.String, "")
                    Dim c23 As String = Conv(CampoMemoRigaColonna(Riga, 1, 23, ";"), VariantType.String, "")
                    Dim c24 As Single = Conv(CampoMemoRigaColonna(Riga, 1, 24, ";"), VariantType.Single, "")
                    Dim c25 As Single = Conv(CampoMemoRigaColonna(Riga, 1, 25, ";"), VariantType.Single, "")
                    Dim c26 As String = Conv(CampoMemoRigaColonna(Riga, 1, 26, ";"), VariantType.String, "")
                    Dim c27 As Date = Conv(CampoMemoRigaColonna(Riga, 1, 27, ";"), VariantType.Date, "")
                    Dim c28 As String = Conv(CampoMemoRigaColonna(Riga, 1, 28, ";"), VariantType.String, "")
                    Dim c29 As String = Conv(CampoMemoRigaColonna(Riga, 1, 29, ";"), VariantType.String, "")
                    Dim c30 As String = Conv(CampoMemoRigaColonna(Riga, 1, 30, ";"), VariantType.String, "")
                    Dim c31 As Double = Conv(CampoMemoRigaColonna(Riga, 1, 31, ";"), VariantType.Double, "")
                    Dim c32 As Double = Conv(CampoMemoRigaColonna(Riga, 1, 32, ";"), VariantType.Double, "")
                    Dim c33 As Double = Conv(CampoMemoRigaColonna(Riga, 1, 33, ";"), VariantType.Double, "")
                    Dim c34 As Double = Conv(CampoMemoRigaColonna(Riga, 1, 34, ";"), VariantType.Double, "")
                    Dim c35 As Double = Conv(CampoMemoRigaColonna(Riga, 1, 35, ";"), VariantType.Double, "")
                    ' Notes come from column 40, so columns 36 to 39 are never read. The ten Jolly
                    ' values that follow use columns 41 to 50 and fill slots 1 to 10, leaving
                    ' index 0 unused.
                    Dim c36 As String = Conv(CampoMemoRigaColonna(Riga, 1, 40, ";"), VariantType.String, "")
                    Dim c37(10) As String
                    For jjj As Integer = 1 To 10
                        c37(jjj) = Conv(CampoMemoRigaColonna(Riga, 1, 40 + jjj, ";"), VariantType.String, "")
                    Next
                    ' Columns 51 to 56 carry the purchase-order and public-administration
                    ' references assigned below.
                    Dim c38 As String = Conv(CampoMemoRigaColonna(Riga, 1, 51, ";"), VariantType.String, "")
                    Dim c39 As Date = Conv(CampoMemoRigaColonna(Riga, 1, 52, ";"), VariantType.Date, "")
                    Dim c40 As String = Conv(CampoMemoRigaColonna(Riga, 1, 53, ";"), VariantType.String, "")
                    Dim c41 As String = Conv(CampoMemoRigaColonna(Riga, 1, 54, ";"), VariantType.String, "")
                    Dim c42 As String = Conv(CampoMemoRigaColonna(Riga, 1, 55, ";"), VariantType.String, "")
                    Dim c43 As String = Conv(CampoMemoRigaColonna(Riga, 1, 56, ";"), VariantType.String, "")

                    ' DatiAnag is used only to look up or create the customer. Name and address
                    ' are cut at 30 characters, and characters 31 to 60 go to the second field.
                    ' For example, a 45-character name gives 30 plus 15 characters, and anything
                    ' past 60 is dropped.
                    Dim DatiAnag As New Global_DatiAnag

                    DatiAnag.RagSoc = Conv(Mid(c8, 1, 30), VariantType.String, "")
                    DatiAnag.RagSoc2 = Conv(Mid(c8, 31, 30), VariantType.String, "")
                    DatiAnag.Indi = Conv(Mid(c9, 1, 30), VariantType.String, "")
                    DatiAnag.Indi2 = Conv(Mid(c9, 31, 30), VariantType.String, "")
                    DatiAnag.Zip = Conv(c10, VariantType.String, "")
                    DatiAnag.Com = Conv(c11, VariantType.String, "")
                    DatiAnag.Prov = Conv(c12, VariantType.String, "")
                    DatiAnag.Naz = ""
                    DatiAnag.Telefono = Conv(c15, VariantType.String, "")
                    DatiAnag.Fax = Conv(c16, VariantType.String, "")
                    DatiAnag.EMail = Conv(c17, VariantType.String, "")
                    DatiAnag.Web = ""
                    DatiAnag.Cell = ""

                    ' The confirmation appears only when the very first file line is a header and
                    ' the project is not a web project. Answering No ends the import before
                    ' anything has been saved.
                    If x = 1 Then
                        If Not (IsWebProject()) Then
                            Dim mess As String = Traduci("Verificare che la prima registrazione sia stata riconosciuta correttamente", GlobalLanguage.GCS_Italiano) & vbCrLf
                            mess &= vbCrLf
                            mess &= "Numero : " & c3 & vbCrLf
                            mess &= "Data : " & c2 & vbCrLf
                            mess &= "Codice : " & c6 & vbCrLf
                            mess &= "Destinazione Merce (Opzionale) : " & c8 & vbCrLf
                            mess &= vbTab & c9 & vbCrLf
                            mess &= vbTab & c10 & " " & c11 & " " & c12 & " " & vbCrLf
                            mess &= "Codice Pagamento : " & c19 & vbCrLf
                            mess &= "Divisa : " & Conv(c20, VariantType.String, "") + vbCrLf
                            mess &= vbCrLf
                            mess &= Traduci("Si vuole procedere ?", GlobalLanguage.GCS_Italiano) & vbCrLf
                            If GlobalF35.Wpf_MessageBox(mess, Traduci("Conferma", GlobalLanguage.GCS_Italiano), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Function
                        End If
                    End If

                    ' c6 is replaced by the code returned, so the order uses the resolved customer
                    ' even if the file code differed. An empty destination then falls back to that
                    ' code.
                    c6 = GetCodiceClienteOrInsertAnag(c6, DatiAnag, c13, c14, "", "")
                    If Conv(c7, VariantType.String, "") = "" Then c7 = c6

                    TesDoc = New OrdineClienti

                    ' An empty TipoDoc leaves whatever order type the new OrdineClienti starts
                    ' with.
                    If TipoDoc <> "" Then TesDoc.TipoDocumento = TipoDoc
                    TesDoc.Num_Es.Data = Conv(c2, VariantType.Date, "")
                    ' The year is taken from the parsed date, so a date in January of a new year
                    ' files the order under that year.
                    TesDoc.Num_Es.Anno = TesDoc.Num_Es.Data.Year
                    TesDoc.Num_Es.Numero = c3
                    TesDoc.Num_Es.Serie = Conv(c4, VariantType.String, "")
                    TesDoc.Num_Es.Ext = Conv(c5, VariantType.String, "")
                    TesDoc.CliForFat = c6
                    TesDoc.CliForDest = c7
                    ' The customer change calls come before the file values below. Columns applied
                    ' only when non-empty therefore keep whatever these calls set when the file
                    ' leaves them blank.
                    TesDoc.CambioCliForFat(c6, False)
                    TesDoc.CambioCliForDest(c7)
                    ' Shipping name and address override the destination data only when present.
                    ' Zip, city and province are copied only together with a non-empty address.
                    If c8 <> "" Then
                        TesDoc.DatiAnagSped.RagSoc = Conv(Mid(c8, 1, 30), VariantType.String, "")
                        TesDoc.DatiAnagSped.RagSoc2 = Conv(Mid(c8, 31, 30), VariantType.String, "")
                    End If
                    If c9 <> "" Then
                        TesDoc.DatiAnagSped.Indi = Conv(Mid(c9, 1, 30), VariantType.String, "")
                        TesDoc.DatiAnagSped.Indi2 = Conv(Mid(c9, 31, 30), VariantType.String, "")
                        TesDoc.DatiAnagSped.Zip = Conv(c10, VariantType.String, "")
                        TesDoc.DatiAnagSped.Com = Conv(c11, VariantType.String, "")
                        TesDoc.DatiAnagSped.Prov = Conv(c12, VariantType.String, "")
                    End If
                    ' Delivery dates default to the order date. They are replaced by column 27
                    ' only when that date is later than the fixed cutoff in the code.
                    TesDoc.DataCons = Conv(c2, VariantType.Date, "")
                    TesDoc.DataRCons = Conv(c2, VariantType.Date, "")
                    ' Payment, currency, bank, agent, sub-agent and project are overwritten only
                    ' by non-empty columns.
                    If Conv(c19, VariantType.String, "") <> "" Then TesDoc.Pagam = Conv(c19, VariantType.String, "")
                    If Conv(c20, VariantType.String, "") <> "" Then TesDoc.Valuta = Conv(c20, VariantType.String, "")
                    If Conv(c21, VariantType.String, "") <> "" Then TesDoc.BancaAppoggio.IBAN = Conv(c21, VariantType.String, "")
                    If Conv(c22, VariantType.String, "") <> "" Then TesDoc.BancaAppoggio.Banca = Conv(c22, VariantType.String, "")
                    ' Reference, extra discount, VAT rate and exemption are assigned
                    ' unconditionally, so an empty column clears them.
                    TesDoc.VsRif = c23
                    TesDoc.ScontoAgg = c24
                    TesDoc.Iva.PercIVA = c25
                    TesDoc.Iva.Esenz = c26
                    If c27 > #1/1/2020# Then
                        TesDoc.DataCons = Conv(c27, VariantType.Date, "")
                        TesDoc.DataRCons = Conv(c27, VariantType.Date, "")
                    End If
                    If Conv(c28, VariantType.String, "") <> "" Then TesDoc.Agente = Conv(c28, VariantType.String, "")
                    If Conv(c29, VariantType.String, "") <> "" Then TesDoc.SubAgente = Conv(c29, VariantType.String, "")
                    If Conv(c30, VariantType.String, "") <> "" Then TesDoc.Progetto = Conv(c30, VariantType.String, "")
                    TesDoc.SpTrasp = c31
                    TesDoc.SpImb = c32
                    TesDoc.SpMontaggio = c33
                    TesDoc.SpIncasso = c34
                    TesDoc.SpBolli = c35
                    TesDoc.Note = c36

                    ' Only non-empty Jolly cells are written, so blank ones keep the order's
                    ' existing slot values.
                    For jjj As Integer = 1 To 10
                        If Conv(c37(jjj), VariantType.String, "") <> "" Then TesDoc.Jolly.SetJolly(jjj, Conv(c37(jjj), VariantType.String, ""))
                    Next

                    TesDoc.FPA_OrdAcq_Num = c38
                    TesDoc.FPA_OrdAcq_Data = c39
                    TesDoc.FPA_NumItem = c40
                    TesDoc.FPA_CodiceCommessaConvenzione = c41
                    TesDoc.FPA_CodiceCUP = c42
                    TesDoc.FPA_CodiceCIG = c43

                    ' Rows are cleared so the order holds only the "D" lines read below.
                    TesDoc.OrdiniCliente_Righe.Clear()

                    ' The inner loop advances the same x. On reaching the next header it steps x
                    ' back by one, so the outer loop's increment lands on that header again. Lines
                    ' with neither tag are skipped.
                    Do While True
                        x += 1
                        If x > nRighe Then Exit Do
                        Riga = Righe(x - 1)
                        c1 = Conv(CampoMemoRigaColonna(Riga, 1, 1, ";"), VariantType.String, "")
                        If Mid(UCase(c1), 1, 1) = "T" Then
                            x -= 1
                            Exit Do
                        End If

                        If Mid(UCase(c1), 1, 1) = "D" Then

                            ' Row layout: column 2 is the article, column 3 the description,
                            ' column 4 the variant, column 5 the quantity, column 6 the price,
                            ' columns 7 to 9 the discounts, column 10 the VAT rate and column 11
                            ' the exemption code.
                            Dim d2 As String = Conv(CampoMemoRigaColonna(Riga, 1, 2, ";"), VariantType.String, "")
                            Dim d3 As String = Conv(CampoMemoRigaColonna(Riga, 1, 3, ";"), VariantType.String, "")
                            Dim d4 As String = Conv(CampoMemoRigaColonna(Riga, 1, 4, ";"), VariantType.String, "")
                            Dim d5 As Single = Conv(CampoMemoRigaColonna(Riga, 1, 5, ";"), VariantType.Single, "")
                            Dim d6 As Double = Conv(CampoMemoRigaColonna(Riga, 1, 6, ";"), VariantType.Double, "")
                            Dim d7 As Single = Conv(CampoMemoRigaColonna(Riga, 1, 7, ";"), VariantType.Single, "")
                            Dim d8 As Single = Conv(CampoMemoRigaColonna(Riga, 1, 8, ";"), VariantType.Single, "")
                            Dim d9 As Single = Conv(CampoMemoRigaColonna(Riga, 1, 9, ";"), VariantType.Single, "")
                            Dim d10 As Single = Conv(CampoMemoRigaColonna(Riga, 1, 10, ";"), VariantType.Single, "")
                            Dim d11 As String = Conv(CampoMemoRigaColonna(Riga, 1, 11, ";"), VariantType.String, "")


                            ' An exemption code that GetEsenz does not find is blanked, so the row
                            ' is kept without one instead of being rejected.
                            If Conv(d11, VariantType.String, "") <> "" Then
                                Dim DocC1 As Esenzione = GetEsenz(d11)
                                If Not DocC1.Exist Then d11 = ""
                            End If

                            ' Columns 12 to 15 are not read. Column 16 is the lot, column 17 the
                            ' delivery date, columns 18 and 19 the commissions, column 20 the note
                            ' and columns 21 to 30 the Jolly values.
                            Dim d16 As String = Conv(CampoMemoRigaColonna(Riga, 1, 16, ";"), VariantType.String, "")
                            Dim d17 As Date = Conv(CampoMemoRigaColonna(Riga, 1, 17, ";"), VariantType.Date, "")
                            Dim d18 As Single = Conv(CampoMemoRigaColonna(Riga, 1, 18, ";"), VariantType.Single, "")
                            Dim d19 As Single = Conv(CampoMemoRigaColonna(Riga, 1, 19, ";"), VariantType.Single, "")
                            Dim d20 As String = Conv(CampoMemoRigaColonna(Riga, 1, 20, ";"), VariantType.String, "")
                            Dim d21(10) As String
                            For jjj As Integer = 1 To 10
                                d21(jjj) = Conv(CampoMemoRigaColonna(Riga, 1, 20 + jjj, ";"), VariantType.String, "")
                            Next
                            If x = 2 Then
                                If Not (IsWebProject()) Then
                                    Dim mess As String = Traduci("Verificare che la prima riga sia stata riconosciuta correttamente", GlobalLanguage.GCS_Italiano) & vbCrLf
                                    mess &= vbCrLf
                                    mess &= "Codice : " & d2 & vbCrLf
                                    mess &= "Descrizione : " & d3 & vbCrLf
                                    mess &= "Variante : " & d4 & vbCrLf
                                    mess &= "Quantita : " & d5 & " " & vbCrLf
                                    mess &= "Prezzo : " & d6 & vbCrLf
                                    mess &= "% IVA (0=IVA Ordinaria) : " & Conv(d10, VariantType.String, "") + vbCrLf
                                    mess &= "Cod.Esenzione : " & Conv(d11, VariantType.String, "") + vbCrLf
                                    mess &= vbCrLf
                                    mess &= Traduci("Si vuole procedere ?", GlobalLanguage.GCS_Italiano) & vbCrLf
                                    If GlobalF35.Wpf_MessageBox(mess, Traduci("Conferma", GlobalLanguage.GCS_Italiano), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.No Then Exit Function
                                End If
                            End If

                            Dim tR As New OrdiniCliente_Riga

                            ' Defaults are set first so every field not filled from the file has a
                            ' starting value.
                            tR.SetDefault()

                            tR.Prodotto.Art = d2
                            tR.Prodotto.DescrArt = d3

                            ' An unknown article code is created with the row description and
                            ' saved at once. The new article stays even if the order save later
                            ' fails.
                            Dim MagaDoc As New Maga(d2)
                            If Not MagaDoc.Exist Then
                                MagaDoc.Descri = d3
                                MagaDoc.Salva()
                            End If

                            tR.Prodotto.Qta.Qta = Conv(d5, VariantType.Single, "")
                            tR.Prodotto.Qta.Qta_TC = Conv(d5, VariantType.String, "")
                            ' The unit of measure, sales counter-account and Jolly values come
                            ' from the article, not from the file.
                            tR.Prodotto.Qta.UnMis = Conv(MagaDoc.UnMis1, VariantType.String, "")
                            tR.Prodotto.Pre.Prezzo = Conv(d6, VariantType.Double, "")
                            tR.Prodotto.Pre.Sc1 = Conv(d7, VariantType.Single, "")
                            tR.Prodotto.Pre.Sc2 = Conv(d8, VariantType.Single, "")
                            tR.Prodotto.Pre.Sc3 = Conv(d9, VariantType.Single, "")
                            tR.Prodotto.Iva.PercIVA = d10
                            tR.Prodotto.Iva.Esenz = d11
                            tR.Prodotto.Contropartita = MagaDoc.ContrVen
                            tR.Prodotto.Jolly = MagaDoc.Jolly

                            ' Row dates start from the header's order date, not from column 27.
                            ' They are replaced only by a column-17 date past the same cutoff.
                            tR.DataPCons = Conv(c2, VariantType.Date, "")
                            tR.DataRCons = Conv(c2, VariantType.Date, "")

                            tR.Prodotto.Lotto = d16

                            If d17 > #1/1/2020# Then
                                tR.DataPCons = Conv(d17, VariantType.Date, "")
                                tR.DataRCons = Conv(d17, VariantType.Date, "")
                            End If

                            tR.Prodotto.Pre.ProvvAg = d18
                            tR.Prodotto.Pre.ProvvSub = d19
                            tR.Prodotto.Note = d20

                            ' Non-empty file cells override the Jolly slots the row received from
                            ' the article.
                            For jjj As Integer = 1 To 10
                                If Conv(d21(jjj), VariantType.String, "") <> "" Then tR.Prodotto.Jolly.SetJolly(jjj, Conv(d21(jjj), VariantType.String, ""))
                            Next


                            TesDoc.OrdiniCliente_Righe.Add(tR, , , )


                            ' The row is counted as soon as it is added to the order, before any
                            ' save.
                            CounterR += 1

                        End If
                    Loop


                    ' Salva returning 0 is treated as success. A failed save is neither counted
                    ' nor reported here, and the import moves on to the next header.
                    If TesDoc.Salva(True, , , , True) = 0 Then
                        i += 1
                    End If

                    LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate", GlobalLanguage.GCS_Italiano) & " : " & i & " e " & CounterR & " righe, Saltate : " & x - i - CounterR & " (Tot." & nRighe & ")")

                End If

            Catch ex As Exception
                ' The reported line is the one being read when the failure occurred, which may be
                ' a detail line. The outer loop then resumes after it, passing over the remaining
                ' rows of that order, and the partly built order is not saved.
                Dim ObjError As New Errore
                ObjError.ManagedInternalError("", Me.GetType.ToString, ErrInt.DbInsertFailed, Traduci("Operazione fallita", GlobalLanguage.GCS_Italiano) & " Errore sulla riga " & x)
            End Try
        Loop

        ' The final label shows only the number of saved orders, replacing the running count with
        ' rows and skips.
        LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate", GlobalLanguage.GCS_Italiano) & " : " & i)


        ' The result is the number of orders whose save returned 0.
        ImportaDaCSV = i
    End Function
End Class
