' Imports customer and supplier registry records from a semicolon-separated text file, one record
' per line, and returns how many were saved. Each line is cleaned, read by fixed column position,
' and normalized: codes are zero-padded, and missing sector, description and size values are
' derived by Gea helpers. In desktop mode the first record is shown for confirmation. Each record
' then fills a new Anag, has its VAT number checked through a web service, and is saved, while an
' optional label shows progress.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports DorroVo
Imports DorroVo.GestCli
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Forms
Imports LormeTo.Gea


Partial Public Class Anag
    Inherits DBClass


    ''' <summary>
    ''' Returns the number of lines whose Salva call returned 0. A missing file, or a No at the
    ''' first-record confirmation, leaves the function by Exit Function, so it returns the Integer
    ''' default 0 and the label is not updated.
    ''' </summary>
    Public Function ImportaDaCSV(ByVal FileCSV As String, Optional ByVal LabelCounter As Object = Nothing) As Integer

        If Not ClsB_Base.IO.IOExist(FileCSV) Then Exit Function

        Dim NumRecCSV As Integer = 0
        Dim ArrCSV As New ArrayList
        ' Every line is treated as a record, including the first. No header line is skipped, so a
        ' header line would be shown in the confirmation and imported like data.
        ArrCSV = ClsB_Base.IO.IOReadTextFile_ArrayList(FileCSV, False)
        NumRecCSV = ArrCSV.Count

        Dim i As Integer
        Dim ImportatiOK As Integer = 0
        ' The counter is 1-based. It also identifies the first record for the confirmation and
        ' gives the skipped count in the progress text.
        For i = 1 To NumRecCSV

            Dim RigaTXT As String
            RigaTXT = ArrCSV(i - 1)
            ' Double quotes become apostrophes across the whole line before any column is read.
            RigaTXT = SOSTSTRINGA(RigaTXT, """", "'", True)
            '' CONVETIAMO IL PUNTO INTERROGATIVO PER PARTITAIVA E CODFISCALE IN CASO DI 'CODICE ESTERO'
            RigaTXT = SOSTSTRINGA(RigaTXT, "?", "", True)


            ' Columns are addressed by 1-based position with ";" as separator. Column 1 is the
            ' code and column 2 the company name.
            Dim CodCF As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 1, ";"), VariantType.String, "")
            Dim RagSoc As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 2, ";"), VariantType.String, "")

            If Conv(CodCF, VariantType.String, "") <> "" Then
                Try
                    ' A numeric code is left-padded to 5 digits. For example, "0123" gives Long
                    ' 123 and padded "00123"; Mid from position 6-4=2 is "0123", which matches, so
                    ' the code becomes "00123". A code of six or more characters makes the Mid
                    ' start below 1, which raises an error. That error, like any conversion
                    ' failure, is swallowed, and the code is kept as read.
                    Dim CodSettAaddZero As String = ConvNSConZero(Conv(CodCF, VariantType.Long, ""), 5)
                    If Conv(CodCF, VariantType.String, "") = Mid(Conv(CodSettAaddZero, VariantType.String, ""), 6 - Len(CodCF)) Then CodCF = CodSettAaddZero
                Catch ex As Exception
                End Try
            End If

            Dim Indi As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 3, ";"), VariantType.String, "")
            Dim Zip As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 4, ";"), VariantType.String, "")
            ' The postal code is padded to 5 digits when its numeric value survives the padding.
            ' For example, "123" becomes "00123", and "20100" stays "20100".
            Dim ZipAddZero As String = ClsB_Base.Global.ConvNSConZero(Conv(Zip, VariantType.Long, ""), 5)
            If Conv(Zip, VariantType.Long, "") = Conv(ZipAddZero, VariantType.Long, "") Then Zip = ZipAddZero
            Dim Com As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 5, ";"), VariantType.String, "")
            Dim Prov As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 6, ";"), VariantType.String, "")
            Dim PartitaIVA As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 7, ";"), VariantType.String, "")
            ' The VAT number is padded only when it is shorter than 11 characters and numeric.
            If PartitaIVA <> "" Then
                ' Numeric VAT numbers shorter than 11 characters are zero-padded to 11, e.g.
                ' "1234567890" becomes "01234567890". Longer or foreign values are kept as given.
                If Len(PartitaIVA) < 11 AndAlso IsNumeric(PartitaIVA) Then PartitaIVA = ClsB_Base.Global.ConvNSConZero(Conv(PartitaIVA, VariantType.Long, ""), 11)
            End If
            Dim CodFiscale As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 8, ";"), VariantType.String, "")
            Dim Telefono As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 9, ";"), VariantType.String, "")
            Dim Fax As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 10, ";"), VariantType.String, "")
            Dim Mail As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 11, ";"), VariantType.String, "")
            Dim TC As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 12, ";"), VariantType.String, "")
            Dim Vettore As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 13, ";"), VariantType.String, "")
            Dim Pagam As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 14, ";"), VariantType.String, "")
            ' The VAT percentage is read as a Single, not as text.
            Dim PercIva As Single = Conv(CampoMemoRigaColonna(RigaTXT, 1, 15, ";"), VariantType.Single, "")
            Dim Esenzione As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 16, ";"), VariantType.String, "")
            Dim Esenzione_F As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 17, ";"), VariantType.String, "")
            Dim Banca As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 18, ";"), VariantType.String, "")
            Dim Abi As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 19, ";"), VariantType.String, "")
            Dim IBAN As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 20, ";"), VariantType.String, "")
            Dim Naz As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 21, ";"), VariantType.String, "")
            Dim TipoNaz As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 22, ";"), VariantType.String, "")
            Dim Tipologia As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 23, ";"), VariantType.String, "")
            Dim NOTE As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 24, ";"), VariantType.String, "")
            Dim SETTORE As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 25, ";"), VariantType.String, "")
            Dim DESCRIZIONE As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 26, ";"), VariantType.String, "")
            ' When column 25 is empty, the sector is derived from the company name and fiscal
            ' code. The description is filled only if column 26 is also empty, from the Gea value
            ' read straight after that call, so keep the two steps together.
            If SETTORE = "" Then
                SETTORE = Gea.SetSettoreEDescrAttFromRagSoc(RagSoc, CodFiscale, False)
                If Conv(DESCRIZIONE, VariantType.String, "") = "" Then
                    DESCRIZIONE = Gea.SetSettoreEDescrAttFromRagSoc_DescrAtt
                End If
            End If
            ' If neither the file nor Gea supplies a sector, the company-wide default is used.
            If SETTORE = "" Then SETTORE = COMPANY_SETTORE
            Dim DIMENSIONI As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 27, ";"), VariantType.String, "")
            ' The activity size is derived from the name and fiscal code only when column 27 is
            ' empty.
            If DIMENSIONI = "" Then
                DIMENSIONI = Gea.SetDimensioniFromRagSoc(RagSoc, CodFiscale)
            End If
            Dim CODDESTFATTPA As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 28, ";"), VariantType.String, "")
            Dim EMAIL_FATTCLI As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 29, ";"), VariantType.String, "")
            Dim RIFAMMEFATTEL As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 30, ";"), VariantType.String, "")
            Dim REFERENTE As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 31, ";"), VariantType.String, "")
            Dim CELLULARE As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 32, ";"), VariantType.String, "")
            Dim SKYPE As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 33, ";"), VariantType.String, "")
            Dim ZONA As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 34, ";"), VariantType.String, "")
            Dim AGENTE As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 35, ";"), VariantType.String, "")
            Dim SUBAGENTE As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 36, ";"), VariantType.String, "")
            Dim LISTPREF As Boolean = False
            ' Only an exact uppercase "S" sets the preferred-list flag. Any other text, or an
            ' empty field, leaves it False.
            If Conv(CampoMemoRigaColonna(RigaTXT, 1, 37, ";"), VariantType.String, "") = "S" Then
                LISTPREF = True
            End If
            ' Price list, base discount and withholding percentage are converted to Integer, so
            ' any decimals in the file are not kept.
            Dim LISTINO As Integer = Conv(CampoMemoRigaColonna(RigaTXT, 1, 38, ";"), VariantType.Integer, "")
            Dim SCONTOBASE As Integer = Conv(CampoMemoRigaColonna(RigaTXT, 1, 39, ";"), VariantType.Integer, "")
            Dim PERCRITACC As Integer = Conv(CampoMemoRigaColonna(RigaTXT, 1, 40, ";"), VariantType.Integer, "")
            Dim NOTEFATTURAESTERO As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 41, ";"), VariantType.String, "")
            Dim SOTTOMASTRO As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 42, ";"), VariantType.String, "")
            Dim CONTRVEN As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 43, ";"), VariantType.String, "")
            Dim CONTRACQ As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 44, ";"), VariantType.String, "")

            Dim SPLITPAY As Boolean = False
            ' The split-payment flag follows the same exact "S" rule.
            If Conv(CampoMemoRigaColonna(RigaTXT, 1, 45, ";"), VariantType.String, "") = "S" Then SPLITPAY = True

            Dim IndiSL As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 46, ";"), VariantType.String, "")
            Dim ZipSL As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 47, ";"), VariantType.String, "")
            Dim ZipAddZeroSL As String = ClsB_Base.Global.ConvNSConZero(Conv(ZipSL, VariantType.Long, ""), 5)
            ' A numeric SL postal code is zero-padded the same way as the main postal code; an
            ' empty or foreign one stays as read.
            If IsNumeric(ZipSL) AndAlso Conv(ZipSL, VariantType.Long, "") = Conv(ZipAddZeroSL, VariantType.Long, "") Then ZipSL = ZipAddZeroSL
            Dim ComSL As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 48, ";"), VariantType.String, "")
            Dim ProvSL As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 49, ";"), VariantType.String, "")
            Dim NazSL As String = Conv(CampoMemoRigaColonna(RigaTXT, 1, 50, ";"), VariantType.String, "")

            ' The array has indexes 0 to 10. Index 0 is never used, and slots 1 to 10 hold columns
            ' 51 to 60.
            Dim Jolly(10) As String
            Dim j As Integer
            For j = 1 To 10
                Jolly(j) = Conv(CampoMemoRigaColonna(RigaTXT, 1, 50 + j, ";"), VariantType.String, "")
            Next

            ' The confirmation appears only before the first record is saved, and only outside web
            ' projects. No is the default button, and answering No ends the import with nothing
            ' saved.
            If i = 1 Then
                If Not IsWebProject() Then
                    Dim Msg As String = Traduci("Verificare che la prima registrazione sia stata riconosciuta correttamente", GlobalLanguage.UserLanguage, True, True, False) & vbCrLf
                    Msg &= vbCrLf
                    Msg &= "Codice : " & CodCF & vbCrLf
                    Msg &= "Descrizione : " & RagSoc & vbCrLf
                    Msg &= "Indirizzo : " & Indi & vbCrLf
                    Msg &= "Comune : " & Zip & " " & Com & " " & Prov & " " & vbCrLf
                    Msg &= "PartitaIva : " & PartitaIVA & vbCrLf
                    Msg &= "Telefono : " & Conv(Telefono, VariantType.String, "") & vbCrLf

                    Msg &= vbCrLf
                    Msg &= Traduci("Si vuole procedere ?", GlobalLanguage.UserLanguage, True, True, False) & vbCrLf
                    If ClsB_Base.GlobalF35.Wpf_MessageBox(Msg, Traduci("Conferma", GlobalLanguage.UserLanguage, True, True, False), MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxDefaultButton.Button2, False, False) = DialogResult.No Then Exit Function
                End If
            End If

            ' The Anag is built from the normalized code, so the padding above decides which code
            ' the record is saved under.
            Dim A As New Anag(CodCF, True, Nothing, Nothing, Nothing, "", Nothing, Nothing)
            A.Cliente = True
            A.Fornitore = True
            ' The type column sets the roles. "C" gives customer only, "F" supplier only, and "A"
            ' neither. Any other value, including empty, keeps both roles.
            Select Case TC
                Case "C"
                    A.Fornitore = False
                Case "F"
                    A.Cliente = False
                Case "A"
                    A.Cliente = False
                    A.Fornitore = False
            End Select
            ' Long names are split into two 30-character fields, and anything past character 60 is
            ' dropped. For example, a 45-character name gives 30 characters in RagSoc and 15 in
            ' RagSoc2.
            A.DatiAnag.RagSoc = Conv(Mid(RagSoc, 1, 30), VariantType.String, "")
            A.DatiAnag.RagSoc2 = Conv(Mid(RagSoc, 31, 30), VariantType.String, "")
            A.DatiAnag.Indi = Conv(Mid(Indi, 1, 30), VariantType.String, "")
            A.DatiAnag.Indi2 = Conv(Mid(Indi, 31, 30), VariantType.String, "")
            A.DatiAnag.Zip = Conv(Zip, VariantType.String, "")
            A.DatiAnag.Com = Conv(Com, VariantType.String, "")
            A.DatiAnag.Prov = Conv(Prov, VariantType.String, "")
            A.DatiAnag.Naz = Conv(Naz, VariantType.String, "")
            ' A country not starting with "ITAL" (in any case) is marked ExtraCom, or IntraCom
            ' when the nation type starts with "I". An empty country leaves the classification as
            ' the new Anag has it.
            If Conv(Naz, VariantType.String, "") <> "" Then
                If UCase(Mid(Conv(Naz, VariantType.String, ""), 1, 4)) <> "ITAL" Then
                    A.Ites = GEA_AnagraficaITES.ExtraCom
                    If UCase(Mid(Conv(TipoNaz, VariantType.String, ""), 1, 1)) = "I" Then A.Ites = GEA_AnagraficaITES.IntraCom
                End If
            End If
            A.PartitaIva = Conv(PartitaIVA, VariantType.String, "")
            A.CodFiscale = Conv(CodFiscale, VariantType.String, "")
            A.DatiAnag.Telefono = Conv(Telefono, VariantType.String, "")
            A.DatiAnag.Fax = Conv(Fax, VariantType.String, "")
            A.DatiAnag.EMail = Conv(Mail, VariantType.String, "")
            A.Vettore = Conv(Vettore, VariantType.String, "") ' Il campo "Vettore" a questo punto contiene il nome del vettore
            ' A payment code, when present, is used for both the customer and the supplier payment
            ' terms. An empty code leaves both untouched.
            If Conv(Pagam, VariantType.String, "") <> "" Then
                A.Pagam = Conv(Pagam, VariantType.String, "")
                A.Pagam_F = Conv(Pagam, VariantType.String, "")
            End If
            A.PercIva = PercIva
            A.Esenz = Esenzione
            A.Esenz_F = Esenzione_F
            A.BANCAAPP.Banca = Conv(Banca, VariantType.String, "")
            ' The column read as Abi is stored in the bank's BIC field.
            A.BANCAAPP.BIC = Conv(Abi, VariantType.String, "")
            A.BANCAAPP.IBAN = Conv(IBAN, VariantType.String, "")
            A.Tipologia = Conv(Tipologia, VariantType.String, "")
            A.Note = Conv(NOTE, VariantType.String, "")
            A.Settore = Conv(SETTORE, VariantType.String, "")
            A.DescrAtt = Conv(DESCRIZIONE, VariantType.String, "")
            A.DimensioniAtt = Conv(DIMENSIONI, VariantType.String, "")
            A.CodDestinatarioFatturaPA = Conv(CODDESTFATTPA, VariantType.String, "")
            A.EmailFattCli = Conv(EMAIL_FATTCLI, VariantType.String, "")
            A.RifAmmEFatt = RIFAMMEFATTEL
            A.Referente = REFERENTE
            A.Cellulare = CELLULARE
            A.Skype = SKYPE
            A.Zona = ZONA
            A.Agente = AGENTE
            A.SubAgente = SUBAGENTE
            A.LISTPREF = LISTPREF
            A.LISTINO = LISTINO
            A.SCONTOBASE = SCONTOBASE
            A.PERCRITACC = PERCRITACC
            A.NOTEFATTURAESTERO = NOTEFATTURAESTERO
            ' The subledger and the two counter-account fields are set only when the file supplies
            ' a value. Otherwise the Anag keeps what it already holds.
            If Conv(SOTTOMASTRO, VariantType.String, "") <> "" Then
                A.Sottomastro = Conv(SOTTOMASTRO, VariantType.String, "")
            End If
            If Conv(CONTRVEN, VariantType.String, "") <> "" Then
                A.CONTRVEN = Conv(CONTRVEN, VariantType.String, "")
            End If
            If Conv(CONTRACQ, VariantType.String, "") <> "" Then
                A.CONTRACQ = Conv(CONTRACQ, VariantType.String, "")
            End If
            A.SplitPayment = SPLITPAY
            ' The SL address follows the same 30-plus-30 split as the main address.
            A.DatiAnagSL.Indi = Conv(Mid(IndiSL, 1, 30), VariantType.String, "")
            A.DatiAnagSL.Indi2 = Conv(Mid(IndiSL, 31, 30), VariantType.String, "")
            A.DatiAnagSL.Zip = Conv(ZipSL, VariantType.String, "")
            A.DatiAnagSL.Com = Conv(ComSL, VariantType.String, "")
            A.DatiAnagSL.Prov = Conv(ProvSL, VariantType.String, "")
            A.DatiAnagSL.Naz = Conv(NazSL, VariantType.String, "")

            ' Only non-empty extra fields are passed to SetJolly, using the same 1 to 10 slot
            ' number.
            For j = 1 To 10
                If Conv(Jolly(j), VariantType.String, "") <> "" Then
                    A.Jolly.SetJolly(j, Conv(Jolly(j), VariantType.String, ""))
                End If
            Next
            ' A failed VAT check only shows a message naming the company. The record is still
            ' saved.
            If Not GeaPRM.ControllaPIVA_FromWebService_GNW(A) Then Messaggio("Partita IVA non riconosciuta : " & RagSoc, "", True, False, False)

            ' Only a return value of 0 from Salva counts as imported. Any other result is counted
            ' as skipped.
            If (A.Salva(True, Nothing, Nothing, "", True)) = 0 Then
                ImportatiOK = ImportatiOK + 1
            End If
            ' Skipped equals lines processed minus lines imported. For example, after 10 lines
            ' with 8 saves the label shows 8 imported and 2 skipped, with the total line count.
            LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate", GlobalLanguage.UserLanguage, True, True, False) & " : " & ImportatiOK & ", Saltate : " & i - ImportatiOK & " (Tot." & NumRecCSV & ")", True)
        Next
        ' The final label text reports only the imported count.
        LabelEstr_SetText(LabelCounter, Traduci("Registrazioni importate", GlobalLanguage.UserLanguage, True, True, False) & " : " & ImportatiOK, True)
        Return ImportatiOK
    End Function

End Class
