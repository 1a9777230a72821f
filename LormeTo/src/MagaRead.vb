' Loads one article row from MA_ANAG, keyed by MA_COD, into public fields of a read-only object.
' It copies only the columns named in a field list, or every column when the list is "*". The
' constructor chooses language-specific description columns and falls back to the base ones when
' those are empty. It also parses two day counts out of the MA_BLOB text and reads the size/colour
' columns only when a global Gea setting is on. The Has* functions then use the loaded state: two
' of them test fields the constructor filled, and two run their own queries with the stored code.
Imports ClsB_Base

Public Class MagaRead
    ''' <summary>
    ''' Set to True as soon as a matching row is read, before any field is copied; a failure later
    ''' in loading can leave it True with some fields still at their defaults.
    ''' </summary>
    Public Exist As Boolean = False
    ''' <summary>
    ''' Kept from CodInput before the query runs; HasDistinta and HasCiclo use it, so on an object
    ''' built with an empty code they query with an empty code.
    ''' </summary>
    Private _Codice As String = ""
    Public Descri As String = ""
    Public DesAgg As String = ""
    Public DesAggInDoc As Boolean = False
    ''' <summary>
    ''' Unlike the other strings this has no initializer, so it stays Nothing rather than "" unless
    ''' MA_UBICAZIONE is loaded.
    ''' </summary>
    Public Ubicazione As String
    Public CodBar As String = ""
    Public NonAttivo As Boolean = False
    Public NoMovMag As Boolean = False
    Public Equipment_CRM As Boolean = False
    Public IVA As Single = 0
    Public Esenz As String = ""
    Public ContrAcq As String = ""
    Public ContrVen As String = ""
    Public TipoArt As String = ""
    Public Famiglia As String = ""
    Public Categ As String = ""
    Public UnMis1 As String = ""
    Public UnMis2 As String = ""
    Public CoeffConv As Single = 0
    ''' <summary>
    ''' Filled from the MA_LOTTOMIN column, so that is the name to put in LISTACAMPI.
    ''' </summary>
    Public QTAMIN_ACQUISTO As Single = 0
    Public QTAMIN_FATTURABILE As Single = 0
    Public PESOUNIT As Single = 0
    Public Tara As Single = 0
    Public GG_SCAD As Integer = 0
    Public GG_PRODUZIONE As Integer = 0
    ''' <summary>
    ''' This and GG_EVASIONE come from lines inside MA_BLOB, not from columns of their own.
    ''' </summary>
    Public GG_APPROVVIGIONAMENTO As Integer = 0
    Public GG_EVASIONE As Integer = 0
    Public TC_Taglie As String = ""
    Public TC_Colori As String = ""
    Public ListinoNonModif As Boolean = False
    Public LISTA_CodiciSostituzione As String = ""
    Public ImportoConaiCobat As Double = 0
    Public TipoImballo As String = ""
    ''' <summary>
    ''' J1 to J10 are set to "" only when a row is found; otherwise they keep their default values.
    ''' </summary>
    Public Jolly As GEA_Jolly

    Public CALCOLAPREZZOV_DAVALORE As Boolean = False

    ''' <summary>
    ''' Oggetto di sola lettura dell'anagrafica articoli
    ''' </summary>
    ''' <param name="CodInput">Codice da caricare</param>
    ''' <param name="LISTACAMPI">Campi da caricare; se non indicati seleziona tutti i campi *</param>
    Public Sub New(Optional ByVal CodInput As String = "", Optional ByVal LISTACAMPI As String = "*", Optional ByVal Lingua As Global.ClsB_Base.Global.GlobalLanguage = 0)
        ' An empty code returns before any query runs, so Exist stays False, every field keeps its
        ' default, and the Close below is skipped.
        If Conv(CodInput, VariantType.String) = "" Then Exit Sub
        Dim SRs As New DBReader
        Try
            _Codice = CodInput

            ' These base column names stay in use for any Lingua value not listed below, including
            ' the default 0.
            Dim NomeCampoDesc As String = "MA_DESCRI"
            Dim NomeCampoDesAgg As String = "MA_DESAGG"
            Try
                Select Case Lingua
                    Case Global.ClsB_Base.Global.GlobalLanguage.English
                        NomeCampoDesc = "MA_DESCRIGB"
                        NomeCampoDesAgg = "MA_DESAGGGB"
                    Case Global.ClsB_Base.Global.GlobalLanguage.French
                        NomeCampoDesc = "MA_DESCRIF"
                        NomeCampoDesAgg = "MA_DESAGGF"
                    Case Global.ClsB_Base.Global.GlobalLanguage.German
                        NomeCampoDesc = "MA_DESCRID"
                        NomeCampoDesAgg = "MA_DESAGGD"
                    Case Global.ClsB_Base.Global.GlobalLanguage.Spain
                        NomeCampoDesc = "MA_DESCRIE"
                        NomeCampoDesAgg = "MA_DESAGGE"
                End Select
            Catch ex As Exception

            End Try

            ' The same LISTACAMPI string sets the SELECT list and drives the InStr tests below, so
            ' a field is copied only when its column name appears in it.
            Dim CmdStr = "SELECT " & LISTACAMPI & " FROM MA_ANAG WHERE MA_COD = " & CSQL(CodInput)
            ' Replaces the empty reader created above; only the first matching row is used.
            SRs = New DBReader(Nothing, Nothing, CmdStr)
            If SRs.Read = True Then
                Exist = True
                ' Column selection is a substring test on LISTACAMPI, not an exact name match. For
                ' example, listing MA_DESCRIGB satisfies MA_DESCRI.
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, NomeCampoDesc) > 0 Then
                    ' If the localized column is empty, the base MA_DESCRI column is read instead.
                    ' Any error from that fallback is ignored and Descri keeps the empty value.
                    ' With the default language both reads use the same column.
                    Descri = Conv(SRs.FieldValue(NomeCampoDesc), VariantType.String)
                    Try
                        If Conv(Descri, VariantType.String) = "" Then Descri = Conv(SRs.FieldValue("MA_DESCRI"), VariantType.String)
                    Catch ex As Exception

                    End Try
                End If
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, NomeCampoDesAgg) > 0 Then
                    ' Same fallback as Descri, but to MA_DESAGG.
                    DesAgg = Conv(SRs.FieldValue(NomeCampoDesAgg), VariantType.String)
                    Try
                        If Conv(DesAgg, VariantType.String) = "" Then DesAgg = Conv(SRs.FieldValue("MA_DESAGG"), VariantType.String)
                    Catch ex As Exception

                    End Try
                End If
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_DESAGGINDOC") > 0 Then DesAggInDoc = Conv(SRs.FieldValue("MA_DESAGGINDOC"), VariantType.Boolean)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_UBICAZIONE") > 0 Then Ubicazione = Conv(SRs.FieldValue("MA_UBICAZIONE"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_CODBAR") > 0 Then CodBar = Conv(SRs.FieldValue("MA_CODBAR"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_NONATTIVO") > 0 Then NonAttivo = Conv(SRs.FieldValue("MA_NONATTIVO"), VariantType.Boolean)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_NOMOVMAG") > 0 Then NoMovMag = Conv(SRs.FieldValue("MA_NOMOVMAG"), VariantType.Boolean)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_EQUIPMENT_CRM") > 0 Then Equipment_CRM = Conv(SRs.FieldValue("MA_EQUIPMENT_CRM"), VariantType.Boolean)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_IVA") > 0 Then IVA = Conv(SRs.FieldValue("MA_IVA"), VariantType.Single)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_ESENZ") > 0 Then Esenz = Conv(SRs.FieldValue("MA_ESENZ"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_CONTRVEN") > 0 Then ContrVen = Conv(SRs.FieldValue("MA_CONTRVEN"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_CONTRACQ") > 0 Then ContrAcq = Conv(SRs.FieldValue("MA_CONTRACQ"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_UNMIS1") > 0 Then UnMis1 = Conv(SRs.FieldValue("MA_UNMIS1"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_UNMIS2") > 0 Then UnMis2 = Conv(SRs.FieldValue("MA_UNMIS2"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_COEFFCONV") > 0 Then CoeffConv = Conv(SRs.FieldValue("MA_COEFFCONV"), VariantType.Single)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_PESOUNIT") > 0 Then PESOUNIT = Conv(SRs.FieldValue("MA_PESOUNIT"), VariantType.Single)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_TARA") > 0 Then Tara = Conv(SRs.FieldValue("MA_TARA"), VariantType.Single)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_LOTTOMIN") > 0 Then QTAMIN_ACQUISTO = Conv(SRs.FieldValue("MA_LOTTOMIN"), VariantType.Single)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_QTAMIN_FATTURABILE") > 0 Then QTAMIN_FATTURABILE = Conv(SRs.FieldValue("MA_QTAMIN_FATTURABILE"), VariantType.Single)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_GD_LISTINOVENDITA_NONMODIF") > 0 Then ListinoNonModif = Conv(SRs.FieldValue("MA_GD_LISTINOVENDITA_NONMODIF"), VariantType.Boolean)
                ' The value is converted to Single and then stored in an Integer field, so it is
                ' narrowed on assignment; GG_PRODUZIONE works the same way.
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_GG_SCAD") > 0 Then GG_SCAD = Conv(SRs.FieldValue("MA_GG_SCAD"), VariantType.Single)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_GG_PRODUZIONE") > 0 Then GG_PRODUZIONE = Conv(SRs.FieldValue("MA_GG_PRODUZIONE"), VariantType.Single)
                ' MA_TIPOIMBALLO is removed before the test because it contains MA_TIPO. For
                ' example, a list of only "MA_TIPOIMBALLO" loads TipoImballo but not TipoArt.
                If LISTACAMPI = "*" Or InStr(Replace(LISTACAMPI, "MA_TIPOIMBALLO", ""), "MA_TIPO") > 0 Then TipoArt = Conv(SRs.FieldValue("MA_TIPO"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_FAMIGLIA") > 0 Then Famiglia = Conv(SRs.FieldValue("MA_FAMIGLIA"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_CATEG") > 0 Then Categ = Conv(SRs.FieldValue("MA_CATEG"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_LISTA_COD_ALT") > 0 Then LISTA_CodiciSostituzione = Conv(SRs.FieldValue("MA_LISTA_COD_ALT"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_BLOB") > 0 Then
                    ' The blob is read as text made of lines, and each of the two values is taken
                    ' from the line that starts with its key.
                    Dim BlobContent As String = Conv(SRs.FieldValue("MA_BLOB"), VariantType.String)
                    GG_APPROVVIGIONAMENTO = Conv(CopiaDaBlobLocale(BlobContent, "GG_Approvvigionamento"), VariantType.Integer)
                    GG_EVASIONE = Conv(CopiaDaBlobLocale(BlobContent, "GG_Evasione"), VariantType.Integer)
                End If
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_IMPCOBAT") > 0 Then ImportoConaiCobat = Conv(SRs.FieldValue("MA_IMPCOBAT"), VariantType.Double)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_TIPOIMBALLO") > 0 Then TipoImballo = Conv(SRs.FieldValue("MA_TIPOIMBALLO"), VariantType.String)

                ' The values are cleared first so that any jolly column not selected ends up as ""
                ' rather than an old value.
                Jolly.J1 = ""
                Jolly.J2 = ""
                Jolly.J3 = ""
                Jolly.J4 = ""
                Jolly.J5 = ""
                Jolly.J6 = ""
                Jolly.J7 = ""
                Jolly.J8 = ""
                Jolly.J9 = ""
                Jolly.J10 = ""
                ' MA_JOLLY10 is removed first because it contains MA_JOLLY1. For example,
                ' "MA_JOLLY10" alone loads J10 but not J1.
                If LISTACAMPI = "*" Or InStr(Replace(LISTACAMPI, "MA_JOLLY10", ""), "MA_JOLLY1") > 0 Then Jolly.J1 = Conv(SRs.FieldValue("MA_JOLLY1"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_JOLLY2") > 0 Then Jolly.J2 = Conv(SRs.FieldValue("MA_JOLLY2"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_JOLLY3") > 0 Then Jolly.J3 = Conv(SRs.FieldValue("MA_JOLLY3"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_JOLLY4") > 0 Then Jolly.J4 = Conv(SRs.FieldValue("MA_JOLLY4"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_JOLLY5") > 0 Then Jolly.J5 = Conv(SRs.FieldValue("MA_JOLLY5"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_JOLLY6") > 0 Then Jolly.J6 = Conv(SRs.FieldValue("MA_JOLLY6"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_JOLLY7") > 0 Then Jolly.J7 = Conv(SRs.FieldValue("MA_JOLLY7"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_JOLLY8") > 0 Then Jolly.J8 = Conv(SRs.FieldValue("MA_JOLLY8"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_JOLLY9") > 0 Then Jolly.J9 = Conv(SRs.FieldValue("MA_JOLLY9"), VariantType.String)
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_JOLLY10") > 0 Then Jolly.J10 = Conv(SRs.FieldValue("MA_JOLLY10"), VariantType.String)

                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_CALCOLAPREZZOV_DAVALORE") > 0 Then CALCOLAPREZZOV_DAVALORE = Conv(SRs.FieldValue("MA_CALCOLAPREZZOV_DAVALORE"), VariantType.Boolean)

                ' When the global setting is off, TC_Taglie and TC_Colori stay "", and
                ' HasTaglieColori then uses its single placeholder entries.
                If Gea.GetGBL_TAGLIECOLORI = True Then
                    If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_TC_TAGLIE") > 0 Then TC_Taglie = Conv(SRs.FieldValue("MA_TC_TAGLIE"), VariantType.String)
                    If LISTACAMPI = "*" Or InStr(LISTACAMPI, "MA_TC_COLORI") > 0 Then TC_Colori = Conv(SRs.FieldValue("MA_TC_COLORI"), VariantType.String)
                End If
            End If
        Catch ex As Exception

        End Try
        ' A reader was created before the Try, so Close has an object even when the query failed.
        SRs.Close()
        SRs = Nothing
    End Sub
    Public Function CopiaDaBlobLocale(ByVal Blob As String, ByVal NomeCampo As String) As String
        Dim LenNC As Integer = Len(NomeCampo)
        Dim Rit As String = ""
        Dim NRighe As Integer = Global.ClsB_Base.Global.NRigheCampoMemo(Blob)
        For n As Integer = 1 To NRighe
            Dim Riga As String = Conv(Global.ClsB_Base.Global.RigaCampoMemo(Blob, n), VariantType.String)
            If Mid(Riga, 1, LenNC) = NomeCampo Then
                Rit = Mid(Riga, LenNC + 2)
                Exit For
            End If
        Next
        Return Rit
    End Function
    ''' <summary>
    ''' An empty list is replaced by a two-slot array with one placeholder in index 1, which gives
    ''' an upper bound of 1. The result is True only when either array's upper bound is above 2, so
    ''' with both lists empty it returns False.
    ''' </summary>
    Public Function HasTaglieColori() As Boolean
        Dim Ta() As String
        If Conv(TC_Taglie, VariantType.String) <> "" Then
            Ta = Gea.GetLista_TaglieColori(TC_Taglie, "T")
        Else
            ReDim Ta(1)
            Ta(1) = "T.UN."
        End If
        Dim Co() As String
        If Conv(TC_Colori, VariantType.String) <> "" Then
            Co = Gea.GetLista_TaglieColori(TC_Colori, "C")
        Else
            ReDim Co(1)
            Co(1) = "C.UN."
        End If
        If UBound(Ta) > 2 Or UBound(Co) > 2 Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' True when the substitute-code text is not empty; the text itself is not parsed.
    ''' </summary>
    Public Function HasCodAlt() As Boolean
        Dim Rit As Boolean = False
        If Conv(LISTA_CodiciSostituzione, VariantType.String) <> "" Then
            Rit = True
        End If
        Return Rit
    End Function
    ''' <summary>
    ''' Runs a new query on MA_DISTINTA for the stored code and returns True if at least one row
    ''' exists. Unlike the constructor it has no Try, so database errors reach the caller.
    ''' </summary>
    Public Function HasDistinta() As Boolean
        Dim Rit As Boolean = False
        Dim mySR As New DBReader
        mySR.Open("", , "SELECT * FROM MA_DISTINTA WHERE MA_COD = " & csql(_Codice))
        If mySR.Read Then
            Rit = True
        End If
        mySR.Close()
        mySR = Nothing
        Return Rit
    End Function
    ''' <summary>
    ''' Same check as HasDistinta, but on MA_DCICLO.
    ''' </summary>
    Public Function HasCiclo() As Boolean
        Dim Rit As Boolean = False
        Dim mySR As New DBReader
        mySR.Open("", , "SELECT * FROM MA_DCICLO WHERE MA_COD = " & csql(_Codice))
        If mySR.Read Then
            Rit = True
        End If
        mySR.Close()
        mySR = Nothing
        Return Rit
    End Function


End Class
