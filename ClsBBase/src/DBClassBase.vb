' Routes every field of a data class through one routine, TrattaCampi, which moves a value between
' the caller's variable and a database reader, a DataRow, a form, grid and list columns, print
' collections or key and select lists, depending on the mode it receives. The overridable
' TrattaListaChiavi and TrattaListaCampi are the hooks that call it once per key or field.
' ListaChiaviToDB and ListaCampiToDB clear the shared lists, run those hooks in CopyToDB mode so
' the field pairs are collected, and then turn each pair into SQL text through CaricaCampoToDB.
' TrattaCampi reads instance state such as ListaCampiSelect, W_TrattaSoloCampo, DBR_Salva,
' DataRow_Salva and Current_FieldExtValues instead of taking it as arguments, so that state must
' be set before the matching mode runs.
Imports System
Imports System.Data
Imports System.Collections.Generic

Imports System.Windows

Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Partial Public Class DBClass


    '#########################################################
    'INIZIO GESTIONE TIPICA DEI JOIN CON 2 O + CHIAVI PRIMARIE
    '-------------------------------------------------------------------------------------------
    '#########################################################

    'VALORI DELLA CHIAVE PRIMARIA

    'VALORI DEI CAMPI

    '.SORGENTE OPZIONALE DEL RECORD CORRENTE DA USARE PER GLI INSERIMENTI E GLI AGGIORNAMENTI (così evito i tempi di riselezionare il record fisicamente)


    '.SORGENTE

    '.SORGENTE X ACCETTARE IL DATAROW ANZICHE UN RECORDSET


    '.SORGENTE X IL CARICAMENTO DEL GRID A PARTIRE DA DB READER (para interna con variabile globale)

    '@UTILITY

    '@UTILITY > RECUPERARE IL PRIMO RECORD CREATO (QUELLO CHE CORRISPONDE ALLA LISTA DEI CAMPI MEMO))

    'SOLO X SAVE DEL FORM GENERICO
    '@ ACCETTARE ANCHE UNA LISTA DI CAMPI DA USARE IN SELECT

    'STAMPA


    'replacetext word

    '####################################
    '###              TRATTA          ###
    '### (non gestisce i campi memo   ###
    '### per cui non va usata per i  ###
    '### campi molto grandi          ###
    '####################################

    ' INPUT/OUTPUT: questo è l'unico punto dove scrivere i campi (sia x prendere i DB reader che i DBdatarow)

    ' NOTA ALLA FUNZIONE @ VARH > VARH SE NON E SPECIFICATO oVarH DEVE ESSERE USATA SOLO X GLI INPUT


    Protected Sub TrattaCampi(ByVal TIPO As TipoTrattaCampi, ByVal Fields As Collection, ByVal FIELDNAME As String, ByRef FieldObjectPar As Object, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal MaxLen As Integer = 32000, Optional ByVal DescriptionAndToolTip As String = "", Optional ByVal DGMLinkTable As String = "", Optional ByVal [NOT_USED] As String = "", Optional ByVal bReadOnly As Boolean = False, Optional ByVal bTotalForColumn As Boolean = False, Optional ByVal Format As String = "")
        ' Any exception below is caught at the end and reported as a developer error that names
        ' the field, so the caller goes on with its next field.
        Try
            Form.DoEvents()
            ' Fields of a joined table are handled only when TrattaCampi_AncheCampiJoin accepts
            ' the current mode; otherwise the call returns and the caller's variable is not
            ' touched.
            If DGMLinkTable <> "" Then
                If TrattaCampi_AncheCampiJoin(TIPO) = False Then
                    Exit Sub
                End If
            End If

            ' Modes that build field lists or add primary keys ignore the select-list filter. In
            ' every other mode, a non-empty ListaCampiSelect drops fields not named in it.
            Select Case TIPO
                Case TipoTrattaCampi.LoadListFields, TipoTrattaCampi.Utility_AddPKListaCampiSelect, TipoTrattaCampi.Utility_AddPKListaCampiChiave
                Case Else
                    If ListaCampiSelect <> "" Then
                        ' This is a plain substring test, so a field name that appears inside a
                        ' longer listed name also passes, e.g. CODICE passes when the list holds
                        ' CODICE2.
                        If InStr(ListaCampiSelect, FIELDNAME) = 0 Then
                            ' A CopyFromDB of a field that is not selected becomes SetDefault, so
                            ' the variable gets DefaultValue rather than a value read from the
                            ' reader.
                            If TIPO = TipoTrattaCampi.CopyFromDB Then
                                TIPO = TipoTrattaCampi.SetDefault
                            Else
                                Exit Sub
                            End If
                        End If
                    End If
            End Select

            '.COPIA X EVITARE DI SPORCARE IL VARH
            Dim FieldObject As New Object


            ' A Collection argument is unpacked into the working copy here and packed back by the
            ' output call at the end; any other argument is copied and assigned back. Branches
            ' that exit early skip the write-back.
            If TypeOf FieldObjectPar Is Collection Then
                TrattaCampi_CastCollection(GlobalIOMode.Input, FieldObject, FieldObjectPar)
            Else
                FieldObject = FieldObjectPar
            End If

            ' With IgnoreLinkTableMaster set, joined-table fields are dropped entirely and local
            ' fields keep their bare names, because the prefixing below is skipped.
            If IgnoreLinkTableMaster = True And DGMLinkTable <> "" Then
                Exit Sub
            End If

            Dim LL As String = Table
            If DGMLinkTable <> "" Then
                LL = DGMLinkTable
            End If

            'Prima di formattare il fieldname idendifico eventuali campi con FORMULE (siccome cerco solo quelli che nel nome non hanno "." non ci sono problemi)
            If IgnoreLinkTableMaster = False Then
                ' Names starting with "(" are formulas and keep their text. All others are
                ' qualified, e.g. CODICE on table ARTICOLI becomes ARTICOLI.CODICE, or the link
                ' table's name is used when DGMLinkTable is given.
                If Mid(FIELDNAME, 1, 1) = "(" Then
                Else
                    FIELDNAME = LL & "." & FIELDNAME
                End If
            End If

            '.SBOLLA SE CAMPO SINGOLO
            If W_TrattaSoloCampo <> "" Then
                ' When W_TrattaSoloCampo is set, only the named field goes on. For main-table
                ' fields, both sides lose the formula alias and the table prefix and are compared
                ' without case: "CODICE" matches "ARTICOLI.CODICE", while "ARTICOLI.CODICE2"
                ' passes InStr but fails because A = "CODICE2" and B = "CODICE".
                Dim FIELDNAME_TEMP As String = DB_NomeCampo_SenzaFormulaAS(FIELDNAME, False)
                If DGMLinkTable = "" Then
                    If InStr(UCase(FIELDNAME_TEMP), UCase(W_TrattaSoloCampo)) = 0 Then
                        Exit Sub
                    Else
                        Dim A As String = FIELDNAME_TEMP.Replace(Table & ".", "")
                        Dim B As String = W_TrattaSoloCampo.Replace(Table & ".", "")
                        If UCase(A) <> UCase(B) Then
                            Exit Sub
                        End If
                    End If
                End If

                ' Joined-table fields need an exact, case-insensitive match with the fully
                ' qualified name.
                If DGMLinkTable <> "" And UCase(W_TrattaSoloCampo) <> UCase(FIELDNAME) Then
                    Exit Sub
                End If
            End If

            ' Set before the mode switch, so it names this field even if the chosen mode fails
            ' afterwards.
            UltimoCampoTrattato = FIELDNAME

            Dim DescrizioneIntestazione As String = DescriptionAndToolTip
            Dim TooltipDescrizione As String = ""

            ' A description with several memo lines is split. The first line becomes the header,
            ' and the translated remaining lines are joined with CRLF into the tooltip. For
            ' example, "Code / Article code / Max 10" gives header "Code" and a two-line tooltip.
            ' A single line leaves the tooltip empty.
            Dim NRIGHE As Integer = NRigheCampoMemo(DescriptionAndToolTip)
            If NRIGHE > 1 Then
                DescrizioneIntestazione = Conv(RigaCampoMemo(DescriptionAndToolTip, 1), VariantType.String, "")

                For t As Integer = 2 To NRIGHE
                    TooltipDescrizione = TooltipDescrizione & Traduci(Conv(RigaCampoMemo(DescriptionAndToolTip, t), VariantType.String, ""), GlobalLanguage.Unknown, True, True, False)
                    If t < NRIGHE Then
                        TooltipDescrizione = TooltipDescrizione & vbCrLf
                    End If

                Next
            End If
            DescrizioneIntestazione = Traduci(DescrizioneIntestazione, GlobalLanguage.Unknown, True, True, False)

            Select Case TIPO
                ' SetDefault also registers the tooltip under the qualified field name. This
                ' happens only when tooltips are enabled, and only if the key is not already
                ' present, so repeated default passes do not add a duplicate key.
                Case TipoTrattaCampi.SetDefault
                    FieldObject = DefaultValue
                    ' A failure while registering the tooltip is swallowed, so the default value
                    ' still reaches the caller.
                    Try
                        If Conv(TooltipDescrizione, VariantType.String, "") <> "" Then
                            If GetGBL_MSG_TOOLTIP_SHOW() Then
                                Dim TagName As String = FIELDNAME
                                If Not GBL_MSG_TOOLTIP_NOMECAMPO.Contains(TagName) Then GBL_MSG_TOOLTIP_NOMECAMPO.Add(TooltipDescrizione, TagName)
                            End If
                        End If
                    Catch ex As Exception
                        Dim A As String = "NON DEVE PASSARE DA QUI"
                    End Try
                Case TipoTrattaCampi.CopyFromDB
                    ' Formula fields with an alias (" AS ") are not read from DBR_Salva and get
                    ' DefaultValue. Other fields are converted to the VarType of the caller's
                    ' current value, so the variable's own type drives the conversion.
                    If InStr(FIELDNAME, " AS ") = 0 Then
                        FieldObject = Conv(DBR_Salva.FieldValue(FIELDNAME), VarType(FieldObject), "")
                    Else
                        FieldObject = DefaultValue
                    End If

                    ' A null read from the reader falls back to DefaultValue before truncation.
                    If FieldObject Is Nothing Then
                        FieldObject = DefaultValue
                    End If

                    FormattaFieldObject(FieldObject, MaxLen)
                Case TipoTrattaCampi.CopyToDB
                    ' Read-only fields are never sent to the database. Other fields are appended
                    ' as name/value pairs to the Fields collection the caller passed, after string
                    ' truncation.
                    If bReadOnly Then
                        Exit Sub
                    End If

                    FormattaFieldObject(FieldObject, MaxLen)
                    Dim w As New Cls_ListFields
                    w.FieldName = FIELDNAME
                    w.FieldObject = FieldObject
                    Fields.Add(w)

                Case TipoTrattaCampi.CopyFromForm
                    If bReadOnly Then
                        Exit Sub
                    End If
                    ' CopyFromForm acts only on the one field named in Current_FieldExtValues,
                    ' which CaricaCampoToDB sets just before calling TrattaListaCampi in this
                    ' mode. Every other field exits unchanged.
                    If Current_FieldExtValues.FieldName <> FIELDNAME Then
                        Exit Sub
                    Else
                        FieldObject = Current_FieldExtValues.FieldObject
                    End If
                    FormattaFieldObject(FieldObject, MaxLen)
                ' Truncated values are queued in Ext_PropertyToForm as name/value pairs for the
                ' form side.
                Case TipoTrattaCampi.CopyToForm
                    FormattaFieldObject(FieldObject, MaxLen)

                    Dim w As New Cls_ListFields
                    w.FieldName = FIELDNAME
                    w.FieldObject = FieldObject
                    Ext_PropertyToForm.Add(w)

                Case TipoTrattaCampi.MergeFromDataRow
                    Dim FT_temp As String
                    Try
                        ' Probes the DataRow with the qualified name. If that column cannot be
                        ' read, the name is replaced by the result of DB_NomeCampo_SenzaTable, and
                        ' that name is used for the read below.
                        FT_temp = DataRow_Salva(FIELDNAME).GetType.ToString()
                    Catch ex As Exception
                        FIELDNAME = DB_NomeCampo_SenzaTable(FIELDNAME)
                    End Try


                    ' Merge keeps the variable's current value when the read fails, while
                    ' CopyFromDataRow below resets it to DefaultValue.
                    Try


                        FieldObject = Conv(DataRow_Salva(FIELDNAME), VarType(FieldObject), "")

                        FormattaFieldObject(FieldObject, MaxLen)
                    Catch ex As Exception

                    End Try
                Case TipoTrattaCampi.CopyFromDataRow
                    Dim FT_temp As String
                    Try
                        FT_temp = DataRow_Salva(FIELDNAME).GetType.ToString()
                    Catch ex As Exception
                        FIELDNAME = DB_NomeCampo_SenzaTable(FIELDNAME)
                    End Try


                    Try

                        FieldObject = Conv(DataRow_Salva(FIELDNAME), VarType(FieldObject), "")

                        FormattaFieldObject(FieldObject, MaxLen)
                    Catch ex As Exception
                        FieldObject = DefaultValue
                    End Try


                Case TipoTrattaCampi.CopyToDataRow
                    If bReadOnly Then
                        Exit Sub
                    End If
                    FormattaFieldObject(FieldObject, MaxLen)

                    Dim FT_temp As String
                    Try
                        FT_temp = DataRow_Salva(FIELDNAME).GetType.ToString()
                    Catch ex As Exception
                        FIELDNAME = DB_NomeCampo_SenzaTable(FIELDNAME)
                    End Try
                    ' The column first gets DefaultValue, so it keeps the default if the converted
                    ' value cannot be stored.
                    DataRow_Salva(FIELDNAME) = DefaultValue

                    '.@ trattamento dei valori nulli -> li trasforma in 0
                    '.(l'anomalia capita quando viene importato il record da un ADO temporaneo)

                    Try
                        DataRow_Salva(FIELDNAME) = Conv(FieldObject, VarType(FieldObject), "")
                    Catch ex As Exception
                        DataRow_Salva(FIELDNAME) = DefaultValue
                    End Try

                Case TipoTrattaCampi.LoadDataGridManagerFields
                    ' Without a single-field filter, fields already listed in
                    ' W_TrattaSoloCampo_CampiTrattati are skipped. With a filter, the field is
                    ' recorded, so a later unfiltered pass does not create its column a second
                    ' time.
                    Dim Trovato As Boolean = False
                    'x alcuni oggetti evito di caricare le colonne che non hanno senso di stare sul datagridview.  p.e. dei codici inseriti sulla tabellla JOIN
                    If W_TrattaSoloCampo = "" Then
                        For Each CampoCaricato As String In W_TrattaSoloCampo_CampiTrattati
                            If CampoCaricato = FIELDNAME Then Trovato = True
                        Next
                    Else
                        W_TrattaSoloCampo_CampiTrattati.Add(FIELDNAME)
                    End If

                    If Trovato = False Then CreaDataGridField("DGM", FIELDNAME, MaxLen, DescrizioneIntestazione, DGMLinkTable, bTotalForColumn, Format, FieldObjectPar, Nothing)


                ' The list-view modes differ only in the code string given to CreaDataGridField,
                ' and only the caption mode also passes DefaultValue.
                Case TipoTrattaCampi.LoadListViewCaption
                    CreaDataGridField("LVI", FIELDNAME, MaxLen, DescrizioneIntestazione, DGMLinkTable, bTotalForColumn, Format, FieldObjectPar, DefaultValue)
                Case TipoTrattaCampi.LoadListViewRows
                    CreaDataGridField("LVR", FIELDNAME, MaxLen, DescrizioneIntestazione, DGMLinkTable, bTotalForColumn, Format, FieldObjectPar, Nothing)

                Case TipoTrattaCampi.LoadListViewRows_FromObject
                    CreaDataGridField("LVC", FIELDNAME, MaxLen, DescrizioneIntestazione, DGMLinkTable, bTotalForColumn, Format, FieldObjectPar, Nothing)

                Case TipoTrattaCampi.LoadListFields
                    ' The VarType of the working value describes the field's type in the list.
                    LoadListField(FIELDNAME, DGMLinkTable, DescrizioneIntestazione, MaxLen, VarType(FieldObject))
                Case TipoTrattaCampi.PrintSetting
                    ' Print modes use the name without any formula alias as the key.
                    FIELDNAME = DB_NomeCampo_SenzaFormulaAS(FIELDNAME, False)
                    Print_LoadModuleCollection(FIELDNAME, DescrizioneIntestazione, MaxLen)

                Case TipoTrattaCampi.PrintCapture
                    FIELDNAME = DB_NomeCampo_SenzaFormulaAS(FIELDNAME, False)
                    FormattaFieldObject(FieldObject, MaxLen)
                    Try
                        ' Any earlier value under the same key is removed first, so a second
                        ' capture replaces it. If adding the value fails, an empty string is
                        ' stored under the key instead.
                        If PrintCollectionValue.Contains(FIELDNAME) Then PrintCollectionValue.Remove(FIELDNAME)
                    Catch ex As Exception
                    End Try
                    Try
                        PrintCollectionValue.Add(FieldObject, FIELDNAME)
                    Catch ex As Exception
                        PrintCollectionValue.Add("", FIELDNAME)
                    End Try

                ' GetDefault fills a null column of DataRow_Salva with DefaultValue, first under
                ' the qualified name and then under the DB_NomeCampo_SenzaTable name. Each attempt
                ' swallows its own error, so a missing column under one name does not block the
                ' other. The caller's variable is written back unchanged.
                Case TipoTrattaCampi.GetDefault
                    Try
                        If DataRow_Salva.IsNull(FIELDNAME) Then
                            DataRow_Salva(FIELDNAME) = DefaultValue
                        End If
                    Catch ex As Exception
                        Dim A As String = ""
                    End Try

                    Try
                        FIELDNAME = DB_NomeCampo_SenzaTable(FIELDNAME)


                        If DataRow_Salva.IsNull(FIELDNAME) Then
                            DataRow_Salva(FIELDNAME) = DefaultValue
                        End If
                    Catch ex As Exception
                        Dim A As String = ""
                    End Try

                Case TipoTrattaCampi.Utility_CollReplaceText
                    ' The case matches only when the name equals its own stripped form or Table
                    ' plus that form, which leaves out link-table fields. The placeholder is the
                    ' name wrapped in "#", e.g. "#ARTICOLI.CODICE#".
                    Select Case FIELDNAME
                        Case DB_NomeCampo_SenzaTable(FIELDNAME), Table & "." & DB_NomeCampo_SenzaTable(FIELDNAME)
                            WordCollReplaceText_RT.OldString = "#" & FIELDNAME & "#"
                            WordCollReplaceText_RT.NewString = Conv(FieldObject, VariantType.String, "")
                            WordCollReplaceText.Add(WordCollReplaceText_RT)
                    End Select

                Case TipoTrattaCampi.Utility_GetStringKeyValue
                    ' Appends the key value and a comma to StringKeyValue, e.g. keys 10 and "A"
                    ' give "10,A,". If both readers are set, DBR_Salva wins because it is read
                    ' last. The caller must reset StringKeyValue between records.
                    Select Case FIELDNAME
                        Case DB_NomeCampo_SenzaTable(FIELDNAME), Table & "." & DB_NomeCampo_SenzaTable(FIELDNAME)
                            Dim FSTR As String = Nothing
                            If LoadGrid_DataReader IsNot Nothing Then
                                FSTR = LoadGrid_DataReader.FieldValue(FIELDNAME).ToString
                            End If
                            If DBR_Salva IsNot Nothing Then FSTR = Conv(DBR_Salva.FieldValue(FIELDNAME), VariantType.String, "")


                            If FSTR IsNot Nothing Then
                                StringKeyValue = StringKeyValue & FSTR & ","
                            End If
                    End Select

                Case TipoTrattaCampi.Utility_AddPKListaCampiSelect
                    ' Adds the key to the front only when a select list exists and lacks it, e.g.
                    ' "ARTICOLI.DESCR" becomes "ARTICOLI.CODICE, ARTICOLI.DESCR".
                    If ListaCampiSelect <> "" Then
                        If InStr(ListaCampiSelect, FIELDNAME) = 0 Then ListaCampiSelect = FIELDNAME & ", " & ListaCampiSelect
                    End If

                Case TipoTrattaCampi.Utility_AddPKListaCampiChiave
                    ' Appends the key with a ", " separator unless it is already present, so the
                    ' first key is added without a leading comma.
                    If InStr(ListaCampiChiave, FIELDNAME) = 0 Then
                        If Conv(ListaCampiChiave, VariantType.String, "") <> "" Then
                            ListaCampiChiave = ListaCampiChiave & ", "
                        End If
                        ListaCampiChiave = ListaCampiChiave & FIELDNAME
                    End If


                Case TipoTrattaCampi.LoadGridWpf
                    Dim CreaCampo As Boolean = True
                    ' A non-null LoadGridViewOnly limits the WPF grid to the names it lists,
                    ' compared without case.
                    If LoadGridViewOnly IsNot Nothing Then
                        CreaCampo = False
                        For Each cp As String In LoadGridViewOnly
                            If UCase(FIELDNAME) = UCase(cp) Then
                                CreaCampo = True
                                Exit For
                            End If
                        Next
                    End If
                    If CreaCampo = True Then
                        FIELDNAME = LoadGridWpf_AggiungiASaNomeCampo(FIELDNAME)
                        ' 11-06-2020 x la griglia cmq occorre calcolarsi la larghezza default
                        Dim LarghezzaColonnaDefault As Integer = 100
                        ' The width depends on MaxLen: 3 gives 40, 5 gives 65, 10 gives 90, 20
                        ' gives 160, and the default 32000 gives 250.
                        If MaxLen < 4 Then
                            LarghezzaColonnaDefault = 40
                        ElseIf MaxLen < 7 Then
                            LarghezzaColonnaDefault = MaxLen * 13
                        ElseIf MaxLen < 11 Then
                            LarghezzaColonnaDefault = MaxLen * 9
                        ElseIf MaxLen < 25 Then
                            LarghezzaColonnaDefault = MaxLen * 8
                        Else
                            LarghezzaColonnaDefault = 250
                        End If

                        ' The column type comes from the runtime value. A Nothing value makes
                        ' GetType throw, so String is kept.
                        Dim FullType As Type = GetType(String)
                        Try
                            FullType = FieldObject.GetType
                        Catch ex As Exception
                        End Try

                        LoadGridWpf_UC_ListView.AddColumn(FIELDNAME, LarghezzaColonnaDefault, DescrizioneIntestazione, FullType, , , , , Format, False)
                    End If

                Case Else
                    ' An unsupported mode is reported as a developer error, but the write-back
                    ' below still runs.
                    Dim MyErr As New Errore
                    'CASISTICA NON CONSENTITA
                    MyErr.ManagedInternalError("", Me.[GetType].ToString, ErrInt.Developer, "CASISTICA NON CONSENTITA : " & TIPO.ToString, Nothing, False)

            End Select
            '.END SELECT

            If TypeOf FieldObjectPar Is Collection Then
                ' Reached only when no branch exited early, e.g. read-only fields in write modes
                ' and non-matching fields in CopyFromForm leave the caller's variable as it was.
                TrattaCampi_CastCollection(GlobalIOMode.Output, FieldObject, FieldObjectPar)
            Else
                FieldObjectPar = FieldObject
            End If

        Catch ex As Exception
            ' The message names the qualified field when the failure happens after prefixing.
            Dim E As New Errore
            E.ManagedInternalError("", Me.[GetType].ToString, ErrInt.Developer, "Parametri impostati non correttamente sul campo " & FIELDNAME, Nothing, False)
        End Try
    End Sub

    ''' <summary>
    ''' Truncates only String values, and only when MaxLen is below the 32000 default, e.g.
    ''' "ABCDEFG" with MaxLen 5 becomes "ABCDE". Other types and Nothing pass through unchanged.
    ''' </summary>
    Private Sub FormattaFieldObject(ByRef FieldObject As Object, Optional ByVal MaxLen As Integer = 32000)
        'CONTROLLO DELLA LUNGHEZZA DEI CAMPI STRINGA
        If MaxLen < 32000 Then
            If VarType(FieldObject) = VariantType.String Then
                FieldObject = Left(FieldObject, MaxLen)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Turns one field into a Cls_FieldSQLCommand with the SQL text built by ConvertSQL from the
    ''' value's runtime type name, using an empty type for Nothing, and appends it to oFieldValues.
    ''' </summary>
    Private Sub CaricaCampoToDB(ByVal FIELDNAME As String, ByVal FieldObject As Object, ByVal oFieldValues As Collection, ByVal oFieldExtValues As Collection)
        Dim Field As Cls_FieldSQLCommand
        Field.FieldName = FIELDNAME

        'CONVERTE IL DATO APPLICATIVO IN UN CAMPO FORMATO PER IL DATABASE

        Dim FIELDSQLVALUE As String = ""
        Dim FIELDTYPE As String = ""
        If Not FieldObject Is Nothing Then
            FIELDTYPE = FieldObject.GetType.ToString()
        End If

        FIELDSQLVALUE = ConvertSQL(FieldObject, FIELDTYPE, False)



        Field.FieldSQLValue = FIELDSQLVALUE
        Field.OriginalObject = FieldObject

        '.SE SONO IN CREAZIONE E SONO FUORI DALL AMBITO DEL CARICAMENTO DEL FORM GENERICO IL VALORE VIENE RIPRESO DAL FORM (INDIPENDENTEMENTE DAL FATTO CHE SIA STATO SPORCATO DA DEI BIND ED LE OPERAZIONI NON AVVENGANO NELLO STESSO ORDINE)

        If Not oFieldExtValues Is Nothing Then
            ' The first form-supplied entry with the same name replaces the SQL text and the
            ' object. It is also pushed back into the class through CopyFromForm, so the property
            ' matches what gets written.
            For Each k As Cls_FieldSQLCommand In oFieldExtValues
                If FIELDNAME = k.FieldName Then
                    Field.FieldSQLValue = k.FieldSQLValue
                    Field.OriginalObject = k.OriginalObject
                    Current_FieldExtValues.FieldName = FIELDNAME
                    Current_FieldExtValues.FieldObject = k.OriginalObject
                    TrattaListaCampi(TipoTrattaCampi.CopyFromForm)
                    Exit For
                End If
            Next
        End If

        oFieldValues.Add(Field)

    End Sub


    '############################################################################################
    '@ CARICAMENTO DB

    '### LISTA DELLE CHIAVI

    Protected Sub ListaChiaviToDB()

        ' Order matters: clear both key lists, let the override collect keys in CopyToDB mode,
        ' convert each key without form overrides, then copy the result.
        PulisciListaChiavi()
        TrattaListaChiavi(TipoTrattaCampi.CopyToDB)
        Dim l As Cls_ListFields,
            tmpFieldSQLCommand As Cls_FieldSQLCommand

        'carico le chiavi nella lista delle chiavi
        For Each l In ListPrimaryKeys
            CaricaCampoToDB(l.FieldName, l.FieldObject, PrimaryKeyValues, Nothing)
        Next
        ClearCollection(UltimoRecordGestito)

        ' The snapshot in UltimoRecordGestito is built from new objects, kept apart from the
        ' entries in PrimaryKeyValues.
        For Each tmpFieldSQLCommand In PrimaryKeyValues
            Dim tmpFieldSQLCommandRIS As New Cls_FieldSQLCommand
            tmpFieldSQLCommandRIS.FieldName = tmpFieldSQLCommand.FieldName
            tmpFieldSQLCommandRIS.FieldSQLValue = tmpFieldSQLCommand.FieldSQLValue
            tmpFieldSQLCommandRIS.OriginalObject = tmpFieldSQLCommand.OriginalObject
            UltimoRecordGestito.Add(tmpFieldSQLCommandRIS)

        Next

    End Sub

    Protected Sub PulisciListaChiavi()
        ClearCollection(ListPrimaryKeys)
        ClearCollection(PrimaryKeyValues)
    End Sub


    ''' <summary>
    ''' Empty here, so without an override ListaChiaviToDB yields no keys.
    ''' </summary>
    Protected Overridable Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
    End Sub


    '### LISTA DEI CAMPI

    Protected Sub ListaCampiToDB()
        ' Same flow as the keys, but form values held in FieldExtValues can override each field's
        ' SQL text.
        PulisciListaCampi()
        TrattaListaCampi(TipoTrattaCampi.CopyToDB)

        For Each l As Cls_ListFields In ListFields
            CaricaCampoToDB(l.FieldName, l.FieldObject, FieldValues, FieldExtValues)
        Next

    End Sub
    Protected Sub PulisciListaCampi()
        ClearCollection(ListFields)
        ClearCollection(FieldValues)
    End Sub
    ''' <summary>
    ''' Empty here, so without an override the field lists stay empty and the SetDefault and
    ''' CopyToDB passes do nothing.
    ''' </summary>
    Protected Overridable Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
    End Sub
    Protected Overridable Sub TrattaListaCampiXML(ByVal TIPO As TipoTrattaCampi)
    End Sub
    '############################################################################################


    Public Sub SetDefaultListaChiavi()
        ' Runs the key hook in SetDefault mode, so each key variable passed to TrattaCampi
        ' receives its DefaultValue.
        TrattaListaChiavi(TipoTrattaCampi.SetDefault)
    End Sub
    Public Sub SetDefaultListaCampi()
        TrattaListaCampi(TipoTrattaCampi.SetDefault)
    End Sub
    Public Sub SetDefaultDettagliListaCampi(ByRef CurrentObject As Object)
        TrattaDettagliListaCampi(TipoTrattaCampi.SetDefault, CurrentObject, "")
    End Sub

    ''' <summary>
    ''' The base FROM clause names only the main table, e.g. "FROM ARTICOLI". Join clauses come from
    ''' overrides.
    ''' </summary>
    Public Overridable Function ComponiFromJoin() As String
        Return "FROM " & Table
    End Function
    ''' <summary>
    ''' The detail structure is ignored here, so the result is the same main-table clause.
    ''' </summary>
    Public Overridable Function ComponiFromJoin_Details(ByVal StruttDetail As Object) As String
        Return "FROM " & Table
    End Function


    '############# CREARE UNA NUOVA CLASSE DA INCLUDERE CON MOD
    Protected Overridable Function Salva_ValidaClasse() As Integer
        ' The flag is cleared just before it is tested, so here the NoValidate branch is not taken
        ' and the function ends without a Return, yielding the Integer default 0.
        ValidateOnError = False
        ValidateError = ""
        '@ RITORNARE >> NA = NON SO; -1=non so; 1=ok; 3 = ritorna con eccezione
        Dim VarResult As Boolean = False
        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If
    End Function

End Class
