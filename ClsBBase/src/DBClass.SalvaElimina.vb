Partial Public Class DBClass

    'CAMPI PUBLIC

    'CAMPI PROTECTED


    'FUNZIONE VIRTUALE EREDITABILI
    Protected Overridable Function Salva_SettaProprietaClasse() As Integer
    End Function

    ''' <summary>
    ''' Empty hook that returns 0, Integer's default, until a derived class overrides it to load one
    ''' row of a detail table.
    ''' </summary>
    Protected Overridable Function Salva_SettaProprietaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer
    End Function

    ''' <summary>
    ''' Hook called by WriteRecord after validation and before the SQL is built; a positive return
    ''' stops the write before any command runs.
    ''' </summary>
    Protected Overridable Function Salva_EseguiMetodiClasse() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Hook called by WriteRecord after the row is written and ForceExist has run; a positive
    ''' return skips DBM.Refresh and, through Salva_Stop, rolls back the transaction.
    ''' </summary>
    Protected Overridable Function Salva_EseguiMetodiClasse_AfterInsert() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Empty hook that returns 0 until it is overridden for detail rows.
    ''' </summary>
    Protected Overridable Function Salva_EseguiMetodiClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object, ByRef CollDett As Collection) As Integer
    End Function

    ''' <summary>
    ''' Detail row handler shared by PropertyDetailsToClass, PropertyDetailsFromClass,
    ''' ReadTableDetails, LoadCollectionFromDataGridManager and InitDefaultValueToDataRow; the base
    ''' version ignores StruttDetails and ValueType and handles only the main table, so overrides
    ''' must deal with detail tables themselves.
    ''' </summary>
    Protected Overridable Sub TrattaDettagliListaCampi(ByVal TIPO As TipoTrattaCampi, ByRef StruttDetails As Object, Optional ByVal ValueType As String = "")
        TrattaDettagliListaCampi_TabellaBase(TIPO)
    End Sub

    'Sezione dedicata per evitare chiamate virtuali
    Protected Sub TrattaDettagliListaCampi_TabellaBase(ByVal TIPO As TipoTrattaCampi)
        ' Runs only while the detail table being handled is the main Table; for any other table it
        ' does nothing, which leaves detail tables to the override.
        If CurrentTableDatails <> Table Then
            Exit Sub
        End If

        ' Keys are handled before ordinary fields.
        TrattaListaChiavi(TIPO)
        TrattaListaCampi(TIPO)
        Exit Sub
    End Sub

    ''' <summary>
    ''' First hook in Salva_Start, run inside the open transaction; its error code is summed with
    ''' the later ones, so it does not stop VerificaEAggiorna from running.
    ''' </summary>
    Protected Overridable Function Salva_EliminaPrimaDiSalvare() As Integer
        Return 0
    End Function

    ''' <summary>
    ''' Loads the class from the form through DBM, sets Validate from NoVerify and writes the
    ''' record; returns 0 or the first positive code.
    ''' </summary>
    Protected Function VerificaEAggiorna(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, _
                                  Optional ByVal LabelValidate As Object = Nothing) As Integer

        ' GBL_WORKING_MONITOR only gathers trace text; Salva clears it at the start of each save.
        GBL_WORKING_MONITOR += "   DbClass.VerificaEAggiorna Starting" & vbCrLf

        If LabelValidate IsNot Nothing Then
            ' The label is kept for later error reports by DBClassErrore and DeleteRecord.
            Error_LabelValidate = LabelValidate
        End If

        If DBM IsNot Nothing Then
            ' The DBMaster takes on this object's authorization setting before it writes anything
            ' into the class.
            DBM.VerifyAuthorization = Me.VerifyAuthorization
        End If

        GBL_WORKING_MONITOR += "   DbClass.VerificaEAggiorna Loading Properties" & vbCrLf

        'Carica proprietà nella classe anche se stiamo aggiornando con Verify=False
        DBCLASS_ULTERR = PropertyFromForm(DBM)
        If DBCLASS_ULTERR > 0 Then
            Return DBClassErrore(DBCLASS_ULTERR)
        End If

        ' NoVerify defaults to True, so Validate is False and WriteRecord skips Salva_ValidaClasse
        ' unless the caller passes False.
        If NoVerify = True Then
            Validate = False
        Else
            Validate = True
        End If
        GBL_WORKING_MONITOR += "   DbClass.VerificaEAggiorna Writing Record" & vbCrLf

        ' GetIdentity is False here, so PrimaryKey_AutoIncr_GetIdentity keeps whatever value it
        ' already had.
        DBCLASS_ULTERR = WriteRecord(DBM, False)
        If DBCLASS_ULTERR > 0 Then
            Return DBClassErrore(DBCLASS_ULTERR)
        End If

        GBL_WORKING_MONITOR += "   DbClass.VerificaEAggiorna Stop" & vbCrLf

        Return 0
    End Function

    ''' <summary>
    ''' Copies any pending ValidateError to ValidateError_ForService, reports it through
    ''' Errore.ManagedInternalError, then resets ValidateOnError and ValidateError so the next
    ''' operation starts with no message. The code passed in is returned unchanged.
    ''' </summary>
    Protected Function DBClassErrore(ByVal Errore As Integer) As Integer

        If Conv(ValidateError, VariantType.String, "") <> "" Then
            ValidateError_ForService = ValidateError
            'Se c'è ValidateError_ForService sulla Form dichiareremo un errore bloccando l'operazione
        End If

        Dim Temp As String
        Temp = ValidateError
        If Conv(Temp, VariantType.String, "") <> "" Then
            Dim ERR As New Errore
            ERR.ManagedInternalError(NomePagina, Me.GetType.ToString, Errore, Temp, Error_LabelValidate, False)
        End If
        ValidateOnError = False
        ValidateError = ""
        Return Errore
    End Function

    ''' <summary>
    ''' Clears Ext_PropertyToForm, fills it from the class fields through TrattaListaCampi, then
    ''' lets DBM show them; DBM must not be Nothing.
    ''' </summary>
    Protected Function PropertyToForm(ByVal DBM As DBMaster) As Integer
        ClearCollection(Ext_PropertyToForm)
        TrattaListaCampi(TipoTrattaCampi.CopyToForm)
        Return DBM.ShowRecordFromClass(Ext_PropertyToForm)
    End Function

    ''' <summary>
    ''' With DBM Nothing the function returns Integer's default 0, so the class keeps the property
    ''' values set in code.
    ''' </summary>
    Protected Function PropertyFromForm(ByVal DBM As DBMaster) As Integer

        If DBM IsNot Nothing Then
            Return DBM.WriteRecordToClass(FieldExtValues)
        End If
    End Function

    ''' <summary>
    ''' DataRow_Salva is the shared slot through which rows reach TrattaDettagliListaCampi;
    ''' StruttDetails is passed ByRef so an override can create and fill it.
    ''' </summary>
    Public Function PropertyDetailsToClass(ByVal DBMDataRow As DataRow) As Object
        Dim StruttDetails As Object = Nothing
        DataRow_Salva = DBMDataRow
        TrattaDettagliListaCampi(TipoTrattaCampi.CopyFromDataRow, StruttDetails)
        Return StruttDetails
    End Function

    ''' <summary>
    ''' The override writes CurrentObject into DataRow_Salva, and the row held there afterwards is
    ''' returned.
    ''' </summary>
    Protected Function PropertyDetailsFromClass(ByVal CurrentObject As Object) As DataRow
        TrattaDettagliListaCampi(TipoTrattaCampi.CopyToDataRow, CurrentObject)
        Return DataRow_Salva
    End Function

    'FUNZIONI DI LETTURA
    Protected Function ReadTable() As Boolean
        ' Builds the SELECT, reads at most one row into the fields and keys through DBR_Salva, or
        ' sets defaults when no row is found, then runs ReadTable_CaricaProprieta. Returns False
        ' only if an exception is thrown.
        Try
            GBL_WORKING_MONITOR += "  DbClass.ReadTable is starting" & vbCrLf

            Dim SELECT_Sql As String = GeneraSelez()
            ' EOF and BOF stay True unless a row is read.
            _EOF = True
            _BOF = True

            GBL_WORKING_MONITOR += "  DbClass.ReadTable Command is " & SELECT_Sql & vbCrLf

            Dim Messaggio As String = ""
            Dim DBR_Local As New DBReader(DBC_Command, DBC_CN, SELECT_Sql, False, Nothing, True)
            If IgnoreLinkTableMaster = False Then
                ' When the link to the master table is not ignored, the reader does not first try
                ' the fully qualified field name.
                DBR_Local.GetFieldValue_PrimaTentaLetturaConNomeCampoCOMPLETO = False
            End If

            If DBR_Local.Read = True Then
                GBL_WORKING_MONITOR += "  DbClass.ReadTable record found" & vbCrLf
                _EOF = False
                _BOF = False
                ' TrattaListaCampi and TrattaListaKeys read through DBR_Salva, so it must point at
                ' the open reader before they are called; fields are copied before keys.
                DBR_Salva = DBR_Local
                TrattaListaCampi(TipoTrattaCampi.CopyFromDB)
                TrattaListaChiavi(TipoTrattaCampi.CopyFromDB)
            Else
                GBL_WORKING_MONITOR += "  DbClass.ReadTable record NOT found" & vbCrLf
                ' On a miss only the fields get defaults; the keys keep the values that were
                ' searched for.
                TrattaListaCampi(TipoTrattaCampi.SetDefault)
                Messaggio = "Oggetto non trovato, Impostati i valori di default. "
            End If
            DBR_Local.Close()
            DBR_Local = Nothing

            GBL_WORKING_MONITOR += "  DbClass.ReadTable loading properties" & vbCrLf

            ' The hook runs after both a hit and a miss, and its result is ignored.
            ReadTable_CaricaProprieta()

            ' Every read is logged; Messaggio is only non-empty when the record was not found.
            Dim LogLettura As New Log("Lettura " & DescrizioneOggettoDBClass & Messaggio & ". Oggetto " & Me.GetType.ToString, Log.LogType.LTInfo, "", #1/1/1900#, "")

            GBL_WORKING_MONITOR += "  DbClass.ReadTable finished" & vbCrLf
            Return True
        Catch ex As Exception
            GBL_WORKING_MONITOR += "  DbClass.ReadTable error " & ex.Message & vbCrLf
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Hook that returns False in the base class; ReadTable does not check its result.
    ''' </summary>
    Public Overridable Function ReadTable_CaricaProprieta() As Boolean
        Return False
    End Function

    'FUNZIONI DI SALVATAGGIO RECORD
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, _
                          Optional ByVal LabelValidate As Object = Nothing) As Integer
        ' The trace is reset so it covers only this save; Salva_Stop then commits or rolls back
        ' based on the combined error code.
        GBL_WORKING_MONITOR = ""
        Salva_Start(NoVerify, DBM, LabelValidate)
        Return Salva_Stop(DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' Opens a transaction and then runs the pre-delete hook and VerificaEAggiorna in that order,
    ''' summing their codes with SommaErrore. The transaction is left open for Salva_Stop to close.
    ''' </summary>
    Protected Sub Salva_Start(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, _
                          Optional ByVal LabelValidate As Object = Nothing)

        GBL_WORKING_MONITOR += " DbClass.Salva_Start Starting" & vbCrLf

        'Parto con una transazione perchè ho più tabelle

        BeginTrans()


        ' The reset comes after BeginTrans, so an earlier error code cannot leak into this save.
        DBCLASS_ULTERR = 0
        GBL_WORKING_MONITOR += " DbClass.Salva_Start FirstDelete" & vbCrLf

        'Controllo iniziale prima di lavorare
        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, Salva_EliminaPrimaDiSalvare)
        GBL_WORKING_MONITOR += " DbClass.Salva_Start Verifing" & vbCrLf

        'Verifica e aggiorna i campi nella classe
        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, VerificaEAggiorna(NoVerify, DBM, LabelValidate))

        GBL_WORKING_MONITOR += " DbClass.Salva_Start Stop" & vbCrLf

    End Sub

    ''' <summary>
    ''' Rolls back on any positive code and commits otherwise, logs the result, and returns 0 or the
    ''' code reported through DBClassErrore.
    ''' </summary>
    Protected Function Salva_Stop(ByVal ErrIn As Integer) As Integer
        DBCLASS_ULTERR = ErrIn
        If DBCLASS_ULTERR > 0 Then
            Rollback()
        Else
            Commit()
        End If

        Dim Text As String = ""
        If DBCLASS_ULTERR > 0 Then
            ' For example, an error code of 5 gives "Registrazione FALLITA (Err.5)" followed by
            ' DescrizioneOggettoDBClass in the log.
            Text = "Registrazione FALLITA (Err." & DBCLASS_ULTERR & ")"
        Else
            Text = "Registrazione "
        End If
        Dim LogSalva As New Log(Text & DescrizioneOggettoDBClass & ". Oggetto " & Me.GetType.ToString, Log.LogType.LTInfo, "", #1/1/1900#, "")

        If DBCLASS_ULTERR > 0 Then
            Return DBClassErrore(DBCLASS_ULTERR)
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Opens a transaction, lets Elimina_Esegui remove dependent data, then Elimina_Stop deletes
    ''' the main record and commits or rolls back. Dependent data is therefore handled before the
    ''' main row.
    ''' </summary>
    Protected Function Elimina() As Integer
        Elimina_Start()
        DBCLASS_ULTERR = Elimina_Esegui(DBCLASS_ULTERR)
        DBCLASS_ULTERR = Elimina_Stop(DBCLASS_ULTERR)
        Return DBCLASS_ULTERR
    End Function

    ''' <summary>
    ''' Elimina calls this with no label, so Error_LabelValidate changes only when a derived class
    ''' calls it directly.
    ''' </summary>
    Protected Sub Elimina_Start(Optional ByVal LabelValidate As Object = Nothing)
        If LabelValidate IsNot Nothing Then
            Error_LabelValidate = LabelValidate
        End If

        DBCLASS_ULTERR = 0

        BeginTrans()
    End Sub

    Protected Function Elimina_Stop(ByVal ErrIn As Integer) As Integer
        DBCLASS_ULTERR = ErrIn

        ' DeleteRecord runs even if ErrIn is already positive; the sum keeps the code positive, so
        ' the whole transaction is rolled back.
        DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeleteRecord("Registrazione non eliminata."))
        If DBCLASS_ULTERR > 0 Then
            Rollback()
            Return DBClassErrore(DBCLASS_ULTERR)
        Else
            Commit()
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Hook for deleting dependent rows inside the transaction; it must pass ErrIn on or add to it,
    ''' not lower it.
    ''' </summary>
    Protected Overridable Function Elimina_Esegui(ByVal ErrIn As Integer) As Integer
        Return ErrIn
    End Function

    ''' <summary>
    ''' Deletes the row matched by the primary key. It refuses when the key gives no WHERE clause,
    ''' and it returns an error when more than one row is affected, so the caller can roll back.
    ''' Zero affected rows is not treated as an error.
    ''' </summary>
    Protected Function DeleteRecord(Optional ByVal DescErrore As String = "Registrazione non eliminata.") As Integer
        ' When authorization is checked and the database cannot be updated, the function returns
        ' before any SQL is built.
        If VerifyAuthorization = True AndAlso IsDBUpdatable() = False Then
            Return ErrInt.ModifyDBNotAllowed
        End If

        Dim SELECT_Sql As String = ""
        Dim RowCount As Integer
        SELECT_Sql = ""
        ' An empty key list gives an empty WHERE clause, so a DELETE that would hit the whole
        ' table is never sent.
        If GeneraWherePK(True) <> "" Then
            SELECT_Sql += "DELETE FROM " & Table & " " & GeneraWherePK(True)
            DBCLASS_ULTERR = ExecuteSQL(SELECT_Sql, DBC_Command, "", DBC_CN, False, False, RowCount, -1L, False, Nothing, "", True, False)
            If DBCLASS_ULTERR > 0 Then
                ErroreValidazione(DescErrore, "")
                Return ErrInt.DbDeleteFailed
            End If
            ' For example, a key that matches 3 rows deletes them, but DbCommandFailed is
            ' returned; Elimina_Stop then rolls back, which undoes all 3 deletions.
            If RowCount > 1 Then
                ErroreValidazione(DescErrore & vbCrLf & "Si è tentato di eliminare " & RowCount & " registrazioni. " & Traduci("Operazione non consentita", GlobalLanguage.Unknown, True, True, False), "")
                Return ErrInt.DbCommandFailed
            End If
        Else
            'Errore Formale
            ErroreValidazione(DescErrore, "")
            Return ErrInt.DbCommandFailed
        End If

        ' Cached data for this table is cleared once the row is gone.
        Pulisci_Variable_CollectionTable(Table)

        Return 0
    End Function

    ''' <summary>
    ''' Default full save: writes only the main record, with no DBMaster and no identity read.
    ''' </summary>
    Protected Overridable Function SalvaTutto() As Integer
        Return WriteRecord()
    End Function

    ''' <summary>
    ''' Copies properties into the key and field lists, validates them if Validate is set, builds
    ''' both an INSERT and an UPDATE, and tries one then the other depending on Exist. It marks the
    ''' record as existing, runs the after-insert hook and refreshes DBM. On success it falls
    ''' through and returns Integer's default 0.
    ''' </summary>
    Protected Function WriteRecord(Optional ByVal DBM As DBMaster = Nothing, Optional ByVal GetIdentity As Boolean = False) As Integer

        ' This only ever turns the identity flag on; passing False leaves it as it was.
        If GetIdentity = True Then
            PrimaryKey_AutoIncr_GetIdentity = True
        End If

        GBL_WORKING_MONITOR += "     DbClass.WriteRecord Starting" & vbCrLf

        If VerifyAuthorization = True AndAlso IsDBUpdatable() = False Then
            Return ErrInt.ModifyDBNotAllowed
        End If

        DBCLASS_ULTERR = Salva_SettaProprietaClasse() 'Porta le proprietà dentro le liste List nella classe
        If DBCLASS_ULTERR > 0 Then
            Return DBCLASS_ULTERR
        End If

        ListaChiaviToDB() 'Porta le proprietà della classe nella lista list Pk per forzare autoincrement o togliere VuotoToNULL
        ListaCampiToDB() 'Porta le proprietà della classe nella lista list Campi per forzare autoincrement o togliere VuotoToNULL

        GBL_WORKING_MONITOR += "     DbClass.WriteRecord Validating" & vbCrLf

        If Validate = True Then
            DBCLASS_ULTERR = Salva_ValidaClasse()      'Valida le proprietà della classe
            If DBCLASS_ULTERR > 0 Then
                Return DBCLASS_ULTERR
            End If
        End If

        GBL_WORKING_MONITOR += "     DbClass.WriteRecord Running Class Method" & vbCrLf

        ' Hook errors stop the write before any SQL is built.
        DBCLASS_ULTERR = Salva_EseguiMetodiClasse 'Esegue metodi e prepara dati della classe in modo che lo stato sia pronto per l'SQL
        If DBCLASS_ULTERR > 0 Then
            Return DBCLASS_ULTERR
        End If

        GBL_WORKING_MONITOR += "     DbClass.WriteRecord Preparing Command" & vbCrLf

        Dim InsertString As String
        Dim UpdateString As String

        Dim InsertString1 As String
        Dim InsertString2 As String
        Dim UpdateString1 As String

        InsertString1 = ""
        InsertString2 = ""
        UpdateString1 = ""

        ' Reset so that only an identity read during this write can set AutoIncrementNo.
        AutoIncrementNo = 0


        InsertString1 += "INSERT INTO " & Table & " ("
        InsertString2 += " VALUES ("
        UpdateString1 += "UPDATE " & Table & " SET "

        ' With an auto-increment key, the key columns are left out of the INSERT so the database
        ' generates them; the UPDATE never sets keys, because they go in its WHERE clause.
        If PrimaryKey_AutoIncr = False Then
            Dim FSC As Cls_FieldSQLCommand
            For Each FSC In PrimaryKeyValues
                ' MariaDB/MySQL take column names in backticks (a qualified T.F as `T`.`F`), so reserved
                ' words such as LINES pass.
                If DBFunct.GetTipo_IsMySqlLike Then FSC.FieldName = "`" & FSC.FieldName.Replace(".", "`.`") & "`"
                ' An empty text literal is sent as a single space, so '' is stored as ' ' on both
                ' insert and update.
                If FSC.FieldSQLValue = "''" Then
                    FSC.FieldSQLValue = "' '"
                End If

                InsertString1 += FSC.FieldName & ", "
                InsertString2 += FSC.FieldSQLValue & ", "
            Next
        End If

        Dim Cont As Integer = 0
        For Each FSC As Cls_FieldSQLCommand In FieldValues
            ' Field names get the same backtick quoting as the keys on MySQL-like databases.
            If DBFunct.GetTipo_IsMySqlLike Then FSC.FieldName = "`" & FSC.FieldName.Replace(".", "`.`") & "`"
            If FSC.FieldSQLValue = "''" Then
                FSC.FieldSQLValue = "' '"
            End If
            Cont += 1

            ' The last field closes both lists and takes no trailing comma; for example, fields
            ' A=1 and B='x' give "(A, B) VALUES (1, 'x') " and "SET A=1, B='x'".
            If FieldValues.Count = Cont Then
                InsertString1 += FSC.FieldName & ") "
                InsertString2 += FSC.FieldSQLValue & ") "
                UpdateString1 += FSC.FieldName & "=" & FSC.FieldSQLValue

            Else
                InsertString1 += FSC.FieldName & ", "
                InsertString2 += FSC.FieldSQLValue & ", "
                UpdateString1 += FSC.FieldName & "=" & FSC.FieldSQLValue & ", "

            End If
        Next

        Dim UpdateString2 As String
        ' Even a new record needs a key WHERE clause; without one the write fails with
        ' DbUpdateFailed before anything is run.
        UpdateString2 = Conv(GeneraWherePK(True), VariantType.String, "")

        If Conv(UpdateString2, VariantType.String, "") = "" Then
            Return ErrInt.DbUpdateFailed
        End If
        UpdateString1 += UpdateString2

        ' This applies when FieldValues is empty and only keys were added; for example, "INSERT
        ' INTO T (K1, " becomes "INSERT INTO T (K1) ".
        If Mid(InsertString1, Len(InsertString1) - 1) = ", " Then
            InsertString1 = Mid(InsertString1, 1, Len(InsertString1) - 2) & ") "
        End If


        If Mid(InsertString2, Len(InsertString2) - 1) = ", " Then
            InsertString2 = Mid(InsertString2, 1, Len(InsertString2) - 2) & ") "
        End If

        InsertString = InsertString1 & InsertString2
        UpdateString = UpdateString1

        GBL_WORKING_MONITOR += "     DbClass.WriteRecord LoadCommand Complete" & vbCrLf

        ' Generic message shown when both the insert and the update fail.
        Dim ErrInsert As String

        ErrInsert = "Errore durante la scrittura della registrazione :" & vbCrLf
        ErrInsert += "Le cause possibili sono : " & vbCrLf
        ErrInsert += "- Servizio di accesso al database negato o scrittura sul database non consentita (verificare i permessi di UAC)" & vbCrLf
        ErrInsert += "- Danneggiamento del database " & vbCrLf
        ErrInsert += "- Campo della tabella in formato errato o non abilitato alla gestione dei valori NULL " & vbCrLf
        ErrInsert += "- Gestione delle transazioni non consentita " & vbCrLf
        ErrInsert += "Si consiglia di terminare l'applicazione e ritentare." & vbCrLf
        ErrInsert += "Per maggiori dettagli sul tipo di errore, verificare il file di log degli errori e eseguire il comando SQL sul database." & vbCrLf


        ' Exist chooses which statement is tried first, and the other one is the fallback. An
        ' UPDATE that affects 0 rows counts as failure, so a record marked as existing but missing
        ' from the table gets inserted.
        If Exist = True Then
            If WriteRecord_Update(DBM, UpdateString) = False Then
                If WriteRecord_Insert(DBM, InsertString) = False Then

                    Dim Errore As String
                    Errore = "Operazione fallita : " & vbCrLf & vbCrLf
                    Errore += UpdateString & vbCrLf

                    ' The failing statement is shown to the user before the validation error is
                    ' recorded.
                    DBFunct.ExecuteSQL_MostraMessaggio(Errore, "", "")

                    ErroreValidazione(ErrInsert, "")
                    Return ErrInt.DbUpdateFailed

                End If
            End If
        Else
            If WriteRecord_Insert(DBM, InsertString) = False Then
                If WriteRecord_Update(DBM, UpdateString) = False Then

                    Dim Errore As String
                    Errore = "Operazione fallita : " & vbCrLf & vbCrLf
                    Errore += InsertString & vbCrLf

                    DBFunct.ExecuteSQL_MostraMessaggio(Errore, "", "")

                    ErroreValidazione(ErrInsert, "")
                    Return ErrInt.DbInsertFailed

                End If
            End If
        End If

        ' After a successful write, cached table data is cleared and the record is marked as
        ' existing, so the next save tries UPDATE first.
        Pulisci_Variable_CollectionTable(Table)

        ForceExist()

        GBL_WORKING_MONITOR += "     DbClass.WriteRecord Run Method After Insert" & vbCrLf

        ' The hook runs after the row is written but still inside Salva's transaction, so a
        ' positive code here leads to a rollback.
        DBCLASS_ULTERR = Salva_EseguiMetodiClasse_AfterInsert
        If DBCLASS_ULTERR > 0 Then
            Return DBCLASS_ULTERR
        End If

        If DBM IsNot Nothing Then
            DBM.Refresh()
        End If
    End Function

    ''' <summary>
    ''' Logs and runs the UPDATE; returns False on an execution error or when no row matched, which
    ''' lets WriteRecord fall back to INSERT. On success it records the command type and passes
    ''' UltimoRecordGestito to DBM.LastRecordDeleted.
    ''' </summary>
    Private Function WriteRecord_Update(ByVal DBM As DBMaster, ByVal UpdateString As String) As Boolean
        GBL_WORKING_MONITOR += "     DbClass.WriteRecord WRITING LOG (If WebService you must Set APPLICATION_LOG_ENABLED = False)" & vbCrLf
        Dim LogUpdate As New Log("Oggetto " & Me.GetType.ToString & ". Esecuzione " & UpdateString, Log.LogType.LTInfo, "", #1/1/1900#, "")

        GBL_WORKING_MONITOR += "     DbClass.WriteRecord UpdatingRecord - " & UpdateString & vbCrLf
        Dim RowCount As Integer = 0

        DBCLASS_ULTERR = ExecuteSQL(UpdateString, DBC_Command, "", DBC_CN, False, False, RowCount, -1L, False, Nothing, "", True, False)
        If DBCLASS_ULTERR > 0 Then
            Return False
        Else
            If RowCount = 0 Then
                Return False
            End If
        End If

        LastCommand = SQLCommandType.TypeUpdate

        If DBM IsNot Nothing Then
            DBM.LastRecordDeleted = UltimoRecordGestito
        End If

        Return True

    End Function

    ''' <summary>
    ''' Runs the INSERT as a plain command unless the identity was requested for an auto-increment
    ''' key; in that case it also reads back the generated number into AutoIncrementNo. Returns
    ''' False on an error, or when no row was inserted or returned.
    ''' </summary>
    Private Function WriteRecord_Insert(ByVal DBM As DBMaster, ByVal InsertString As String) As Boolean
        Dim RowCount As Integer

        GBL_WORKING_MONITOR += "     DbClass.WriteRecord Inserting Record - " & InsertString & vbCrLf

        If PrimaryKey_AutoIncr_GetIdentity = False Or PrimaryKey_AutoIncr = False Then
            GBL_WORKING_MONITOR += "     DbClass.WriteRecord WRITING LOG (If WebService you must Set APPLICATION_LOG_ENABLED = False)" & vbCrLf
            Dim LogInsert As New Log("Oggetto " & Me.GetType.ToString & ". Esecuzione " & InsertString, Log.LogType.LTInfo, "", #1/1/1900#, "")

            RowCount = 0

            DBCLASS_ULTERR = ExecuteSQL(InsertString, DBC_Command, "", DBC_CN, False, False, RowCount, -1L, False, Nothing, "", True, False)

            If DBCLASS_ULTERR > 0 Then
                Return False
            Else
                If RowCount = 0 Then
                    Return False
                End If
            End If
            LastCommand = SQLCommandType.TypeInsert

            If DBM IsNot Nothing Then
                DBM.LastRecordInsert = UltimoRecordGestito
            End If
        Else
            'Leggo al volo l'ultimo progressivo

            If GetTipo_IsAccessLike() = True Then
                ' On Access-like databases the insert and SELECT @@IDENTITY run as two commands on
                ' the same command and connection, so the identity read is the one from this
                ' session.
                Dim RowCount1 As Integer = 0
                DBCLASS_ULTERR = ExecuteSQL(InsertString, DBC_Command, "", DBC_CN, False, False, RowCount1, -1L, False, Nothing, "", True, False)

                If DBCLASS_ULTERR > 0 Then
                    Return False
                Else
                    If RowCount1 = 0 Then
                        Return False
                    End If
                End If

                Dim ReadAccessIdentity As New DBReader(DBC_Command, DBC_CN, "SELECT @@IDENTITY as PROGRESSIVO", False, Nothing, True)
                If ReadAccessIdentity.Read = True Then
                    ' If the identity query returns no row, AutoIncrementNo stays 0 but the insert
                    ' still counts as a success.
                    AutoIncrementNo = Conv(ReadAccessIdentity.FieldValue("PROGRESSIVO"), VariantType.Long, "")
                End If
                ReadAccessIdentity.Close()
                ReadAccessIdentity = Nothing
            Else
                Dim ReadAutoIncrementNo As DBReader

                Dim SELECT_Sql As String

                ' SET NOCOUNT ON hides the INSERT's row count, so the reader's first result is the
                ' SCOPE_IDENTITY select, and the insert and the read go in one round trip.
                SELECT_Sql = "SET NOCOUNT ON "

                SELECT_Sql += InsertString

                SELECT_Sql += " SELECT SCOPE_IDENTITY() as PROGRESSIVO SET NOCOUNT OFF"

                ReadAutoIncrementNo = New DBReader(DBC_Command, DBC_CN, SELECT_Sql, False, Nothing, True)
                ' When no identity row comes back, the insert is treated as failed, and
                ' WriteRecord may then try the UPDATE.
                If ReadAutoIncrementNo.Read = True Then
                    AutoIncrementNo = Conv(ReadAutoIncrementNo.FieldValue("PROGRESSIVO"), VariantType.Long, "")
                Else
                    ReadAutoIncrementNo.Close()
                    ReadAutoIncrementNo = Nothing
                    Return False
                End If
                ReadAutoIncrementNo.Close()
                ReadAutoIncrementNo = Nothing

            End If

            LastCommand = SQLCommandType.TypeInsert

            If DBM IsNot Nothing Then
                DBM.LastRecordInsert = UltimoRecordGestito
            End If
        End If


        Return True

    End Function

    ''' <summary>
    ''' Builds the SELECT: an explicit column list when ListaCampiSelect is set, otherwise "SELECT
    ''' *". The WHERE comes from the argument, then from WhereClause, and only when both are empty
    ''' from the primary key.
    ''' </summary>
    Protected Overridable Function GeneraSelez(Optional ByVal WhereClauseExt As String = "") As String
        Dim SELECT_Sql As String
        SELECT_Sql = "SELECT * "

        Dim From_Where As String
        From_Where = ComponiFromJoin()
        If IgnoreLinkTableMaster = False Then
            LoadListFields(False)
            ' LoadListFields fills ListaCampiSelect, and the last two characters are then cut off
            ' it.
            ListaCampiSelect = Mid(ListaCampiSelect, 1, Len(ListaCampiSelect) - 2)
        End If
        If ListaCampiSelect <> "" Then
            ' With an explicit column list, the key columns are added to it so ReadTable can copy
            ' keys back from the reader.
            TrattaListaChiavi(TipoTrattaCampi.Utility_AddPKListaCampiSelect)
            SELECT_Sql = "SELECT " & ListaCampiSelect
        End If

        If WhereClauseExt = "" Then
            WhereClauseExt = WhereClause
        End If

        If WhereClauseExt = "" Then
            Return SELECT_Sql + " " + From_Where + " " + GeneraWherePK()
        Else
            Return SELECT_Sql + " " + From_Where + " " + WhereClauseExt
        End If
    End Function

    ''' <summary>
    ''' Joins every key as "Name = value" with AND; for example, keys A=1 and B='x' give " WHERE A =
    ''' 1 AND B = 'x' ". No keys give an empty string, which DeleteRecord and WriteRecord treat as
    ''' an error.
    ''' </summary>
    Protected Overridable Function GeneraWherePK(Optional ByVal WriteOrDeleteMode As Boolean = False) As String
        'Porta le proprietà della classe nella lista list Pk per forzare autoincrement o togliere VuotoToNULL
        ListaChiaviToDB()

        Dim ContCampi As Integer = 0
        Dim WhereClause As String = ""
        Dim Campo As Cls_FieldSQLCommand
        For Each Campo In PrimaryKeyValues
            ContCampi += 1
            If ContCampi = 1 Then
                WhereClause += " WHERE "
            Else
                WhereClause += " AND "
            End If
            WhereClause += Campo.FieldName & " = "
            WhereClause += Campo.FieldSQLValue & " "
        Next

        Return WhereClause
    End Function

    ''' <summary>
    ''' Closes the saved reader. It also disposes the command and connection unless they belong to
    ''' an inherited transaction, then runs Close_AllObject in every case.
    ''' </summary>
    Public Sub Close()
        Try
            If DBR_Salva IsNot Nothing Then
                DBR_Salva.Close()
            End If
        Catch
        End Try

        ' When the transaction is inherited, the command and connection are left open for their
        ' owner, and the references are not cleared.
        If InheritsTransaction = True Then
            GoTo SkipCN
        End If

        ' Each release step has its own Try, so a failure in one does not stop the rest.
        Try
            If DBC_Command IsNot Nothing Then
                DBC_Command.Dispose()
            End If
        Catch
        End Try

        Try
            If DBC_CN IsNot Nothing Then
                DBC_CN.Dispose()
                DBC_CN.Close()
            End If
        Catch
        End Try

        DBC_Command = Nothing
        DBC_Trans = Nothing
        DBC_CN = Nothing

SkipCN:
        Close_AllObject()
    End Sub

    ''' <summary>
    ''' Releases what the record holds (its reader, command and connection), as Close does.
    ''' </summary>
    Public Sub Dispose()
        Close()
    End Sub

    ''' <summary>
    ''' Hook for derived classes to release their own objects; it runs at the end of every Close.
    ''' </summary>
    Protected Overridable Sub Close_AllObject()
    End Sub

    ''' <summary>
    ''' Clears CollDett, then for each row read from SELEZ exposes the reader through DBR_Salva and
    ''' lets the override copy it into CurrentObject before adding that object to CollDett.
    ''' </summary>
    Protected Function ReadTableDetails(ByVal SELEZ As String, ByVal CollDett As Collection, ByVal CurrentObject As Object, ByVal TableDetails As String) As Boolean
        ClearCollection(CollDett)

        Dim DBR_Local As New DBReader(DBC_Command, DBC_CN, SELEZ, False, Nothing, True)
        Dim ReturnValue As Boolean

        Do While DBR_Local.Read

            DBR_Salva = DBR_Local

            TrattaDettagliListaCampi(TipoTrattaCampi.CopyFromDB, CurrentObject)

            CollDett.Add(CurrentObject,,,)

        Loop

        DBR_Local.Close()
        DBR_Local = Nothing

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Takes the rows of the grid's DBMaster, after removing the trailing empty row and accepting
    ''' pending edits, and adds one CurrentObject per row to CollDett through the detail override.
    ''' </summary>
    Protected Sub LoadCollectionFromDataGridManager(ByVal DGM As DataGridManager, ByVal CollDett As Collection, ByVal CurrentObject As Object)
        ' Pending UI events are processed first so the grid's edits are in the DataSet before it
        ' is checked.
        DoEvents()

        Dim DBMLocal As DBMaster
        DBMLocal = DGM.DBMaster
        DGM.TogliUltimaRigaVuota()

        ' Changes are accepted between calls to the cell-changed handler with False and then True,
        ' so the DataSet carries no pending changes when the rows are read.
        If DBMLocal.DS.HasChanges = True Then
            DGM.SDG_Event_CurrentCellChanged(False)
            Dim CHNGTMP As DataSet
            CHNGTMP = DBMLocal.DS.GetChanges()

            DBMLocal.DS.Tables(0).AcceptChanges()
            DGM.SDG_Event_CurrentCellChanged(True)
        End If

        DoEvents()

        ClearCollection(CollDett)
        DBMLocal.MoveFirstRow()

        ' Walks MaxRows rows from the first, putting each one in DataRow_Salva before the override
        ' reads it.
        For Cont As Integer = 1 To DBMLocal.MaxRows
            DataRow_Salva = DBMLocal.DataRow

            TrattaDettagliListaCampi(TipoTrattaCampi.CopyFromDataRow, CurrentObject)
            'Metodo veloce
            CollDett.Add(CurrentObject,,,)
            DBMLocal.MoveNextRow()
        Next
    End Sub

    ''' <summary>
    ''' The override fills the row through DataRow_Salva in GetDefault mode, and the possibly
    ''' replaced row is handed back ByRef.
    ''' </summary>
    Public Sub InitDefaultValueToDataRow(ByRef RigaDati As DataRow, Optional ByVal CurrentObject As Object = Nothing)
        DataRow_Salva = RigaDati
        TrattaDettagliListaCampi(TipoTrattaCampi.GetDefault, CurrentObject)
        RigaDati = DataRow_Salva
    End Sub


End Class
