' Exposes company-wide settings as typed read accessors on the Gea module. Nearly every accessor
' passes one module-level GBL_ variable, together with that variable's name as a string, to
' ClsB_Base.Global.GetGBL, and returns the result as its declared type (Boolean, String, Single,
' Double or Integer). GetGBL_LISTINIIVATI is the exception that touches the database: while its
' variable holds "?", it first fills it from TA_LISTINI_IVATI as a semicolon-terminated list of
' codes. GBL_TOTALI_AzzeraContatori zeroes the shared GBL_TOTALI_ counters and clears their
' calculated flag. The container accessors read the five GBL_CONTENITORE variables, and
' SSCC_PrefissoAzienda joins two GS1 settings into one string.
Imports ClsB_Base.Global
Imports ClsB_Base.Modulo.EscludiChiave
Imports ClsB_Base.Modulo.ProprietaBeta
Imports ClsB_Base.Modulo.UseColumnList
Imports ClsB_Base.Modulo.DBDataTypeEsteso
Imports System.Dynamic
Imports ClsB_Base
Imports DorroVo

Partial Module Gea

#Region "CAMPI DELL'AZIENDA (Global_GetAzienda)"
    ''' <summary>
    ''' Every accessor in this region has the same shape: the variable is the first argument and its
    ''' own name, as a string, is the second. When a setting is added or renamed, both arguments
    ''' must be kept in step by hand, since nothing ties the string to the variable.
    ''' </summary>
    Public Function GetGBL_CONTABILITA() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_CONTABILITA, "GBL_CONTABILITA")
    End Function
    Public Function GetGBL_PROVVIGIONI() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_PROVVIGIONI, "GBL_PROVVIGIONI")
    End Function
    Public Function GetGBL_PROVVIGIONI_1SCADENZAPERRIGA() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_PROVVIGIONI_1SCADENZAPERRIGA, "GBL_PROVVIGIONI_1SCADENZAPERRIGA")
    End Function
    Public Function GetGBL_PROVVIGIONI_SCAGLIONI() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_PROVVIGIONI_SCAGLIONI, "GBL_PROVVIGIONI_SCAGLIONI")
    End Function
    Public Function GetGBL_PROVVIGIONI_SCADENZEDASTORICO() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_PROVVIGIONI_SCADENZEDASTORICO, "GBL_PROVVIGIONI_SCADENZEDASTORICO")
    End Function
    Public Function GetGBL_PROVVIGIONI_DETRAI_IMPSEGNALATORE() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_PROVVIGIONI_DETRAI_IMPSEGNALATORE, "GBL_PROVVIGIONI_DETRAI_IMPSEGNALATORE")
    End Function
    Public Function GetGBL_NASCONDI_SCONTO_1() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_NASCONDI_SCONTO_1, "GBL_NASCONDI_SCONTO_1")
    End Function
    Public Function GetGBL_NASCONDI_SCONTO_2() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_NASCONDI_SCONTO_2, "GBL_NASCONDI_SCONTO_2")
    End Function
    Public Function GetGBL_NASCONDI_SCONTO_3() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_NASCONDI_SCONTO_3, "GBL_NASCONDI_SCONTO_3")
    End Function
    Public Function GetGBL_PROMOZIONI() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_PROMOZIONI, "GBL_PROMOZIONI")
    End Function
    Public Function GetGBL_GED() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_GED, "GBL_GED")
    End Function
    Public Function GetGBL_GED_PREFPIVA_SUNOMEFILE() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_GED_PREFPIVA_SUNOMEFILE, "GBL_GED_PREFPIVA_SUNOMEFILE")
    End Function
    ''' <summary>
    ''' Each flag accessor reads only its own variable and does not look at related flags. For
    ''' example, GetGBL_VARIANTI does not check GetGBL_DISTINTABASE, so any dependency between flags
    ''' is left to the caller.
    ''' </summary>
    Public Function GetGBL_DISTINTABASE() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_DISTINTABASE, "GBL_DISTINTABASE")
    End Function
    Public Function GetGBL_VARIANTI() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_VARIANTI, "GBL_VARIANTI")
    End Function
    Public Function GetGBL_IMBALLI() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_IMBALLI, "GBL_IMBALLI")
    End Function
    Public Function GetGBL_LOTTI() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_LOTTI, "GBL_LOTTI")
    End Function
    Public Function GetGBL_LOTTI_SempreGBL_MAGAZ() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_LOTTI_SempreGBL_MAGAZ, "GBL_LOTTI_SempreGBL_MAGAZ")
    End Function
    Public Function GetGBL_SOTTOSCORTA() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_SOTTOSCORTA, "GBL_SOTTOSCORTA")
    End Function
    Public Function GetGBL_LISTINI_PRZVENDDALISTCOMUNE() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_LISTINI_PRZVENDDALISTCOMUNE, "GBL_LISTINI_PRZVENDDALISTCOMUNE")
    End Function
    Public Function GetGBL_LISTINI_SCAGLIONI() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_LISTINI_SCAGLIONI, "GBL_LISTINI_SCAGLIONI")
    End Function
    Public Function GetGBL_TAGLIECOLORI() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_TAGLIECOLORI, "GBL_TAGLIECOLORI")
    End Function
    Public Function GetGBL_TAGLIECOLORI_COD1044() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_TAGLIECOLORI_COD1044, "GBL_TAGLIECOLORI_COD1044")
    End Function
    Public Function GetGBL_TAGLIECOLORI_BLOCCAINSERTQTA() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_TAGLIECOLORI_BLOCCAINSERTQTA, "GBL_TAGLIECOLORI_BLOCCAINSERTQTA")
    End Function
    Public Function GetGBL_ASSOCIA_CODICI_CLIFOR() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_ASSOCIA_CODICI_CLIFOR, "GBL_ASSOCIA_CODICI_CLIFOR")
    End Function
    Public Function GetGBL_GESTIONE_IVAXCASSA() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_GESTIONE_IVAXCASSA, "GBL_GESTIONE_IVAXCASSA")
    End Function
    Public Function GetGBL_LIQIVAxDATADOC() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_LIQIVAxDATADOC, "GBL_LIQIVAxDATADOC")
    End Function
    Public Function GetGBL_LIQIVAxDATADOC_DATAUTENTE() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_LIQIVAxDATADOC_DATAUTENTE, "GBL_LIQIVAxDATADOC_DATAUTENTE")
    End Function
    Public Function GetGBL_AGGIORNA_LISTINI() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_AGGIORNA_LISTINI, "GBL_AGGIORNA_LISTINI")
    End Function
    Public Function GetGBL_AGGIORNA_LISTINI_VENDITA_AUTOMATICO() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_AGGIORNA_LISTINI_VENDITA_AUTOMATICO, "GBL_AGGIORNA_LISTINI_VENDITA_AUTOMATICO")
    End Function
    Public Function GetGBL_AGGIORNA_LISTINI_ACQUISTO_AUTOMATICO() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_AGGIORNA_LISTINI_ACQUISTO_AUTOMATICO, "GBL_AGGIORNA_LISTINI_ACQUISTO_AUTOMATICO")
    End Function
    Public Function GetGBL_GRANDE_DISTRIBUZIONE() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_GRANDE_DISTRIBUZIONE, "GBL_GRANDE_DISTRIBUZIONE")
    End Function
    Public Function GetGBL_AUTOFFICINE() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_AUTOFFICINE, "GBL_AUTOFFICINE")
    End Function
    ''' <summary>
    ''' From here the accessors return String rather than Boolean. The value GetGBL hands back is
    ''' converted to String on return, so the warehouse code keeps its textual form.
    ''' </summary>
    Public Function GetGBL_MAGAZ() As String
        Return ClsB_Base.Global.GetGBL(GBL_MAGAZ, "GBL_MAGAZ")
    End Function
    Public Function GetGBL_MAGAZ_SPEDIZIONE() As String
        Return ClsB_Base.Global.GetGBL(GBL_MAGAZ_SPEDIZIONE, "GBL_MAGAZ_SPEDIZIONE")
    End Function
    Public Function GetGBL_LOTTI_PREFISSO() As String
        Return ClsB_Base.Global.GetGBL(GBL_LOTTI_PREFISSO, "GBL_LOTTI_PREFISSO")
    End Function
    Public Function GetGBL_EURO() As String
        Return ClsB_Base.Global.GetGBL(GBL_EURO, "GBL_EURO")
    End Function
    Public Function GetGBL_LISTINIIVATI() As String
        ' "?" marks the list as not yet loaded, and only in that state is the table queried. An
        ' empty string is not "?", so a successful query that finds no rows still stops later
        ' calls from reading the database again.
        If GBL_LISTINIIVATI = "?" Then
            Dim DbReader As ClsB_Base.DBReader = Nothing
            Try
                ' This is cleared before the query. A failed read puts "?" back, so the query is
                ' tried again on later calls.
                GBL_LISTINIIVATI = ""
                ' The WHERE value comes from DBFunct.CSQL applied to True with ConvSQL.Create, so
                ' the query keeps only rows whose TA_LISTINOIVATO matches that converted True
                ' value.
                DbReader = New ClsB_Base.DBReader(Nothing, Nothing, "select TA_LISTINO from TA_LISTINI_IVATI " &
                                                           " WHERE TA_LISTINOIVATO = " & ClsB_Base.DBFunct.CSQL(True, ConvSQL.Create, False), False, Nothing, True)
                Do While DbReader.Read
                    ' Each TA_LISTINO is converted to Integer before it is appended, and every
                    ' code, the last one included, is followed by ";". For rows 1 and 3 the
                    ' variable ends as "1;3;".
                    Dim iTipo As Integer = ClsB_Base.Global.Conv(DbReader.FieldValue("TA_LISTINO"), VariantType.Integer, "")
                    GBL_LISTINIIVATI = GBL_LISTINIIVATI & iTipo & ";"
                Loop
                ' Close is reached here only when the loop finishes. An exception mid-loop is
                ' handled by the Catch, which closes the reader and discards the partial list.
                DbReader.Close()
                ' Setting the reader to Nothing after Close means the Catch cannot close it a
                ' second time if an exception follows this point.
                DbReader = Nothing
            Catch ex As Exception
                GBL_LISTINIIVATI = "?"
                ' The check is needed because the DBReader constructor itself may throw, leaving
                ' DbReader as Nothing.
                If DbReader IsNot Nothing Then DbReader.Close()
            End Try
        End If
        ' The result still goes through GetGBL like every other setting. At this point the
        ' variable holds the loaded list, an empty string, or "?" after a failed read.
        Return ClsB_Base.Global.GetGBL(GBL_LISTINIIVATI, "GBL_LISTINIIVATI")
    End Function


    ''' <summary>
    ''' Restituisce Aliquota I.V.A.Ord. in base all’azienda.
    ''' 1 ITALIA - 2 MALTA - 3 AUSTRIA - 4 RUSSIA -5 INGHILTERRA - 6 GERMANIA - 7 BULGARIA -8 LETTONIA
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetGBL_IVAORD() As Single
        ' Assigning to the function name instead of using Return gives the same result. The value
        ' GetGBL hands back is converted to Single here.
        GetGBL_IVAORD = ClsB_Base.Global.GetGBL(GBL_IVAORD, "GBL_IVAORD")
    End Function

    Public Function GetGBL_IVAAGEV() As Single
        GetGBL_IVAAGEV = ClsB_Base.Global.GetGBL(GBL_IVAAGEV, "GBL_IVAAGEV")
    End Function
    Public Function GetGBL_PERCIVA_SUFATTUREATTIVE() As Single
        Return ClsB_Base.Global.GetGBL(GBL_PERCIVA_SUFATTUREATTIVE, "GBL_PERCIVA_SUFATTUREATTIVE")
    End Function
    ''' <summary>
    ''' Exemption settings return String, while the percentage settings on either side of this one
    ''' return Single.
    ''' </summary>
    Public Function GetGBL_ESENZ_SUFATTUREATTIVE() As String
        Return ClsB_Base.Global.GetGBL(GBL_ESENZ_SUFATTUREATTIVE, "GBL_ESENZ_SUFATTUREATTIVE")
    End Function
    Public Function GetGBL_IVAINDETR_SUFATTUREATTIVE() As Single
        Return ClsB_Base.Global.GetGBL(GBL_IVAINDETR_SUFATTUREATTIVE, "GBL_IVAINDETR_SUFATTUREATTIVE")
    End Function

    ''' <summary>
    ''' Choosing between mathematical and other rounding is left to the caller. This accessor only
    ''' returns the stored flag.
    ''' </summary>
    Public Function GetGBL_IVAVEND_ARROTONDAMENTO_MATEMATICO() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_IVAVEND_ARROTONDAMENTO_MATEMATICO, "GBL_IVAVEND_ARROTONDAMENTO_MATEMATICO")
    End Function
    Public Function GetGBL_DDT_VERIFICA_DATISPED() As Boolean
        Return ClsB_Base.Global.GetGBL(GBL_DDT_VERIFICA_DATISPED, "GBL_DDT_VERIFICA_DATISPED")
    End Function

    Public Function GetGBL_ESENZ_ART8C() As String
        Return ClsB_Base.Global.GetGBL(GBL_ESENZ_ART8C, "GBL_ESENZ_ART8C")
    End Function
    Public Function GetGBL_ESENZ_FORFETTARIO() As String
        Return ClsB_Base.Global.GetGBL(GBL_ESENZ_FORFETTARIO, "GBL_ESENZ_FORFETTARIO")
    End Function
    Public Function GetGBL_ESENZ_FUORICAMPO() As String
        Return ClsB_Base.Global.GetGBL(GBL_ESENZ_FUORICAMPO, "GBL_ESENZ_FUORICAMPO")
    End Function
    Public Function GetGBL_ESENZ_ART15() As String
        Return ClsB_Base.Global.GetGBL(GBL_ESENZ_ART15, "GBL_ESENZ_ART15")
    End Function
    Public Function GetGBL_ESENZ_OMAGGI() As String
        ' Omaggi has no variable of its own: it returns exactly the ART15 setting. Changing
        ' GBL_ESENZ_ART15 therefore changes both accessors at once.
        Return GetGBL_ESENZ_ART15()
    End Function

    ''' <summary>
    ''' The stamp-duty threshold and the stamp cost are both returned as Double. Any comparison of
    ''' an invoice amount with the threshold is done by the caller.
    ''' </summary>
    Public Function GetGBL_IMPOFATT_X_BOLLI() As Double
        Return ClsB_Base.Global.GetGBL(GBL_IMPOFATT_X_BOLLI, "GBL_IMPOFATT_X_BOLLI")
    End Function
    Public Function GetGBL_COSTO_BOLLO() As Double
        Return ClsB_Base.Global.GetGBL(GBL_COSTO_BOLLO, "GBL_COSTO_BOLLO")
    End Function

    ''' <summary>
    ''' The day limits mix types: the three accessors above GetGBL_MAXGG_DATASCAD return Single,
    ''' while that one returns Integer, so a fractional stored value reaches callers only through
    ''' the Single ones.
    ''' </summary>
    Public Function GetGBL_MAXGGMODFATT() As Single
        Return ClsB_Base.Global.GetGBL(GBL_MAXGGMODFATT, "GBL_MAXGGMODFATT")
    End Function
    Public Function GetGBL_MAXGGMODFATTFORN() As Single
        Return ClsB_Base.Global.GetGBL(GBL_MAXGGMODFATTFORN, "GBL_MAXGGMODFATTFORN")
    End Function
    Public Function GetGBL_MAXGG_VALIDITA_COSTOCORRENTE() As Single
        Return ClsB_Base.Global.GetGBL(GBL_MAXGG_VALIDITA_COSTOCORRENTE, "GBL_MAXGG_VALIDITA_COSTOCORRENTE")
    End Function
    Public Function GetGBL_MAXGG_DATASCAD() As Integer
        Return ClsB_Base.Global.GetGBL(GBL_MAXGG_DATASCAD, "GBL_MAXGG_DATASCAD")
    End Function
