' Maps one record of table NO_RENTOBJ, keyed by a code, onto public fields through the DBClass
' base. It also loads, saves and deletes the price rows in NO_LISTINO that point back to that code
' through their RENTOBJ column. The Optionals text is kept in step with a checklist built from
' NO_OPTIONAL. That checklist can be shown in a Windows Forms ListView, a WPF list, or both. The
' constructor reads the record before it fills the checklists, so stored optionals decide which
' boxes start checked, and Salva reads the boxes back into Optionals before the base save runs. A
' small key structure for due dates closes the file.
Imports System.Collections.Generic
Imports System.Data.DataRow
Imports System.Data
#If Not REPORTSERVER Then
Imports System.Windows.Controls
Imports System.ComponentModel
Imports ClsB_BaseUC
Imports DorroVo
#End If
Imports System.Windows.Forms
Imports System.Drawing
Imports ClsB_Base

Public Class RentObj
    Inherits DBClass
#If Not REPORTSERVER Then

    ''' <summary>
    ''' Read-only from outside. Inside the class the code changes in the constructor, in
    ''' AssegnaProgr and in every method that takes a non-empty CodInput.
    ''' </summary>
    Public ReadOnly Property Codice() As String
        Get
            Return _Codice
        End Get
    End Property

    Private _Codice As String

    ''' <summary>
    ''' These public fields are bound to columns by TrattaListaCampi. Optionals holds one optional
    ''' code per line.
    ''' </summary>
    Public Descrizione As String
    Public Categoria As String
    Public Costo As Double
    Public Posti As Integer
    Public Note As String
    Public Optionals As String

    ''' <summary>
    ''' One list, both lists or neither may be set. The WPF one is typed Object, so members such as
    ''' ListView1, table and AddColumn are resolved at run time.
    ''' </summary>
    Private ListViewOptional As System.Windows.Forms.ListView
    Private ListViewWpfOptional As Object

    ''' <summary>
    ''' Detail table name. It is also the key that TrattaDettagliListaCampi and
    ''' Salva_ValidaClasseDettagli compare against CurrentTableDatails.
    ''' </summary>
    Private Table_Details_Prezzi As String = "NO_LISTINO"

    ''' <summary>
    ''' Filled by LoadPrezzi and written back by SavePrezzi.
    ''' </summary>
    Public Prezzis As New Collection
    Public Prezzi_Current As RentObj_Prezzi

    ''' <summary>
    ''' Set only by Load_Details. RefreshListView_Prezzi does nothing while this is Nothing.
    ''' </summary>
    Private Rent_Prezzi_LV = Nothing
    Public Rent_Prezzi_LV_SoloCampi() As String = Nothing

