' Reads, validates, saves and deletes a promotion: a header row in LS_PROMOZIONE_T and its detail
' rows in LS_PROMOZIONE_D, built on the DBClass base through overridden hooks. TrattaListaChiavi
' and TrattaListaCampi map header fields to columns, and TrattaDettagliListaCampi maps each
' Promozioni_Righe row to detail columns. Detail rows live in Promozioni_Rigas and are always
' filtered by the header code in WherePromozioni_Riga, so _Codice must hold the right code before
' details are loaded, saved or deleted. Salva and Elimina wrap the optional detail save or delete
' between the base Start and Stop calls and merge the error codes with SommaErrore. An optional
' WPF list view shows the detail rows.
Imports ClsB_Base.Global
Imports ClsB_Base.DBClass.TipoTrattaCampi
Imports ClsB_Base.DBClass
Imports ClsB_Base.DBFunct
Imports ClsB_Base
''' <summary>
''' One detail row of a promotion. It is a Structure, so each copy taken out of a collection or an
''' Object is independent of the stored one.
''' </summary>
Public Structure Promozioni_Righe
    Public CodArt As String
    Public CodArt_Desc As String
    Public Prezzo As GEA_Prezzi
    Public ScValore As Double
    Public NPezziMin As Single
    Public QtaM As Single
    Public QtaN As Single
    Public Bollini As Single
    Public BollinixPezzi As Single
    Public CodArtOmaggio As String
    Public CodArtOmaggio_Desc As String
    Public CategoriaFidelity As Single
    Public MixMatch As Single

    ''' <summary>
    ''' Sets every string to "" and every number to 0, and hands the price reset to
    ''' GEA_Prezzi.SetDefault.
    ''' </summary>
    Public Sub SetDefault()
        Me.CodArt = ""
        Me.CodArt_Desc = ""
        Me.Prezzo.SetDefault()
        Me.ScValore = 0
        Me.NPezziMin = 0
        Me.QtaM = 0
        Me.QtaN = 0
        Me.Bollini = 0
        Me.BollinixPezzi = 0
        Me.CodArtOmaggio = ""
        Me.CodArtOmaggio_Desc = ""
        Me.CategoriaFidelity = 0
        Me.MixMatch = 0
    End Sub
