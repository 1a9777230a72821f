' Loads, saves, deletes and prints one repair-work record from table CRM_LAVORAZIONI, identified
' by a customer code plus an intake date-time. The constructor applies defaults and then reads the
' record for the given key. The two Tratta methods pair every key and data column with a public
' field, a default value and a caption, while ComponiFromJoin supplies the FROM clause that joins
' the description tables those pairings name. Before a save, Salva_SettaProprietaClasse stamps
' user, evaso flag and modification time, and the print override lays out a delivery form.
Imports ClsB_Base.Utility
Imports ClsB_Base.Status
Imports ClsB_Base.DBClass.TipoTrattaCampi
Imports ClsB_Base.Global
Imports ClsB_Base
Imports LormeTo
Imports LormeTo.Gea
Imports System.Windows.Forms

Public Class CRM_Lavorazioni

    Inherits ClsB_Base.DBClass

    ''' <summary>
    ''' Composite key (CliFor, DataOraIn); it is read only from outside and replaced only by
    ''' LeggiCRM_Contatto and Elimina, and TrattaListaChiavi reads its members directly.
    ''' </summary>
    Private _Chiave As CRM_Lavorazioni_Chiave

    ''' <summary>
    ''' Customer name, filled through the AN_ANAG join rather than stored in CRM_LAVORAZIONI.
    ''' </summary>
    Private CliFor_Desc As String

    Public Evaso As Boolean
    Public Stato As String
    Public DataOraFin As Date

    Public TipoAss As String
    Public TipoAss_Desc As String
    Public Dipendente As String
    Public NomeContatto As String
    Public Art As String
    Public ArtDesc As String
    Public Matricola As String
    Public Note_Pre As String
    Public Note_Post As String
    Public Ricontattare As Boolean
    Public CentroRip As String
    Public CentroRip_Desc As String
    Public DataRipIn As Date
    Public DataRipFin As Date
    Public RifIDOrd As Long
    Public RifIDFat As Long
    Public Utente As String


    ''' <summary>
    ''' Order matters: the transaction is shared with the parent object first, then Table and
    ''' defaults are set, and only then is the record read for Key.
    ''' </summary>
    Public Sub New(ByVal Key As CRM_Lavorazioni_Chiave, Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing)
        If Not ClsFather Is Nothing Then Me.SetTransactionObject(ClsFather)
        Table = "CRM_LAVORAZIONI"
        DescrizioneOggettoDBClass = "Riparazione"

        SetPropertiesDefault()
        LeggiCRM_Contatto(Key)
    End Sub

    Public ReadOnly Property Chiave() As CRM_Lavorazioni_Chiave
        Get
            Chiave = (_Chiave)
        End Get
    End Property

    ''' <summary>
    ''' Each call pairs a column with a field and a default; TIPO is passed through unchanged, so
    ''' this same ordered list serves every operation the base class asks for.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, ListPrimaryKeys, "CRM_CODCLI", _Chiave.CliFor, _Chiave.CliFor, 5, "Cod.Cliente" & vbCrLf & _
                    "Azienda cliente che ha richiesto la lavorazione", "", "", False, False, "")
        ' AN_RAGSOC is tagged with linked table AN_ANAG, one of the joins built in
        ' ComponiFromJoin, so it supplies the customer description beside the key.
        TrattaCampi(TIPO, ListPrimaryKeys, "AN_RAGSOC", CliFor_Desc, "", 30, "Cliente", "AN_ANAG", "", True, False, "")
        TrattaCampi(TIPO, ListPrimaryKeys, "CRM_DATAORA_IN", _Chiave.DataOraIn, _Chiave.DataOraIn, 20, "Data Ritiro" & vbCrLf & _
                    "Data e Ora del ritiro", "", "", False, False, "")
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        ' Dates use #1/1/1901# as their default, so a delivery not yet made carries that date
        ' rather than an empty value.
        TrattaCampi(TIPO, ListFields, "CRM_DATAORA_FIN", DataOraFin, #1/1/1901#, 20, "Data Riconsegna" & vbCrLf & _
                    "Data e Ora in cui è stato riconsegnato il prodotto", "", "", False, False, "")
        ' A new record starts in the in-progress order state; Salva_SettaProprietaClasse compares
        ' this field with the evaso state.
        TrattaCampi(TIPO, ListFields, "CRM_STATO", Stato, GBL_STATOORDINE_INLAVORAZIONE, 20, "Stato" & vbCrLf & _
                    "Stato di avanzamento della lavorazione", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "CRM_EVASO", Evaso, False, 10, "Evaso", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "CRM_TIPORIPARAZIONE", TipoAss, "", 5, "Tipo Riparazione" & vbCrLf & _
                    "Tipologia della lavorazione richiesta", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", TipoAss_Desc, "", 30, "Descr.Tipo Riparazione", _
                    "TA_CRM_TIPOLAVORAZIONI", "", True, False, "")
        TrattaCampi(TIPO, ListFields, "CRM_DIPENDENTE", Dipendente, "", 20, "Addetto Lavorazione" & vbCrLf & _
                    "Addetto che ha eseguito la lavorazione", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "CRM_NOMECONTATTO", NomeContatto, "", 30, "Nome/Tel.Riferimento" & vbCrLf & _
                    "Nome e telefono della persona di riferimento", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "CRM_CODART", Art, "", 18, "Cod.Articolo" & vbCrLf & _
                    "Prodotto per cui è stata richiesta assistenza", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "MA_DESCRI", ArtDesc, "", 30, "Articolo", "MA_ANAG", "", True, False, "")
        TrattaCampi(TIPO, ListFields, "CRM_MATRICOLA", Matricola, "", 30, "Matricola" & vbCrLf & _
                    "Matricola/e del prodotto per cui è stata richiesta assistenza", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "CRM_NOTE_PRE", Note_Pre, "", 32000, "Richiesta Cliente" & vbCrLf & _
                    "Note preliminari emerse all'inizio della lavorazione", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "CRM_NOTE_POST", Note_Post, "", 32000, "Soluzione" & vbCrLf & _
                    "Disposizioni finali o altre note con cui si è terminato la lavorazione", "", "", False, False, "")
        ' Unlike the other flags, this one defaults to True, so a new record starts marked as to
        ' be contacted again.
        TrattaCampi(TIPO, ListFields, "CRM_RICONTATTARE", Ricontattare, True, 10, "Da Contattare" & vbCrLf & _
                    "Il cliente ha chiesto di essere ricontattato", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "CRM_CENTRORIP", CentroRip, "", 5, "Cod.Centro Riparazioni" & vbCrLf & _
                    "Centro Riparazioni Esterno a cui è stata affidata la lavorazione", "", "", False, False, "")
        ' Same column name as the customer description, but tagged AN_ANAG_CR, the aliased second
        ' join on AN_ANAG, so it takes the repair centre's name instead of the customer's.
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", CentroRip_Desc, "", 30, "Centro Riparazioni", "AN_ANAG_CR", _
                    "", True, False, "")
        TrattaCampi(TIPO, ListFields, "CRM_DATARIP_IN", DataRipIn, #1/1/1901#, 20, "Data Invio a Centro Riparazione" _
                    & vbCrLf & "Data Invio a Centro Riparazione", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "CRM_DATARIP_FIN", DataRipFin, #1/1/1901#, 20, "Data Riconsegna da Centro " & _
                    "Riparazione" & vbCrLf & "Data Riconsegna da Centro Riparazione", "", "", False, False, "")
        ' Order and invoice references default to 0 when no document is linked.
        TrattaCampi(TIPO, ListFields, "CRM_RIFORD", RifIDOrd, 0, 32000, "Riferimento Ordine" & vbCrLf & _
                    "Riferimento all'Ordine associato alla lavorazione", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "CRM_RIFFAT", RifIDFat, 0, 32000, "Riferimento Fattura" & vbCrLf & _
                    "Riferimento alla Fattura associata alla lavorazione", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "CRM_USERNAME", Utente, "", 30, "Utente", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "CRM_OPERATORE", Operatore, "", 2, "", "", "", False, False, "")
        TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.", "", "", False, False, "")
    End Sub

    ''' <summary>
    ''' Builds the clause by passing the growing string through each link call in turn, giving each
    ''' the table to add and its join condition on the CRM_LAVORAZIONI column; the result is
    ''' prefixed with "FROM ".
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim Sql As String = Table
        Sql = ComponiFromJoin_TestLinkTable_Master(Sql, "TA_CRM_TIPOLAVORAZIONI", Table & _
                                                   ".CRM_TIPORIPARAZIONE = TA_CRM_TIPOLAVORAZIONI.TA_COD")
        Sql = ComponiFromJoin_TestLinkTable_Master(Sql, "AN_ANAG", Table & _
                                                   ".CRM_CODCLI = AN_ANAG.AN_COD")
        ' AN_ANAG is joined a second time under alias AN_ANAG_CR because both the customer and the
        ' repair centre codes point to the same table.
        Sql = ComponiFromJoin_TestLinkTable_Master(Sql, "AN_ANAG AS AN_ANAG_CR", Table & _
                                                   ".CRM_CENTRORIP = AN_ANAG_CR.AN_COD")
        Sql = ComponiFromJoin_TestLinkTable_Master(Sql, "MA_ANAG", Table & _
                                                   ".CRM_CODART = MA_ANAG.MA_COD")
        Sql = "FROM " + Sql
        Return Sql
    End Function

    ''' <summary>
    ''' Normalises the key before storing it: CliFor is converted to a string and DataOraIn to a
    ''' date, with "" as the conversion default, then ReadTable loads the row for that key.
    ''' </summary>
    Public Sub LeggiCRM_Contatto(ByVal Key As CRM_Lavorazioni_Chiave)
        Key.CliFor = ClsB_Base.Global.Conv(Key.CliFor, VariantType.String, "")
        Key.DataOraIn = ClsB_Base.Global.Conv(Key.DataOraIn, VariantType.Date, "")
        _Chiave = Key
        ReadTable()
    End Sub

    ''' <summary>
    ''' On a record that does not yet exist the current user is stored as creator; on later saves
    ''' Utente is left as it was.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        If Not Exist Then Utente = GBLUSER_NAME

        ' Reaching the evaso state sets Evaso to True, but nothing here sets it back to False when
        ' the state changes again.
        If Stato = GBL_STATOORDINE_EVASO Then Evaso = True

        ' The modification time is refreshed on every save, overriding the default given in
        ' TrattaListaCampi.
        DataUltMod = Now
    End Function

    ''' <summary>
    ''' ValidateError is cleared at every call, so a message from an earlier validation does not
    ''' carry over.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If
    End Function

    ''' <summary>
    ''' The key is stored before the base delete runs, so the delete works from this key rather than
    ''' the record loaded at construction.
    ''' </summary>
    Public Overloads Function Elimina(ByVal Key As CRM_Lavorazioni_Chiave) As Integer
        _Chiave = Key
        Return MyBase.Elimina()
    End Function

    ''' <summary>
    ''' Each SetPrintFieldValue call pairs a source with numeric placement arguments and a caption;
    ''' a source starting with "CONST." is a fixed item, otherwise it is a table.column from the
    ''' joined query.
    ''' </summary>
    Protected Overrides Sub Print_LoadModuleCollection_DefaultValue(ByVal CM As ClsB_Base.DbClass_Module, ByVal NameOfPrint As String)
        Dim Valore As String
        Select Case NameOfPrint
            ' The LABEL print gets no default fields.
            Case "LABEL"

            Case Else
                Valore = "CONST.(2)"
                ' Header line made from the company name, address and city joined with spaces.
                SetPrintFieldValue(Valore, 1, 0.5, 20, 1, 0, 1, 0, _
                               GetCOMPANY_NAME() & " " & GetCOMPANY_ADDRESS() & " " & GetCOMPANY_CITY(), _
                               Nothing, True, "Arial", 0, False, True, False, "Arial", 8, False, True, "", "", 1)
                Valore = "CONST.Consegna in Conto Riparazione"
                SetPrintFieldValue(Valore, 1, 1, 15, 2, 0, 1, 0, "Consegna in Conto Riparazione", _
                               Nothing, False, "Arial", 10, False, False, False, "Arial", 8, False, True, "", "", 1)

                ' The field rows follow a grid: the second argument steps 2, 3, 4 for successive
                ' rows, and the first splits each row into three parts starting at 1, 6.2 and 14.
                Valore = Me.Table & ".CRM_CODART"
                SetPrintFieldValue(Valore, 1, 2, 6, 2.8, 1, 1, 0, "", _
                               Nothing, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)
                Valore = "MA_ANAG.MA_DESCRI"
                SetPrintFieldValue(Valore, 6.2, 2, 13.8, 2.8, 1, 1, 0, "", _
                               Nothing, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)
                Valore = Me.Table & ".CRM_MATRICOLA"
                SetPrintFieldValue(Valore, 14, 2, 20, 2.8, 1, 1, 0, "", _
                               Nothing, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                Valore = Me.Table & ".CRM_CODCLI"
                SetPrintFieldValue(Valore, 1, 3, 6, 3.8, 1, 1, 0, "", _
                               Nothing, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)
                ' The customer name is printed from AN_ANAG, the unaliased join, not from the
                ' repair-centre alias.
                Valore = "AN_ANAG.AN_RAGSOC"
                SetPrintFieldValue(Valore, 6.2, 3, 13.8, 3.8, 1, 1, 0, "", _
                               Nothing, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)
                Valore = Me.Table & ".CRM_NOMECONTATTO"
                SetPrintFieldValue(Valore, 14, 3, 20, 3.8, 1, 1, 0, "", _
                               Nothing, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                Valore = Me.Table & ".CRM_NOTE_PRE"
                ' The customer's request notes get a larger area than the one-row fields, running
                ' from 1,4 to 11.8,8.8, under the caption "Difetto Segnalato".
                SetPrintFieldValue(Valore, 1, 4, 11.8, 8.8, 1, 10, 0, "Difetto Segnalato", _
                               Nothing, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                Valore = Me.Table & ".CRM_DIPENDENTE"
                SetPrintFieldValue(Valore, 12, 4, 20, 4.8, 1, 1, 0, "Accettazione", _
                               Nothing, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                ' The signature area sits to the right of the notes, sharing their bottom value of
                ' 8.8.
                Valore = "CONST.(1)"
                SetPrintFieldValue(Valore, 12, 5, 20, 8.8, 0, 1, 0, "Firma", _
                               Nothing, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)
        End Select
    End Sub

End Class