#If Not REPORTSERVER Then
    <CLSCompliant(False)> _
    Public Sub New(Optional ByVal CodInput As String = "", Optional ByVal LoadDetails As Boolean = False, Optional ByVal NOT_USED As Boolean = False _
                   , Optional ByVal DG_Prezzi As Object = Nothing _
                   , Optional ByVal ListView_Optional As System.Windows.Forms.ListView = Nothing _
                   , Optional ByVal ListViewWpf_Anag_Prezzi As UCWPF_SuperListView = Nothing _
                   , Optional ByVal ListViewWpf_Optional As UCWPF_SuperListView = Nothing _
                   )
        ' ReadTable must run before CaricaListViewOptional so the stored Optionals can pre-check
        ' the lists. With an empty code nothing is read and every box starts unchecked.
        SetPropertiesDefault()
        Me.Table = "NO_RENTOBJ"
        _Codice = CodInput
        DescrizioneOggettoDBClass = "Divisa Codice " & Me._Codice
        If _Codice <> "" Then ReadTable()
        ListViewOptional = ListView_Optional
        ListViewWpfOptional = ListViewWpf_Optional
        CaricaListViewOptional()
        If LoadDetails Then
            Load_Details(DG_Prezzi, ListViewWpf_Anag_Prezzi)
        End If
    End Sub

    <CLSCompliant(False)> _
    Public Sub Load_Details(Optional ByVal DG_Prezzi As Object = Nothing, Optional ByVal ListViewWpf_Anag_Prezzi As UCWPF_SuperListView = Nothing)
        'Dettagli
        LoadPrezzi()

        ' The price grid is bound only when a WPF list is passed. Otherwise the prices are loaded
        ' into Prezzis without being shown.
        If ListViewWpf_Anag_Prezzi IsNot Nothing Then
            Rent_Prezzi_LV = ListViewWpf_Anag_Prezzi
            RefreshListView_Prezzi(False, False)
        End If
    End Sub

    Public Sub RefreshListView_Prezzi(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        Dim TabelleUsate As String = "*"

        If Rent_Prezzi_LV Is Nothing Then Exit Sub
        ' With TuttiICampi every column is shown. Otherwise only the five price columns are shown,
        ' whose names match those declared in TrattaDettagliListaCampi.
        If TuttiICampi Then
            Rent_Prezzi_LV_SoloCampi = Nothing
        Else
            Dim SoloCampi() As String = {"DADATA", "ADATA", "PREZZO", "SCONTO", "AUMENTO"}
            TabelleUsate = Table_Details_Prezzi & ".*"
            Rent_Prezzi_LV_SoloCampi = SoloCampi
        End If
        LoadWPFListView_Details(Rent_Prezzi_LV, Prezzis, Prezzi_Current, Rent_Prezzi_LV_SoloCampi, ReloadDataSetOnly, "CTRL")
    End Sub


    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        ' The key column is RENTOBJ, with a length of 4, bound to _Codice. The TIPO value selects
        ' whether values are read into the field or written out of it.
        TrattaCampi(TIPO, ListPrimaryKeys, "RENTOBJ", _Codice, "", 4, "Codice")
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

        ' Each call pairs a column with a field, a default value, a length and a label. The same
        ' list serves both reading and writing.
        TrattaCampi(TIPO, ListFields, "DESCRIZIONE", Me.Descrizione, "", 30, "Descrizione")
        TrattaCampi(TIPO, ListFields, "CATEGORIA", Me.Categoria, "", 18, "Categoria")
        TrattaCampi(TIPO, ListFields, "COSTO", Me.Costo, 0, 10, "Costo")
        TrattaCampi(TIPO, ListFields, "POSTI", Me.Posti, 0, 10, "Posti")
        TrattaCampi(TIPO, ListFields, "RN_NOTE", Me.Note, "", 32000, "Note")
        TrattaCampi(TIPO, ListFields, "OPTIONAL", Me.Optionals, "", 32000, "Optionals")
    End Sub

    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        If ValidateOnError Then Return ErrInt.NoValidate
    End Function

    Public Function AssegnaProgr() As String
        _Codice = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "AH", True)
        Return _Codice
    End Function

    ''' <summary>
    ''' An empty code or "*INS" marks a new record. For example, "*INS" is replaced by the next
    ''' progressive from TA_PRGEST, key "AH". If the code is still empty afterwards, DbCommandFailed
    ''' is returned.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        If _Codice = "" Or _Codice = "*INS" Then
            _Codice = AssegnaProgr()
        End If

        If _Codice = "" Then Return ErrInt.DbCommandFailed
    End Function

    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        Dim NuovoPrezzo As RentObj_Prezzi

        ' When no type is given, it comes from the object's run-time type name. For that reason
        ' the fully qualified "LormeTo.RentObj_Prezzi" in the Select must match the real namespace
        ' and class name, or the row falls to Case Else.
        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                If CurrentTableDatails = Table_Details_Prezzi Then
                    CurrentObject = NuovoPrezzo
                Else
                    ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" + Conv(CurrentTableDatails, VariantType.String) + ")", Nothing)
                End If
            End If
            If CurrentObject IsNot Nothing Then ValueType = CurrentObject.GetType.ToString
        End If

        Select Case ValueType
            Case "LormeTo.RentObj_Prezzi"
                Dim TempCurrentObject = CType(CurrentObject, RentObj_Prezzi)
                CurrentTableDatails = Table_Details_Prezzi

                ' The dates default to today and the numbers to 0, each 10 characters long.
                TrattaDettagliCampi(TIPO, ListFields_Details, "DADATA", TempCurrentObject.DaData, Now.Date, 10, "Dal")
                TrattaDettagliCampi(TIPO, ListFields_Details, "ADATA", TempCurrentObject.AData, Now.Date, 10, "Al")
                TrattaDettagliCampi(TIPO, ListFields_Details, "PREZZO", TempCurrentObject.Prezzo, 0, 10, "Prezzo")
                TrattaDettagliCampi(TIPO, ListFields_Details, "SCONTO", TempCurrentObject.Sconto, 0, 10, "Sconto")
                TrattaDettagliCampi(TIPO, ListFields_Details, "AUMENTO", TempCurrentObject.Aumento, 0, 10, "Aumento")

                ' CurrentObject is ByRef, so the filled object reaches the caller.
                CurrentObject = TempCurrentObject

            Case Else
                ' Any other type is passed to the base table handling.
                TrattaDettagliListaCampi_TabellaBase(TIPO)
        End Select

    End Sub

    Public Function Elimina(ByVal CodInput As String, Optional ByVal NOT_USED As Object = Nothing _
                            , Optional ByVal DeleteDetails As Boolean = True _
                            , Optional ByVal LabelValidate As Object = Nothing _
                            ) As Integer
        ' The price rows are deleted first, and their error is combined into DBCLASS_ULTERR by
        ' SommaErrore. Elimina_Stop then turns the total into the result.
        Elimina_Start(LabelValidate)
        _Codice = CodInput
        If DeleteDetails Then
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeletePrezzi(_Codice))
        End If
        Return Elimina_Stop(DBCLASS_ULTERR)

    End Function


    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing _
                          , Optional ByVal LabelValidate As Object = Nothing _
                          , Optional ByVal CodInput As String = "" _
                          , Optional ByVal SaveDetails As Boolean = False _
                          ) As Integer

        ' A non-empty CodInput overrides the current code before anything is saved.
        If CodInput <> "" Then _Codice = CodInput

        ' Must run before Salva_Start so the OPTIONAL column receives the current checkbox state
        ' rather than the value that was loaded.
        ScaricaListViewOptional()

        Salva_Start(NoVerify, DBM, LabelValidate)

        If SaveDetails Then
            ' The price rows take RENTOBJ from Codice as it stands after Salva_Start. No
            ' code is passed here, so the current one stays in place.
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SavePrezzi())
        End If

        ' Salva_Stop sees the combined error of the record and of the prices.
        DBCLASS_ULTERR = Salva_Stop(DBCLASS_ULTERR)

        Return DBCLASS_ULTERR

    End Function

    Protected Overrides Function Salva_ValidaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer
        ValidateOnError = False
        ValidateError = ""
        ' Sets the current detail table so later field handling targets the right table.
        CurrentTableDatails = Tabella

        Select Case CurrentTableDatails
            Case Table_Details_Prezzi
                Dim TempCurrentObject = CType(CurrentObject, RentObj_Prezzi)
                ' When no object is passed, the row is taken from Prezzis by position. Collection
                ' indexes start at 1, hence Riga > 0.
                If CurrentObject Is Nothing And Riga > 0 Then TempCurrentObject = CType(Prezzis.Item(Riga), RentObj_Prezzi)
        End Select
        If ValidateOnError Then Return ErrInt.NoValidate
    End Function

    Public Sub LoadPrezzi(Optional ByVal CodInput As String = "")
        If CodInput <> "" Then _Codice = CodInput
        Dim SQLString As String = ""
        ' ORDER BY PROGR keeps the rows in the sequence they were stored in.
        SQLString += "SELECT * FROM " & Table_Details_Prezzi & " " & WherePrezzi() & " ORDER BY PROGR"
        ReadTableDetails(SQLString, Prezzis, Prezzi_Current, Table_Details_Prezzi)
    End Sub


    Private Function WherePrezzi() As String
        ' Reads Codice at call time, so it always filters on the code as it stands after any
        ' CodInput override. ConvertSQL formats it as a string literal.
        Return " WHERE RENTOBJ = " & DBFunct.ConvertSQL(Codice, "System.String", False)
    End Function

    Public Function DeletePrezzi(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput
        Return DeleteRecordsDetails(Table_Details_Prezzi, WherePrezzi, "Dettagli non eliminati")
    End Function



    Public Function SavePrezzi(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput

        ' Columns set on every written price row: RENTOBJ gets the current code and PROGR gets the
        ' "*PROGR*" marker handed to WriteRecordsDetails.
        Dim VettFields As New Collection
        Dim CampiTo As Cls_ListFields
        CampiTo.FieldName = "RENTOBJ"
        CampiTo.FieldObject = Me.Codice
        VettFields.Add(CampiTo)
        CampiTo.FieldName = "PROGR"
        CampiTo.FieldObject = "*PROGR*"
        VettFields.Add(CampiTo)

        Return WriteRecordsDetails(Prezzis, Prezzi_Current, VettFields, Table_Details_Prezzi, WherePrezzi)
    End Function

    Private Sub ScaricaListViewOptional()
        ' Each reader clears Optionals first. If both lists are set, the WPF result replaces the
        ' Forms result.
        If ListViewOptional IsNot Nothing Then ScaricaListViewForm_Optional()
        If ListViewWpfOptional IsNot Nothing Then ScaricaListViewWpf_Optional()
    End Sub

    Private Sub ScaricaListViewForm_Optional()
        Optionals = ""
        Dim currItem As System.Windows.Forms.ListViewItem
        Dim TotNote As Integer = 0

        For Each currItem In ListViewOptional.Items
            If currItem.Checked = True Then
                ' Each checked item adds its text and a line break. For example, checked items A
                ' and C give "A", newline, "C", newline.
                Optionals = Optionals + Conv(currItem.Text, VariantType.String) + vbNewLine
            End If
        Next
    End Sub

    Private Sub ScaricaListViewWpf_Optional()
        Optionals = ""
        Dim currItem As System.Data.DataRowView

        ' The rows are DataRowView entries of the bound table. DoEvents keeps the UI responding
        ' during the loop. The Try skips a row whose Selezione or Optional value cannot be read,
        ' instead of stopping the loop.
        For Each currItem In ListViewWpfOptional.ListView1.Items
            ClsB_Base.Form.DoEvents()
            Try
                If Conv(currItem("Selezione"), VariantType.Boolean) Then
                    Optionals = Optionals + Conv(currItem("Optional"), VariantType.String) + vbNewLine
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub


    Private Sub CaricaListViewOptional()
        If ListViewOptional IsNot Nothing Then
            CaricaListViewForm_Optional()
        End If
        If ListViewWpfOptional IsNot Nothing Then
            CaricaListViewWpf_Optional()
        End If

    End Sub

    Private Sub CaricaListViewForm_Optional()
        Dim SelectCmd As String = ""
        Dim ShowCheckBox As Boolean = True
        SelectCmd = "SELECT * "
        ' The list always shows every row of NO_OPTIONAL, sorted by description. WhereClause is
        ' emptied, so the query gets no filter.
        SelectCmd += "FROM " & "NO_OPTIONAL" & " ORDER BY DESCRIZIONE"
        WhereClause = ""
        SelectCmd += WhereClause

        ListViewOptional.View = System.Windows.Forms.View.Details
        ListViewOptional.AllowColumnReorder = True
        If ShowCheckBox Then ListViewOptional.CheckBoxes = True
        ListViewOptional.FullRowSelect = True
        ListViewOptional.GridLines = True
        Dim fstyle As Font = New Font(ListViewOptional.Font, FontStyle.Bold)
        ListViewOptional.Font = fstyle
        Try
            ' The query is handed to the parent through late binding. A parent without a SelectCmd
            ' member raises an error that is swallowed.
            Dim tmpParent As Object = ListViewOptional.Parent
            tmpParent.SelectCmd = SelectCmd
        Catch ex As Exception
        End Try

        Try
            ListViewOptional.Columns.Clear()
            Dim labwidth As Integer = 120
            ListViewOptional.Columns.Add("Optional", labwidth, HorizontalAlignment.Left)
            ListViewOptional.Columns.Add("Descrizione", 240, HorizontalAlignment.Left)

            ListViewOptional.Items.Clear()
            Dim TotNote As Integer = 0
            Dim Lettore As DBReader = New DBReader(, , SelectCmd)
            ' Each optional from the table becomes one row. It is checked when any line of
            ' Optionals equals its code exactly. For example, with Optionals "A" and "C" on
            ' separate lines, row C is checked and row B is not. An error while reading ends the
            ' fill silently and leaves the rows added so far.
            Do While Lettore.Read
                Dim CodOptional As String = Conv(Lettore.FieldValue("OPTIONAL"), VariantType.String)
                Dim Descrizione As String = Conv(Lettore.FieldValue("DESCRIZIONE"), VariantType.String)

                Dim seleziona1 As New System.Windows.Forms.ListViewItem(CStr(Conv(CodOptional, VariantType.String)), 0)
                seleziona1.Checked = False
                Dim cnt As Integer = 0
                For cnt = 1 To NRigheCampoMemo(Optionals)
                    If Conv(RigaCampoMemo(Optionals, cnt), VariantType.String) = CodOptional Then
                        seleziona1.Checked = True
                    End If
                Next
                seleziona1.SubItems.Add(Descrizione)
                ListViewOptional.Items.AddRange(New System.Windows.Forms.ListViewItem() {seleziona1})

            Loop
            Lettore.Close()
            Lettore = Nothing

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Builds the same list as the Forms version, but as rows of the control's data table. The
    ''' Selezione column is the one that ScaricaListViewWpf_Optional later reads back.
    ''' </summary>
    Private Sub CaricaListViewWpf_Optional()
        Dim SelectCmd As String = ""

        SelectCmd = "SELECT * "
        SelectCmd += "FROM " & "NO_OPTIONAL" & " ORDER BY DESCRIZIONE"
        WhereClause = ""
        SelectCmd += WhereClause

        Try

            ListViewWpfOptional.SetControl(, , , , , , 24)

            Dim labwidth As Integer = 120
            ListViewWpfOptional.AddColumn("Optional", labwidth, "Optional", GetType(String), False)
            ListViewWpfOptional.AddColumn("Descrizione", 200, "Descrizione", GetType(String), False)
            ListViewWpfOptional.AddColumn("Selezione", 110, "Selezione", GetType(Boolean))
            Dim TotNote As Integer = 0
            Dim Lettore As DBReader = New DBReader(, , SelectCmd)
            Do While Lettore.Read
                Dim CodOptional As String = Conv(Lettore.FieldValue("OPTIONAL"), VariantType.String)
                Dim Descrizione As String = Conv(Lettore.FieldValue("DESCRIZIONE"), VariantType.String)

                Dim DtR = ListViewWpfOptional.table.NewRow()
                DtR.Item("Optional") = Conv(CodOptional, VariantType.String)
                DtR.Item("Descrizione") = Conv(Descrizione, VariantType.String)
                ' Each row starts unselected and is switched on only when a line of Optionals
                ' matches its code.
                DtR.Item("Selezione") = Conv(False, VariantType.Boolean)
                Dim cnt As Integer = 0
                For cnt = 1 To NRigheCampoMemo(Optionals)
                    If Conv(RigaCampoMemo(Optionals, cnt), VariantType.String) = CodOptional Then
                        DtR.Item("Selezione") = Conv(True, VariantType.Boolean)
                    End If
                Next
                ListViewWpfOptional.table.Rows.Add(DtR)

            Loop
            Lettore.Close()
            Lettore = Nothing

        Catch ex As Exception
        End Try

    End Sub

#End If
#End If
End Class

''' <summary>
''' Holds the fields that identify one due-date entry: its kind, the customer or supplier, the due
''' date and the document type, number and date.
''' </summary>
Public Structure Scadenzario_Chiave
    Public Tipo As GEA_TipoScadenze
    Public CliFor As String
    Public DataScad As Date
    Public TipoDoc As String
    Public NumDoc As Long
    Public DataDoc As Date
    ''' <summary>
    ''' Returns a new key built from fixed defaults whatever the current values are: Tipo Attive,
    ''' empty strings, NumDoc 0 and both dates set to today.
    ''' </summary>
    Public Function GetKeyDefaultValue() As Scadenzario_Chiave
        Dim Chiave As Scadenzario_Chiave

        Chiave.Tipo = GEA_TipoScadenze.Attive
        Chiave.CliFor = ""
        Chiave.DataScad = Now.Date
        Chiave.TipoDoc = ""
        Chiave.NumDoc = 0
        Chiave.DataDoc = Now.Date

        Return Chiave
    End Function
End Structure