#End Region

#Region "Settaggi interni"

    ''' <summary>
    ''' Sets every GBL_TOTALI_ counter to 0 and GBL_TOTALI_CALCOLATI to False in a single call. A
    ''' counter added to the module keeps its old value across resets unless it is also zeroed here.
    ''' </summary>
    Public Sub GBL_TOTALI_AzzeraContatori()
        GBL_TOTALI_NUMORD_ULTIMOANNO = 0
        GBL_TOTALI_NUMDDT_ULTIMOANNO = 0
        GBL_TOTALI_NUMFAT_ULTIMOANNO = 0
        GBL_TOTALI_NUMFF_ULTIMOANNO = 0
        GBL_TOTALI_NUMFAT = 0

        ' The calculated flag is reset in the same call as the counters, so after this Sub both
        ' read as a fresh, uncomputed state.
        GBL_TOTALI_CALCOLATI = False

        GBL_TOTALI_NUMANAG = 0
        GBL_TOTALI_NUMMAGA = 0
        GBL_TOTALI_NUMORD = 0
        GBL_TOTALI_NUMDDT = 0
        GBL_TOTALI_FATTURE_PASSIVE = 0
        GBL_TOTALI_NUMMOVMAG = 0
        GBL_TOTALI_ASSISTENZE = 0
        GBL_TOTALI_MESILIQIVA = 0
        GBL_TOTALI_NUMPIANIPROD = 0

        GBL_TOTALI_NUMMAGA_DB = 0

        GBL_TOTALI_SCADENZE_PAGATE = 0

        GBL_TOTALI_NUMMOVCONT = 0

    End Sub

    Public Function GetGBL_CONTENITORE(ByVal Ind As Integer, ByVal CodAnag As String) As String
        ' This default is always overwritten, because Case Else catches every Ind that is not 1 to
        ' 4.
        Dim Ret As String = "Contenitore " & Ind

        ' Ind values 1 to 4 pick their own container. Every other value, including 0, negatives
        ' and anything above 5, reads GBL_CONTENITORE5. For example, Ind = 7 returns the fifth
        ' container's name.
        Select Case Ind
            Case 1
                Ret = ClsB_Base.Global.GetGBL(GBL_CONTENITORE1, "GBL_CONTENITORE1")
            Case 2
                Ret = ClsB_Base.Global.GetGBL(GBL_CONTENITORE2, "GBL_CONTENITORE2")
            Case 3
                Ret = ClsB_Base.Global.GetGBL(GBL_CONTENITORE3, "GBL_CONTENITORE3")
            Case 4
                Ret = ClsB_Base.Global.GetGBL(GBL_CONTENITORE4, "GBL_CONTENITORE4")
            Case Else
                Ret = ClsB_Base.Global.GetGBL(GBL_CONTENITORE5, "GBL_CONTENITORE5")
        End Select
        If GetGBL_IMBALLI() Then
            If ClsB_Base.Global.Conv(CodAnag, VariantType.String, "") <> "" Then
            End If
        End If

        Return Ret
    End Function

    Public Function GetGBL_USA_CONTENITORI() As Boolean
        ' The result is True as soon as any of the five container settings converts to a non-empty
        ' string. All five are still read after a match.
        Dim Ret As Boolean = False
        Try
            If ClsB_Base.Global.Conv(ClsB_Base.Global.GetGBL(GBL_CONTENITORE1, "GBL_CONTENITORE1"), VariantType.String, "") <> "" Then Ret = True
            If ClsB_Base.Global.Conv(ClsB_Base.Global.GetGBL(GBL_CONTENITORE2, "GBL_CONTENITORE2"), VariantType.String, "") <> "" Then Ret = True
            If ClsB_Base.Global.Conv(ClsB_Base.Global.GetGBL(GBL_CONTENITORE3, "GBL_CONTENITORE3"), VariantType.String, "") <> "" Then Ret = True
            If ClsB_Base.Global.Conv(ClsB_Base.Global.GetGBL(GBL_CONTENITORE4, "GBL_CONTENITORE4"), VariantType.String, "") <> "" Then Ret = True
            If ClsB_Base.Global.Conv(ClsB_Base.Global.GetGBL(GBL_CONTENITORE5, "GBL_CONTENITORE5"), VariantType.String, "") <> "" Then Ret = True
        Catch ex As Exception
        End Try
        Return Ret
    End Function

