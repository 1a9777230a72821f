' Handles the per-field detail work for DBClass. TrattaDettagliCampi is called once per field with
' a TipoTrattaCampi command and moves that field's value between the object, the DB reader
' DBR_Salva, the shared DataRow_Salva, the print collections and the WPF grid and list setups. The
' collection helpers fill a DataTable, or the first table of a DataGridManager, row by row through
' PropertyDetailsFromClass. CopyCollectionToDataTable turns on CopyToDataRow_IncludeFieldJoin
' around that loop so that read-only fields are also written. VerificaEAggiornaDettagli chains the
' detail save steps in a fixed order and stops at the first non-zero code, while
' DeleteRecordsDetails removes detail rows only when a WHERE clause is given.
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Data.Common

Imports vb = Microsoft.VisualBasic
Imports iTextSharp.text


Partial Public Class DBClass




    '***************************************************************
    '***************************************************************
    '***************************************************************
    '***************************************************************
    '***************************************************************

    Protected Sub TrattaDettagliCampi(ByVal TIPO As TipoTrattaCampi, ByVal Fields As Collection, ByVal FIELDNAME As String, ByRef FieldObject As Object, Optional ByVal DefaultValue As Object = Nothing, Optional ByVal MaxLen As Integer = 32000, Optional DescriptionAndToolTip As String = "", Optional ByVal DGMLinkTable As String = "", Optional ByVal NOT_USED As String = "", Optional bReadOnly As Boolean = False, Optional bWriteOnly As Boolean = False, Optional ByVal bTotalForColumn As Boolean = False, Optional ByVal Format As String = "")
        ' The whole body sits in a Try whose catch discards any exception, so a failing field
        ' never stops the caller's pass over the remaining fields.
        Try


            '****************************************************************************
            ' Esegue il trattamento di un campo della classe, a seconda del comando
            '****************************************************************************
            If IgnoreLinkTableDetails And DGMLinkTable <> "" Then
                Return
            End If


            Dim Description As String = DescriptionAndToolTip                           ' SE CONTIENE PIU' RIGHE LA EDIT/GETFROMCLASS/COPYCAMPO DETTAGLI USERANNO SOLO LA PRIMA RIGA
            Dim ToolTip As String = ""                    ' SE CONTIENE PIU' RIGHE VERRANNO INSERITE QUI LE SUCCESSIVE
            Dim NrRigheToolTip As Integer = NRigheCampoMemo(DescriptionAndToolTip)
            Dim I As Integer
            If NrRigheToolTip > 1 Then
                Description = Conv(RigaCampoMemo(DescriptionAndToolTip, 1), VariantType.String)
                For I = 2 To NrRigheToolTip
                    ToolTip += Traduci(Conv(RigaCampoMemo(DescriptionAndToolTip, I), VariantType.String))
                    If I < NrRigheToolTip Then ToolTip += vbCrLf
                Next
            End If

            ' Description goes through Traduci in both cases, after the split.
            Description = Traduci(Description)

            Select Case TIPO

                Case TipoTrattaCampi.SetDefault
                    ' Imposta il Valore di Default in FieldObject
                    If bWriteOnly Then Exit Sub
                    FieldObject = DefaultValue
                    Try
                        ' The tooltip is registered under the field name in
                        ' GBL_MSG_TOOLTIP_NOMECAMPO only when it is non-empty and tooltips are
                        ' enabled. The Contains check adds each key once, since a second Add with
                        ' the same key would throw.
                        If Conv(ToolTip, VariantType.String) <> "" Then
                            If GetGBL_MSG_TOOLTIP_SHOW() Then
                                If Not GBL_MSG_TOOLTIP_NOMECAMPO.Contains(FIELDNAME) Then
                                    GBL_MSG_TOOLTIP_NOMECAMPO.Add(ToolTip, FIELDNAME)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        Dim Avviso As String = "NON DEVE PASSARE DA QUI"
                    End Try

                Case TipoTrattaCampi.CopyFromDB
                    ' Legge il campo dalla tabellaDB e lo mette in FieldObject con il Formato richiesto 
                    If bWriteOnly Then Exit Sub
                    Try
                        'SE PER CASO IL NOME CAMPO CONTIENE UN " AS " (Solitamente per campi Data) NON VIENE VALORIZZATO
                        If InStr(FIELDNAME, " AS ") = 0 Then
                            ' The read value is converted to the VarType of FieldObject's current
                            ' value, so the field's existing type decides the result. A Nothing
                            ' result or any exception falls back to DefaultValue.
                            FieldObject = Conv(DBR_Salva.FieldValue(FIELDNAME), VarType(FieldObject))
                            If FieldObject Is Nothing Then
                                FieldObject = DefaultValue
                            End If
                        Else
                            FieldObject = DefaultValue
                        End If
                        ' Every successful read path then passes the value through
                        ' FormattaFieldObject with MaxLen.
                        FormattaFieldObject(FieldObject, MaxLen)
                    Catch ex As Exception
                        FieldObject = DefaultValue
                    End Try

                    Try
                        If Conv(ToolTip, VariantType.String) <> "" Then
                            If GetGBL_MSG_TOOLTIP_SHOW() Then
                                If Not GBL_MSG_TOOLTIP_NOMECAMPO.Contains(FIELDNAME) Then
                                    GBL_MSG_TOOLTIP_NOMECAMPO.Add(ToolTip, FIELDNAME)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        Dim Avviso As String = "NON DEVE PASSARE DA QUI"
                    End Try

                Case TipoTrattaCampi.CopyToDB

                    ' Legge il campo dalla ObjectMemoria e lo mette in FieldObject trattandolo in base al tipo di campo
                    If bReadOnly Then Exit Sub
                    FormattaFieldObject(FieldObject, MaxLen)
                    ' Each writable field appends one Cls_ListFields entry, holding the name and
                    ' the formatted value, to the caller's Fields collection in call order.
                    Dim Field As Cls_ListFields = Nothing
                    Field.FieldName = FIELDNAME
                    Field.FieldObject = FieldObject
                    Fields.Add(Field)


                Case TipoTrattaCampi.CopyFromDataRow
                    ' Legge il campo dalla DataRow e lo mette in FieldObject con il Formato richiesto 
                    If bWriteOnly Then Exit Sub
                    Try
                        ' The DataRow column is looked up by the name after
                        ' DB_NomeCampo_SenzaFormulaAS has removed any " AS " formula.
                        FIELDNAME = DB_NomeCampo_SenzaFormulaAS(FIELDNAME)
                        FieldObject = Conv(DataRow_Salva.Item(FIELDNAME), VarType(FieldObject))
                        FormattaFieldObject(FieldObject, MaxLen)
                    Catch ex As Exception
                        FieldObject = DefaultValue
                    End Try


                Case TipoTrattaCampi.CopyToDataRow
                    ' Legge il campo dalla ObjectMemoria e lo mette in DataRow con il formato richiesto. 
                    If bReadOnly AndAlso CopyToDataRow_IncludeFieldJoin = False Then Exit Sub

                    FormattaFieldObject(FieldObject, MaxLen)
                    FIELDNAME = DB_NomeCampo_SenzaFormulaAS(FIELDNAME)
                    ' The column is set to DefaultValue first, so it keeps the default if the
                    ' conversion below throws.
                    DataRow_Salva.Item(FIELDNAME) = DefaultValue
                    Try
                        ' The value is converted using FieldObject's own VarType before it is
                        ' stored in the row.
                        DataRow_Salva.Item(FIELDNAME) = Conv(FieldObject, VarType(FieldObject))
                    Catch ex As Exception
                        DataRow_Salva.Item(FIELDNAME) = DefaultValue
                    End Try
                    Try
                        If Conv(ToolTip, VariantType.String) <> "" Then
                            If GetGBL_MSG_TOOLTIP_SHOW() Then
                                If Not GBL_MSG_TOOLTIP_NOMECAMPO.Contains(FIELDNAME) Then
                                    GBL_MSG_TOOLTIP_NOMECAMPO.Add(ToolTip, FIELDNAME)
                                End If
                            End If
                        End If

                    Catch ex As Exception
                        Dim Avviso As String = "NON DEVE PASSARE DA QUI"

                    End Try


                Case TipoTrattaCampi.GetDefault
                    ' Se la DataRow non è valorizzata oppure c'è un conflitto di tipo, assegna il Default
                    If bWriteOnly Then Exit Sub
                    ' Null columns are replaced by DefaultValue, first under the full name and
                    ' then under the name without its table prefix. Separate Try blocks let the
                    ' second attempt run when the first name is not a column. Alias fields only
                    ' reset FieldObject.
                    If InStr(FIELDNAME, " AS ") = 0 Then
                        Try
                            If DataRow_Salva.IsNull(FIELDNAME) Then DataRow_Salva.Item(FIELDNAME) = DefaultValue
                        Catch ex As Exception
                            Dim Avviso As String = ""
                        End Try

                        Try
                            FIELDNAME = DB_NomeCampo_SenzaTable(FIELDNAME)
                            If DataRow_Salva.IsNull(FIELDNAME) Then DataRow_Salva.Item(FIELDNAME) = DefaultValue
                        Catch ex As Exception
                            Dim Avviso As String = ""
                        End Try
                    Else
                        FieldObject = DefaultValue
                    End If

                Case TipoTrattaCampi.LoadDataGridManagerFields

                    ' The four list and grid setup commands all go to CreaDataGridField and differ
                    ' only in the mode tag ("DGM", "LVI", "LVR", "LVC"). Only the "LVI" call also
                    ' passes DefaultValue.
                    CreaDataGridField("DGM", FIELDNAME, MaxLen, Description, DGMLinkTable, bTotalForColumn, Format, FieldObject)

                Case TipoTrattaCampi.LoadListViewCaption

                    CreaDataGridField("LVI", FIELDNAME, MaxLen, Description, DGMLinkTable, bTotalForColumn, Format, FieldObject, DefaultValue)

                Case TipoTrattaCampi.LoadListViewRows

                    CreaDataGridField("LVR", FIELDNAME, MaxLen, Description, DGMLinkTable, bTotalForColumn, Format, FieldObject)

                Case TipoTrattaCampi.LoadListViewRows_FromObject

                    CreaDataGridField("LVC", FIELDNAME, MaxLen, Description, DGMLinkTable, bTotalForColumn, Format, FieldObject)

                Case TipoTrattaCampi.LoadListFields

                    ' The field is prefixed with the linked table if one is given, otherwise with
                    ' the main table, unless it is an alias. For example, Codice with no link
                    ' table becomes LoadGridWpf_NomeTabPrincipale & ".Codice".
                    Dim NomeTab As String = LoadGridWpf_NomeTabPrincipale
                    If DGMLinkTable <> "" Then NomeTab = DGMLinkTable
                    If InStr(FIELDNAME, " AS ") = 0 Then FIELDNAME = NomeTab & "." & FIELDNAME
                    ' LoadListField receives the qualified name, the table, the translated
                    ' Description, MaxLen and the VarType of FieldObject.
                    LoadListField(FIELDNAME, NomeTab, Description, MaxLen, VarType(FieldObject))

                Case TipoTrattaCampi.PrintSetting
                    ' Estrae il nome e le caratteristiche del campo per poterlo inserire nella lista campi stampabili
                    FIELDNAME = DB_NomeCampo_SenzaFormulaAS(FIELDNAME)
                    ' Keys use "DETAIL." plus the alias-free name, which is the same key
                    ' PrintCapture writes values under.
                    Print_LoadModuleCollection_Detail("DETAIL." & FIELDNAME, Description, MaxLen)

                Case TipoTrattaCampi.PrintCapture
                    ' Copia il Valore del campo corrente in una collection che verrà poi usata per generare i dati da passare al report
                    FIELDNAME = DB_NomeCampo_SenzaFormulaAS(FIELDNAME)
                    FormattaFieldObject(FieldObject, MaxLen)
                    Try
                        ' Any existing key is removed before Add, so repeated captures overwrite
                        ' the value instead of raising on a duplicate key. If adding the value
                        ' fails, an empty string is stored under the key.
                        If PrintCollectionValue_Detail.Contains("DETAIL." & FIELDNAME) Then
                            PrintCollectionValue_Detail.Remove("DETAIL." & FIELDNAME)
                        End If
                    Catch ex As Exception

                    End Try
                    Try
                        PrintCollectionValue_Detail.Add(FieldObject, "DETAIL." & FIELDNAME)

                    Catch ex As Exception
                        PrintCollectionValue_Detail.Add("", "DETAIL." & FIELDNAME)

                    End Try

                Case TipoTrattaCampi.LoadGridWpf_AddDataColumn

                    ' When LoadGridViewOnly is set, it acts as a case-insensitive whitelist
                    ' matched against the raw FIELDNAME. When it is Nothing, every field is shown.
                    Dim IsColView As Boolean = True
                    If LoadGridViewOnly IsNot Nothing Then
                        IsColView = False
                        For Each C In LoadGridViewOnly
                            If UCase(FIELDNAME) = UCase(C) Then
                                IsColView = True
                                Exit For
                            End If
                        Next
                    End If
                    If IsColView Then
                        ' The column is named by DB_NomeCampo_GetFieldName and typed from
                        ' FieldObject's runtime type, falling back to String when FieldObject is
                        ' Nothing.
                        FIELDNAME = DB_NomeCampo_GetFieldName(FIELDNAME)
                        Dim FieldType As Type = GetType(String)
                        Try
                            FieldType = FieldObject.GetType
                        Catch ex As Exception

                        End Try
                        Dim column As New DataColumn(FIELDNAME)
                        column.DataType = FieldType
                        LoadGridWpfDetails_DataTable.Columns.Add(column)
                    End If

                Case TipoTrattaCampi.LoadGridWpf_AddDataRow

                    Dim IsColView As Boolean = True
                    If LoadGridViewOnly IsNot Nothing Then
                        IsColView = False
                        For Each C In LoadGridViewOnly
                            If UCase(FIELDNAME) = UCase(C) Then
                                IsColView = True
                                Exit For
                            End If
                        Next
                    End If

                    If IsColView Then
                        Try
                            FIELDNAME = DB_NomeCampo_GetFieldName(FIELDNAME)
                            ' Failures writing the value into LoadGridWpfDetails_DataRow are
                            ' ignored, leaving that cell as it was.
                            LoadGridWpfDetails_DataRow(FIELDNAME) = FieldObject
                        Catch ex As Exception

                        End Try
                    End If


                Case TipoTrattaCampi.LoadGridWpf_AddColumn

                    Dim IsColView As Boolean = True
                    If LoadGridViewOnly IsNot Nothing Then
                        IsColView = False
                        For Each C In LoadGridViewOnly
                            If UCase(FIELDNAME) = UCase(C) Then
                                IsColView = True
                                Exit For
                            End If
                        Next
                    End If
                    ' Fields whose Description is empty or "?" never get a list column, even when
                    ' whitelisted.
                    If Description = "" Or Description = "?" Then IsColView = False
                    If IsColView Then

                        ' Width comes from MaxLen. Under 4 gives 40; 4–6 gives MaxLen*13 (5 → 65);
                        ' 7–10 gives MaxLen*9 (8 → 72); 11–24 gives MaxLen*8 (20 → 160). Anything
                        ' else gives 200, which covers the default MaxLen of 32000.
                        Dim J As Integer = 100
                        If MaxLen < 4 Then
                            J = 40
                        ElseIf MaxLen < 7 Then
                            J = MaxLen * 13
                        ElseIf MaxLen < 11 Then
                            J = MaxLen * 9
                        ElseIf MaxLen < 25 Then
                            J = MaxLen * 8
                        Else
                            J = 200
                        End If
                        Dim FieldType As Type = GetType(String)
                        Try
                            FieldType = FieldObject.GetType
                        Catch ex As Exception

                        End Try

                        CurrentWPF_ListView.AddColumn(FIELDNAME, J, Description, FieldType, , , , , Format, False)
                    End If

                Case TipoTrattaCampi.LoadGridWpf

                    Dim NomeTab As String = LoadGridWpf_NomeTabPrincipale
                    If DGMLinkTable <> "" Then NomeTab = DGMLinkTable
                    ' Unlike the other grid cases, the whitelist here is matched against the
                    ' table-qualified name built on this line, so LoadGridViewOnly entries must
                    ' include the table prefix.
                    If InStr(FIELDNAME, " AS ") = 0 Then FIELDNAME = NomeTab & "." & FIELDNAME

                    Dim IsColView As Boolean = True
                    If LoadGridViewOnly IsNot Nothing Then
                        IsColView = False
                        Dim Field As String = ""
                        For Each Field In LoadGridViewOnly
                            If UCase(FIELDNAME) = UCase(Field) Then
                                IsColView = True
                                Exit For
                            End If
                        Next
                    End If

                    If IsColView Then
                        ' The name is passed through LoadGridWpf_AggiungiASaNomeCampo_Dettagli
                        ' before the column is added.
                        FIELDNAME = LoadGridWpf_AggiungiASaNomeCampo_Dettagli(FIELDNAME)

                        ' This uses the same width rule as LoadGridWpf_AddColumn, except that the
                        ' wide case is 250 instead of 200.
                        Dim J As Integer = 100
                        If MaxLen < 4 Then
                            J = 40
                        ElseIf MaxLen < 7 Then
                            J = MaxLen * 13
                        ElseIf MaxLen < 11 Then
                            J = MaxLen * 9
                        ElseIf MaxLen < 25 Then
                            J = MaxLen * 8
                        Else
                            J = 250
                        End If
                        Dim FieldType As Type = GetType(String)
                        Try
                            FieldType = FieldObject.GetType
                        Catch ex As Exception

                        End Try

                        LoadGridWpf_UC_ListView.AddColumn(FIELDNAME, J, Description, FieldType, , , , , Format, False)

                    End If


                Case Else

                    ' Any TipoTrattaCampi without its own case is reported as a developer error
                    ' through Errore.ManagedInternalError, together with the command name.
                    Dim Err As New Errore
                    Err.ManagedInternalError("", Me.GetType.ToString, ErrInt.Developer, "CASISTICA NON CONSENTITA" & TIPO.ToString)

            End Select


        Catch ex As Exception
            Dim Avviso As String = ""
        End Try


    End Sub

    '***************************************************************
    '***************************************************************
    '***************************************************************
    '***************************************************************

    Protected Function DeleteRecordsDetails(ByVal Tabella As String, ByVal sWhere As String, Optional ByVal DescErrore As String = "Dettagli non eliminati") As Integer


        Try
            ' An empty WHERE is refused, since "DELETE FROM Tabella " alone would remove every
            ' row. ErroreValidazione gets the message and DbCommandFailed is returned.
            If sWhere = "" Then
                ErroreValidazione(DescErrore & vbCrLf & "Si è tentato di eliminare la tabella " & Tabella & ". " & Traduci("Operazione non consentita"))
                Return ErrInt.DbCommandFailed
            End If

            ' sWhere is appended verbatim after a space, so it must contain the WHERE keyword
            ' itself.
            Dim SQL = "DELETE FROM " & Tabella & " " & sWhere
            Dim conta As Integer

            ' ExecuteSQL's result is kept in DBCLASS_ULTERR. A positive value logs the SQL and
            ' returns DbDeleteDetailsFailed. When nothing fails, the function returns 0, the
            ' default Integer.
            DBCLASS_ULTERR = ExecuteSQL(SQL, DBC_Command, "", DBC_CN, False, False, conta)
            If DBCLASS_ULTERR > 0 Then
                Dim LogErrore As New Log("Fallita " & SQL, Log.LogType.LTError)
                ErroreValidazione(DescErrore)
                Return ErrInt.DbDeleteDetailsFailed
            End If

        Catch
            ' Any exception, including one from ExecuteSQL, is reported with DescErrore and mapped
            ' to DbDeleteDetailsFailed.
            ErroreValidazione(DescErrore)
            Return ErrInt.DbDeleteDetailsFailed
        End Try

    End Function

    '***************************************************************
    '***************************************************************
    '***************************************************************
    '***************************************************************

    Public Sub WPF_VisuaErrore()

        ' Only a non-empty ValidateError is shown, so this can be called after any save without
        ' producing an empty message box.
        Dim S As String = Conv(ValidateError, VariantType.String)
        If S <> "" Then Wpf_MessageBox(S)

    End Sub

    '***************************************************************
    '***************************************************************
    '***************************************************************
    '***************************************************************

    Public Function VerificaEAggiornaDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object, ByVal DBMDataRow As DataRow, Optional ByVal FILLER1 As Object = Nothing, Optional ByVal FILLER2 As Object = Nothing, Optional ByVal NoVerify As Boolean = True, Optional ByVal LabelValidate As Object = Nothing) As Integer

        '**************************************************
        ' Chiama Metodi di Salvataggio dei Dettagli

        ' Tabella       = Nome tabella Dettagli
        ' Riga          = Riga oggetto
        ' DBMDataRow    = RigaClasseCorrente
        '**************************************************
        If LabelValidate IsNot Nothing Then Error_LabelValidate = LabelValidate

        ' MESSO QUI PERCHE DOPO VALIDATE CANCELLAVA ValidateError
        DBCLASS_ULTERR = Salva_SettaProprietaClasseDettagli(Tabella, Riga, CurrentObject)
        ' Each step returns on its first positive code, translated by DBClassErrore. When all
        ' steps pass, the function returns 0, the default Integer.
        If DBCLASS_ULTERR > 0 Then Return DBClassErrore(DBCLASS_ULTERR)

        ' NoVerify defaults to True, so validation runs only when the caller passes False.
        If NoVerify = False Then
            '*************************************
            ' SALVA CAMPI DI CONTROLLO 
            '*************************************
            DBCLASS_ULTERR = Salva_ValidaClasseDettagli(Tabella, Riga, CurrentObject)
            If DBCLASS_ULTERR > 0 Then Return DBClassErrore(DBCLASS_ULTERR)
        End If


        '*************************************
        ' Salva Campi Gestiti (Default, Automatici)               
        '*************************************
        DBCLASS_ULTERR = Salva_EseguiMetodiClasseDettagli(Tabella, Riga, CurrentObject, Nothing)
        If DBCLASS_ULTERR > 0 Then Return DBClassErrore(DBCLASS_ULTERR)

        '*****************************************************************
        ' CALCOLA I CAMPI DERIVATI 
        '*****************************************************************

        DBMDataRow = PropertyDetailsFromClass(CurrentObject)

    End Function

    '***************************************************************
    '***************************************************************
    '***************************************************************
    '***************************************************************

    Public Sub CopyCollectionToDataTable(ByVal Coll As Collection, ByVal DT As DataTable, Optional ByVal IncludeFieldJoin As Boolean = False)

        ' This flag makes the CopyToDataRow command also write read-only fields. It is reset to
        ' False after the loop, and the catch ensures the reset is reached even if the copy
        ' throws.
        CopyToDataRow_IncludeFieldJoin = IncludeFieldJoin

        Try
            Dim RiN As Integer = 0
            Dim Fr

            ' DT is emptied first, so it ends up holding only the rows built from Coll.
            DT.Rows.Clear()
            For Each Fr In Coll
                RiN += 1
                ' A fresh row from DT is placed in DataRow_Salva, the shared row that
                ' TrattaDettagliCampi's DataRow commands read and write, before
                ' PropertyDetailsFromClass is called for the item.
                DataRow_Salva = DT.NewRow
                Dim Ric As DataRow
                Ric = PropertyDetailsFromClass(Fr)
                ' NR numbers the rows from 1 in collection order, so DT must have an NR column.
                ' For example, three items give NR 1, 2 and 3.
                Ric.Item("NR") = RiN
                DT.Rows.Add(Ric)
            Next
        Catch ex As Exception
            Dim Avviso As String = ""
        End Try

        CopyToDataRow_IncludeFieldJoin = False

    End Sub

    '***************************************************************
    '***************************************************************
    '***************************************************************
    '***************************************************************

    Protected Sub CopyCollectionToDataSet(ByVal Coll As Collection, ByVal DGM As DataGridManager)

        Try
            ' The work below iterates a separate Collection holding the same items, so the table
            ' changes run over that copy rather than over Coll.
            Dim Coll2 As New Collection
            Dim Ri As Integer
            Dim iMax = Coll.Count
            For Ri = 1 To iMax
                Coll2.Add(Coll.Item(Ri))
            Next

            Dim Ric As DataRow
            ' Table 0 is cleared and refilled with one empty row per item before any values are
            ' set, so each RowIndex assigned below already exists.
            DGM.DBMaster.DS.Tables(0).Rows.Clear()
            iMax = Coll2.Count
            For Ri = 1 To iMax
                Ric = DGM.DBMaster.DS.Tables(0).NewRow
                DGM.DBMaster.DS.Tables(0).Rows.Add(Ric)
            Next

            Dim Fr
            Ri = 0
            For Each Fr In Coll2
                Ri += 1
                ' RowIndex is zero-based while Ri counts from 1. With 3 items, rows 0, 1 and 2
                ' receive the results of PropertyDetailsFromClass in order.
                DGM.DBMaster.RowIndex = Ri - 1
                DGM.DBMaster.DataRow = PropertyDetailsFromClass(Fr)
            Next
        Catch ex As Exception
            Dim Avviso As String = ""
        End Try

    End Sub

    '***************************************************************
    '***************************************************************
    '***************************************************************
    '***************************************************************

    Protected Overridable Function Salva_ValidaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer
        ' OVERRIDE IN DBCLASSROW
        ValidateOnError = False
        ' This base version clears ValidateError and, since ValidateOnError was just set to False,
        ' always returns 0. Derived classes replace it with real checks.
        ValidateError = ""
        If ValidateOnError Then Return ErrInt.NoValidate
        Return 0
    End Function

End Class