End Structure
Public Class Promozioni
    Inherits ClsB_Base.DBClass

    'attributi della classe

    Private Table_Details_Promozioni_Riga As String = "LS_PROMOZIONE_D"

    ''' <summary>
    ''' Key of the header row (LS_COD). An empty value skips the read in the constructor, and
    ''' Salva_SettaProprietaClasse rejects both "" and "*INS*".
    ''' </summary>
    Private _Codice As String = ""
    Public DataInizio As Date
    Public DataFine As Date
    Public Note As String
    ''' <summary>
    ''' Both collections are written to single columns (LS_LISTA_NLIS, LS_LISTA_CLIENTI) through
    ''' TrattaCampi, with a length of 32000.
    ''' </summary>
    Public cNLis As New Collection
    Public cClifor As New Collection
    Public Lunedi As Boolean
    Public Martedi As Boolean
    Public Mercoledi As Boolean
    Public Giovedi As Boolean
    Public Venerdi As Boolean
    Public Sabato As Boolean
    Public Domenica As Boolean
    Public DalleOre As Date
    Public AlleOre As Date


    ''' <summary>
    ''' Rows from LS_PROMOZIONE_D for the current code, filled by ReadTableDetails in LS_PROGR
    ''' order. Promozioni_Riga_Current is the row passed along with the collection to the base read,
    ''' write and list view calls.
    ''' </summary>
    Public Promozioni_Rigas As New Collection
    Public Promozioni_Riga_Current As Promozioni_Righe
    ''' <summary>
    ''' Set only in the constructor. While it is Nothing, RefreshListView_Promozioni_Riga does
    ''' nothing.
    ''' </summary>
    Private Promozioni_Riga_LV As Object = Nothing
    ''' <summary>
    ''' Column names shown in the list view. Nothing means no filter.
    ''' </summary>
    Public Promozioni_Riga_LV_SoloCampi() As String = Nothing

    ''' <summary>
    ''' Order matters here: Table is set before ReadTable, the header is read only when a code is
    ''' given, then details load if asked. A list view triggers its own load and a full refresh.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub New(Optional ByVal CodInput As String = "", Optional ByVal LoadDetails As Boolean = False, Optional ByVal DG_DistBase As Object = Nothing, Optional ByVal iPromozioni_Riga_LV As ClsB_BaseUC.UCWPF_SuperListView = Nothing)
        MyBase.SetPropertiesDefault()

        _Codice = CodInput

        Me.Table = "LS_PROMOZIONE_T"

        DescrizioneOggettoDBClass = "Promozione " & "Codice " & _Codice

        'Riempimento automatico!
        If _Codice <> "" Then ReadTable()

        If LoadDetails Then
            LoadPromozioni_Riga()
        End If

        'Inizializzo il ListView GESTENDO se il contenuto riguarda il costruttore...
        Me.Promozioni_Riga_LV = iPromozioni_Riga_LV

        ' In a single-line If, both statements after Then depend on the condition. Refresh with
        ' False reloads the rows again using the restricted column list.
        If Me.Promozioni_Riga_LV IsNot Nothing Then LoadPromozioni_Riga() : RefreshListView_Promozioni_Riga(False)
    End Sub

    ''' <summary>
    ''' With the default ReloadDataSetOnly=True, the existing Promozioni_Rigas is only rebound to
    ''' the view. With False, the rows are first re-read from the database. TuttiICampi=False limits
    ''' both the SELECT list and the shown columns.
    ''' </summary>
    Public Sub RefreshListView_Promozioni_Riga(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        Dim ELE_CAMPI As String = "*"

        If Me.Promozioni_Riga_LV IsNot Nothing Then
            If Not TuttiICampi Then
                Me.Promozioni_Riga_LV_SoloCampi = {"LS_CODART", "MA_DESCRI", "LS_PREZZO", "LS_SC1", "LS_SCVALORE", "LS_NPEZZIMIN", "LS_M", "LS_N"}
                ' Selects every detail column plus MA_ANAG.MA_DESCRI. For example,
                ' "LS_PROMOZIONE_D.*, MA_ANAG.MA_DESCRI ".
                ELE_CAMPI = Table_Details_Promozioni_Riga & ".*" & ", " & "MA_ANAG.MA_DESCRI "
            Else
                Me.Promozioni_Riga_LV_SoloCampi = Nothing
            End If
            If ReloadDataSetOnly = False Then
                ' Cleared before the reload because the column list names MA_ANAG.MA_DESCRI, which
                ' exists only when the MA_ANAG link is part of the FROM clause built by
                ' ComponiFromJoinPromozioni_Riga.
                Me.IgnoreLinkTableDetails = False
                LoadPromozioni_Riga(, ELE_CAMPI)
            End If

            LoadWPFListView_Details(Me.Promozioni_Riga_LV, Me.Promozioni_Rigas, Me.Promozioni_Riga_Current, Me.Promozioni_Riga_LV_SoloCampi, ReloadDataSetOnly)

        End If
    End Sub

    ''' <summary>
    ''' The single primary key is LS_COD, bound to _Codice with a length of 20.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_COD", _Codice, "", 20, "Codice")
    End Sub

    ''' <summary>
    ''' The same list serves every TIPO the base class passes, so adding a header column means
    ''' adding one TrattaCampi line here. The weekday flags default to True and the dates default to
    ''' today.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        TrattaCampi(TIPO, Me.ListFields, "LS_DATAINIZIO", DataInizio, Now.Date, 10, "Data Inizio Promozione")
        TrattaCampi(TIPO, Me.ListFields, "LS_DATAFINE", DataFine, Now.Date, 10, "Data Fine Promozione")
        TrattaCampi(TIPO, Me.ListFields, "LS_NOTE", Note, "", 32000, "Note")
        TrattaCampi(TIPO, Me.ListFields, "LS_LISTA_NLIS", cNLis, "", 32000, "Listini Interessati")
        TrattaCampi(TIPO, Me.ListFields, "LS_LISTA_CLIENTI", cClifor, "", 32000, "Cod.Clienti Interessati")
        TrattaCampi(TIPO, Me.ListFields, "LS_LUNEDI", Lunedi, True, 32000, "Lunedi")
        TrattaCampi(TIPO, Me.ListFields, "LS_MARTEDI", Martedi, True, 32000, "Martedi")
        TrattaCampi(TIPO, Me.ListFields, "LS_MERCOLEDI", Mercoledi, True, 32000, "Mercoledi")
        TrattaCampi(TIPO, Me.ListFields, "LS_GIOVEDI", Giovedi, True, 32000, "Giovedi")
        TrattaCampi(TIPO, Me.ListFields, "LS_VENERDI", Venerdi, True, 32000, "Venerdi")
        TrattaCampi(TIPO, Me.ListFields, "LS_SABATO", Sabato, True, 32000, "Sabato")
        TrattaCampi(TIPO, Me.ListFields, "LS_DOMENICA", Domenica, True, 32000, "Domenica")
        TrattaCampi(TIPO, Me.ListFields, "LS_DALLEORE", DalleOre, ConvSO(""), 10, "Ora Inizio")
        TrattaCampi(TIPO, Me.ListFields, "LS_ALLEORE", AlleOre, ConvSO(""), 10, "Ora Fine")
        TrattaCampi(TIPO, Me.ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")
    End Sub

    ''' <summary>
    ''' Resets the validation state and sets the object description used by error messages. No
    ''' header checks run before the flag test, so the result is ErrInt.NoValidate only if
    ''' ValidateOnError is True at that point.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        Me.ValidateOnError = False
        Me.ValidateError = ""

        'ATTENZIONE: DescrizioneOggettoDBClass solo per le direttive degli errori sotto
        DescrizioneOggettoDBClass = "Anagrafica Promozione " & "Codice " & _Codice

        If Me.ValidateOnError Then
            Return ErrInt.NoValidate '' OPPURE : DBCLASS_ULTERR (Mettendo solo 3 verifica il BASE!)
        End If
    End Function

    ''' <summary>
    ''' A missing or "*INS*" code stops the save with DbCommandFailed. Otherwise the modification
    ''' timestamp is refreshed and the function returns the Integer default of 0.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer

        If _Codice = "" Or _Codice = "*INS*" Then
            Return ErrInt.DbCommandFailed
        End If

        'Tratto le Date di sistema
        DataUltMod = Now

    End Function

    ''' <summary>
    ''' The header query reads LS_PROMOZIONE_T alone, without joins.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim myFrom As String = Me.Table

        ComponiFromJoin = "FROM " & myFrom
    End Function

    ''' <summary>
    ''' Uses Salva's defaults, so detail rows are not saved (SaveDetails=False).
    ''' </summary>
    Protected Overrides Function SalvaTutto() As Integer
        SalvaTutto = Me.Salva()
    End Function

    ''' <summary>
    ''' Passes every argument unchanged to GetPromozione and returns its price.
    ''' </summary>
    Public Function GetOfferta(ByVal Data As Date, ByVal CodArt As String, ByVal Qta As Single, ByVal PreIn As LormeTo.GEA_Prezzi, ByVal CliFor As String, ByVal NumLis As Integer, Optional ByVal LabelOut As Object = Nothing) As LormeTo.GEA_Prezzi
        GetOfferta = GetPromozione(Data, CodArt, Qta, PreIn, CliFor, NumLis, LabelOut)
    End Function

    ''' <summary>
    ''' A non-empty CodInput replaces the code before Salva_Start. Detail rows are written only when
    ''' SaveDetails is True, and their error code is merged into DBCLASS_ULTERR before Salva_Stop.
    ''' </summary>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "", Optional ByVal SaveDetails As Boolean = False) As Integer
        If CodInput <> "" Then _Codice = CodInput

        Salva_Start(NoVerify, DBM, LabelValidate)

        If SaveDetails Then DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SavePromozioni_Riga(_Codice))

        DBCLASS_ULTERR = Salva_Stop(DBCLASS_ULTERR)
        Return DBCLASS_ULTERR
    End Function

    ''' <summary>
    ''' Unlike Salva, the code is replaced only after Elimina_Start. Detail rows are deleted by
    ''' default (DeleteDetails=True).
    ''' </summary>
    Public Function Elimina(Optional ByVal CodInput As String = "", Optional ByVal NOT_USED As Object = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing) As Integer
        Elimina_Start(LabelValidate)

        If CodInput <> "" Then _Codice = CodInput

        If DeleteDetails Then DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeletePromozioni_Riga(_Codice))

        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    Public ReadOnly Property Codice() As String
        Get
            Return _Codice
        End Get
    End Property

    ''' <summary>
    ''' Maps one detail object to the LS_PROMOZIONE_D columns. When no ValueType is given, a new
    ''' Promozioni_Righe is created for the detail table, or a Developer error is reported for any
    ''' other table, and the type name is then taken from the object.
    ''' </summary>
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    Case Table_Details_Promozioni_Riga
                        CurrentObject = New Promozioni_Righe

                    Case Else
                        ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" + Conv(CurrentTableDatails, VariantType.String) + ")")
                End Select
            End If

            If CurrentObject IsNot Nothing Then
                ValueType = CurrentObject.GetType.ToString
            End If
        End If

        ' Keeps the text after the first dot, e.g. "LormeTo.Promozioni_Righe" gives pos 9 and
        ' "Promozioni_Righe".
        Dim pos As Integer = InStr(ValueType, ".")
        Dim DescVal As String = ValueType

        If pos > 0 Then DescVal = Mid(ValueType, pos + 1)

        Select Case DescVal
            Case "Promozioni_Righe"
                ' CType unboxes a copy of the structure, so the field updates below affect only PR
                ' until it is assigned back to the ByRef CurrentObject.
                Dim PR As Promozioni_Righe = CType(CurrentObject, Promozioni_Righe)
                With PR
                    ' Tells the base routines which detail table the following fields belong to.
                    CurrentTableDatails = Table_Details_Promozioni_Riga

                    ' DataInizio and DataFine have no leading dot, so these two columns use the
                    ' header's fields, not PR's. Every row therefore carries the header dates.
                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_DATAINIZIO", DataInizio, Now.Date, 32000, , , , , True)
                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_DATAFINE", DataFine, Now.Date, 32000, , , , , True)

                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_CODART", .CodArt, "", 18, "Cod.Articolo" & vbCrLf & "Articolo oggetto della promozione")
                    ' CodArt_Desc is filled from MA_ANAG.MA_DESCRI, the article table joined on
                    ' LS_CODART = MA_COD.
                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_DESCRI", .CodArt_Desc, "", 15, "Articolo" & vbCrLf & "Articolo oggetto della promozione", "MA_ANAG", "", True)

                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_PREZZO", .Prezzo.Prezzo, 0, 11, "Prezzo" & vbCrLf & "Prezzo e sconti applicati", , , , , , GetGBL_FORMAT_DOUBLE_S())
                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_SC1", .Prezzo.Sc1, 0, 5, "Sconto %" & vbCrLf & "Prezzo e sconti applicati", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_SC2", .Prezzo.Sc2, 0, 5, "Sconto %" & vbCrLf & "Prezzo e sconti applicati", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_SC3", .Prezzo.Sc3, 0, 5, "Sconto %" & vbCrLf & "Prezzo e sconti applicati", , , , , , "{0:n2}")

                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_SCVALORE", .ScValore, 0, 11, "Sconto Valore" & vbCrLf & "Sconto del valore applicato", , , , , , GetGBL_FORMAT_DOUBLE_S())

                    ' Unlike the other numeric fields, the minimum piece count defaults to 1, not
                    ' 0.
                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_NPEZZIMIN", .NPezziMin, 1, 11, "N.Pezzi Min." & vbCrLf & "Numero minino dei pezzi per applicare lo sconto")

                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_M", .QtaM, 0, 5, "M" & vbCrLf & "Valore M su Promozione MxN")
                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_N", .QtaN, 0, 5, "N" & vbCrLf & "Valore N su Promozione MxN")

                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_BOLLINI", .Bollini, 0, 5, "Bollini")
                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_BOLLINIXPEZZI", .BollinixPezzi, 0, 5, "Bollini x Pezzi")

                    ' Only the gift article code has a column here, so CodArtOmaggio_Desc is never
                    ' read or written by this mapping.
                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_CODART_OMAGGIO", .CodArtOmaggio, "", 18, "Cod.Articolo Omaggio")

                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_CATEGORIAFIDELITY", .CategoriaFidelity, 0, 5, "Categoria Fidelity")
                    TrattaDettagliCampi(TIPO, Me.ListFields_Details, "LS_MIXMATCH", .MixMatch, 0, 5, "Mix Match")

                End With

                ' Boxes the updated copy back so the caller gets the filled row.
                CurrentObject = PR

            Case Else
                ' Any other type name falls back to the base table handling.
                TrattaDettagliListaCampi_TabellaBase(TIPO)

        End Select

    End Sub

    ''' <summary>
    ''' Links detail rows to their header on LS_COD in the exported DataSet.
    ''' </summary>
    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As System.Data.DataSet)
        EsportaXML_SetRelation_TabDetail(DS, Table_Details_Promozioni_Riga, "LS_COD", "LS_COD")
    End Sub

    ''' <summary>
    ''' Validates one detail row. When no object is passed and Riga is above 0, the row is taken
    ''' from Promozioni_Rigas, whose Collection index is 1-based.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer
        Dim prd As Promozioni_Righe

        Me.ValidateOnError = False
        Me.ValidateError = ""

        CurrentTableDatails = Tabella

        Select Case CurrentTableDatails
            Case Table_Details_Promozioni_Riga

                prd = CType(CurrentObject, Promozioni_Righe)
                If CurrentObject Is Nothing And Riga > 0 Then
                    prd = CType(Promozioni_Rigas.Item(Riga), Promozioni_Righe)
                End If

                With prd
                    ' A Nothing CodArt also counts as empty, because VB compares Nothing equal to
                    ' "".
                    If .CodArt = "" Then ErroreValidazione("Codice Articolo obbligatorio")

                    ' The article record is looked up by code. Articles whose price list is
                    ' flagged as not editable are refused.
                    Dim MR As MagaRead = GetMagaRead(.CodArt)
                    If MR.ListinoNonModif Then ErroreValidazione("Il listino dell'articolo codice " + Conv(.CodArt, VariantType.String) + " non è modificabile")

                End With

        End Select

        ' Any ErroreValidazione call above leaves ValidateOnError set, and the row is then
        ' rejected with NoValidate.
        If Me.ValidateOnError Then
            Return ErrInt.NoValidate '' OPPURE : DBCLASS_ULTERR (Mettendo solo 3 verifica il BASE!)
        End If
    End Function

    ''' <summary>
    ''' Builds the query "SELECT &lt;EleCampi&gt; FROM &lt;detail joined to header and MA_ANAG&gt;
    ''' WHERE LS_PROMOZIONE_D.LS_COD = &lt;code&gt; ORDER BY LS_PROGR" and fills Promozioni_Rigas
    ''' from it, replacing _Codice first when CodInput is given.
    ''' </summary>
    Public Sub LoadPromozioni_Riga(Optional ByVal CodInput As String = "", Optional ByVal EleCampi As String = "*")
        If CodInput <> "" Then _Codice = CodInput

        Dim SQLString As String = ""
        SQLString = SQLString & "SELECT " & EleCampi & " " & ComponiFromJoinPromozioni_Riga(True)
        SQLString = SQLString & " " & WherePromozioni_Riga()
        SQLString = SQLString & " " & "ORDER BY LS_PROGR"

        Me.ReadTableDetails(SQLString, Promozioni_Rigas, Promozioni_Riga_Current, Table_Details_Promozioni_Riga)

    End Sub

    ''' <summary>
    ''' Reads the Codice property, so it reflects any CodInput assigned just before by the calling
    ''' method. The value is formatted by ConvertSQL as a string.
    ''' </summary>
    Private Function WherePromozioni_Riga() As String
        Return " WHERE " & Table_Details_Promozioni_Riga & ".LS_COD" & " = " & ConvertSQL(Codice, "System.String")
    End Function

    ''' <summary>
    ''' Deletes every detail row carrying the current code, not only the rows held in
    ''' Promozioni_Rigas.
    ''' </summary>
    Public Function DeletePromozioni_Riga(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput

        Dim WHERE_DELETE As String = WherePromozioni_Riga()

        Return Me.DeleteRecordsDetails(Table_Details_Promozioni_Riga, WHERE_DELETE, "Dettagli non eliminati")

    End Function

    ''' <summary>
    ''' Writes Promozioni_Rigas scoped to the current code. Each row receives LS_COD from Codice,
    ''' and LS_PROGR receives the "*PROGR*" value handed to WriteRecordsDetails.
    ''' </summary>
    Public Function SavePromozioni_Riga(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput

        Dim TABLE As String = Table_Details_Promozioni_Riga
        Dim WHERE_SAVE As String = WherePromozioni_Riga()
        Dim LISTACampChiave As New Collection

        LISTACampChiave.Add(New Cls_ListFields With {.FieldName = "LS_COD", .FieldObject = Me.Codice})
        LISTACampChiave.Add(New Cls_ListFields With {.FieldName = "LS_PROGR", .FieldObject = "*PROGR*"})

        Return Me.WriteRecordsDetails(Promozioni_Rigas, Promozioni_Riga_Current, LISTACampChiave, TABLE, WHERE_SAVE)

    End Function

    ''' <summary>
    ''' With IsDetails, the header table is joined on LS_COD. The MA_ANAG link on LS_CODART = MA_COD
    ''' is then passed to ComponiFromJoin_TestLinkTable_Details to be added to the FROM clause.
    ''' </summary>
    Public Function ComponiFromJoinPromozioni_Riga(Optional ByVal IsDetails As Boolean = False) As String
        Dim MyFrom As String

        MyFrom = Table_Details_Promozioni_Riga
        If IsDetails Then MyFrom = DBCreaJoin(MyFrom, Me.Table, Table_Details_Promozioni_Riga & ".LS_COD" & " = " & Me.Table & ".LS_COD")

        MyFrom = ComponiFromJoin_TestLinkTable_Details(Table_Details_Promozioni_Riga, MyFrom, "MA_ANAG", Table_Details_Promozioni_Riga & ".LS_CODART = MA_ANAG.MA_COD")

        ComponiFromJoinPromozioni_Riga = "FROM " & MyFrom

    End Function

End Class