#End Region

#Region "GS1"
    Public Function GetGBL_EAN_CIFRAESTENSIONE() As String
        Return ClsB_Base.Global.GetGBL(GBL_EAN_CIFRAESTENSIONE, "GBL_EAN_CIFRAESTENSIONE")
    End Function
    Public Function GetGBL_EAN_AZIENDA() As String
        Return ClsB_Base.Global.GetGBL(GBL_EAN_AZIENDA, "GBL_EAN_AZIENDA")
    End Function
    ''' <summary>
    ''' Joins the extension digit and the company code with no separator. With "1" and "2345678" the
    ''' prefix is "12345678", so an empty setting simply shortens the result.
    ''' </summary>
    Public Function SSCC_PrefissoAzienda() As String
        Return GetGBL_EAN_CIFRAESTENSIONE() & GetGBL_EAN_AZIENDA()
    End Function
#End Region

#Region "GBL_CODSIA"
    Public Function GetGBL_CODSIA() As String
        Return ClsB_Base.Global.GetGBL(GBL_CODSIA, "GBL_CODSIA")
    End Function
#End Region

#Region "GBL_CUC_CBI"
    Public Function GetGBL_CUC_CBI() As String
        Return ClsB_Base.Global.GetGBL(GBL_CUC_CBI, "GBL_CUC_CBI")
    End Function
