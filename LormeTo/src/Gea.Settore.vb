' Supplies the list of industrial sectors used to fill combo boxes, derives three-character sector
' codes, and picks a sector from a company name. SetComboBox_Settore translates the shared
' GEA_SETTORE_* globals in place on its first call and then fills a combo with them.
' VerificaCodSettore3chr fills a private combo the same way and runs every entry through
' GetCodSettore3chr to test a code prefix. SetSettoreEDescrAttFromRagSoc scans a lazily loaded
' list of semicolon rows for a keyword contained in the name, otherwise keeping a default sector.
' It leaves its result in two module fields as well as returning it.
#Region " Imports "
Imports ClsB_Base
#End Region

Partial Public Module Gea


#Region " Settore"
    'Settore Industriale
    ''' <summary>
    ''' Fills CB with an empty entry followed by every sector, using the same translated text as
    ''' both display and value.
    ''' </summary>
    Public Sub SetComboBox_Settore(ByVal CB As Object)
        ' Each sector global is overwritten with its own translation, so this flag stops a second
        ' pass from translating already translated text. The language is the one current on the
        ' first call, and later calls reuse those texts.
        If SetComboBox_Settore_IsTranslate = False Then
            GEA_SETTORE_ABBIGLIAMENTO = Traduci(GEA_SETTORE_ABBIGLIAMENTO, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_AGENZIE = Traduci(GEA_SETTORE_AGENZIE, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_AGRICOLTURA = Traduci(GEA_SETTORE_AGRICOLTURA, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_ALBERGHIERO = Traduci(GEA_SETTORE_ALBERGHIERO, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_ALIMENTARE = Traduci(GEA_SETTORE_ALIMENTARE, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_ARREDO = Traduci(GEA_SETTORE_ARREDO, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_AUTOMOTIVE = Traduci(GEA_SETTORE_AUTOMOTIVE, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_AUTORIPARAZIONI = Traduci(GEA_SETTORE_AUTORIPARAZIONI, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_CERAMICO = Traduci(GEA_SETTORE_CERAMICO, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_CHIMICA = Traduci(GEA_SETTORE_CHIMICA, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_COMMERCIO = Traduci(GEA_SETTORE_COMMERCIO, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_EDILIZIA = Traduci(GEA_SETTORE_EDILIZIA, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_ELETTRONICA = Traduci(GEA_SETTORE_ELETTRONICA, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_EDITORIA = Traduci(GEA_SETTORE_EDITORIA, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_FARMACI = Traduci(GEA_SETTORE_FARMACI, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_FINANZIARIO = Traduci(GEA_SETTORE_FINANZIARIO, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_FORMAZIONE = Traduci(GEA_SETTORE_FORMAZIONE, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_GRANDEDISTRIBUZIONE = Traduci(GEA_SETTORE_GRANDEDISTRIBUZIONE, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_IMPIANTISTICA = Traduci(GEA_SETTORE_IMPIANTISTICA, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_INFORMATICA = Traduci(GEA_SETTORE_INFORMATICA, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_LOGISTICA = Traduci(GEA_SETTORE_LOGISTICA, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_MECCATRONICA = Traduci(GEA_SETTORE_MECCATRONICA, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_METALMECCANICA = Traduci(GEA_SETTORE_METALMECCANICA, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_NAUTICO = Traduci(GEA_SETTORE_NAUTICO, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_NEGOZIO = Traduci(GEA_SETTORE_NEGOZIO, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_NOLEGGIO = Traduci(GEA_SETTORE_NOLEGGIO, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_PA = Traduci(GEA_SETTORE_PA, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_RISTORANTI = Traduci(GEA_SETTORE_RISTORANTI, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_SANITARIO = Traduci(GEA_SETTORE_SANITARIO, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_SERRAMENTISTICO = Traduci(GEA_SETTORE_SERRAMENTISTICO, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_SERVIZI = Traduci(GEA_SETTORE_SERVIZI, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_STUDI_COMMERCIALISTI = Traduci(GEA_SETTORE_STUDI_COMMERCIALISTI, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_STUDI_LEGALI = Traduci(GEA_SETTORE_STUDI_LEGALI, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_STUDI_NOTARILI = Traduci(GEA_SETTORE_STUDI_NOTARILI, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_STUDI = Traduci(GEA_SETTORE_STUDI, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_STUDI_TECNICI = Traduci(GEA_SETTORE_STUDI_TECNICI, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_TELECOMUNICAZIONI = Traduci(GEA_SETTORE_TELECOMUNICAZIONI, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_TERMOIDRAULICA = Traduci(GEA_SETTORE_TERMOIDRAULICA, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_TESSILE = Traduci(GEA_SETTORE_TESSILE, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_TURISMO = Traduci(GEA_SETTORE_TURISMO, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_TRASPORTI = Traduci(GEA_SETTORE_TRASPORTI, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_ZOOTECNIA = Traduci(GEA_SETTORE_ZOOTECNIA, GlobalLanguage.Corrente, True, True, False)
            GEA_SETTORE_ALTRO = Traduci(GEA_SETTORE_ALTRO, GlobalLanguage.Corrente, True, True, False)

            SetComboBox_Settore_IsTranslate = True
        End If

        ' The leading empty entry gives the combo a blank choice. Every sector uses the same
        ' translated string for display and value, so a selected value is the translated sector
        ' text, which is what GetCodSettore3chr matches against.
        SetComboBox_AddValue(CB, "", "")
        SetComboBox_AddValue(CB, GEA_SETTORE_ABBIGLIAMENTO, GEA_SETTORE_ABBIGLIAMENTO)
        SetComboBox_AddValue(CB, GEA_SETTORE_AGENZIE, GEA_SETTORE_AGENZIE)
        SetComboBox_AddValue(CB, GEA_SETTORE_AGRICOLTURA, GEA_SETTORE_AGRICOLTURA)
        SetComboBox_AddValue(CB, GEA_SETTORE_ALBERGHIERO, GEA_SETTORE_ALBERGHIERO)
        SetComboBox_AddValue(CB, GEA_SETTORE_ALIMENTARE, GEA_SETTORE_ALIMENTARE)
        SetComboBox_AddValue(CB, GEA_SETTORE_ARREDO, GEA_SETTORE_ARREDO)
        SetComboBox_AddValue(CB, GEA_SETTORE_AUTOMOTIVE, GEA_SETTORE_AUTOMOTIVE)
        SetComboBox_AddValue(CB, GEA_SETTORE_AUTORIPARAZIONI, GEA_SETTORE_AUTORIPARAZIONI)
        SetComboBox_AddValue(CB, GEA_SETTORE_CERAMICO, GEA_SETTORE_CERAMICO)
        SetComboBox_AddValue(CB, GEA_SETTORE_CHIMICA, GEA_SETTORE_CHIMICA)
        SetComboBox_AddValue(CB, GEA_SETTORE_COMMERCIO, GEA_SETTORE_COMMERCIO)
        SetComboBox_AddValue(CB, GEA_SETTORE_EDILIZIA, GEA_SETTORE_EDILIZIA)
        SetComboBox_AddValue(CB, GEA_SETTORE_ELETTRONICA, GEA_SETTORE_ELETTRONICA)
        SetComboBox_AddValue(CB, GEA_SETTORE_EDITORIA, GEA_SETTORE_EDITORIA)
        SetComboBox_AddValue(CB, GEA_SETTORE_FARMACI, GEA_SETTORE_FARMACI)
        SetComboBox_AddValue(CB, GEA_SETTORE_FINANZIARIO, GEA_SETTORE_FINANZIARIO)
        SetComboBox_AddValue(CB, GEA_SETTORE_FORMAZIONE, GEA_SETTORE_FORMAZIONE)
        SetComboBox_AddValue(CB, GEA_SETTORE_GRANDEDISTRIBUZIONE, GEA_SETTORE_GRANDEDISTRIBUZIONE)
        SetComboBox_AddValue(CB, GEA_SETTORE_IMPIANTISTICA, GEA_SETTORE_IMPIANTISTICA)
        SetComboBox_AddValue(CB, GEA_SETTORE_INFORMATICA, GEA_SETTORE_INFORMATICA)
        SetComboBox_AddValue(CB, GEA_SETTORE_LOGISTICA, GEA_SETTORE_LOGISTICA)
        SetComboBox_AddValue(CB, GEA_SETTORE_MECCATRONICA, GEA_SETTORE_MECCATRONICA)
        SetComboBox_AddValue(CB, GEA_SETTORE_METALMECCANICA, GEA_SETTORE_METALMECCANICA)
        SetComboBox_AddValue(CB, GEA_SETTORE_NAUTICO, GEA_SETTORE_NAUTICO)
        SetComboBox_AddValue(CB, GEA_SETTORE_NEGOZIO, GEA_SETTORE_NEGOZIO)
        SetComboBox_AddValue(CB, GEA_SETTORE_NOLEGGIO, GEA_SETTORE_NOLEGGIO)
        SetComboBox_AddValue(CB, GEA_SETTORE_PA, GEA_SETTORE_PA)
        SetComboBox_AddValue(CB, GEA_SETTORE_RISTORANTI, GEA_SETTORE_RISTORANTI)
        SetComboBox_AddValue(CB, GEA_SETTORE_SANITARIO, GEA_SETTORE_SANITARIO)
        SetComboBox_AddValue(CB, GEA_SETTORE_SERRAMENTISTICO, GEA_SETTORE_SERRAMENTISTICO)
        SetComboBox_AddValue(CB, GEA_SETTORE_SERVIZI, GEA_SETTORE_SERVIZI)
        SetComboBox_AddValue(CB, GEA_SETTORE_STUDI_COMMERCIALISTI, GEA_SETTORE_STUDI_COMMERCIALISTI)
        SetComboBox_AddValue(CB, GEA_SETTORE_STUDI_LEGALI, GEA_SETTORE_STUDI_LEGALI)
        SetComboBox_AddValue(CB, GEA_SETTORE_STUDI_NOTARILI, GEA_SETTORE_STUDI_NOTARILI)
        SetComboBox_AddValue(CB, GEA_SETTORE_STUDI, GEA_SETTORE_STUDI)
        SetComboBox_AddValue(CB, GEA_SETTORE_STUDI_TECNICI, GEA_SETTORE_STUDI_TECNICI)
        SetComboBox_AddValue(CB, GEA_SETTORE_TELECOMUNICAZIONI, GEA_SETTORE_TELECOMUNICAZIONI)
        SetComboBox_AddValue(CB, GEA_SETTORE_TERMOIDRAULICA, GEA_SETTORE_TERMOIDRAULICA)
        SetComboBox_AddValue(CB, GEA_SETTORE_TESSILE, GEA_SETTORE_TESSILE)
        SetComboBox_AddValue(CB, GEA_SETTORE_TURISMO, GEA_SETTORE_TURISMO)
        SetComboBox_AddValue(CB, GEA_SETTORE_TRASPORTI, GEA_SETTORE_TRASPORTI)
        SetComboBox_AddValue(CB, GEA_SETTORE_ZOOTECNIA, GEA_SETTORE_ZOOTECNIA)
        SetComboBox_AddValue(CB, GEA_SETTORE_ALTRO, GEA_SETTORE_ALTRO)
    End Sub
    ''' <summary>
    ''' Maps a sector text to a three-character code. Text that matches none of the listed sectors
    ''' still yields a code built from its own prefix, so any input gets a code.
    ''' </summary>
    Public Function GetCodSettore3chr(ByVal Settore As String) As String
        Dim mRet As String

        ' The default is the text fitted to a fixed length of three and uppercased. For example,
        ' "Logistica" gives "LOG".
        mRet = UCase(ConvSSFixedLength(Conv(Settore, VariantType.String, ""), 3, False))
        Dim x1 As String = Settore
        ' The Select compares the Settore argument as passed, not the uppercased prefix, against
        ' the translated sector globals. Only the sectors listed below replace the prefix with a
        ' fixed code; any other text keeps the default.
        Select Case x1
            Case GEA_SETTORE_AUTOMOTIVE
                mRet = "ATM"

            Case GEA_SETTORE_AUTORIPARAZIONI
                mRet = "ATR"

            Case GEA_SETTORE_EDITORIA
                mRet = "EDT"

            Case GEA_SETTORE_SERRAMENTISTICO
                mRet = "SRM"

            Case GEA_SETTORE_STUDI_COMMERCIALISTI
                mRet = "STC"

            Case GEA_SETTORE_STUDI_LEGALI
                mRet = "STL"

            Case GEA_SETTORE_STUDI_NOTARILI
                mRet = "STN"

            Case GEA_SETTORE_STUDI_TECNICI
                mRet = "STT"

            Case GEA_SETTORE_TELECOMUNICAZIONI
                mRet = "TLC"
        End Select

        GetCodSettore3chr = mRet
    End Function

    ''' <summary>
    ''' Returns True when the first three characters of DescSettore, uppercased, equal the code of
    ''' some entry that SetComboBox_Settore adds, the blank entry included. The combo serves only as
    ''' a container for that list and is built and filled anew on every call.
    ''' </summary>
    Public Function VerificaCodSettore3chr(ByVal DescSettore As String) As Boolean
        Dim mLI As Web.UI.WebControls.ListItem
        Dim wCB As New Windows.Controls.ComboBox

        Call SetComboBox_Settore(wCB)
        For Each mLI In wCB.Items
            ' Each item's text is uppercased before it is coded, so the Select Case in
            ' GetCodSettore3chr receives the uppercased text rather than the sector string as
            ' stored.
            Dim mSett3char As String = UCase(mLI.Text)
            mSett3char = GetCodSettore3chr(mSett3char)
            If Mid(UCase(DescSettore), 1, 3) = mSett3char Then
                ' The first entry whose code matches ends the scan.
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Picks a sector and an activity description for the company name wRagSoc. FornDiServizi_F
    ''' chooses the fallback sector: GEA_SETTORE_SERVIZI when True, COMPANY_SETTORE when False.
    ''' </summary>
    Public Function SetSettoreEDescrAttFromRagSoc(ByVal wRagSoc As String, ByVal wCodFis As String, ByVal FornDiServizi_F As Boolean) As String
        Dim mSett As String
        Dim mDescrAtt As String
        Dim mRiga As String


        mSett = GEA_SETTORE_SERVIZI
        mDescrAtt = ""
        If FornDiServizi_F = False Then
            mSett = COMPANY_SETTORE
        End If

        mRiga = ""
        ' The keyword list is loaded only when it is empty. If a load leaves it empty, the load is
        ' attempted again on the next call.
        If SetSettoreFromRagSoc_eP.Count = 0 Then
            SetSettoreFromRagSoc_Carica_eP()
        End If
        For Each mRiga In SetSettoreFromRagSoc_eP
            Dim mTmpSetto As String
            Dim mTmpDescr As String
            Dim mTmpTarga As String

            ' Each row is read as three ';'-separated columns of its first line: sector,
            ' description and keyword.
            mTmpSetto = Conv(CampoMemoRigaColonna(mRiga, 1, 1, ";"), VariantType.String, "")
            mTmpDescr = Conv(CampoMemoRigaColonna(mRiga, 1, 2, ";"), VariantType.String, "")
            mTmpTarga = CampoMemoRigaColonna(mRiga, 1, 3, ";")
            ' Rows without a keyword are skipped. InStr with an empty search string returns 1, so
            ' such a row would otherwise match every name.
            If mTmpTarga = "" Then
                Dim xXxx As String = "errore sul caricamento della lista"
                Continue For
            End If

            ' A row with no description uses its keyword as the description.
            If mTmpDescr = "" Then
                mTmpDescr = mTmpTarga
            End If

            ' The name is uppercased before the search, while the keyword is used as stored. The
            ' first matching row wins, so list order decides priority. Example: the row "S1;;PIZZ"
            ' and the name "Pizzeria Nord" give "PIZZERIA NORD", which contains "PIZZ", so the
            ' sector is S1 and the description is PIZZ.
            If InStr(UCase(wRagSoc), mTmpTarga) > 0 Then
                mSett = mTmpSetto
                mDescrAtt = mTmpDescr

                Exit For
            End If
        Next

        ' Both results are also kept in module fields, so a caller can read the description after
        ' the call. With no match, the description stays empty and the sector is the fallback
        ' chosen above.
        SetSettoreEDescrAttFromRagSoc_Sett = mSett
        SetSettoreEDescrAttFromRagSoc_DescrAtt = mDescrAtt
        Return mSett
    End Function
#End Region

End Module
