' Imports customer delivery notes from a semicolon-separated text file into the DDTClienti
' document model. ImportaDaCSV walks the file line by line with one shared 1-based counter. A line
' whose first field starts with T opens a new document, filled from fixed column positions, and
' the D lines after it become its rows until the next T line or the end of the file. Each document
' is saved once its rows are collected, unknown articles are created on the fly, and progress is
' written to the optional label. An exception on one document is logged, and the walk resumes
' after the failing line.
Partial Public Class DDTClienti
    Inherits Documenti

    ''' <summary>
    ''' Returns the number of notes saved successfully. A missing file or a "No" at either
    ''' confirmation returns 0 through Exit Function, even when earlier notes are already saved; an
    ''' unknown causale returns the notes saved before it.
    ''' </summary>
    Public Function ImportaDaCSV(ByVal FileCSV As String, Optional ByVal LabelCounter As Object = Nothing) As Integer
        If Not ClsB_Base.IO.IOExist(FileCSV) Then Exit Function

        Dim Testate As New ArrayList
        Dim Testata As String
        Dim Riga As String

        ' Each element of Testate is one line of the file, so element k holds line k + 1; this is
        ' why the code indexes Testate(i - 1) with the 1-based counter i.
        Testate = ClsB_Base.IO.IOReadTextFile_ArrayList(FileCSV)

        ' TotR is fixed before the walk. j counts saved documents, NRiga counts detail rows added
        ' to documents, and k is reused as the loop index for every jolly array.
        Dim TotR As Integer = Testate.Count
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        Dim NRiga As Integer = 0


        ' The outer and inner loops share i. The inner loop consumes detail lines by advancing i,
        ' so when control returns here the walk continues after the last line it read instead of
        ' revisiting those rows.
        While True
            i = i + 1
            If i > TotR Then Exit While

            Testata = Testate(i - 1)

            Try
                ' Column numbers passed to CampoMemoRigaColonna are 1-based positions in the
                ' semicolon-separated line. Column 1 carries the record type, and its first letter
                ' decides the kind of line.
                Dim TipoRecord As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 1, ";"), VariantType.String)
                ' Only header lines are acted on at this level. A D line reached here, such as one
                ' left over after its header failed, or any other kind of line, is passed over
                ' without a message.
                If UCase(Mid(TipoRecord, 1, 1)) = "T" Then ' ----------------------------------------------------------------------------------------- TESTATA

                    Dim CausaleTesta As String = ""
                    ' Characters 2-3 of the record type select the warehouse causale: "TVE" or
                    ' "tve" gives "VE". A bare "T" gives an empty string and leaves the new
                    ' document's own causale in place.
                    If UCase(Mid(TipoRecord, 2, 2)) <> "" Then
                        CausaleTesta = UCase(Mid(TipoRecord, 2, 2))
                        Dim C As CausaleMagazzino = Gea.GetCausaleMagazzino(CausaleTesta)
                        If Not C.Exist Then
                            ClsB_Base.Messaggio("La causale " & CausaleTesta & " non esiste" & vbCrLf & "Il processo è stato interrotto")
                            ' The document being read is not saved, and no later line of the file
                            ' is read.
                            Return j
                        End If
                    End If
                    ' Header columns 18 and 36-39 are not read; every other column up to 56 is
                    ' taken from its fixed position.
                    Dim DataDoc As Date = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 2, ";"), VariantType.Date)
                    Dim NumDoc As Long = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 3, ";"), VariantType.Long)
                    Dim SerieDoc As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 4, ";"), VariantType.String)
                    Dim SezDoc As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 5, ";"), VariantType.String)
                    Dim CodCli As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 6, ";"), VariantType.String)
                    Dim CodDestinazione As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 7, ";"), VariantType.String)
                    Dim RagSoc1 As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 8, ";"), VariantType.String)
                    Dim Ind1 As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 9, ";"), VariantType.String)
                    Dim Cap As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 10, ";"), VariantType.String)
                    Dim Loc As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 11, ";"), VariantType.String)
                    Dim Prov As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 12, ";"), VariantType.String)
                    Dim TipoRiferimentoCliente As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 13, ";"), VariantType.String)
                    ' A reference shorter than 11 characters is converted to Long and rebuilt
                    ' through ClsB_Base.ConvNSConZero with width 11. One of 11 or more characters
                    ' is kept as read, and an empty one stays empty.
                    If TipoRiferimentoCliente <> "" Then
                        '-------------------------------------------------------------------------------------------------------------------sistemo
                        If Len(TipoRiferimentoCliente) < 11 Then
                            TipoRiferimentoCliente = ClsB_Base.ConvNSConZero(ClsB_Base.Conv(TipoRiferimentoCliente, VariantType.Long), 11)
                        End If
                    End If
                    Dim Tel As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 14, ";"), VariantType.String)
                    Dim Fax As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 15, ";"), VariantType.String)
                    Dim Em1 As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 16, ";"), VariantType.String)
                    Dim Rif As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 17, ";"), VariantType.String)
                    Dim TipoPagam As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 19, ";"), VariantType.String)
                    Dim Divisa As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 20, ";"), VariantType.String)
                    Dim IBAN As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 21, ";"), VariantType.String)
                    Dim Banca As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 22, ";"), VariantType.String)
                    Dim RifOrd As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 23, ";"), VariantType.String)
                    Dim ScontoAgg As Single = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 24, ";"), VariantType.Single)
                    Dim Perc_IVA As Single = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 25, ";"), VariantType.Single)
                    Dim Esenz As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 26, ";"), VariantType.String)
                    Dim DataConsegna As Date = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 27, ";"), VariantType.Date)
                    Dim AgenteCod As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 28, ";"), VariantType.String)
                    Dim SubAgenteCod As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 29, ";"), VariantType.String)
                    Dim CodCommessa As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 30, ";"), VariantType.String)
                    Dim SpeseTrasp As Double = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 31, ";"), VariantType.Double)
                    Dim SpeseImb As Double = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 32, ";"), VariantType.Double)
                    Dim SpeseMontaggio As Double = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 33, ";"), VariantType.Double)
                    Dim SpeseIncasso As Double = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 34, ";"), VariantType.Double)
                    Dim SpeseBanca As Double = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 35, ";"), VariantType.Double)
                    Dim Note As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 40, ";"), VariantType.String)
                    ' Jolly(10) has slots 0 to 10, and only 1 to 10 are filled, from columns 41 to
                    ' 50: k = 1 reads column 41 and k = 10 reads column 50.
                    Dim Jolly(10) As String
                    For k = 1 To 10
                        Jolly(k) = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 40 + k, ";"), VariantType.String)
                    Next
                    Dim CodTrasp As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 51, ";"), VariantType.String)
                    Dim DataTrasp As Date = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 52, ";"), VariantType.Date)
                    Dim CausaleTrasp As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 53, ";"), VariantType.String)
                    Dim AspettoEsterno As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 54, ";"), VariantType.String)
                    Dim Vettore As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 55, ";"), VariantType.String)
                    Dim Colli As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Testata, 1, 56, ";"), VariantType.String)
                    '-------------------------------------------------------------------------------------------------------------------------------------

                    Dim DatiAnagSped As New ClsB_Base.Global_DatiAnag
                    ' Name and address are split at 30 characters. A 45-character name puts
                    ' characters 1-30 in RagSoc and 31-45 in RagSoc2, and anything past character
                    ' 60 is dropped.
                    DatiAnagSped.RagSoc = ClsB_Base.Conv(Mid(RagSoc1, 1, 30), VariantType.String)
                    DatiAnagSped.RagSoc2 = ClsB_Base.Conv(Mid(RagSoc1, 31, 30), VariantType.String)
                    DatiAnagSped.Indi = ClsB_Base.Conv(Mid(Ind1, 1, 30), VariantType.String)
                    DatiAnagSped.Indi2 = ClsB_Base.Conv(Mid(Ind1, 31, 30), VariantType.String)
                    DatiAnagSped.Zip = ClsB_Base.Conv(Cap, VariantType.String)
                    DatiAnagSped.Com = ClsB_Base.Conv(Loc, VariantType.String)
                    DatiAnagSped.Prov = ClsB_Base.Conv(Prov, VariantType.String)
                    DatiAnagSped.Naz = ""
                    DatiAnagSped.Telefono = ClsB_Base.Conv(Fax, VariantType.String)
                    DatiAnagSped.Fax = ClsB_Base.Conv(Em1, VariantType.String)
                    DatiAnagSped.EMail = ClsB_Base.Conv(Rif, VariantType.String)
                    DatiAnagSped.Web = ""
                    DatiAnagSped.Cell = ""
                    ' The preview runs only while i is 1, so it appears only when the file's first
                    ' line is a header. It is skipped in web projects, where no confirmation is
                    ' asked.
                    If i = 1 Then
                        If Not ClsB_Base.IsWebProject() Then
                            Dim Msg As String = ClsB_Base.Traduci("Verificare che la prima registrazione sia stata riconosciuta correttamente") & vbCrLf
                            Msg = Msg & vbCrLf
                            Msg = Msg & "Numero : " & NumDoc & vbCrLf
                            Msg = Msg & "Data : " & DataDoc & vbCrLf
                            Msg = Msg & "Codice : " & CodCli & vbCrLf
                            Msg = Msg & "Destinazione Merce (Opzionale) : " & RagSoc1 & vbCrLf
                            Msg = Msg & vbTab & Ind1 & vbCrLf
                            Msg = Msg & vbTab & Cap & " " & Loc & " " & Prov & " " & vbCrLf
                            Msg = Msg & "Codice Pagamento : " & TipoPagam & vbCrLf
                            Msg = Msg & "Divisa : " & ClsB_Base.Conv(Divisa, VariantType.String) & vbCrLf
                            Msg = Msg & vbCrLf
                            Msg = Msg & ClsB_Base.Traduci("Si vuole procedere ?") & vbCrLf
                            If ClsB_Base.Wpf_MessageBox(Msg, ClsB_Base.Traduci("Conferma"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.Forms.DialogResult.No Then
                                Exit Function
                            End If
                        End If
                    End If
                    ' The code returned by GetCodiceClienteOrInsertAnag replaces the one read from
                    ' column 6. The destination falls back to it when column 7 is blank, so
                    ' billing and destination match unless the file gives a separate destination.
                    CodCli = GetCodiceClienteOrInsertAnag(CodCli, DatiAnagSped, TipoRiferimentoCliente, Tel, "", "")
                    If ClsB_Base.Conv(CodDestinazione, VariantType.String) = "" Then CodDestinazione = CodCli

                    ' A fresh document is built for every header, and its causale is overwritten
                    ' only when the record type carried one.
                    Dim Ddt As New DDTClienti(0)
                    If CausaleTesta <> "" Then Ddt.Causale = CausaleTesta


                    Ddt.Num_Es.Data = ClsB_Base.Conv(DataDoc, VariantType.Date)
                    ' The year comes from the document date, so a document dated in 2021 gets Anno
                    ' 2021.
                    Ddt.Num_Es.Anno = Ddt.Num_Es.Data.Year
                    ' CInt raises an overflow for a number beyond the Integer range. The Catch
                    ' below then logs the line, and this document is not saved.
                    Ddt.Num_Es.Numero = CInt(NumDoc)
                    Ddt.Num_Es.Serie = ClsB_Base.Conv(SerieDoc, VariantType.String)
                    Ddt.Num_Es.Ext = ClsB_Base.Conv(SezDoc, VariantType.String)


                    Ddt.CliForFat = CodCli
                    Ddt.CliForDest = CodDestinazione

                    ' The customer changes run before the file's own name and address are applied
                    ' below, so non-empty file values replace whatever these calls leave in
                    ' Ddt.DatiAnagSped.
                    Ddt.CambioCliForFat(CodCli)
                    Ddt.CambioCliForDest(CodDestinazione)

                    If RagSoc1 <> "" Then
                        Ddt.DatiAnagSped.RagSoc = ClsB_Base.Conv(Mid(RagSoc1, 1, 30), VariantType.String)
                        Ddt.DatiAnagSped.RagSoc2 = ClsB_Base.Conv(Mid(RagSoc1, 31, 30), VariantType.String)
                    End If
                    ' Postcode, town and province are copied only together with a non-empty
                    ' address. A line with a blank address but a postcode leaves all of them as
                    ' they were.
                    If Ind1 <> "" Then
                        Ddt.DatiAnagSped.Indi = ClsB_Base.Conv(Mid(Ind1, 1, 30), VariantType.String)
                        Ddt.DatiAnagSped.Indi2 = ClsB_Base.Conv(Mid(Ind1, 31, 30), VariantType.String)
                        Ddt.DatiAnagSped.Zip = ClsB_Base.Conv(Cap, VariantType.String)
                        Ddt.DatiAnagSped.Com = ClsB_Base.Conv(Loc, VariantType.String)
                        Ddt.DatiAnagSped.Prov = ClsB_Base.Conv(Prov, VariantType.String)
                    End If

                    ' Delivery and transport start both default to the document date.
                    Ddt.DataCons = ClsB_Base.Conv(DataDoc, VariantType.Date)
                    Ddt.InizioTrasp = ClsB_Base.Conv(DataDoc, VariantType.Date)

                    ' From here on, blank text columns leave the document's existing value
                    ' unchanged instead of clearing it.
                    If ClsB_Base.Conv(TipoPagam, VariantType.String) <> "" Then Ddt.Pagam = ClsB_Base.Conv(TipoPagam, VariantType.String)
                    If ClsB_Base.Conv(Divisa, VariantType.String) <> "" Then Ddt.Valuta = ClsB_Base.Conv(Divisa, VariantType.String)

                    If ClsB_Base.Conv(IBAN, VariantType.String) <> "" Then Ddt.BancaAppoggio.IBAN = ClsB_Base.Conv(IBAN, VariantType.String)
                    If ClsB_Base.Conv(Banca, VariantType.String) <> "" Then Ddt.BancaAppoggio.Banca = ClsB_Base.Conv(Banca, VariantType.String)

                    Ddt.VsRif = RifOrd
                    Ddt.ScontoAgg = ScontoAgg
                    Ddt.Iva.PercIVA = Perc_IVA
                    Ddt.Iva.Esenz = Esenz
                    ' Only a delivery date strictly after 1/1/2020 replaces the default. A date of
                    ' 10/02/2021 is used, while 1/1/2020 itself gives Compare = 0 and keeps the
                    ' document date.
                    If DateTime.Compare(DataConsegna, #1/1/2020#) > 0 Then Ddt.DataCons = ClsB_Base.Conv(DataConsegna, VariantType.Date)
                    If ClsB_Base.Conv(AgenteCod, VariantType.String) <> "" Then Ddt.Agente = ClsB_Base.Conv(AgenteCod, VariantType.String)
                    If ClsB_Base.Conv(SubAgenteCod, VariantType.String) <> "" Then Ddt.SubAgente = ClsB_Base.Conv(SubAgenteCod, VariantType.String)

                    If ClsB_Base.Conv(CodCommessa, VariantType.String) <> "" Then Ddt.Progetto = ClsB_Base.Conv(CodCommessa, VariantType.String)

                    ' Expense columns 31-35 are assigned without the blank check used for the text
                    ' fields above, and column 35 goes to SpBolli.
                    Ddt.SpTrasp = SpeseTrasp
                    Ddt.SpImb = SpeseImb
                    Ddt.SpMontaggio = SpeseMontaggio
                    Ddt.SpIncasso = SpeseIncasso
                    Ddt.SpBolli = SpeseBanca
                    '--------------------------------------------------------------------------
                    Ddt.Note = Note
                    ' Only non-empty jolly values are set, each at the same position k it was read
                    ' from.
                    For k = 1 To 10
                        If ClsB_Base.Conv(Jolly(k), VariantType.String) <> "" Then
                            Ddt.Jolly.SetJolly(k, ClsB_Base.Conv(Jolly(k), VariantType.String))
                        End If
                    Next
                    ' The row list is emptied before collecting, so the saved document holds only
                    ' the D lines that follow this header.
                    Ddt.DDTCliente_Righe.Clear()


                    ' Reads the lines after the header until the next header or the end of the
                    ' file. Lines that are neither T nor D are skipped.
                    While True
                        i = i + 1
                        If i > TotR Then Exit While
                        Riga = Testate(i - 1)
                        TipoRecord = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 1, ";"), VariantType.String)
                        If UCase(Mid(TipoRecord, 1, 1)) = "T" Then ' ----------------------------------------------------------------------------------------- TESTATA
                            i = i - 1
                            Exit While
                        ElseIf UCase(Mid(TipoRecord, 1, 1)) = "D" Then
                            Dim CodRiga As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 2, ";"), VariantType.String)
                            Dim DescrRiga As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 3, ";"), VariantType.String)
                            Dim Variante As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 4, ";"), VariantType.String)
                            Dim Qta As Single = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 5, ";"), VariantType.Single)
                            Dim Prezzo As Double = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 6, ";"), VariantType.Double)
                            Dim Sc1 As Single = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 7, ";"), VariantType.Single)
                            Dim Sc2 As Single = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 8, ";"), VariantType.Single)
                            Dim Sc3 As Single = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 9, ";"), VariantType.Single)
                            Dim Perc_IVA_Riga As Single = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 10, ";"), VariantType.Single)
                            Dim ExtIva As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 11, ";"), VariantType.String)
                            ' An exemption code that Gea.GetEsenz does not find is cleared rather
                            ' than rejected, so the row is still imported without it.
                            If ClsB_Base.Conv(ExtIva, VariantType.String) <> "" Then
                                Dim E As Esenzione = Gea.GetEsenz(ExtIva)
                                If Not E.Exist Then ExtIva = ""
                            End If
                            ' Detail columns 12-15 are not read. Lot, order date, commissions and
                            ' product reference sit at 16-20, and the row jolly values at 21-30.
                            Dim Lotto As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 16, ";"), VariantType.String)
                            Dim DataOrd As Date = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 17, ";"), VariantType.Date)
                            Dim ProvvAg As Single = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 18, ";"), VariantType.Single)
                            Dim ProvvSb As Single = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 19, ";"), VariantType.Single)
                            Dim RifProd As String = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 20, ";"), VariantType.String)
                            Dim Jolly_Riga(10) As String
                            For k = 1 To 10
                                Jolly_Riga(k) = ClsB_Base.Conv(ClsB_Base.CampoMemoRigaColonna(Riga, 1, 20 + k, ";"), VariantType.String)
                            Next

                            If i = 2 Then
                                If Not ClsB_Base.IsWebProject() Then
                                    Dim Msg As String = ClsB_Base.Traduci("Verificare che la prima riga sia stata riconosciuta correttamente") & vbCrLf
                                    Msg = Msg & vbCrLf
                                    Msg = Msg & "Codice : " & CodRiga & vbCrLf
                                    Msg = Msg & "Descrizione : " & DescrRiga & vbCrLf
                                    Msg = Msg & "Variante : " & Variante & vbCrLf
                                    Msg = Msg & "Quantita : " & Qta & " " & vbCrLf
                                    Msg = Msg & "Prezzo : " & Prezzo & vbCrLf
                                    Msg = Msg & "% IVA (0=IVA Ordinaria) : " & ClsB_Base.Conv(Perc_IVA_Riga, VariantType.String) & vbCrLf
                                    Msg = Msg & "Cod.Esenzione : " & ClsB_Base.Conv(ExtIva, VariantType.String) & vbCrLf
                                    Msg = Msg & vbCrLf
                                    Msg = Msg & ClsB_Base.Traduci("Si vuole procedere ?") & vbCrLf
                                    If ClsB_Base.Wpf_MessageBox(Msg, ClsB_Base.Traduci("Conferma"), System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question) = System.Windows.Forms.DialogResult.No Then
                                        Exit Function
                                    End If
                                End If
                            End If
                            Dim DDTCliente_Riga As New DDTCliente_Riga
                            '-------------------------------------------------------------------------------------------------------
                            DDTCliente_Riga.Prodotto.Art = CodRiga
                            DDTCliente_Riga.Prodotto.DescrArt = DescrRiga
                            ' An article code unknown to the warehouse is created with the row
                            ' description and saved before the row uses it. When the code was
                            ' missing, the unit of measure, sales account and jolly read from Art
                            ' below come from that new article.
                            Dim Art As New Maga(CodRiga)
                            If Not Art.Exist Then
                                Art.Descri = DescrRiga
                                Art.Salva()
                            End If
                            DDTCliente_Riga.Prodotto.Qta.Qta = ClsB_Base.Conv(Qta, VariantType.Single)
                            ' The quantity is kept both as a Single and as its text form in
                            ' Qta_TC.
                            DDTCliente_Riga.Prodotto.Qta.Qta_TC = ClsB_Base.Conv(Qta, VariantType.String)
                            DDTCliente_Riga.Prodotto.Qta.UnMis = ClsB_Base.Conv(Art.UnMis1, VariantType.String)
                            DDTCliente_Riga.Prodotto.Pre.Prezzo = ClsB_Base.Conv(Prezzo, VariantType.Double)
                            DDTCliente_Riga.Prodotto.Pre.Sc1 = ClsB_Base.Conv(Sc1, VariantType.Single)
                            DDTCliente_Riga.Prodotto.Pre.Sc2 = ClsB_Base.Conv(Sc2, VariantType.Single)
                            DDTCliente_Riga.Prodotto.Pre.Sc3 = ClsB_Base.Conv(Sc3, VariantType.Single)
                            DDTCliente_Riga.Prodotto.Iva.PercIVA = Perc_IVA_Riga
                            DDTCliente_Riga.Prodotto.Iva.Esenz = ExtIva
                            DDTCliente_Riga.Prodotto.Contropartita = Art.ContrVen
                            DDTCliente_Riga.Prodotto.Jolly = Art.Jolly
                            DDTCliente_Riga.Prodotto.Lotto = Lotto
                            DDTCliente_Riga.Prodotto.Pre.ProvvAg = ProvvAg
                            DDTCliente_Riga.Prodotto.Pre.ProvvSub = ProvvSb
                            DDTCliente_Riga.Prodotto.Note = RifProd

                            ' Row jolly columns 21-30 are applied after the article's jolly is
                            ' assigned. A non-empty column sets position k, and an empty one
                            ' leaves the article's value there.
                            For k = 1 To 10
                                If ClsB_Base.Conv(Jolly_Riga(k), VariantType.String) <> "" Then
                                    DDTCliente_Riga.Prodotto.Jolly.SetJolly(k, ClsB_Base.Conv(Jolly_Riga(k), VariantType.String))
                                End If
                            Next
                            ' CalcolaConai runs only after every product field is filled, and
                            ' before the row is added to the document.
                            CalcolaConai(DDTCliente_Riga.Prodotto)
                            Ddt.DDTCliente_Righe.Add(DDTCliente_Riga)
                            ' NRiga counts rows across all documents. It is raised even when the
                            ' document's later save does not return 0.
                            NRiga = NRiga + 1

                        End If
                    End While
                    ' Salva returning 0 is the only case counted as an import. Any other result
                    ' leaves j unchanged and shows no message.
                    If Ddt.Salva(True, Nothing, Nothing, 0, True) = 0 Then j = j + 1
                    ' The skipped figure is i - j - NRiga. For lines T, D, D, T with the first
                    ' document saved, i is 3, j is 1 and NRiga is 2, which gives 0.
                    ClsB_Base.LabelEstr_SetText(LabelCounter, ClsB_Base.Traduci("Registrazioni importate") & " : " & j & " e " & NRiga & " righe, " & "Saltate : " & i - j - NRiga & " (Tot." & TotR & ")", True)
                End If
            Catch ex As Exception
                ' An exception anywhere in a document abandons it, and the error names line i. The
                ' outer loop then resumes at i + 1, and leftover D lines are passed over until the
                ' next header.
                Dim myErr As ClsB_Base.Errore = New ClsB_Base.Errore
                myErr.ManagedInternalError("", Me.GetType().ToString(), ErrInt.DbInsertFailed, ClsB_Base.Traduci("Operazione fallita") & " Errore sulla riga " & i)
            End Try
        End While

        ' The final label shows only the count of saved documents and replaces the running
        ' figures.
        ClsB_Base.LabelEstr_SetText(LabelCounter, ClsB_Base.Traduci("Registrazioni importate") & " : " & j, True)
        Return j
    End Function

End Class