#End Region

#Region "GBL_SEPA_IdMittente"
    Public Function GetGBL_SEPA_IdMittente() As String
        ' The name string is spelled GBL_SEPA_IdMittente in mixed case while the variable is upper
        ' case. A text search for this setting must ignore case to find both.
        Return ClsB_Base.Global.GetGBL(GBL_SEPA_IDMITTENTE, "GBL_SEPA_IdMittente")
    End Function
#End Region

#Region "GBL_ABI_MAV"
    Public Function GetGBL_ABI_MAV() As String
        Return ClsB_Base.Global.GetGBL(GBL_ABI_MAV, "GBL_ABI_MAV")
    End Function
#End Region

#Region "GBL_CCPOSTALE"
    Public Function GetGBL_CCPOSTALE() As String
        Return ClsB_Base.Global.GetGBL(GBL_CCPOSTALE, "GBL_CCPOSTALE")
    End Function
#End Region

#Region "RITENUTE ACCONTO"

    ''' <summary>
    ''' aliquota specifica se ha il valore 4 (GBL_RitAcc_Altre percentuali)
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetGBL_RITACC_PERC() As Single
        ' Returned as Single like the other percentage settings. Whether this rate applies, for
        ' example only with the value 4 noted above, is decided by the caller.
        Return ClsB_Base.Global.GetGBL(GBL_RITACC_PERC, "GBL_RITACC_PERC")
    End Function
    ''' <summary>
    ''' Other withholding taxes have their own percentage, read independently of GBL_RITACC_PERC.
    ''' </summary>
    Public Function GetGBL_ALTRERIT_PERC() As Single
        Return ClsB_Base.Global.GetGBL(GBL_ALTRERIT_PERC, "GBL_ALTRERIT_PERC")
    End Function

#End Region

#Region "LISTE"
    ''' <summary>
    ''' This and the list accessors below return the stored string as it is. Splitting it into
    ''' entries is left to the caller.
    ''' </summary>
    Public Function GetGBL_CASSAPROF_DESCRI() As String
        Return ClsB_Base.Global.GetGBL(GBL_CASSAPROF_DESCRI, "GBL_CASSAPROF_DESCRI")
    End Function
    Public Function GetGBL_LISTE_STATOORDINE() As String
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_STATOORDINE, "GBL_LISTE_STATOORDINE")
    End Function
    Public Function GetGBL_LISTE_STATOTRASPORTOMERCE() As String
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_STATOTRASPORTOMERCE, "GBL_LISTE_STATOTRASPORTOMERCE")
    End Function

    ''' <summary>
    ''' Restituisce La lista degli Agenti
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function GetGBL_LISTE_TIPOLOGIAANAG_AGENTE() As String
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_TIPOLOGIAANAG_AGENTE, "GBL_LISTE_TIPOLOGIAANAG_AGENTE")
    End Function

    ''' <summary>
    ''' Restituisce La lista dei  Vettori
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function GetGBL_LISTE_TIPOLOGIAANAG_VETTORE() As String
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_TIPOLOGIAANAG_VETTORE, "GBL_LISTE_TIPOLOGIAANAG_VETTORE")
    End Function

    ''' <summary>
    ''' The general typology list is a separate setting from the agent and carrier lists above, and
    ''' none of the three is derived from another.
    ''' </summary>
    Public Function GetGBL_LISTE_TIPOLOGIAANAG() As String
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_TIPOLOGIAANAG, "GBL_LISTE_TIPOLOGIAANAG")
    End Function

    Public Function GetGBL_LISTE_ZONA() As String
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_ZONA, "GBL_LISTE_ZONA")
    End Function

    'AUTO
    Public Function GetGBL_LISTE_MARCHEAUTO() As String
        ' The vehicle lists are read like all other lists, whatever the value of
        ' GetGBL_AUTOFFICINE. Gating them on that flag is up to the caller.
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_MARCHEAUTO, "GBL_LISTE_MARCHEAUTO")
    End Function
    Public Function GetGBL_LISTE_INTERVENTIAUTOMEZZI() As String
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_INTERVENTIAUTOMEZZI, "GBL_LISTE_INTERVENTIAUTOMEZZI")
    End Function

    'CRM
    Public Function GetGBL_LISTE_CRM_CANALECONTATTO() As String
        ' The CRM lists, like every list in this region, come straight from GetGBL with no caching
        ' or database access of their own, unlike GetGBL_LISTINIIVATI.
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_CRM_CANALECONTATTO, "GBL_LISTE_CRM_CANALECONTATTO")
    End Function
    Public Function GetGBL_LISTE_CRM_TIPORIPARAZIONE() As String
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_CRM_TIPORIPARAZIONE, "GBL_LISTE_CRM_TIPORIPARAZIONE")
    End Function

    'TESSILI
    Public Function GetGBL_LISTE_TC_STAGIONE() As String
        ' The textile lists are read whatever the value of GetGBL_TAGLIECOLORI.
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_TC_STAGIONE, "GBL_LISTE_TC_STAGIONE")
    End Function
    Public Function GetGBL_LISTE_TC_LINEA() As String
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_TC_LINEA, "GBL_LISTE_TC_LINEA")
    End Function

    'contabilita provvisoria
    Public Function GetGBL_LISTE_TIPOLOGIACONTO() As String
        ' The account-type list follows the same variable-plus-name pattern. Its name string must
        ' match GBL_LISTE_TIPOLOGIACONTO exactly as written.
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_TIPOLOGIACONTO, "GBL_LISTE_TIPOLOGIACONTO")
    End Function

    'HRM
    Public Function GetGBL_LISTE_HRM_RUOLO() As String
        ' Each HRM list reads its own variable, and none falls back to another the way
        ' GetGBL_ESENZ_OMAGGI falls back to ART15.
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_HRM_RUOLO, "GBL_LISTE_HRM_RUOLO")
    End Function
    Public Function GetGBL_LISTE_HRM_COMPETENZE() As String
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_HRM_COMPETENZE, "GBL_LISTE_HRM_COMPETENZE")
    End Function
    Public Function GetGBL_LISTE_HRM_DIPLOMA() As String
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_HRM_DIPLOMA, "GBL_LISTE_HRM_DIPLOMA")
    End Function
    Public Function GetGBL_LISTE_HRM_LAUREA() As String
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_HRM_LAUREA, "GBL_LISTE_HRM_LAUREA")
    End Function
    Public Function GetGBL_LISTE_HRM_VALLING() As String
        ' The last HRM list is also read straight through GetGBL. Any new list added after it
        ' needs its own variable and a matching name string.
        Return ClsB_Base.Global.GetGBL(GBL_LISTE_HRM_VALLING, "GBL_LISTE_HRM_VALLING")
    End Function

#End Region


End Module
