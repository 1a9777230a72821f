' Builds grid and list-view columns and cells from field definitions, saves edited DataSet rows
' back through the class, and prints a record on a positioned layout. CreaDataGridField is driven
' once per field, with a TIPO code that picks between a DataGridManager column, a ListView column,
' or a ListView sub-item taken from a data reader or from a passed object. The
' CampoPrecedenteInWhere flag carries over from one call to the next, so fields must arrive in
' column order. Saving runs each changed row through the class's set, validate and execute steps,
' then writes the master with the key field names. Printing picks a printer object, loads the
' layout fields and detail columns, splits detail lines into pages and hands the result to
' Stampa_DbClassEseguiStampa.
Imports System.Data.SqlClient
Imports ClsB_Base.DBFunct
Imports System.Web
Imports System.Windows.Forms

Partial Public Class DBClass

#Region "Implementazione su DBClass"
    ''' <summary>
    ''' Adds one field to the grid being loaded; TIPO "DGM" creates a DataGridManager column, "LVI"
    ''' a ListView column, "LVR" and "LVC" a sub-item of LoadGrid_ListViewItem. Visibile = -1 marks
    ''' a hidden field.
    ''' </summary>
    Private Sub CreaDataGridField(ByVal TIPO As String, ByVal FIELDNAME As String, Optional ByVal MaxLen As Integer = 32000, Optional ByVal Description As String = "", Optional ByVal DGMLinkTable As String = "",
                                             Optional ByVal bTotalForColumn As Boolean = False,
                                             Optional ByVal Format As String = "",
                                             Optional ByVal FieldObject As Object = Nothing, Optional ByVal DefaultValue As Object = Nothing)

        ' The .NET "{0:nN}" patterns for 2 to 5 decimals are turned into "0.00"-style patterns;
        ' for example "{0:n3}" becomes "0.000".
        Select Case Format
            Case "{0:n2}"
                Format = "0.00"
            Case "{0:n3}"
                Format = "0.000"
            Case "{0:n4}"
                Format = "0.0000"
            Case "{0:n5}"
                Format = "0.00000"
        End Select

        ' Only patterns of at least two decimals survive: "0.000" is kept, while "0.0" or an
        ' unmapped "{0:n0}" becomes an empty format.
        If Mid(Format, 1, 4) <> "0.00" Then Format = ""

        Dim FieldObjectValue As String

        FIELDNAME = DB_NomeCampo_SenzaTable(FIELDNAME)
        ' Only the target matching TIPO is fetched; the other stays Nothing and is not touched
        ' below.
        Dim FDG As DataGridManager = Nothing
        Dim myLoadGrid_ListView As ListView = Nothing
        Select Case TIPO
            Case "DGM"
                FDG = LoadGrid
            Case "LVI", "LVR", "LVC"
                myLoadGrid_ListView = LoadGrid_Control
        End Select
        Dim Visibile As Integer = 0
        Try


            If Description = "" Then Exit Sub
            Dim d = Description
            If Description = "" Then d = "<" + FIELDNAME + ">"
            If Description = "?" Then Visibile = -1
            If Description = "#ID" Then Visibile = -1
            ' The flag still holds the result for the previous field, so a field from another
            ' linked table that follows a field fixed by the WHERE clause is hidden too.
            If CampoPrecedenteInWhere And DGMLinkTable <> LoadGridTable And DGMLinkTable <> "" Then
                Visibile = -1

            End If

            ' A field compared in the WHERE clause is already known and is hidden; with field
            ' CLIENTE and a clause containing "CLIENTE = 5" the match hides it and sets the flag
            ' for the next call.
            If InStr(LoadGridWhereClause, FIELDNAME & " =") > 0 Then
                Visibile = -1
                CampoPrecedenteInWhere = True
            Else
                CampoPrecedenteInWhere = False
            End If

            ' When a view-only list is set, only fields named in it stay visible; entries may be
            ' "TABLE.FIELD" or a bare field, which counts as belonging to LoadGridTable.
            If Not LoadGridViewOnly Is Nothing Then
                Dim TABLETOUSE As String = DGMLinkTable
                If DGMLinkTable = "" Then TABLETOUSE = LoadGridTable

                Dim myField As String = FIELDNAME
                Dim FoundFieldOnList As Boolean = False
                For I As Integer = 0 To UBound(LoadGridViewOnly)
                    Dim myTable As String = LoadGridTable
                    Dim myFIELDNAME As String = LoadGridViewOnly(I)
                    'qui va riconosciuto se il campo è NOMECAMPO oppure NOMECAMPO AS ALIAS
                    If myFIELDNAME <> myField Then
                        ' If the list entry equals what DB_NomeCampo_SenzaFormulaAS returns for
                        ' this field, the entry is rewritten to the full field text, so later
                        ' comparisons match it directly.
                        If myFIELDNAME = DB_NomeCampo_SenzaFormulaAS(myField, False) Then
                            LoadGridViewOnly(I) = LoadGridViewOnly(I).Replace(myFIELDNAME, myField)
                            myFIELDNAME = LoadGridViewOnly(I)
                        End If
                    End If
                    Dim nt As Integer = InStr(LoadGridViewOnly(I), ".")
                    If nt > 0 Then
                        myTable = Mid(LoadGridViewOnly(I), 1, nt - 1)
                        myFIELDNAME = Mid(LoadGridViewOnly(I), nt + 1)
                    End If
                    ' A match needs both the table (the linked table or, without one,
                    ' LoadGridTable) and the field name to agree.
                    If myTable = TABLETOUSE Then
                        If myFIELDNAME = myField Then FoundFieldOnList = True : Exit For
                    End If
                Next
                If FoundFieldOnList = False Then
                    Visibile = -1
                End If
            End If
            ' Hidden "?" and "#ID" fields still go through, so a DataGridManager keeps them as
            ' hidden columns; the ListView branches below skip every hidden field.
            If LoadGridFormSelectField = True Or (Visibile >= 0 Or Description = "?" Or Description = "#ID") Then
                Dim FIELD As String = ""
                ' The total is keyed on the alias when there is one: "A+B AS TOT" gives "TOT",
                ' while a plain "IMPORTO" is used as it is.
                If bTotalForColumn Then
                    Dim nt As Integer = InStr(FIELDNAME, " AS ")
                    If nt = 0 Then
                        FIELD = FIELDNAME
                    Else
                        FIELD = Mid(FIELDNAME, nt + 4)
                    End If
                End If
                Select Case TIPO
                    Case "DGM"
                        FDG.CreateDataGridField(FIELDNAME, DGMLinkTable, d, LoadGridIsDetails,
                                                MaxLen, Visibile, 0, True, FIELD, FieldDataGrid_ColumnType.Text, "", "", "_blank", "{0}", False, Format)
                    Case "LVI"
                        ' Columns are added only for visible fields, matching the "LVR"/"LVC"
                        ' branches that add sub-items only for visible fields, so cells stay under
                        ' their headings.
                        If Visibile <> -1 Then
                            Dim MaxLen1 As Integer
                            ' Width in pixels from the field length: MaxLen 3 gives 40, 7 gives
                            ' 70, 20 gives 160, and any length of 35 or more gives 280.
                            If MaxLen < 5 Then
                                MaxLen1 = 40
                            ElseIf MaxLen < 10 Then
                                MaxLen1 = MaxLen * 10
                            ElseIf MaxLen < 35 Then
                                MaxLen1 = MaxLen * 8
                            Else
                                MaxLen1 = 280
                            End If
                            Dim Alignment As HorizontalAlignment = HorizontalAlignment.Left
                            ' Alignment follows the runtime type of DefaultValue; with
                            ' DefaultValue Nothing, GetType raises, the Catch swallows it and the
                            ' column stays left-aligned.
                            Try
                                Select Case DefaultValue.GetType.ToString
                                    Case "System.Long", "System.Integer", "System.Int16", "System.Int32", "System.Int64"
                                        Alignment = HorizontalAlignment.Right
                                    Case "System.Single", "System.Double", "System.Decimal", "System.Currency"
                                        Alignment = HorizontalAlignment.Right
                                    Case "System.Boolean"
                                        Alignment = HorizontalAlignment.Center
                                End Select
                            Catch ex As Exception
                            End Try
                            myLoadGrid_ListView.Columns.Add(Description, MaxLen1, Alignment)
                        End If
                    Case "LVR"
                        If Visibile <> -1 Then
                            ' The cell text is read from the current data-reader row by field
                            ' name, then reformatted only when Format equals the double or single
                            ' format pattern.
                            FieldObjectValue = Conv(LoadGrid_DataReader.FieldValue(FIELDNAME), VariantType.String, "")
                            Select Case Format
                                Case GetGBL_FORMAT_DOUBLE()
                                    FieldObjectValue = String.Format(GetGBL_FORMAT_DOUBLE_S(), Conv(FieldObjectValue, VariantType.Double, ""))
                                Case GBL_FORMAT_SINGLE
                                    FieldObjectValue = String.Format(GetGBL_FORMAT_SINGLE_S(), Conv(FieldObjectValue, VariantType.Single, ""))
                            End Select


                            LoadGrid_ListViewItem.SubItems.Add(FieldObjectValue)
                        End If
                    Case "LVC"
                        If Visibile <> -1 Then
                            ' Same formatting as the "LVR" case, but the value comes from the
                            ' FieldObject argument instead of the data reader.
                            FieldObjectValue = Conv(FieldObject, VariantType.String, "")
                            Select Case Format
                                Case GetGBL_FORMAT_DOUBLE()
                                    FieldObjectValue = String.Format(GetGBL_FORMAT_DOUBLE_S(), Conv(FieldObjectValue, VariantType.Double, ""))
                                Case GBL_FORMAT_SINGLE
                                    FieldObjectValue = String.Format(GetGBL_FORMAT_SINGLE_S(), Conv(FieldObjectValue, VariantType.Single, ""))
                            End Select


                            LoadGrid_ListViewItem.SubItems.Add(FieldObjectValue)
                        End If
                End Select
            End If
        Catch ex As Exception
            Dim pippo As String = ""
            ' A row value that cannot be read still gets an empty sub-item, so later values stay
            ' under their columns.
            If (TIPO = "LVR" Or TIPO = "LVC") And Visibile <> -1 Then LoadGrid_ListViewItem.SubItems.Add("")
        End Try
    End Sub
    ''' <summary>
    ''' Returns the FROM text unchanged while master link tables are ignored; otherwise DBCreaJoin
    ''' adds the join.
    ''' </summary>
    Protected Function ComponiFromJoin_TestLinkTable_Master(ByVal PrecStringa As String, ByVal NuovaTabJoin As String, ByVal ClausolaOn As String) As String
        ComponiFromJoin_TestLinkTable_Master = PrecStringa
        If IgnoreLinkTableMaster = False Then ComponiFromJoin_TestLinkTable_Master = DBCreaJoin(PrecStringa, NuovaTabJoin, ClausolaOn)
    End Function
    ''' <summary>
    ''' The join is added when details link tables are not ignored or ForceJoin is set; with a grid
    ''' loaded, only tables the grid already holds for the current master/details mode are joined,
    ''' and with no grid every one is joined.
    ''' </summary>
    Protected Function ComponiFromJoin_TestLinkTable_Details(ByVal Tabledetails As String, ByVal PrecStringa As String, ByVal NuovaTabJoin As String, ByVal ClausolaOn As String,
                                                             Optional ByVal ForceJoin As Boolean = False) As String
        ComponiFromJoin_TestLinkTable_Details = PrecStringa
        'allora verifichiamo se entra in un dato group by

        If IgnoreLinkTableDetails = False Or ForceJoin = True Then

            If Not LoadGrid Is Nothing Then
                If LoadGrid.FDG_IsTableInCollection(NuovaTabJoin, LoadGridIsDetails) Then
                    ComponiFromJoin_TestLinkTable_Details = DBCreaJoin(PrecStringa, NuovaTabJoin, ClausolaOn)
                End If
            Else
                ComponiFromJoin_TestLinkTable_Details = DBCreaJoin(PrecStringa, NuovaTabJoin, ClausolaOn)
            End If
        End If
    End Function
    ''' <summary>
    ''' Saves the rows changed in the manager's master DataSet, then writes the master with the
    ''' primary key names; an error count above zero stops before the write and is turned into the
    ''' return value by DBClassErrore.
    ''' </summary>
    Public Function SaveDataGridManager(ByVal DGM As DataGridManager,
                               Optional ByVal TableDetails As String = "",
                               Optional ByVal NoVerify As Boolean = True) As Integer
        Try
            ' Validate is a class-level flag; once turned off here it stays off for later saves
            ' until something sets it again.
            If NoVerify = True Then Validate = False
            TableDetails = ""
            DBCLASS_ULTERR = 0
            If TableDetails = "" Then
                SaveDataSet(DGM.DBMaster.DS)
            Else

            End If
            If DBCLASS_ULTERR > 0 Then
                SaveDataGridManager = DBClassErrore(DBCLASS_ULTERR)
                Exit Function
            End If
            SaveDataGridManager = DGM.WriteMaster(RiconosciCampiChiave())
        Catch ex As Exception
            Dim Ciao As String = ""
            ' The exception is rethrown unchanged to the caller.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Runs every added or modified row of the first table through the class: row to fields,
    ''' Salva_SettaProprietaClasse, optional validation, Salva_EseguiMetodiClasse, fields back to
    ''' row. Errors from each step are combined in DBCLASS_ULTERR, which is also returned.
    ''' </summary>
    Private Function SaveDataSet(ByVal DS As DataSet) As Integer
        DBCLASS_ULTERR = 0
        If DS.HasChanges() Then
            Dim i As Integer
            Dim ErroriRighe As String = ""
            For i = 0 To DS.Tables(0).Rows.Count - 1
                ' Unchanged and deleted rows are skipped; only the first table of the DataSet is
                ' ever walked.
                Select Case DS.Tables(0).Rows(i).RowState
                    Case DataRowState.Added, DataRowState.Modified
                    Case Else
                        Continue For
                End Select
                DataRow_Salva = DS.Tables(0).Rows(i)
                ' Keys are copied before the other fields, the same order used when copying back
                ' below.
                TrattaListaChiavi(TipoTrattaCampi.CopyFromDataRow)
                TrattaListaCampi(TipoTrattaCampi.CopyFromDataRow)
                ' The row label is 1-based, so the third row of the table is reported as "Riga 3".
                ErroreSullaRiga = "Riga " & CStr(i + 1)
                ValidateError = ""
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, Salva_SettaProprietaClasse())
                If ValidateError <> "" Then
                    ' Each step's validation text is moved into ErroriRighe and cleared, so the
                    ' next step starts empty; the whole text is put back in ValidateError after
                    ' the loop.
                    ErroriRighe &= ValidateError
                    ValidateError = ""
                End If
                Dim j As Integer
                Dim RisultatoValida As Integer
                If Validate Then
                    RisultatoValida = Salva_ValidaClasse()
                    ' A failed validation on the last row shows its message, rejects that row's
                    ' changes and ends the loop before Salva_EseguiMetodiClasse runs; on earlier
                    ' rows the failure is only added to the error count and the row goes on.
                    If RisultatoValida > 0 And i + 1 = DS.Tables(0).Rows.Count Then
                        If ValidateError <> "" Then
                            Messaggio(ValidateError, "", True, False, False)
                            ValidateError = ""
                        End If
                        DS.Tables(0).Rows(i).RejectChanges()
                        Exit For
                    End If
                    DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, RisultatoValida)
                    If ValidateError <> "" Then
                        ErroriRighe &= ValidateError
                        ValidateError = ""
                    End If
                End If
                ErroreSullaRiga = "Riga " & CStr(i + 1)
                DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, Salva_EseguiMetodiClasse())
                If ValidateError <> "" Then
                    ErroriRighe &= ValidateError
                    ValidateError = ""
                End If
                TrattaListaChiavi(TipoTrattaCampi.CopyToDataRow)
                TrattaListaCampi(TipoTrattaCampi.CopyToDataRow)
                ' Column values are written back by index into the row at position i.
                For j = 0 To DS.Tables(0).Columns.Count - 1
                    DS.Tables(0).Rows(i)(j) = DataRow_Salva(j)
                Next
            Next
            ValidateError = ErroriRighe
        End If
        Return DBCLASS_ULTERR
    End Function
    ''' <summary>
    ''' Builds the key name array passed to WriteMaster: index 0 holds a placeholder and the names
    ''' start at 1, so two primary keys give an array of three elements.
    ''' </summary>
    Private Function RiconosciCampiChiave() As String()
        Dim ListaCampiChiave(ListPrimaryKeys.Count) As String
        ListaCampiChiave(0) = "___NONUSATO___"
        Dim i As Integer = 0
        For Each FieldKey As Cls_ListFields In ListPrimaryKeys
            i = i + 1
            ListaCampiChiave(i) = FieldKey.FieldName
        Next
        Return ListaCampiChiave
    End Function
