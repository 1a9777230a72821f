' Defines three record classes on the DBClass base, each mapping one database table to public
' fields. The first is a generic code–description table whose columns, lengths and labels are
' chosen from the table name; the second is a CEE chart of accounts; the third is a VAT exemption
' table. Each constructor applies base defaults, sets window settings when Gea.GBL_TABE00_GESTWND
' is on, assigns Table and the key, and calls ReadTable only for a non-empty code.
' TrattaListaChiavi and TrattaListaCampi pass each key and field to TrattaCampi with its column,
' default, length and label, so this setup must be final before ReadTable, Salva or Elimina run.
' Esenzione also keeps a shared list on Gea in step with successful saves and deletes.
Imports ClsB_Base

''' <summary>
''' Classe di gestione generica Tabella Codice-Descrizione
''' </summary>
Public Class TabellaCD
    Inherits DBClass

    ''' <summary>
    ''' Default key length and column for generic tables. The constructor's Select may change them
    ''' per table, and TrattaListaChiavi reads them, so they must be final before ReadTable.
    ''' </summary>
    Public LungCodice As Integer = 5
    Private CampoCodice As String = "TA_COD"
    Public LabelCodice As String = "Codice"

    ''' <summary>
    ''' TrattaListaCampi treats 0 as the flag to drop the description field entirely, as set for
    ''' TA_LINEA below.
    ''' </summary>
    Public LungDescrizione As Integer = 30
    Private CampoDescrizione As String = "TA_DESCRI"
    Public LabelDescrizione As String = "Descrizione"

    ''' <summary>
    ''' Key value, set from CodInput in the constructor and replaced by a non-empty CodInput passed
    ''' to Salva or Elimina.
    ''' </summary>
    Private _Codice As String
    Public Descri As String

    ''' <summary>
    ''' NOMETABELLA selects both the physical table and the column layout; CodInput, when non-empty,
    ''' triggers an immediate read.
    ''' </summary>
    Public Sub New(ByVal NOMETABELLA As String, Optional ByVal CodInput As String = "")

        ' Base defaults come first so the window and table settings below override them rather
        ' than being reset by them.
        MyBase.SetPropertiesDefault()
        '
        If Gea.GBL_TABE00_GESTWND Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08CD_WPF" 'In WPF
            WindowGestione_SoloCampiInGriglia = {"TA_COD", "TA_DESCRI"}
            WindowGestione_OrderByGriglia = "TA_COD"
            ' The grid columns and ordering above assume the TA_COD/TA_DESCRI layout; the Select
            ' below replaces them for tables with other column names.
            WindowGestione_NomeTabella = NOMETABELLA
        End If
        '
        Table = NOMETABELLA
        '
        Select Case NOMETABELLA
            ' Per-table overrides. A table not listed keeps TA_COD/TA_DESCRI with lengths 5 and
            ' 30; for example, "MA_VARIANTI" gives key MA_COD with length 4 and description
            ' MA_DESCRI with length 30.
            Case "MA_VARIANTI"
                WindowGestione_NomeLabel = "Varianti/Fasi di Lavorazione"
                CampoCodice = "MA_COD"
                CampoDescrizione = "MA_DESCRI"
                LungCodice = 4
                WindowGestione_SoloCampiInGriglia = {"MA_COD", "MA_DESCRI"}
                WindowGestione_OrderByGriglia = "MA_COD"
            Case "CA_ANAG"
                WindowGestione_NomeLabel = "Collaboratori"
                CampoCodice = "AN_COD"
                CampoDescrizione = "AN_COGNOME"
                LungCodice = 4
                WindowGestione_SoloCampiInGriglia = {"AN_COD", "AN_COGNOME"}
                WindowGestione_OrderByGriglia = "AN_COD"

            Case "TA_CRM_TIPOCONTATTO"
                WindowGestione_NomeLabel = "Canale Contatto"

            Case "TA_CRM_TIPOASSISTENZA"
                WindowGestione_NomeLabel = "Tipo/Canale Assistenza (CRM)"

            Case "TA_CRM_TIPODIFETTO"
                WindowGestione_NomeLabel = "Difetto di Produzione"
                LungCodice = 2

            Case "TA_CRM_TIPOLAVORAZIONI"
                WindowGestione_NomeLabel = "Tipo Riparazioni (CRM)"

            Case "TA_GD_BILANCE"
                WindowGestione_NomeLabel = "Bilance"
                LungCodice = 3

            Case "TA_GD_DIPARTIMENTO"
                WindowGestione_NomeLabel = "Dipartimento"

            Case "TA_GD_SUBDIPARTIMENTO"
                WindowGestione_NomeLabel = "SubDipartimento"

            Case "TA_GD_GRMERCEOLOGICO"
                WindowGestione_NomeLabel = "Gruppo Merceologico"

            Case "TA_REPARTO"
                WindowGestione_NomeLabel = "Reparto"
                LungCodice = 3

            Case "TA_ASSENZE"
                WindowGestione_NomeLabel = "Assenze"
                LungCodice = 4

            Case "TA_QUAL"
                WindowGestione_NomeLabel = "Qualifica"
                LungCodice = 4
            '------------------------------------------------------------------------------------
            Case "TA_CAUSALE_MODULO"
                ' Clearing the DLL name for the three module tables overrides the value set above
                ' when the window flag is on.
                WindowGestione_DLL = ""
                WindowGestione_NomeLabel = "Moduli Alternativi DDT"
                LungCodice = 2
                LungDescrizione = 20
                LabelCodice = "Codice Tipo DDT"
                ' The description slot maps to TA_MODULO with length 20, so for these tables
                ' Descri carries the TA_MODULO value.
                CampoDescrizione = "TA_MODULO"
                LabelDescrizione = "Modulo"
                WindowGestione_SoloCampiInGriglia = {"TA_COD", "TA_MODULO"}

            Case "TA_TIPOFATTURA_MODULO"
                WindowGestione_DLL = ""
                WindowGestione_NomeLabel = "Moduli Alternativi Fatture"
                LungCodice = 2
                LungDescrizione = 20
                LabelCodice = "Codice Tipo Fattura"
                CampoDescrizione = "TA_MODULO"
                LabelDescrizione = "Modulo"
                WindowGestione_SoloCampiInGriglia = {"TA_COD", "TA_MODULO"}

            Case "TA_TIPOORDINE_MODULO"
                WindowGestione_DLL = ""
                WindowGestione_NomeLabel = "Moduli Alternativi Ordini"
                LungCodice = 2
                LungDescrizione = 20
                LabelCodice = "Codice Tipo Ordine"
                CampoDescrizione = "TA_MODULO"
                LabelDescrizione = "Modulo"
                WindowGestione_SoloCampiInGriglia = {"TA_COD", "TA_MODULO"}

        End Select
        '
        Dim bOnlyCodice As Boolean = False
        '
        Select Case NOMETABELLA
            ' TA_LINEA has a single column: the key is read from TA_DESCRI with length 20, and
            ' there is no separate description.
            Case "TA_LINEA"
                bOnlyCodice = True
                LungCodice = 20
                CampoCodice = "TA_DESCRI"
                LabelCodice = "Linea"
        End Select
        '
        If bOnlyCodice Then
            LungDescrizione = 0 'Se = 0 allora non visualizza la LabelDescrizione
            WindowGestione_SoloCampiInGriglia = {CampoCodice}
            WindowGestione_OrderByGriglia = CampoCodice
        End If
        '
        _Codice = CodInput
        '
        DescrizioneOggettoDBClass = "Codice " & _Codice
        ' ReadTable comes last because the key column and lengths it reaches through
        ' TrattaListaChiavi are only fixed at this point. An empty code leaves every field at its
        ' default.
        If _Codice <> "" Then
            ReadTable()
        End If
    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        ' Uses the per-table column, length and label chosen in the constructor, with an empty
        ' string as the default value.
        TrattaCampi(TIPO, ListPrimaryKeys, CampoCodice, _Codice, "", LungCodice, LabelCodice)
        WindowGestione_PKey = _Codice
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        '
        If LungDescrizione <> 0 Then
            TrattaCampi(TIPO, ListFields, CampoDescrizione, Descri, "", LungDescrizione, LabelDescrizione)
        End If
        '
    End Sub


    Public Function Elimina(ByVal CodInput As String, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
        '1) Inizializzazioni Funzione
        Elimina_Start(LabelValidate)
        ' Must be assigned before Elimina_Stop, because TrattaListaChiavi passes _Codice as the
        ' key value.
        _Codice = CodInput

        If DeleteDetails Then
        End If

        'Chiamata alla Delete Base della Classe Dbclass per l'eliminazione fisica del Record
        Elimina = Elimina_Stop(DBCLASS_ULTERR)

    End Function

    Public Function Salva(Optional ByVal NoVerify As Boolean = True, _
                          Optional ByVal DBM As DBMaster = Nothing, _
                          Optional ByVal LabelValidate As Object = Nothing, _
                          Optional ByVal CodInput As String = "") As Integer
        '
        If CodInput <> "" Then _Codice = CodInput
        '
        Salva_Start(NoVerify, DBM, LabelValidate)
        'Chiamata alla Save Base della Classe Dbclass per il Salvataggio del Record Master
        Salva = Salva_Stop(DBCLASS_ULTERR)
        '
    End Function

    Protected Overrides Function Salva_ValidaClasse() As Integer
        'IMPOSTAZIONE ValidateOnError = true PER ABILITARE I CONTROLLI SPECIFICI SULLA CLASSE.
        'LA FUNZIONE Salva_Start() DI BASE RESETTA IL FLAG NE CORSO DELLA CHIAMATA.
        ValidateOnError = False
        ' The function has no explicit Return on this path, so VB yields 0, the Integer default.
        ValidateError = ""
        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If
    End Function

End Class


''' <summary>
''' Record class for PC_PIANOCEE, keyed by PC_CODCEE with length 10, holding a description, a mastro
''' flag and two note columns.
''' </summary>
Public Class PianoCEE
    Inherits DBClass

    Private _Codice As String
    Public Descri As String
    ''' <summary>
    ''' TrattaListaCampi gives this flag a default of True, unlike the Boolean fields of Esenzione.
    ''' </summary>
    Public IsMastro As Boolean
    ''' <summary>
    ''' Bound to column PC_NOTE, while Note below is bound to PC_NOTE_LIBERE.
    ''' </summary>
    Public TassionomiaXBRL As String
    Public Note As String

    Public Sub New(Optional ByVal CodInput As String = "")
        MyBase.SetPropertiesDefault()
        '
        If Gea.GBL_TABE00_GESTWND Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08PCCEE_WPF"
            WindowGestione_SoloCampiInGriglia = {"PC_CODCEE", "PC_DESCR", "PC_ISMASTRO"}
            WindowGestione_OrderByGriglia = "PC_CODCEE"
        End If
        '
        Table = "PC_PIANOCEE"
        ' Same pattern as TabellaCD: the key is set first, and the record is read only when a code
        ' was given.
        _Codice = CodInput
        '
        DescrizioneOggettoDBClass = "Conto CEE Codice " & _Codice
        If _Codice <> "" Then
            ReadTable()
        End If

    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListPrimaryKeys, "PC_CODCEE", _Codice, "", 10, _
                    "Codice" & vbCrLf & _
                    "Il codice identifica in modo univoco una registrazione" & vbCrLf & _
                    "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")
        WindowGestione_PKey = _Codice
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        '
        TrattaCampi(TIPO, ListFields, "PC_DESCR", Descri, "", 60, _
            "Descrizione" & vbCrLf & _
            "La descrizione indicata può comparire sulla stampa dei documenti")

        TrattaCampi(TIPO, ListFields, "PC_ISMASTRO", IsMastro, True, 32000, _
                    "Mastro" & vbCrLf & _
                    "Indica se si tratta di un conto Mastro" & vbCrLf)

        ' The value of TassionomiaXBRL travels through column PC_NOTE in both directions of
        ' TrattaCampi.
        TrattaCampi(TIPO, ListFields, "PC_NOTE", TassionomiaXBRL, "", 32000, _
                    "Tassionomia XBRL" & vbCrLf & _
                    "Note Interne per l'utilizzo del conto" & vbCrLf)

        TrattaCampi(TIPO, ListFields, "PC_NOTE_LIBERE", Note, "", 32000, _
                    "Note" & vbCrLf & _
                    "Note Interne per l'utilizzo del conto" & vbCrLf)

    End Sub

    Public Function Elimina(ByVal CodInput As String, _
                            Optional ByVal DeleteDetails As Boolean = True, _
                            Optional ByVal LabelValidate As Object = Nothing, _
                            Optional ByVal NoVerify As Boolean = True) As Integer
        '1) Inizializzazioni Funzione
        Elimina_Start(LabelValidate)

        'NB: OGNI TIPO CLASSE (DA CLASSI PADRE a CLASSI FIGLIO) HA IL PROPRIO RECORD KEY PER CUI PER OGNI FIGLIO BISOGNA ELIMINARE I RECORD DETTAGLIO PER IL RISPETTIVO KEY
        _Codice = CodInput

        If DeleteDetails Then
        End If

        'Chiamata alla Delete Base della Classe Dbclass per l'eliminazione fisica del Record
        Elimina = Elimina_Stop(DBCLASS_ULTERR)

    End Function

    Public Function Salva(Optional ByVal NoVerify As Boolean = True, _
                          Optional ByVal DBM As DBMaster = Nothing, _
                          Optional ByVal LabelValidate As Object = Nothing, _
                          Optional ByVal CodInput As String = "") As Integer
        '
        If CodInput <> "" Then _Codice = CodInput
        '
        Salva_Start(NoVerify, DBM, LabelValidate)

        'Chiamata alla Save Base della Classe Dbclass per il Salvataggio del Record Master
        Salva = Salva_Stop(DBCLASS_ULTERR)

    End Function

    Protected Overrides Function Salva_ValidaClasse() As Integer
        'IMPOSTAZIONE ValidateOnError = true PER ABILITARE I CONTROLLI SPECIFICI SULLA CLASSE.
        'LA FUNZIONE Salva_Start() DI BASE RESETTA IL FLAG NE CORSO DELLA CHIAMATA.
        ValidateOnError = False
        ValidateError = ""
        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If
    End Function

    ''' <summary>
    ''' Returns ErrInt.DbCommandFailed when no key is set, for example when Salva() is called on an
    ''' instance built without a code and given no CodInput. Otherwise it returns 0, the Integer
    ''' default.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        'Codice Obbligatorio
        If _Codice = "" Then
            Return ErrInt.DbCommandFailed
        End If
    End Function

End Class


''' <summary>
''' Record class for TA_ESENZ, keyed by TA_COD with length 4, holding VAT flags, a percentage, an
''' e-invoice nature code and a stamp-duty flag.
''' </summary>
Public Class Esenzione
    Inherits DBClass

    Private _Codice As String
    Public Descrizione As String
    Public NonImpon As Boolean
    Public Esente As Boolean
    Public PercIVA As Single
    Public EscludiDaIVP As Boolean
    Public EsenteDaBollo As Boolean
    ''' <summary>
    ''' Field initializer; it stays in effect when no code is given and nothing is read.
    ''' </summary>
    Public FPA_Natura As String = "N4"
    Public EXT_CODE As String = ""

    Public Sub New(Optional ByVal CodInput As String = "")
        MyBase.SetPropertiesDefault()
        '
        If Gea.GBL_TABE00_GESTWND Then
            WindowGestione_DLL = "RentaRen.dll"
            WindowGestione_Nome = "TABE08ES_WPF" 'In WPF
            WindowGestione_SoloCampiInGriglia = {"TA_COD", "TA_DESCRI", "TA_PERCIVA", "TA_ESCLUDI_DA_ELENCO_FATTURE_3000E", "TA_FPA_NATURA"}
            WindowGestione_OrderByGriglia = "TA_COD"
        End If
        '
        Table = "TA_ESENZ"
        _Codice = CodInput
        '
        DescrizioneOggettoDBClass = "Esenzione e Raggr.IVA Codice " & _Codice
        If _Codice <> "" Then
            ReadTable()
        End If
        '
        'Filtro Caratteristiche Specifiche per alcune tipologie di Esenzioni o codici IVA
        Select Case _Codice
            ' Applied after ReadTable, so for these codes the flag is forced True whatever the
            ' stored column held. For example, code "08" gives NonImpon True and "10" gives Esente
            ' True; other codes keep their stored values.
            Case "09", "08", "8C"
                NonImpon = True
            Case "10", "11"
                Esente = True
        End Select

        ' Only an empty nature is filled in: code "15" gets N1 and every other code N4. A
        ' non-empty stored value is kept unchanged.
        If Conv(FPA_Natura, VariantType.String, "") = "" Then
            FPA_Natura = "N4" 'N4=ESCLUSA, N1=ESENTE, N7=Soggetti a IVA in altro Stato UE 
            ' CodInput equals _Codice at this point, since _Codice was assigned from it above.
            If CodInput = "15" Then
                FPA_Natura = "N1"
            End If
        End If

    End Sub

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListPrimaryKeys, "TA_COD", _Codice, "", 4, _
                    "Codice" & vbCrLf & _
                    "Il codice identifica in modo univoco una registrazione" & vbCrLf & _
                    "E' obbligatorio e non sono ammesse più registrazioni con lo stesso codice")
        WindowGestione_PKey = _Codice
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        '
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Descrizione, "", 30, _
            "Descrizione" & vbCrLf & _
            "La descrizione indicata può comparire sulla stampa dei documenti")

        TrattaCampi(TIPO, ListFields, "TA_ESENTE", Esente, False, 10, _
            "Esente" & vbCrLf & _
            "Indica che il codice indica una tipologia di Esenzione per cui l'IVA non viene applicata")

        TrattaCampi(TIPO, ListFields, "TA_NONIMPON", NonImpon, False, 10, _
            "Non Impon." & vbCrLf & _
            "Indica che il codice rappresenta una tipologia per cui è privista la non applicabilità dell'IVA")

        ' PercIVA is a Single with default 0 and length 7.
        TrattaCampi(TIPO, ListFields, "TA_PERCIVA", PercIVA, 0, 7, _
            "% IVA per Raggruppamento" & vbCrLf & _
            "Indica la percentuale di IVA applicata" & vbCrLf & _
            "Normalmente le aliquote IVA possono non essere riportate nella tabella delle Esenzioni e dei Raggruppamenti IVA" & vbCrLf & _
            "Tuttavia per le casistiche che prevedono un totale separato sui registri IVA (come i Beni strumentali)" & vbCrLf & _
            "è bene definire un apposito codice")

        ' EscludiDaIVP is bound to TA_ESCLUDI_DA_ELENCO_FATTURE_3000E, a column that also appears
        ' in the window grid.
        TrattaCampi(TIPO, ListFields, "TA_ESCLUDI_DA_ELENCO_FATTURE_3000E", EscludiDaIVP, False, 10, _
            "Escludi da Liquidazione IVA" & vbCrLf & _
            "Non deve essere comunicato sulle liquidazioni IVA trimestrale")

        Const STRNATURA As String = "Identifica la natura dell'esenzione nella fattura elettronica" & vbCrLf & _
                                            "I valori dei codici sono definiti dal Sistema Di Interscambio" & vbCrLf & _
                                            "Per maggiori informazioni si consulti" & vbCrLf & _
                                            "http://fatturapa.gov.it/export/fatturazione/it/index.htm"

        ' The default N4 matches the field initializer, so an unread record and a defaulted column
        ' give the same nature.
        TrattaCampi(TIPO, ListFields, "TA_FPA_NATURA", FPA_Natura, "N4", 5, _
                    "Natura su Efattura" & vbCrLf & _
                    STRNATURA)

        TrattaCampi(TIPO, ListFields, "TA_ESENTEBOLLO", EsenteDaBollo, False, 10, _
            "Esente da Applicazione Bollo")

    End Sub

    Public Function Elimina(ByVal CodInput As String, _
                            Optional ByVal DeleteDetails As Boolean = True, _
                            Optional ByVal LabelValidate As Object = Nothing, _
                            Optional ByVal NoVerify As Boolean = True) As Integer
        '1) Inizializzazioni Funzione
        Elimina_Start(LabelValidate)

        'NB: OGNI TIPO CLASSE (DA CLASSI PADRE a CLASSI FIGLIO) HA IL PROPRIO RECORD KEY PER CUI PER OGNI FIGLIO BISOGNA ELIMINARE I RECORD DETTAGLIO PER IL RISPETTIVO KEY
        _Codice = CodInput

        If DeleteDetails Then
        End If

        'Chiamata alla Delete Base della Classe Dbclass per l'eliminazione fisica del Record
        Elimina = Elimina_Stop(DBCLASS_ULTERR)

        'CHIAMATA FUNZIONE AGGIORNAMENTO LISTA CLASSI
        If Elimina = 0 Then AggiornaGetClsList(False)

    End Function

    Public Function Salva(Optional ByVal NoVerify As Boolean = True, _
                          Optional ByVal DBM As DBMaster = Nothing, _
                          Optional ByVal LabelValidate As Object = Nothing, _
                          Optional ByVal CodInput As String = "") As Integer
        '
        If CodInput <> "" Then _Codice = CodInput
        '
        Salva_Start(NoVerify, DBM, LabelValidate)

        'Chiamata alla Save Base della Classe Dbclass per il Salvataggio del Record Master
        Salva = Salva_Stop(DBCLASS_ULTERR)

        'CHIAMATA FUNZIONE AGGIORNAMENTO LISTA CLASSI
        If Salva = 0 Then AggiornaGetClsList(True)

    End Function

    ''' <summary>
    ''' Keeps Gea.GetEsenz_List in step with the table. It builds a key from _Codice with
    ''' GetKeyForClsList and removes any entry under that key; when bIns is True, it then adds Me
    ''' under the same key. Removing first avoids the error a keyed collection raises on a duplicate
    ''' key. Nothing changes when DBCLASS_ULTERR is non-zero. Any exception is caught and discarded,
    ''' so Salva and Elimina still return their own result.
    ''' </summary>
    Private Sub AggiornaGetClsList(ByVal bIns As Boolean)
        Try
            Dim KeyClsList As String = GetKeyForClsList(_Codice)
            If DBCLASS_ULTERR = 0 Then
                If Gea.GetEsenz_List.Contains(KeyClsList) Then Gea.GetEsenz_List.Remove(KeyClsList)
                If bIns Then Gea.GetEsenz_List.Add(Me, KeyClsList)
            End If
        Catch ex As Exception
            Dim aa As String = ""
        End Try
    End Sub

    Protected Overrides Function Salva_ValidaClasse() As Integer
        'IMPOSTAZIONE ValidateOnError = true PER ABILITARE I CONTROLLI SPECIFICI SULLA CLASSE.
        'LA FUNZIONE Salva_Start() DI BASE RESETTA IL FLAG NE CORSO DELLA CHIAMATA.
        ValidateOnError = False
        ' The function has no explicit Return on this path, so VB yields 0, the Integer default.
        ValidateError = ""
        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If
    End Function

    ''' <summary>
    ''' Returns ErrInt.DbCommandFailed when no key is set, for example on Salva() with neither a
    ''' constructor code nor a CodInput. Otherwise it returns 0.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        'Codice Obbligatorio
        If _Codice = "" Then
            Return ErrInt.DbCommandFailed
        End If
    End Function

End Class
