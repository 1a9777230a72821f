''' <summary>
''' Loads, shows, validates, saves and deletes the lines of TA_TAGLIECOLORI that share one type
''' (TipoTC, "T" by default) and one code, keeping each line's TA_DESCRI as a TaglieColori_Riga in
''' the TaglieColori_Righe collection. W_TipoTC and W_Codice are the shared state:
''' WhereTaglieColori_Righe turns them into the filter used by loading, saving and deleting, unless
''' WhereClause is set. Elimina always replaces W_Codice, while Salva and the load, save and delete
''' helpers do so only when given a non-empty code. Rows reach a WPF list view through
''' RefreshListView_Righe, and TrattaDettagliListaCampi maps Descri onto the TA_DESCRI column.
''' </summary>
Public Structure TaglieColori_Riga
    Dim Descri As String

    ''' <summary>
    ''' The parameter is ignored; a row built this way has Descri = Nothing.
    ''' </summary>
    Sub New(ByVal NOP As Integer)
    End Sub
End Structure

Public Class TaglieColori
    Inherits ClsB_Base.DBClass
    ''' <summary>
    ''' Type and code of the lines handled; both feed the WHERE clause and the TA_TC and TA_CODICE
    ''' values written on save.
    ''' </summary>
    Protected W_TipoTC As String
    Protected W_Codice As String

    ''' <summary>
    ''' Sets up the transaction, defaults, optional management window and key, then loads the lines
    ''' when LoadDetails is True; passing a list view also calls RefreshListView_Righe(False), which
    ''' queries the lines again with TA_TAGLIECOLORI.*.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub New(Optional ByVal TipoTC As String = "T", _
        Optional ByVal Codice As String = "", _
        Optional ByVal LoadDetails As Boolean = True, _
        Optional ByVal DG_TaglieColori_Riga As Object = Nothing, _
        Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing, _
        Optional ByVal NascondiColonneDettaglioRidondanti As Boolean = False, _
        Optional ByVal iTaglieColori_Righe_LV As ClsB_BaseUC.UCWPF_SuperListView = Nothing)

        If ClsFather IsNot Nothing Then
            Me.SetTransactionObject(ClsFather)
        End If

        Me.SetPropertiesDefault()

        ' The management window lists only TA_DESCRI, sorted by it.
        If Gea.GBL_TABE00_GESTWND = True Then

            Me.WindowGestione_DLL = "RentaRen.dll"
            Me.WindowGestione_Nome = "TABE02TC_WPF"

            Dim C_CampiInListView(0) As String
            C_CampiInListView(0) = "TA_DESCRI"
            Me.WindowGestione_SoloCampiInGriglia = C_CampiInListView

            Me.WindowGestione_OrderByGriglia = "TA_DESCRI"

        End If

        Me.Table = "TA_TAGLIECOLORI"
        Me.W_TipoTC = TipoTC
        Me.W_Codice = Codice

        ' Type and code are joined with no separator, e.g. TipoTC T and code 01 give "TaglieColori
        ' Cod. T01".
        Me.DescrizioneOggettoDBClass = "TaglieColori Cod. " & W_TipoTC & W_Codice

        If LoadDetails = True Then
            Me.LoadTaglieColori_Righe()
        End If

        ' Stored before the refresh because RefreshListView_Righe does nothing while this field is
        ' Nothing.
        Me.TaglieColori_Righe_LV = iTaglieColori_Righe_LV
        If Me.TaglieColori_Righe_LV IsNot Nothing Then
            'Refresh listview
            Me.RefreshListView_Righe(False)
        End If

    End Sub

    ''' <summary>
    ''' With TuttiICampi False the list shows only TA_DESCRI and the query reads TA_TAGLIECOLORI.*;
    ''' with True the column restriction is cleared and the query uses *. The query runs only when
    ''' ReloadDataSetOnly is False; otherwise LoadWPFListView_Details is called without reloading
    ''' the lines.
    ''' </summary>
    Public Sub RefreshListView_Righe(Optional ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        Dim StringCampi As String = "*"

        If Me.TaglieColori_Righe_LV IsNot Nothing Then

            If TuttiICampi = True Then

                Me.TaglieColori_Righe_LV_SoloCampi = Nothing
            Else

                Dim CampiDettagliDaLegge(0) As String

                CampiDettagliDaLegge(0) = "TA_DESCRI"

                StringCampi = "TA_TAGLIECOLORI.*"

                Me.TaglieColori_Righe_LV_SoloCampi = CampiDettagliDaLegge
            End If


            If ReloadDataSetOnly = False Then
                'Esegue ricerca dati
                Me.IgnoreLinkTableDetails = False
                Me.LoadTaglieColori_Righe(, StringCampi)

            End If

            MyBase.LoadWPFListView_Details(Me.TaglieColori_Righe_LV, Me.TaglieColori_Righe, Me.TaglieColori_Riga_Current, _
                                        Me.TaglieColori_Righe_LV_SoloCampi, _
                                        ReloadDataSetOnly, "", False)

        End If

    End Sub
    Public Sub LoadWPFListView_Details_Personalizzato()

    End Sub

    ''' <summary>
    ''' Fills the given list view straight from a DataSet rather than from TaglieColori_Righe;
    ''' WhereOption is appended verbatim, so it must begin with WHERE or be empty, and W_TipoTC and
    ''' W_Codice play no part. The DataSet is handed to SetControl before DBMaster is closed, then
    ''' the detail field list is rebuilt for the current row.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub RefreshListView_Righe_FixedColumn(ByVal WPF_SuperListView As ClsB_BaseUC.UCWPF_SuperListView, ByVal WhereOption As String)

        Me.CurrentWPF_ListView = WPF_SuperListView

        Me.IgnoreLinkTableDetails = False

        Dim StringSql As String
        StringSql = "SELECT TA_TAGLIECOLORI.* " & Me.ComponiFromJoinTaglieColori_Righe & " " & WhereOption

        Dim DBMaster As New ClsB_Base.DBMaster

        DBMaster.Open(, , StringSql)

        Me.CurrentWPF_ListView.SetControl(DBMaster.DS)

        DBMaster.Close()
        DBMaster = Nothing

        Me.TrattaDettagliListaCampi(ClsB_Base.DBClass.TipoTrattaCampi.Tutti, Me.TaglieColori_Riga_Current)

    End Sub

    ''' <summary>
    ''' When GetGBL_TAGLIECOLORI_COD1044 is on, no two lines may share the first four characters of
    ''' Descri; the check relies on TableKeys accepting each key only once.
    ''' </summary>
    Protected Overloads Overrides Function Salva_ValidaClasse() As Integer

        Me.ValidateOnError = False
        Me.ValidateError = ""

        '*****************************
        '*Attenzione: La verifica deve essere effettuata per ogni valore della chiave

        If Gea.GetGBL_TAGLIECOLORI_COD1044 = True Then

            Dim TableKeys As Collection = New Collection
            Dim Riga As TaglieColori_Riga
            Dim Key As String

            For Each Riga In Me.TaglieColori_Righe
                Try
                    ' Mid returns the whole text when Descri is shorter than four characters, so
                    ' "RO" is its own key.
                    Key = Mid(Riga.Descri, 1, 4)
                    ' Add throws when the key is already present, and Collection keys ignore case,
                    ' so "Rosso" followed by "ROSSA" lands in the Catch with key ROSS.
                    TableKeys.Add(Key, Key)
                Catch ex As Exception
                    Me.ErroreValidazione("Non possono esistere taglie/colori che iniziano con gli stessi primi 4 caratteri : " + ClsB_Base.Global.Conv(Riga.Descri, VariantType.String, ""), "")
                End Try
            Next

        End If

        If Me.ValidateOnError = True Then
            Return ErrInt.NoValidate
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Validates first and stops with DBClassErrore on a positive code; lines are written only when
    ''' SaveDetails is True, which is not the default.
    ''' </summary>
    Public Overloads Function Salva(Optional ByVal NoVerify As Boolean = True, _
                           Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, _
                           Optional ByVal LabelValidate As Object = Nothing, _
                           Optional ByVal CodiceInp As String = "", _
                           Optional ByVal SaveDetails As Boolean = False) As Integer


        If CodiceInp <> "" Then
            Me.W_Codice = CodiceInp
        End If

        DBCLASS_ULTERR = Salva_ValidaClasse()
        If DBCLASS_ULTERR > 0 Then
            Return MyBase.DBClassErrore(DBCLASS_ULTERR)
        End If


        If SaveDetails = True Then
            ' DBCLASS_ULTERR is 0 or negative here, and SommaErrore combines it with the save
            ' result.
            DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, Me.SaveTaglieColori_Righe(Me.W_Codice))
        End If

        Return DBCLASS_ULTERR
    End Function

    ''' <summary>
    ''' Always takes Codice as the new W_Codice; with DeleteDetails False it deletes nothing and
    ''' returns DBCLASS_ULTERR as it already stands.
    ''' </summary>
    Public Overloads Function Elimina(ByVal Codice As String, _
                                      Optional ByVal NOT_USED As Object = Nothing, _
                                      Optional ByVal DeleteDetails As Boolean = True, _
                                      Optional ByVal LabelValidate As Object = Nothing) As Integer

        Me.W_Codice = Codice

        If DeleteDetails = True Then

            DBCLASS_ULTERR = ClsB_Base.Global.SommaErrore(DBCLASS_ULTERR, Me.DeleteTaglieColori_Righe(Me.W_Codice))
        End If

        Return DBCLASS_ULTERR
    End Function

    Public ReadOnly Property Codice() As String
        Get
            Return W_Codice
        End Get
    End Property
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi, _
                    ByRef CurrentObject As Object, _
                    Optional ByVal ValueType As String = "")
        Dim P As Integer
        Dim NomeClasse As String

        ' On the first pass the type name is taken from CurrentObject; when that is Nothing, a new
        ' row object is first created for the current detail table.
        If ValueType = "" Then
            'Controlli al primo passaggio
            If CurrentObject Is Nothing Then

                Select Case Me.CurrentTableDatails

                    Case Me.Table_Details_Righe

                        Dim Det As New TaglieColori_Riga
                        CurrentObject = Det
                    Case Else
                        ClsB_Base.Global.ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" + ClsB_Base.Global.Conv(Me.CurrentTableDatails, VariantType.String, "") + ")", Nothing)
                End Select
            End If

            If Not (CurrentObject Is Nothing) Then
                ValueType = CurrentObject.GetType.ToString
            End If

        End If

        ' The class name is the text after the first dot: "LormeTo.TaglieColori_Riga" gives
        ' "TaglieColori_Riga".
        P = InStr(ValueType, ".")
        NomeClasse = ValueType
        If P > 0 Then
            NomeClasse = Mid(ValueType, P + 1)
        End If

        ' Only TaglieColori_Riga is mapped; any other class name does nothing.
        Select Case NomeClasse

            Case "TaglieColori_Riga"
                ' Det is an unboxed copy of the structure, so changes reach the caller only
                ' through the assignment back to CurrentObject below.
                Dim Det As TaglieColori_Riga = CurrentObject
                Me.CurrentTableDatails = Me.Table_Details_Righe
                Me.TrattaDettagliCampi(TIPO, Me.ListFields_Details, "TA_DESCRI", Det.Descri, , 20, _
                    "Opzioni disponibili")

                CurrentObject = Det
            Case Else

        End Select

    End Sub


    ''' <summary>
    ''' Reads the lines for the current filter into TaglieColori_Righe and
    ''' TaglieColori_Riga_Current, ordered by TA_CODICE then TA_PROGR; EleCampi is the column list,
    ''' * by default.
    ''' </summary>
    Public Sub LoadTaglieColori_Righe(Optional ByVal CodiceInp As String = "", Optional ByVal EleCampi As String = "*")
        Dim StringSql As String

        If CodiceInp <> "" Then
            Me.W_Codice = CodiceInp
        End If

        StringSql = ""
        StringSql = StringSql & "SELECT " & EleCampi & " " & Me.ComponiFromJoinTaglieColori_Righe & " " & Me.WhereTaglieColori_Righe & " ORDER BY TA_CODICE, TA_PROGR"

        MyBase.ReadTableDetails(StringSql, Me.TaglieColori_Righe, Me.TaglieColori_Riga_Current, Me.Table_Details_Righe)

    End Sub

    ''' <summary>
    ''' Any non-empty WhereClause replaces the type and code filter for loading, saving and deleting
    ''' alike.
    ''' </summary>
    Private Function WhereTaglieColori_Righe() As String
        If Me.WhereClause = "" Then
            Return "WHERE TA_TC = " & ClsB_Base.DBFunct.CSQL(Me.W_TipoTC, ClsB_Base.ConvSQL.Stringa, False) & " AND TA_CODICE = " & ClsB_Base.DBFunct.CSQL(Me.Codice, ClsB_Base.ConvSQL.Stringa, False)
        Else
            Return Me.WhereClause
        End If
    End Function
    ''' <summary>
    ''' The detail table is the same TA_TAGLIECOLORI as the master table, so the result is "FROM
    ''' TA_TAGLIECOLORI".
    ''' </summary>
    Public Function ComponiFromJoinTaglieColori_Righe() As String
        Dim StringSql As String
        StringSql = ""
        StringSql = StringSql & Me.Table_Details_Righe

        StringSql = "FROM " & StringSql

        Return StringSql
    End Function


    ''' <summary>
    ''' Field initialisers run before the constructor body, so this is already set when the
    ''' constructor loads the lines.
    ''' </summary>
    Private Table_Details_Righe As String = "TA_TAGLIECOLORI"

    Private Function DeleteTaglieColori_Righe(Optional ByVal CodiceInp As String = "") As Integer
        If CodiceInp <> "" Then
            Me.W_Codice = CodiceInp
        End If

        ' Removes every line matched by WhereTaglieColori_Righe.
        Return MyBase.DeleteRecordsDetails(Me.Table_Details_Righe, Me.WhereTaglieColori_Righe, "Dettagli non eliminati")
    End Function

    ''' <summary>
    ''' Holds one TaglieColori_Riga per line, in TA_PROGR order after a load.
    ''' </summary>
    Public TaglieColori_Righe As New Collection
    Public TaglieColori_Riga_Current As TaglieColori_Riga

    Private TaglieColori_Righe_LV As Object = Nothing
    Public TaglieColori_Righe_LV_SoloCampi() As String = Nothing

    ''' <summary>
    ''' Writes TaglieColori_Righe back for the current filter, passing the fixed fields TA_TC,
    ''' TA_CODICE and TA_PROGR (the literal "*PROGR*") to WriteRecordsDetails alongside the lines.
    ''' </summary>
    Public Function SaveTaglieColori_Righe(Optional ByVal CodiceInp As String = "") As Integer
        If CodiceInp <> "" Then
            Me.W_Codice = CodiceInp
        End If

        Dim Lf As New Collection
        Dim objField As ClsB_Base.Cls_ListFields

        objField.FieldName = "TA_TC"
        objField.FieldObject = Me.W_TipoTC
        Lf.Add(objField)

        objField.FieldName = "TA_CODICE"
        objField.FieldObject = Me.Codice
        Lf.Add(objField)

        objField.FieldName = "TA_PROGR"
        objField.FieldObject = "*PROGR*"
        Lf.Add(objField)

        Return Me.WriteRecordsDetails(Me.TaglieColori_Righe, Me.TaglieColori_Riga_Current, Lf, Me.Table_Details_Righe, Me.WhereTaglieColori_Righe)
    End Function
End Class