#End Region

#Region "PrinterOffice"

    ''' <summary>
    ''' Permette di definire dove stampa l'attuale tabella
    ''' E' possibile mandare il contenuto verso : 
    ''' Una pagina asp (e task Cls_TaskWEB)
    ''' In pdf (PrinterDoc)
    ''' In stampante (PrinterOffice, es. WordPrinter)
    ''' </summary>
    ''' <param name="oPrinterOffice">Rappresenta il tipo di stampa</param>
    ''' <param name="StampaMultipla">Se vero aggiunge pagina</param>
    ''' <param name="FileNamePDF">Se printerOffice>PrinterDoc identifica il nome file</param>
    ''' <param name="PaginaWeb">Se stampa in asp, definisce un task (di tipo Cls_TaskWEB) di classe base oppure di tipo esteso</param>
    Public Overridable Sub SetPrinterOffice(ByVal oPrinterOffice As Object, Optional StampaMultipla As Boolean = False,
                                            Optional ByVal FileNamePDF As String = "",
                                            Optional ByVal PaginaWeb As Object = Nothing,
                                            Optional ByVal iIndirizzoEMailDestinatario As String = "", Optional ByVal iEmailSubject As String = "", Optional ByVal iEmailBody As String = "")
        ' The chosen printer object, the multi-page flag, the web page and the e-mail data are
        ' kept in class fields read when printing.
        PrinterOffice = oPrinterOffice
        PrinterOffice_StampaMultipla = StampaMultipla
        ' On a desktop project with no file name, the PDF goes to Stampa followed by the user name
        ' and ".PDF" under APPLICATION_PATH.
        If IsWebProject() = False And FileNamePDF = "" Then
            FileNamePDF = APPLICATION_PATH & "\Stampa" & GBLUSER_NAME & ".PDF"
        End If
        PrinterOffice_FileName = FileNamePDF
        PrinterOffice_PaginaWeb = PaginaWeb

        PrinterOffice_IndirizzoEmailDestinatario = iIndirizzoEMailDestinatario
        PrinterOffice_EmailSubject = iEmailSubject
        PrinterOffice_EmailBody = iEmailBody

        PrinterOffice_PDF = False
        ' PDF output is inferred from the printer object's type name containing "PrinterDoc".
        If InStr(PrinterOffice.GetType.ToString, "PrinterDoc") > 0 Then PrinterOffice_PDF = True
    End Sub
    ''' <summary>
    ''' Switching from ignoring master link tables to using them rereads the table, with the flag
    ''' cleared first so the reread already includes the joins; any other change only sets the flag.
    ''' </summary>
    Protected Sub SetIgnoreLinkTableMaster(Optional ByVal Ignore As Boolean = True)
        If IgnoreLinkTableMaster = True And Ignore = False Then
            IgnoreLinkTableMaster = Ignore
            ReadTable()
        End If
        IgnoreLinkTableMaster = Ignore
    End Sub
    ''' <summary>
    ''' Prints on the label layout of the class, "LABEL" or "LABEL_" plus the given name, so
    ''' "ETICHETTE" uses "LABEL_ETICHETTE"; the multiple-print flag is set first.
    ''' </summary>
    Public Sub PrintLabel(Optional NameOfPrint As String = "")
        PrinterOffice_StampaMultipla = True
        If NameOfPrint <> "" Then
            Print("LABEL_" & NameOfPrint, "", Nothing, Nothing)
        Else
            Print("LABEL", "", Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Prints the record on the layout NameOfPrint: the fields placed by Print_LoadModuleCollection_DefaultValue
    ''' (or as saved for the class in TA_STAMPE / its XML), and the rows of RowsDetails as text lines inside the
    ''' COLL.DETAILSPACE area, in the columns of the layout NameOfPrint_DETAIL. Fields of page 0 go on every page.
    ''' </summary>
    Public Sub Print(Optional ByVal NameOfPrint As String = "Base", Optional ByVal TableDetails As String = "", Optional ByVal RowsDetails As Collection = Nothing, Optional ByVal WordReplaceText As Object = Nothing)
        ' A replacement pair asks for the #FIELD# texts of a document from a template, not for a print
        If WordReplaceText IsNot Nothing Then
            ' The replacement texts are collected instead of printing, and nothing is drawn.
            Get_WordCollReplaceText(WordReplaceText)
            Exit Sub
        End If
        Dim P As Object = Print_SetDefaultPrinter(Printer.TypePrint.Graphic)
        ' Without a printer object nothing is printed.
        If P Is Nothing Then Exit Sub

        ' Layout: the fields of the class, the defaults of the print, then the settings saved for it
        ClearCollection(PrintListField)
        ClearCollection(PrintListField_Detail)
        ReDim PrintListField_FieldNameOrderByPriority(0)
        ' Header fields under the names the layouts give them: Table & ".FIELD", joined ones as TABLE.FIELD
        Dim Ignora As Boolean = IgnoreLinkTableMaster
        ' Master link tables are included while the field lists are set up and captured, so joined
        ' fields get layout entries; the caller's setting is restored afterwards.
        IgnoreLinkTableMaster = False
        TrattaListaChiavi(TipoTrattaCampi.PrintSetting)
        TrattaListaCampi(TipoTrattaCampi.PrintSetting)
        Dim CM As New DbClass_Module(Me.GetType.ToString, NameOfPrint)
        Print_LoadModuleCollection_DefaultValue(CM, NameOfPrint)
        Dim Campi As New Collection
        Dim Spazio As New DbClass_Module_Struct
        For Each F As DbClass_Module_Struct In PrintListField
            ' Each field picks up the position and font saved for this layout; the
            ' COLL.DETAILSPACE entry is kept apart as the area that holds the detail rows.
            F = CM.CaptureValue(F)
            If F.FieldName = "COLL.DETAILSPACE" Then Spazio = F Else Campi.Add(F)
        Next
        CM.Close()

        TrattaListaChiavi(TipoTrattaCampi.PrintCapture)
        TrattaListaCampi(TipoTrattaCampi.PrintCapture)
        IgnoreLinkTableMaster = Ignora

        ' Rows and their column heading, fields in the order of their column (POSX_IN)
        ClearCollection(Print_DetailLine)
        Print_DetailHeader = ""
        If RowsDetails IsNot Nothing AndAlso RowsDetails.Count > 0 Then
            CurrentTableDatails = TableDetails
            ' The first row is enough to set up the detail field list, since every row has the
            ' same fields.
            TrattaDettagliListaCampi(TipoTrattaCampi.PrintSetting, RowsDetails(1), "")
            Dim CMD As New DbClass_Module(Me.GetType.ToString, NameOfPrint & "_DETAIL")
            Print_LoadModuleCollection_Detail_DefaultValue(CMD, NameOfPrint & "_DETAIL")
            Print_LoadDetailsPrintLine(NameOfPrint, CMD, TableDetails, RowsDetails)
            ' Headings are indexed by POSX_IN, so columns print left to right in position order
            ' and not in collection order; positions outside 1..200 are left out.
            Dim Colonne(200) As String
            For Each F As DbClass_Module_Struct In PrintListField_Detail
                F = CMD.CaptureValue(F, "", "")
                If F.POSX_IN > 0 And F.POSX_IN <= 200 Then
                    ' A field with no length takes 10 characters, and its heading is padded or cut
                    ' to that length, so headings line up with the fixed-width detail lines.
                    If F.Length = 0 Then F.Length = 10
                    Colonne(CInt(F.POSX_IN)) = ConvSSFixedLength(If(F.PrintHeader, F.DescFieldName, ""), F.Length, False)
                End If
            Next
            CMD.Close()
            For Each C As String In Colonne
                If C IsNot Nothing Then Print_DetailHeader &= C & " "
            Next
        End If

        Dim H As Single = Print_AltezzaInterlinea(Print_HeightStandardFont_Detail, Spazio.FontSize)
        Dim RighePerPagina As Integer = 0
        ' Rows per page are the area height divided by the line height, one fewer when a heading
        ' is printed; an area from 10 to 20 with a line of 0.5 holds 20 lines, or 19 with a
        ' heading.
        If Spazio.POSY_END > Spazio.POSY_IN Then RighePerPagina = Int((Spazio.POSY_END - Spazio.POSY_IN) / H) - If(Spazio.PrintHeader, 1, 0)
        Dim Pagine As Integer = 1
        ' -Int(-x) rounds up: 45 lines at 19 per page give 3 pages, and with no lines Math.Max
        ' still gives one page. Without a detail area only one page is printed.
        If RighePerPagina > 0 Then Pagine = Math.Max(1, -Int(-Print_DetailLine.Count / RighePerPagina))

        Dim R As Integer = 0
        ' R runs across pages, so each page continues from the line where the previous one
        ' stopped.
        For Pagina As Integer = 1 To Pagine
            If Pagina > 1 Then P.AddAfterPage()
            For Each F As DbClass_Module_Struct In Campi
                ' Fields of page 0 repeat on every page; a field with neither POSX_IN nor POSY_IN
                ' above zero has no position and is not printed.
                If (F.Page = 0 Or F.Page = Pagina) And (F.POSX_IN > 0 Or F.POSY_IN > 0) Then Print_StampaCampo(P, Print_StampaCampo_ModificaPrintField(F), Pagina)
            Next
            If RighePerPagina > 0 Then
                Dim Y As Single = Spazio.POSY_IN
                If Spazio.PrintHeader Then
                    ' A monospaced font keeps the fixed-width columns of heading and lines
                    ' aligned.
                    P.AddText(Print_DetailHeader, Spazio.POSX_IN, Y, Spazio.POSX_END, Y + H, "Courier New", Spazio.Header_FontSize, True)
                    Y += H
                End If
                For N As Integer = 1 To RighePerPagina
                    If R >= Print_DetailLine.Count Then Exit For
                    ' Print_DetailLine is a 1-based Collection, so R is raised before it is read.
                    R += 1
                    P.AddText(Print_DetailLine(R), Spazio.POSX_IN, Y, Spazio.POSX_END, Y + H, "Courier New", Spazio.FontSize)
                    Y += H
                Next
                If Spazio.PrintLine Then P.AddRect(Spazio.POSX_IN, Spazio.POSY_IN, Spazio.POSX_END, Spazio.POSY_END)
            End If
        Next

        ' Attachments are added through the overridable hook before the document is sent out.
        Print_Allegati(P)
        Stampa_DbClassEseguiStampa(P, PrinterOffice_PDF, True)
    End Sub

    ''' <summary>
    ''' One field of the layout: its heading, its value over Lines lines (an image or barcode by Type), its box.
    ''' A field whose start and end have the same height is a line.
    ''' </summary>
    Private Sub Print_StampaCampo(ByVal P As Object, ByVal F As DbClass_Module_Struct, ByVal Pagina As Integer)
        ' A field with equal start and end height but some width is drawn as a horizontal line,
        ' with no text.
        If F.POSY_END = F.POSY_IN And F.POSX_END > F.POSX_IN Then
            P.AddLine(F.POSX_IN, F.POSY_IN, F.POSX_END, F.POSY_END)
            Exit Sub
        End If
        Dim Valore As String = Print_PreparaCampo(F, Pagina)
        Dim Y As Single = F.POSY_IN
        ' The heading is drawn at the top of the box and the value starts one heading line below
        ' it.
        If F.PrintHeader And F.DescFieldName <> "" Then
            P.AddText(F.DescFieldName, F.POSX_IN + 0.05, Y, 0, 0, F.Header_FontName, F.Header_FontSize, F.Header_Bold)
            Y += Print_AltezzaInterlinea(Print_HeightStandardFont, F.Header_FontSize)
        End If
        Select Case F.Type
            Case DbClass_Module_Struct_Type.Image
                ' A raw value held in Print_PreparaCampo_Valore as a byte array is drawn from
                ' bytes; otherwise the prepared text goes to AddImage, and an empty text draws
                ' nothing.
                If TypeOf Print_PreparaCampo_Valore Is Byte() Then
                    P.AddImageFromByteArray(Print_PreparaCampo_Valore, F.FieldName, F.POSX_IN, Y, F.POSX_END, F.POSY_END)
                ElseIf Valore <> "" Then
                    P.AddImage(Valore, F.POSX_IN, Y, F.POSX_END, F.POSY_END)
                End If
            Case DbClass_Module_Struct_Type.Barcode
                If Valore <> "" Then P.AddBarCode(Valore, F.POSX_IN, Y)
            Case Else
                Dim HR As Single = Print_AltezzaInterlinea(Print_HeightStandardFont, F.FontSize, F.Interlinea)
                ' At least one line is printed; each line takes its text from RigaCampoMemo, and
                ' empty lines still move Y down so the following lines keep their place.
                For I As Integer = 1 To Math.Max(F.Lines, 1)
                    Dim Riga As String = RigaCampoMemo(Valore, I)
                    If Riga <> "" Then P.AddText(Riga, F.POSX_IN + 0.05, Y, 0, 0, F.FontName, F.FontSize, F.Bold)
                    Y += HR
                Next
        End Select
        ' The frame is drawn only when PrintLine is set and the box has both width and height.
        If F.PrintLine And F.POSX_END > F.POSX_IN And F.POSY_END > F.POSY_IN Then P.AddRect(F.POSX_IN, F.POSY_IN, F.POSX_END, F.POSY_END)
    End Sub

    ''' <summary>
    ''' Shows the print-type dialog and returns False when it is cancelled; "A" sets preview, "S"
    ''' prints without preview, "P" writes a PDF to the chosen file, and any other choice leaves the
    ''' settings as they were but still returns True.
    ''' </summary>
    Public Function Print_WPF_SelectPrintType() As Boolean
        Dim New1 As New Wpf_SelectPrintType("", "", "")
        If New1.ShowDialog() Then
            Select Case New1.SCELTA
                Case "A"
                    Print_SetPrinterOffice(True, False, "", True)
                Case "S"
                    Print_SetPrinterOffice(False, False, "", True)
                Case "P"
                    Print_SetPrinterOffice(False, True, New1.NomeFilePDF, True)
            End Select
        Else
            Return False
        End If
        Return True
    End Function
    Public Sub Print_SetPrinterOffice(Optional ByVal IsPrintPreview As Boolean = False,
                                                  Optional ByVal IsPDF As Boolean = False,
                                                  Optional ByVal PDF_FileName As String = "", Optional ByVal PDFViewFile As Boolean = True)

        ' For PDF a new PrinterDoc becomes the application-wide printer, which
        ' Print_SetDefaultPrinter hands to any class with no printer of its own.
        If IsPDF Then
            Dim OP As Object = New PrinterDoc
            APPLICATION_PRINTPREVIEW = True
            OP.ViewFile = PDFViewFile
            SetPrinterOffice(OP, False, PDF_FileName, Nothing, "", "", "")
            APPLICATION_PRINTEROFFICE = OP
            APPLICATION_PRINTEROFFICE_FILENAME = PDF_FileName
            IOKill(PDF_FileName, True, False)
        Else
            ' Without PDF the application-wide printer is cleared, so Print_SetDefaultPrinter
            ' falls back to the class printer or a new Printer.
            APPLICATION_PRINTEROFFICE = Nothing
            APPLICATION_PRINTEROFFICE_FILENAME = ""
            If IsPrintPreview Then
                APPLICATION_PRINTPREVIEW = True
            Else
                APPLICATION_PRINTPREVIEW = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the passed printer unchanged; otherwise it takes the class printer, or the
    ''' application-wide one when the class has none, or a new Printer as the last choice, with page
    ''' number reset to 0.
    ''' </summary>
    Protected Function Print_SetDefaultPrinter(ByVal PrintType As Printer.TypePrint, Optional ByVal Printer As Object = Nothing) As Object
        Try
            If Printer Is Nothing Then

                If Not APPLICATION_PRINTEROFFICE Is Nothing Then

                    If PrinterOffice Is Nothing Then
                        Try
                            PrinterOffice.SetType(PrintType)
                        Catch ex As Exception

                        End Try
                        ' The application-wide printer is used only by a class with no printer of
                        ' its own, and is then treated as PDF with the application file name.
                        PrinterOffice = APPLICATION_PRINTEROFFICE
                        PrinterOffice_PDF = True
                        PrinterOffice_FileName = APPLICATION_PRINTEROFFICE_FILENAME
                    End If

                End If

                If PrinterOffice Is Nothing Then

                    ' On a web project the missing printer is logged as a developer error, yet a
                    ' Printer is still created below.
                    If IsWebProject() Then
                        Dim myerrore As New Errore
                        Call myerrore.ManagedInternalError("", Me.GetType.ToString, ErrInt.Developer, "Deve essere settato l'oggetto 'PrinterOffice' con la funzione 'SetPrinterOffice'. Stampa fallita", Nothing, False)
                    End If

                    Printer = New Printer(PrintType, False)
                    Printer.PageNumber = 0
                Else


                    PrinterOffice.SetType(PrintType)
                    Printer = PrinterOffice
                    Printer.PageNumber = 0
                End If


            End If
        Catch ex As Exception
        End Try

        Return Printer
    End Function
    ''' <summary>
    ''' Empty hook that Print calls after all pages are laid out and before the document is sent
    ''' out.
    ''' </summary>
    Protected Overridable Sub Print_Allegati(ByVal Printer As Object)
    End Sub
