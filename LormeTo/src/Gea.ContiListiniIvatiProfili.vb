' Provides typed read access to global settings (ledger accounts, lock and closing dates,
' e-invoice options, FTP settings, free-field labels), along with helpers for price lists that
' include VAT, for building a price-list key and for per-user profile limits. Every getter passes
' a setting and its own name to ClsB_Base.Global.GetGBL and returns the result in the function's
' declared type. The VAT helpers call IsListinoIvato, which parses the semicolon-separated list
' from GetGBL_LISTINIIVATI. Setup_Variable clears the collection tables and then reads that same
' setting. The profile functions read the user from the web session in web projects and from the
' GEA_CURRENTUSER in scope otherwise, falling back to a permissive or empty result when no user is
' found or on error.
Imports System.Windows

Partial Public Module Gea

#Region "Properties"


    ''' <summary>
    ''' Each getter in this region hands GetGBL the setting together with its identifier through
    ''' NameOf, so the name string always matches the symbol even after a rename. Where GetGBL's
    ''' result differs from the declared return type, it is converted at the Return.
    ''' </summary>
    Public Function GetGBL_CONTOSPESECOMMISSIONIBANCA() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTOSPESECOMMISSIONIBANCA, NameOf(GBL_CONTOSPESECOMMISSIONIBANCA))
    End Function
    Public Function GetGBL_CONTOSPESERIST() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTOSPESERIST, NameOf(GBL_CONTOSPESERIST))
    End Function
    Public Function GetGBL_CONTOCONTRCONAI() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTOCONTRCONAI, NameOf(GBL_CONTOCONTRCONAI))
    End Function
    Public Function GetGBL_CONTOIVAERARIO() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTOIVAERARIO, NameOf(GBL_CONTOIVAERARIO))
    End Function
    Public Function GetGBL_CONTOIVAVEND() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTOIVAVEND, NameOf(GBL_CONTOIVAVEND))
    End Function
    Public Function GetGBL_CONTOIVAACQ() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTOIVAACQ, NameOf(GBL_CONTOIVAACQ))
    End Function
    Public Function GetGBL_CONTOIVA_DIFFLIQ() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTOIVA_DIFFLIQ, NameOf(GBL_CONTOIVA_DIFFLIQ))
    End Function
    Public Function GetGBL_CONTOEFFETTIDAPRES() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTOEFFETTIDAPRES, NameOf(GBL_CONTOEFFETTIDAPRES))
    End Function
    Public Function GetGBL_CONTORITACCVEND() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTORITACCVEND, NameOf(GBL_CONTORITACCVEND))
    End Function
    Public Function GetGBL_CONTORITACCACQ() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTORITACCACQ, NameOf(GBL_CONTORITACCACQ))
    End Function
    Public Function GetGBL_CONTORITCASSAPROF_VEND() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTORITCASSAPROF_VEND, NameOf(GBL_CONTORITCASSAPROF_VEND))
    End Function
    Public Function GetGBL_CONTORITCASSAPROF_ACQ() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTORITCASSAPROF_ACQ, NameOf(GBL_CONTORITCASSAPROF_ACQ))
    End Function
    Public Function GetGBL_CONTOCORRISPETTIVI() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTOCORRISPETTIVI, NameOf(GBL_CONTOCORRISPETTIVI))
    End Function
    Public Function GetGBL_CONTOOMAGGI() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTOOMAGGI, NameOf(GBL_CONTOOMAGGI))
    End Function
    Public Function GetGBL_CONTODIFFCAMBI() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTODIFFCAMBI, NameOf(GBL_CONTODIFFCAMBI))
    End Function
    Public Function GetGBL_CONTOINTERESSIPASSIVI() As String
        Return ClsB_Base.Global.GetGBL(GBL_CONTOINTERESSIPASSIVI, NameOf(GBL_CONTOINTERESSIPASSIVI))
    End Function
    ''' <summary>
    ''' Date-typed getters such as this one depend on the stored value converting to Date when it is
    ''' returned, so a value that cannot be read as a date surfaces here and not inside GetGBL's
    ''' caller.
    ''' </summary>
    Public Function GetGBL_DATABLOCCO_CONTAB() As Date
        Return ClsB_Base.Global.GetGBL(GBL_DATABLOCCO_CONTAB, NameOf(GBL_DATABLOCCO_CONTAB))
    End Function
    Public Function GetGBL_DATACH_CONTAB() As Date
        Return ClsB_Base.Global.GetGBL(GBL_DATACH_CONTAB, NameOf(GBL_DATACH_CONTAB))
    End Function
    Public Function GetGBL_DATACH_MAGAZ() As Date
        Return ClsB_Base.Global.GetGBL(GBL_DATACH_MAGAZ, NameOf(GBL_DATACH_MAGAZ))
    End Function
    ''' <summary>
    ''' The Boolean getters for e-invoice XML options follow the same pattern; their result is
    ''' whatever GetGBL yields, converted to Boolean on return.
    ''' </summary>
    Public Function GetGBL_EFATT_INVIOSDI_XML_WITHOUT_BOM() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_EFATT_INVIOSDI_XML_WITHOUT_BOM, NameOf(GBL_EFATT_INVIOSDI_XML_WITHOUT_BOM))
    End Function
    Public Function GetGBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODFISC_CEDENTEPRESTATORE() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODFISC_CEDENTEPRESTATORE, NameOf(GBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODFISC_CEDENTEPRESTATORE))
    End Function
    Public Function GetGBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODICE_ARTICOLO() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODICE_ARTICOLO, NameOf(GBL_EFATT_INVIOSDI_XML_INSERISCI_SEMPRE_CODICE_ARTICOLO))
    End Function
    Public Function GetGBL_EFATT_INVIOSDI_XML_SENZA_SCONTI() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_EFATT_INVIOSDI_XML_SENZA_SCONTI, NameOf(GBL_EFATT_INVIOSDI_XML_SENZA_SCONTI))
    End Function
    Public Function GetGBL_EFATT_INVIOSDI_XML_RAGGRUPPA_RIGHE_RIFDDT() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_EFATT_INVIOSDI_XML_RAGGRUPPA_RIGHE_RIFDDT, NameOf(GBL_EFATT_INVIOSDI_XML_RAGGRUPPA_RIGHE_RIFDDT))
    End Function
    Public Function GetGBL_EFATT_INVIOSDI_PEC() As String
        Return ClsB_Base.Global.GetGBL(GBL_EFATT_INVIOSDI_PEC, NameOf(GBL_EFATT_INVIOSDI_PEC))
    End Function
    Public Function GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_INVIA_TRAMITE() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_EFATT_INVIOSDI_INTERMEDIARIO_INVIA_TRAMITE, NameOf(GBL_EFATT_INVIOSDI_INTERMEDIARIO_INVIA_TRAMITE))
    End Function
    Public Function GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_CODICE() As String
        Return ClsB_Base.Global.GetGBL(GBL_EFATT_INVIOSDI_INTERMEDIARIO_CODICE, NameOf(GBL_EFATT_INVIOSDI_INTERMEDIARIO_CODICE))
    End Function
    Public Function GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_RAGIONESOCIALE() As String
        Return ClsB_Base.Global.GetGBL(GBL_EFATT_INVIOSDI_INTERMEDIARIO_RAGIONESOCIALE, NameOf(GBL_EFATT_INVIOSDI_INTERMEDIARIO_RAGIONESOCIALE))
    End Function
    Public Function GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_PARTITAIVA() As String
        Return ClsB_Base.Global.GetGBL(GBL_EFATT_INVIOSDI_INTERMEDIARIO_PARTITAIVA, NameOf(GBL_EFATT_INVIOSDI_INTERMEDIARIO_PARTITAIVA))
    End Function
    Public Function GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_TELEFONO() As String
        Return ClsB_Base.Global.GetGBL(GBL_EFATT_INVIOSDI_INTERMEDIARIO_TELEFONO, NameOf(GBL_EFATT_INVIOSDI_INTERMEDIARIO_TELEFONO))
    End Function
    Public Function GetGBL_EFATT_INVIOSDI_INTERMEDIARIO_EMAIL() As String
        Return ClsB_Base.Global.GetGBL(GBL_EFATT_INVIOSDI_INTERMEDIARIO_EMAIL, NameOf(GBL_EFATT_INVIOSDI_INTERMEDIARIO_EMAIL))
    End Function
    Public Function GetGBL_EFATT_INVIOSDI_USER() As String
        Return ClsB_Base.Global.GetGBL(GBL_EFATT_INVIOSDI_USER, NameOf(GBL_EFATT_INVIOSDI_USER))
    End Function
    Public Function GetGBL_EFATT_INVIOSDI_PWD() As String
        Return ClsB_Base.Global.GetGBL(GBL_EFATT_INVIOSDI_PWD, NameOf(GBL_EFATT_INVIOSDI_PWD))
    End Function
    Public Function GetGBL_DATA_PROX_BACKUP() As Date
        Return ClsB_Base.Global.GetGBL(GBL_DATA_PROX_BACKUP, NameOf(GBL_DATA_PROX_BACKUP))
    End Function
    Public Function GetGEA_APPL_FTP_USERNAME() As String
        Return ClsB_Base.Global.GetGBL(GEA_APPL_FTP_USERNAME, NameOf(GEA_APPL_FTP_USERNAME))
    End Function
    Public Function GetGEA_APPL_FTP_PASSWORD() As String
        Return ClsB_Base.Global.GetGBL(GEA_APPL_FTP_PASSWORD, NameOf(GEA_APPL_FTP_PASSWORD))
    End Function
    Public Function GetGEA_APPL_FTP_GED_REMOTEFOLDER() As String
        Return ClsB_Base.Global.GetGBL(GEA_APPL_FTP_GED_REMOTEFOLDER, NameOf(GEA_APPL_FTP_GED_REMOTEFOLDER))
    End Function


    ''' <summary>
    ''' Ind 1 to 9 selects the matching free-field label, and any other value (0, negatives, 10 and
    ''' above) falls to GBL_ANJOLLY10. With AncheToolTip at its default of True, text is appended
    ''' after a line break, so the result is display text and not the raw label. Pass False to get
    ''' only the configured label.
    ''' </summary>
    Public Function GetGBL_ANJOLLY(ByVal Ind As Integer, Optional ByVal AncheToolTip As Boolean = True) As String
        Dim wRet As String = ""
        Select Case Ind
            Case 1
                wRet = ClsB_Base.Global.GetGBL(GBL_ANJOLLY1, NameOf(GBL_ANJOLLY1))
            Case 2
                wRet = ClsB_Base.Global.GetGBL(GBL_ANJOLLY2, NameOf(GBL_ANJOLLY2))
            Case 3
                wRet = ClsB_Base.Global.GetGBL(GBL_ANJOLLY3, NameOf(GBL_ANJOLLY3))
            Case 4
                wRet = ClsB_Base.Global.GetGBL(GBL_ANJOLLY4, NameOf(GBL_ANJOLLY4))
            Case 5
                wRet = ClsB_Base.Global.GetGBL(GBL_ANJOLLY5, NameOf(GBL_ANJOLLY5))
            Case 6
                wRet = ClsB_Base.Global.GetGBL(GBL_ANJOLLY6, NameOf(GBL_ANJOLLY6))
            Case 7
                wRet = ClsB_Base.Global.GetGBL(GBL_ANJOLLY7, NameOf(GBL_ANJOLLY7))
            Case 8
                wRet = ClsB_Base.Global.GetGBL(GBL_ANJOLLY8, NameOf(GBL_ANJOLLY8))
            Case 9
                wRet = ClsB_Base.Global.GetGBL(GBL_ANJOLLY9, NameOf(GBL_ANJOLLY9))
            Case Else
                wRet = ClsB_Base.Global.GetGBL(GBL_ANJOLLY10, NameOf(GBL_ANJOLLY10))
        End Select
        If AncheToolTip Then
            ' UCase leaves an empty string empty, and VB's = treats Nothing as equal to "", so
            ' this branch is taken for an unset or empty label. The result then begins with
            ' vbCrLf. For example, on the web an empty label becomes vbCrLf, then the translated
            ' "Campo Libero", then " (*)".
            If UCase(wRet) = "" Then
                If ClsB_Base.Global.IsWebProject Then
                    wRet &= vbCrLf & ClsB_Base.Global.Traduci("Campo Libero", ClsB_Base.Global.GlobalLanguage.CurrentLanguage, True, True, False) & " (*)"

                Else
                    wRet &= vbCrLf & "Campo liberamente personalizzabile dall'utente il cui significato può essere definito nelle 'Impostazioni'" & vbCrLf & "Il valore potrà essere riportato sulle stampe dei documenti se definito nelle 'Impostazioni di Stampa'"

                End If
            Else
                ' When a label is set, web projects return it unchanged, while the desktop path
                ' appends a fixed Italian note after a line break.
                If ClsB_Base.Global.IsWebProject Then

                Else
                    wRet &= vbCrLf & "Campo definito dall'utente"
                End If
            End If
        End If
        Return wRet

    End Function

    ''' <summary>
    ''' Same selection and tooltip logic as GetGBL_ANJOLLY, applied to the GBL_MAJOLLY1 to
    ''' GBL_MAJOLLY10 settings. Ind outside 1 to 9 reads the tenth setting, and any change to the
    ''' appended texts has to be made in both functions to keep them consistent.
    ''' </summary>
    Public Function GetGBL_MAJOLLY(ByVal Ind As Integer, Optional ByVal AncheToolTip As Boolean = True) As String
        Dim wRet As String = ""
        Select Case Ind
            Case 1
                wRet = ClsB_Base.Global.GetGBL(GBL_MAJOLLY1, NameOf(GBL_MAJOLLY1))
            Case 2
                wRet = ClsB_Base.Global.GetGBL(GBL_MAJOLLY2, NameOf(GBL_MAJOLLY2))
            Case 3
                wRet = ClsB_Base.Global.GetGBL(GBL_MAJOLLY3, NameOf(GBL_MAJOLLY3))
            Case 4
                wRet = ClsB_Base.Global.GetGBL(GBL_MAJOLLY4, NameOf(GBL_MAJOLLY4))
            Case 5
                wRet = ClsB_Base.Global.GetGBL(GBL_MAJOLLY5, NameOf(GBL_MAJOLLY5))
            Case 6
                wRet = ClsB_Base.Global.GetGBL(GBL_MAJOLLY6, NameOf(GBL_MAJOLLY6))
            Case 7
                wRet = ClsB_Base.Global.GetGBL(GBL_MAJOLLY7, NameOf(GBL_MAJOLLY7))
            Case 8
                wRet = ClsB_Base.Global.GetGBL(GBL_MAJOLLY8, NameOf(GBL_MAJOLLY8))
            Case 9
                wRet = ClsB_Base.Global.GetGBL(GBL_MAJOLLY9, NameOf(GBL_MAJOLLY9))
            Case Else
                wRet = ClsB_Base.Global.GetGBL(GBL_MAJOLLY10, NameOf(GBL_MAJOLLY10))
        End Select
        If AncheToolTip Then
            If UCase(wRet) = "" Then
                If ClsB_Base.Global.IsWebProject Then
                    wRet &= vbCrLf & ClsB_Base.Global.Traduci("Campo Libero", ClsB_Base.Global.GlobalLanguage.CurrentLanguage, True, True, False) & " (*)"

                Else
                    wRet &= vbCrLf & "Campo liberamente personalizzabile dall'utente il cui significato può essere definito nelle 'Impostazioni'" & vbCrLf & "Il valore potrà essere riportato sulle stampe dei documenti se definito nelle 'Impostazioni di Stampa'"

                End If
            Else
                If ClsB_Base.Global.IsWebProject Then

                Else
                    wRet &= vbCrLf & "Campo definito dall'utente"
                End If
            End If
        End If
        Return wRet

    End Function

    Public Function GetGBL_LUOGO_CARICO_MERCE() As String
        Return ClsB_Base.Global.GetGBL(GBL_LUOGO_CARICO_MERCE, NameOf(GBL_LUOGO_CARICO_MERCE))
    End Function
    ''' <summary>
    ''' The size limits for the size/colour grid come back as Integer, converted from GetGBL's
    ''' result on return.
    ''' </summary>
    Public Function GetGBL_TAGLIECOLORI_MAXTAGLIE() As Integer
        Return ClsB_Base.Global.GetGBL(GBL_TAGLIECOLORI_MAXTAGLIE, NameOf(GBL_TAGLIECOLORI_MAXTAGLIE))
    End Function
    Public Function GetGBL_TAGLIECOLORI_MAXCOLORI() As Integer
        Return ClsB_Base.Global.GetGBL(GBL_TAGLIECOLORI_MAXCOLORI, NameOf(GBL_TAGLIECOLORI_MAXCOLORI))
    End Function
    Public Function GetGBL_TAGLIECOLORI_STAMPASUORDINI() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_TAGLIECOLORI_STAMPASUORDINI, NameOf(GBL_TAGLIECOLORI_STAMPASUORDINI))
    End Function
    Public Function GetGBL_TAGLIECOLORI_STAMPASUDDT() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_TAGLIECOLORI_STAMPASUDDT, NameOf(GBL_TAGLIECOLORI_STAMPASUDDT))
    End Function
    Public Function GetGBL_TAGLIECOLORI_STAMPASUFATTURE() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_TAGLIECOLORI_STAMPASUFATTURE, NameOf(GBL_TAGLIECOLORI_STAMPASUFATTURE))
    End Function

    Public Function GetGBL_DATAULTACQ() As Date
        Return ClsB_Base.Global.GetGBL(GBL_DATAULTACQ, NameOf(GBL_DATAULTACQ))
    End Function

#End Region


    Public Sub SetBase()
        InizializeConst()
        InizializeConfig()
    End Sub


    Public Sub Setup_Variable()

        ' The collection tables are cleared first, with an empty argument, so the read that
        ' follows starts from empty tables.
        ClsB_Base.Form.Pulisci_Variable_CollectionTable("")

        ' The return value is discarded; only the act of reading the setting matters here, after
        ' the tables were cleared.
        Call GetGBL_LISTINIIVATI()

    End Sub

    ''' <summary>
    ''' True only when GeaPRM reports a trial version and the VENDOR_DATABASEDITEST flag is off;
    ''' every other combination gives False.
    ''' </summary>
    Public Function IsNewUserAlriNo() As Boolean
        If GeaPRM.IsTrialVersion(False) And Not ClsB_Base.Global.VENDOR_DATABASEDITEST Then Return True Else Return False
    End Function

    '--------------------------------------------------------
    Public Function Listino_GetPK(wIsCliente As Boolean, wCliForFat As String, wValuta As String, wCodArt As String, wVar As String) As Listino_Chiave
        ' Builds the lookup key for a price list. Tipo is Vendite for customers and Acquisti for
        ' suppliers, the text fields are normalized through Conv with "" as the fallback, and the
        ' table defaults to LS_PREF. A customer whose Anag has LISTPREF off is switched to their
        ' LISTINO code and the LS_LIST table. Suppliers always keep their own code and LS_PREF.
        ' Any exception yields Nothing, so callers must test for Nothing before use.
        Try

            Dim Listino_Chiavedefault As New Listino_Chiave

            ' GetKeyDefaultValue's result is assigned back, so the New instance exists only to
            ' obtain the default key. The field assignments below then override those defaults.
            Listino_Chiavedefault = Listino_Chiavedefault.GetKeyDefaultValue
            If wIsCliente Then
                Listino_Chiavedefault.Tipo = GEA_TipoListino.Vendite
            Else
                Listino_Chiavedefault.Tipo = GEA_TipoListino.Acquisti
            End If
            Listino_Chiavedefault.CliFor = ClsB_Base.Global.Conv(wCliForFat, VariantType.String, "")
            Listino_Chiavedefault.Valuta = ClsB_Base.Global.Conv(wValuta, VariantType.String, "")
            Listino_Chiavedefault.CodArt = ClsB_Base.Global.Conv(wCodArt, VariantType.String, "")
            Listino_Chiavedefault.Var = ClsB_Base.Global.Conv(wVar, VariantType.String, "")
            Listino_Chiavedefault.ForceTableName = "LS_PREF"

            If wIsCliente Then
                ' GetAnag is consulted only for customers. If the customer has LISTPREF set, the
                ' key keeps the customer code and LS_PREF, exactly as for suppliers.
                Dim Anag As Anag = GetAnag(wCliForFat)
                If Not Anag.LISTPREF Then
                    Listino_Chiavedefault.CliFor = ClsB_Base.Global.Conv(Anag.LISTINO, VariantType.String, "")
                    Listino_Chiavedefault.ForceTableName = "LS_LIST"
                End If
            End If

            Return Listino_Chiavedefault

        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' List number 0 is never VAT-inclusive and returns before any setting is read. The setting
    ''' holds list numbers separated by ';'. For example, with "1;3" the copy with line breaks
    ''' counts 2 entries, the loop converts entry 1 and then entry 2 to Integer, and nlis = 3
    ''' matches on the second pass.
    ''' </summary>
    Public Function IsListinoIvato(ByVal nlis As Integer) As Boolean
        If nlis = 0 Then Return False
        Try
            Dim Str As String = GetGBL_LISTINIIVATI()
            ' Replacing ';' with line breaks only serves to count the entries with
            ' NRigheCampoMemo. The loop then reads each entry by position from the original
            ' semicolon-separated text.
            Str = Str.Replace(";", vbCrLf)
            Dim Max As Integer = ClsB_Base.Global.NRigheCampoMemo(Str)
            For idx As Integer = 1 To Max
                If ClsB_Base.Global.Conv(ClsB_Base.Global.CampoMemoRigaColonna(GetGBL_LISTINIIVATI, 1, idx, ";"), VariantType.Integer, "") = nlis Then Return True
            Next
        Catch ex As Exception
#If DEBUG Then
            ' Debug builds rethrow; release builds swallow the error and the function falls
            ' through to return False.
            Throw ex
#End If
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Wraps the bare price in a GEA_Prezzi with all three discounts zeroed, delegates to the
    ''' GEA_Prezzi overload, and returns only Prezzo. For example, 122 on a VAT-inclusive list at
    ''' 22% becomes 122 / 122 * 100 = 100.
    ''' </summary>
    Public Function ListiniIvati_ScorporaIva(ByVal PreVendita As Double, Optional ByVal CodArt As String = "", Optional ByVal NumLis As Integer = 1, Optional ByVal Iva As Single = -1) As Double
        Dim PreVen As GEA_Prezzi = New GEA_Prezzi
        PreVen.SetDefault()
        PreVen.Prezzo = PreVendita
        PreVen.Sc1 = 0
        PreVen.Sc2 = 0
        PreVen.Sc3 = 0
        PreVen = ListiniIvati_ScorporaIva(PreVen, CodArt, NumLis, Iva)
        Return PreVen.Prezzo
    End Function
    ''' <summary>
    ''' Removes VAT only when NumLis (default 1) is a VAT-inclusive list; otherwise the price comes
    ''' back as passed. The rate is chosen in this order: a negative Iva means the GetGBL_IVAORD
    ''' default, the article's IVA overrides it when above 0, and any non-empty Esenz forces 0. A
    ''' rate of 0 leaves the price unchanged, and so does an error in release builds.
    ''' </summary>
    Public Function ListiniIvati_ScorporaIva(ByVal PreVen As GEA_Prezzi, Optional ByVal CodArt As String = "", Optional ByVal NumLis As Integer = 1, Optional ByVal Iva As Single = -1) As GEA_Prezzi
        Dim PreVen1 As GEA_Prezzi = PreVen
        Try
            Dim isIvato As Boolean = IsListinoIvato(NumLis)
            If isIvato Then
                If Iva < 0 Then Iva = GetGBL_IVAORD()
                If CodArt <> "" Then
                    ' The article is read through GetMagaRead here, while ListiniIvati_AggiungiIva
                    ' constructs a Maga for the same purpose; both apply identical rate rules.
                    Dim wMaga As MagaRead = GetMagaRead(CodArt)
                    If wMaga.IVA > 0 Then Iva = wMaga.IVA
                    If ClsB_Base.Global.Conv(wMaga.Esenz, VariantType.String, "") <> "" Then
                        Iva = 0
                    End If
                End If
                ' Divides by (100 + rate) and multiplies by 100, the exact inverse of the addition
                ' in ListiniIvati_AggiungiIva. Adding and then removing VAT at the same rate
                ' restores the price, apart from floating-point rounding.
                If Iva > 0 Then PreVen1.Prezzo = PreVen1.Prezzo / (100 + Iva) * 100
            End If
        Catch ex As Exception
#If DEBUG Then
            Throw ex
#End If
        End Try
        Return PreVen1
    End Function


    ''' <summary>
    ''' Adds VAT to a price for a VAT-inclusive list, choosing the rate with the same precedence as
    ''' ListiniIvati_ScorporaIva (argument, then GetGBL_IVAORD default, then article IVA, with
    ''' exemption forcing 0). For example, 100 at 22% gives 100 + 100 * 22 / 100 = 122. A list that
    ''' is not VAT-inclusive returns the input untouched.
    ''' </summary>
    Public Function ListiniIvati_AggiungiIva(ByVal PreVen As Double, Optional ByVal CodArt As String = "", Optional ByVal NumLis As Integer = 1, Optional ByVal Iva As Single = -1) As Double
        Dim PreVen1 As Double = PreVen
        Try
            Dim isIvato As Boolean = IsListinoIvato(NumLis)
            If isIvato Then
                If Iva < 0 Then Iva = GetGBL_IVAORD()
                If CodArt <> "" Then
                    ' Constructs a Maga from the article code, with every other constructor
                    ' argument left at an empty or Nothing value; only IVA and Esenz are used.
                    Dim wMaga As New Maga(CodArt, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                    If wMaga.IVA > 0 Then Iva = wMaga.IVA
                    If ClsB_Base.Global.Conv(wMaga.Esenz, VariantType.String, "") <> "" Then
                        Iva = 0
                    End If
                End If
                If Iva > 0 Then PreVen1 += PreVen1 * Iva / 100
            End If
        Catch ex As Exception
#If DEBUG Then
            Throw ex
#End If

        End Try
        Return PreVen1
    End Function

    ''' <summary>
    ''' Returns False only when a user is found whose VisuaPrezzi is off. A missing user, or any
    ''' exception such as having no HttpContext, yields True, so prices stay visible by default.
    ''' </summary>
    Public Function VisualizzaPrezziVendita() As Boolean
        Try
            If ClsB_Base.Global.IsWebProject() Then
                ' In web projects the user comes from the session key "GEA_CURRENTUSER". This
                ' local variable shadows the name used by the desktop branch below.
                Dim GEA_CURRENTUSER As Permessi = System.Web.HttpContext.Current.Session("GEA_CURRENTUSER")
                If Not GEA_CURRENTUSER Is Nothing Then
                    If Not GEA_CURRENTUSER.VisuaPrezzi Then Return False
                End If
                Return True

            Else

                ' The desktop branch reads the GEA_CURRENTUSER in scope outside this function, not
                ' the session.
                If Not GEA_CURRENTUSER Is Nothing Then
                    If Not GEA_CURRENTUSER.VisuaPrezzi Then Return False
                End If
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function
    ''' <summary>
    ''' Same rules as VisualizzaPrezziVendita, applied to VisuaPrezziAcquisto for purchase prices.
    ''' False comes only from a found user whose permission is off.
    ''' </summary>
    Public Function VisualizzaPrezziAcquisto() As Boolean
        Try
            If ClsB_Base.Global.IsWebProject() Then
                Dim GEA_CURRENTUSER As Permessi = System.Web.HttpContext.Current.Session("GEA_CURRENTUSER")
                If Not GEA_CURRENTUSER Is Nothing Then
                    If Not GEA_CURRENTUSER.VisuaPrezziAcquisto Then Return False
                End If
                Return True

            Else

                If Not GEA_CURRENTUSER Is Nothing Then
                    If Not GEA_CURRENTUSER.VisuaPrezziAcquisto Then Return False
                End If
                Return True
            End If
        Catch ex As Exception
            Return True
        End Try
    End Function
    ''' <summary>
    ''' Returns the user's ClienteDiRiferimento, read from the session on the web or from the
    ''' GEA_CURRENTUSER in scope on the desktop. No user and any exception both give "", so callers
    ''' cannot tell them apart from a user whose value is empty.
    ''' </summary>
    Public Function Profili_GestisciSoloClienteDiRiferimento() As String

        Try
            If ClsB_Base.Global.IsWebProject() Then
                Dim GEA_CURRENTUSER As Permessi = System.Web.HttpContext.Current.Session("GEA_CURRENTUSER")
                If Not GEA_CURRENTUSER Is Nothing Then Return GEA_CURRENTUSER.ClienteDiRiferimento
            Else
                If Not GEA_CURRENTUSER Is Nothing Then Return GEA_CURRENTUSER.ClienteDiRiferimento
            End If
        Catch ex As Exception

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Same lookup as Profili_GestisciSoloClienteDiRiferimento, returning MagazzinoDiRiferimento,
    ''' or "" when no user is found or on error.
    ''' </summary>
    Public Function Profili_VisualizzaSoloMagaz() As String

        Try
            If ClsB_Base.Global.IsWebProject() Then
                Dim GEA_CURRENTUSER As Permessi = System.Web.HttpContext.Current.Session("GEA_CURRENTUSER")
                If Not GEA_CURRENTUSER Is Nothing Then Return GEA_CURRENTUSER.MagazzinoDiRiferimento
            Else
                If Not GEA_CURRENTUSER Is Nothing Then Return GEA_CURRENTUSER.MagazzinoDiRiferimento
            End If
        Catch ex As Exception

        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Same lookup again, returning DALRIVIKDiRiferimento, or "" when no user is found or an
    ''' exception is swallowed.
    ''' </summary>
    Public Function Profili_VisualizzaSoloDALRIVIK() As String

        Try
            If ClsB_Base.Global.IsWebProject() Then
                Dim GEA_CURRENTUSER As Permessi = System.Web.HttpContext.Current.Session("GEA_CURRENTUSER")
                If Not GEA_CURRENTUSER Is Nothing Then Return GEA_CURRENTUSER.DALRIVIKDiRiferimento
            Else
                If Not GEA_CURRENTUSER Is Nothing Then Return GEA_CURRENTUSER.DALRIVIKDiRiferimento
            End If
        Catch ex As Exception

        End Try
        Return ""
    End Function


End Module