#End Region

    ''' <summary>
    ''' Turns every detail row into one fixed-width text line in Print_DetailLine, each field padded
    ''' to its length and placed in the slot given by its POSX_IN.
    ''' </summary>
    Protected Overridable Sub Print_LoadDetailsPrintLine(Optional ByVal NameOfPrint As String = "Base", Optional ByVal CMD As DbClass_Module = Nothing, Optional ByVal TableDetails As String = "", Optional ByVal RowsDetails As Collection = Nothing)
        'Questo deve stare sopra perchè altrimenti
        ClearCollection(Print_DetailLine)
        ' Without a layout object passed in, the "_DETAIL" layout of the class is loaded here.
        If CMD Is Nothing Then CMD = New DbClass_Module(Me.GetType.ToString, NameOfPrint & "_DETAIL")
        CurrentTableDatails = TableDetails
        Dim MyStruct As DbClass_Module_Struct
        Dim i As Integer
        Dim RowDetails As Object
        For Each RowDetails In RowsDetails
            ClearCollection(PrintCollectionValue_Detail)
            ' The row's values are captured before the fields are prepared, so each line reflects
            ' its own row.
            Call TrattaDettagliListaCampi(TipoTrattaCampi.PrintCapture, RowDetails, "")
            Dim Linea(200) As String

            ' A field that raises, such as a POSX_IN above 200, ends the field loop; the row still
            ' gets a line with the slots filled so far.
            Try
                For Each MyStruct In PrintListField_Detail
                    MyStruct = CMD.CaptureValue(MyStruct, "", "")
                    Dim MyString As String
                    If MyStruct.POSX_IN > 0 Then
                        If MyStruct.Length = 0 Then MyStruct.Length = 10
                        MyString = Print_PreparaCampo(MyStruct, 0, True, 2)
                        Linea(CInt(MyStruct.POSX_IN)) = ConvSSFixedLength(MyString, MyStruct.Length, False)
                    End If
                Next
            Catch ex As Exception
            End Try
            Dim MyRiga As String = ""
            ' Slots are joined from 1 upward with one space after each, skipping empty ones, so
            ' slot 0 never prints.
            For i = 1 To UBound(Linea)
                If Not Linea(i) Is Nothing Then
                    MyRiga = MyRiga & Linea(i) & " "
                End If
            Next
            Print_DetailLine.Add(MyRiga)
        Next
    End Sub

End Class
