' Imports rows from an XML file into this class's table and exports the table, optionally with
' linked detail tables, to XML. It also fills WinForms ListViews with detail rows. ImportaXML
' reads the file into a DBMaster and walks every row of every table. Rows of this class's table,
' or of a file's only table, go through key copy, ReadTable, field merge and SalvaTutto. Rows of
' other tables are written with a hand-built INSERT. EsportaXML stores its filter in
' EsportaXML_Where so that EsportaXML_SetRelation_TabDetail loads only the detail rows of the
' exported masters, and the overridable hooks, empty here, are called at fixed points of each run.
Imports System.Reflection.MethodInfo
Imports System.Web.HttpUtility
Imports System.IO

Partial Public Class DBClass



    ''' <summary>
    ''' Returns only the count of own-table rows whose SalvaTutto returned 0; detail inserts are not
    ''' counted. For example, 10 master rows with 2 failing saves return 8 and show "Importate : 8,
    ''' Saltate : 2". An empty FileXML means APPLICATION_DBPATH\&lt;type name&gt;.XML.
    ''' </summary>
    Public Function ImportaXML(Optional ByVal FileXML As String = "", Optional ByVal LabelCounter As Object = Nothing, Optional bShowTotal As Boolean = False, Optional ByVal NoVerify As Boolean = False) As Integer
        Dim tot As Integer = 0
        Dim totProc As Integer = 0
        Dim SQLStr As String

        ' The collection is emptied first so that keys gathered by a previous import do not carry
        ' into this run.
        ClearCollection(ImportaXML_collNewPK)

        GBL_WORKING_MONITOR &= "DbClass.ImportaXML Start Process" & vbNewLine

        ' Validate and IgnoreLinkTableMaster are saved here and restored after the outer Try, so
        ' the restore also runs when the outer Catch has handled an error.
        Dim Validate_Salva As Boolean = Me.Validate
        If NoVerify Then
            Me.Validate = False
        Else
            Me.Validate = True
        End If
        Dim IgnoreLinkTableMaster_Salva As Boolean = Me.IgnoreLinkTableMaster
        Me.SetIgnoreLinkTableMaster(True)
        Try
            If FileXML = "" Then FileXML = APPLICATION_DBPATH & "\" & Me.GetType.ToString & ".XML"
            ' Execution goes on after this message, and any exception raised while reading lands
            ' in the outer Catch.
            If Not IO.IOExist(FileXML) Then Messaggio(FileXML & " : " & Traduci("File non trovato") & ", " & Traduci("Operazione fallita"))
            GBL_WORKING_MONITOR &= "DbClass.ImportaXML File found" & vbNewLine

            Dim DTT As DBMaster = New DBMaster(Nothing)
            DTT.ReadXML(FileXML)


            ' Tables are visited in file order through the 0-based TableIndex; an empty table ends
            ' its While at once.
            For i As Integer = 1 To DTT.DS.Tables.Count
                DTT.TableIndex = i - 1
                While Not (DTT.EOF Or DTT.BOF)
                    If DTT.DS.Tables(DTT.TableIndex).Rows.Count = 0 Then Exit While
                    GBL_WORKING_MONITOR &= "DbClass.ImportaXML Processing Row" & vbNewLine
                    Try


                        ' DataRow_Salva carries the current row to the key and field copy routines
                        ' and to the detail branch below.
                        Me.DataRow_Salva = DTT.DataRow

                        ' A single-table file is treated as master data whatever its table's name;
                        ' in a multi-table file only the table named like Me.Table is.
                        If Me.DataRow_Salva.Table.TableName = Me.Table Or DTT.DS.Tables.Count = 1 Then
                            totProc += 1
                            Dim bDeleteDetails As Boolean = False
                            ' Details are flagged for deletion only when the file also carries
                            ' detail tables to reinsert.
                            If DTT.DS.Tables.Count > 1 Then bDeleteDetails = True
                            Me.ImportaXML_PK_SetRenum(bDeleteDetails)

                            ' The order matters: keys are copied first so ReadTable loads any
                            ' existing record with those keys, and the file's values are then
                            ' merged over it before saving.
                            Me.TrattaListaChiavi(TipoTrattaCampi.CopyFromDataRow)
                            Me.ReadTable()
                            Me.TrattaListaCampi(TipoTrattaCampi.MergeFromDataRow) 'NUOVO
                            Me.TrattaListaCampiXML(TipoTrattaCampi.CopyFromDataRow)
                            ' Once a "TA_" table turns Validate off, it stays off for every later
                            ' row until the restore at the end.
                            If Mid(Conv(Me.Table, VariantType.String), 1, 3) = "TA_" Then Me.Validate = False
                            Me.DBCLASS_ULTERR = Me.SalvaTutto

                            If Me.DBCLASS_ULTERR = 0 Then
                                tot = tot + 1
                            End If
                            ' Skipped is processed minus saved; MaxRows is the DBMaster's row
                            ' total.
                            LabelEstr_SetText(LabelCounter, "Importate : " & tot & ", Saltate : " & (totProc - tot) & " (Tot." & DTT.MaxRows & ")")
                        Else
                            Try
                                Try

                                    ' Renumbering errors are ignored so the detail row is still
                                    ' inserted.
                                    Me.ImportaXML_PK_GetRenum()
                                Catch ex As Exception
                                End Try
                                Dim NomeTabella As String
                                Dim dr As DataRow

                                Dim Tabella As New DataTable

                                NomeTabella = DataRow_Salva.Table.TableName
                                Tabella = DataRow_Salva.Table
                                ' Each entry has the form "NAME;TYPE", e.g. "Qta;DOUBLE", with the
                                ' type taken from DataType.Name in upper case.
                                Dim ListColonne As New ArrayList
                                For Each X_Colonna As DataColumn In Tabella.Columns
                                    Dim value As String = X_Colonna.ColumnName
                                    Dim vTipo As String = UCase(Conv(X_Colonna.DataType.Name, VariantType.String))
                                    ListColonne.Add(value & ";" & vTipo)
                                Next

                                dr = DTT.DataRow

                                Dim NomeCampo As String = ""
                                Dim ValIns As String = ""
                                Dim RigaColonna As String = ""
                                Dim NomeCampoChiave As String
                                Dim NomeCampoVal As String

                                For Each RigaColonna In ListColonne
                                    NomeCampoChiave = CampoMemoRigaColonna(RigaColonna, 1, 1, ";")
                                    NomeCampoVal = CampoMemoRigaColonna(RigaColonna, 1, 2, ";")

                                    Dim nn As Boolean = True
                                    ' A column whose name contains any of these markers is left
                                    ' out of both the column list and the value list.
                                    For Each Pref As String In {"_NUMPRE", "_PROGRPRE", "_CODARTPRE", "_VARPRE", "_TOGLIEREDAPRE"}
                                        If InStr(NomeCampoChiave, Pref) > 0 Then nn = False
                                    Next

                                    If nn Then
                                        Dim valins2 As String = ""

                                        ' Type names are .NET names in upper case, so Int32 maps
                                        ' to the Long case; any name not listed, e.g. BYTE, goes
                                        ' through the Double conversion.
                                        Select Case NomeCampoVal
                                            Case "INT", "INT16"
                                                valins2 = CSQL(Conv(dr(NomeCampoChiave), VariantType.Integer, ""), ConvSQL.INTEGER_CV)
                                            Case "LONG", "INT32", "INT64"
                                                valins2 = CSQL(Conv(dr(NomeCampoChiave), VariantType.Long, ""), ConvSQL.LONG_CV)
                                            Case "SINGLE", "SHORT"
                                                valins2 = CSQL(Conv(dr(NomeCampoChiave), VariantType.Single, ""), ConvSQL.SINGLE_CV)
                                            Case "DOUBLE", "FLOAT", "DECIMAL"
                                                valins2 = CSQL(Conv(dr(NomeCampoChiave), VariantType.Double, ""), ConvSQL.DOUBLE_CV)
                                            Case "DATETIME"
                                                valins2 = CSQL(Conv(dr(NomeCampoChiave), VariantType.Date, ""), ConvSQL.DATE_CV)
                                            Case "BOOLEAN"
                                                valins2 = CSQL(Conv(dr(NomeCampoChiave), VariantType.Boolean, ""), ConvSQL.BOOL_CV)
                                            Case "STRING"
                                                valins2 = CSQL(Conv(dr(NomeCampoChiave), VariantType.String, ""), ConvSQL.CHAR_CV)
                                            Case Else
                                                valins2 = CSQL(Conv(dr(NomeCampoChiave), VariantType.Double, ""), ConvSQL.DOUBLE_CV)
                                        End Select

                                        ' Names are bracket-quoted and any "]" is doubled, so
                                        ' "a]b" becomes "[a]]b]"; the engines that refuse brackets
                                        ' get the bare name, as DBMaster writes them.
                                        If DBFunct.GetTipo_IsMySqlLike Or DBFunct.GetTipo_IsPostGRELike Or DBFunct.GetTipo_IsOracleLike Then NomeCampo &= NomeCampoChiave & ", " Else NomeCampo &= "[" & NomeCampoChiave.Replace("]", "]]") & "], "
                                        ValIns &= valins2 & ", "
                                    End If
                                Next

                                ' Drops the trailing ", " left by the loop; any exception from
                                ' here to ExecuteSQL is reported by the Catch below as an insert
                                ' failure.
                                NomeCampo = Mid(NomeCampo, 1, Len(NomeCampo) - 2)
                                ValIns = Mid(ValIns, 1, Len(ValIns) - 2)
                                ' For table "dbo.Righe" with columns A and B this builds "INSERT
                                ' INTO [dbo].[Righe] ([A], [B]) VALUES (...)" on bracket-quoting
                                ' engines.
                                SQLStr = "INSERT INTO " & QuotaNomeTabellaSQL(NomeTabella) & " (" & NomeCampo & ") VALUES (" & ValIns & ")"
                                ExecuteSQL(SQLStr)
                                ' Lets the UI process messages between rows of a long import.
                                Form.DoEvents()

                            Catch ex As Exception
                                ' The failure is reported for this row only; the While moves on to
                                ' the next row.
                                Dim k As New Errore : k.UnExpectedError(ErrInt.DbInsertFailed, "Registrazione gia presente. Tabella " & i & "." & DataRow_Salva.ItemArray.ToString, Nothing)
                            End Try
                            LabelEstr_SetText(LabelCounter, "Importazione Dettagli (Tot." & DTT.MaxRows & ")")
                        End If
                    Catch ex As Exception
                        ' Any other error on a row is logged, and MoveNextRow below still runs so
                        ' the loop cannot stall on the row.
                        Dim LgErr As New Log(Me.GetType.ToString & ": " & ex.Message)
                    End Try
                    DTT.MoveNextRow()
                End While
            Next

            DTT.Close()


            Dim Im As New Log((Me.GetType.ToString & ": ") + Conv(tot, VariantType.String) + " " + Traduci("Registrazioni esportate"))
            GBL_WORKING_MONITOR &= "DbClass.ImportaXML Saving records" & vbNewLine
            ' Called once, after every row of every table has been handled and the reader closed.
            Me.ImportaXML_PK_SalvaTuttiIRecord()
            GBL_WORKING_MONITOR &= "DbClass.ImportaXML Saved records" & vbNewLine
            If bShowTotal Then Messaggio(Traduci("Registrazioni importate") & " : " & tot)
        Catch ex As Exception
            ' On a general failure the count reached so far is still returned after the restore
            ' below.
            Dim k As New Errore : k.ManagedInternalError("", Me.GetType.ToString, ErrInt.DbInsertFailed, "L'importazione dei dati è fallita", Nothing, False)

        End Try
        Me.SetIgnoreLinkTableMaster(IgnoreLinkTableMaster_Salva)
        Me.Validate = Validate_Salva
        LabelEstr_SetText(LabelCounter, "")
        Return tot
    End Function

    ''' <summary>
    ''' A dotted name is quoted part by part, so "dbo.Ordini" becomes "[dbo].[Ordini]". The engines
    ''' that refuse brackets get the name as it is.
    ''' </summary>
    Private Shared Function QuotaNomeTabellaSQL(ByVal Nome As String) As String
        If DBFunct.GetTipo_IsMySqlLike Or DBFunct.GetTipo_IsPostGRELike Or DBFunct.GetTipo_IsOracleLike Then Return Nome
        Dim Parti() As String = Nome.Split("."c)
        For j As Integer = 0 To Parti.Length - 1
            Parti(j) = "[" & Parti(j).Replace("]", "]]") & "]"
        Next
        Return String.Join(".", Parti)
    End Function

    ''' <summary>
    ''' These overridable hooks do nothing in this class; ImportaXML calls SetRenum before each
    ''' master row, GetRenum before each detail row and SalvaTuttiIRecord once at the end.
    ''' </summary>
    Protected Overridable Sub ImportaXML_PK_SetRenum(ByVal bDeleteDetails As Boolean)
    End Sub

    Protected Overridable Sub ImportaXML_PK_GetRenum()
    End Sub
    Protected Overridable Sub ImportaXML_PK_SalvaTuttiIRecord()
    End Sub

    ''' <summary>
    ''' Non-administrators get a message and 0. sWHERE is appended raw after the table name, so it
    ''' must carry its own keyword, e.g. "WHERE ID &gt; 5". Only master rows are counted in the
    ''' return value.
    ''' </summary>
    Public Function EsportaXML(Optional ByVal FileXML As String = "", Optional ByVal sWHERE As String = "", Optional ByVal bMsgFine As Boolean = False) As Integer
        If Not GBLUSER_ADMIN Then
            Messaggio("Operazione consentita solo agli amministratori")
            Return 0
        End If

        ' Kept in a field so the detail loads made by EsportaXML_SetRelation use the same filter.
        EsportaXML_Where = sWHERE
        Dim tot As Integer = 0
        Try
            If FileXML = "" Then FileXML = APPLICATION_DBPATH & "\" & Me.GetType.ToString & ".XML"
            Try
                ' A failure to create the folder is ignored; a failed write then lands in the
                ' outer Catch.
                IO.IOCreateDirectory(IO.IOFileProperty_Path(FileXML))
            Catch ex As Exception
            End Try

            Dim df As DBMaster = New DBMaster(Nothing, Nothing, "SELECT * FROM " & Me.Table & " " & sWHERE)
            ' Naming the table after Me.Table lets ImportaXML treat it as master data and lets
            ' EsportaXML_SetRelation_TabDetail find it in DS.
            df.DS.Tables(0).TableName = Table

            Me.EsportaXML_SetRelation(df.DS)

            ExpDS = df.DS
            ' The schema is written inline so column types are stored with the data.
            df.DS.WriteXml(FileXML, XmlWriteMode.WriteSchema)
            tot = df.MaxRows
            df.Close()
            df = Nothing

            Dim Im As New Log((Me.GetType.ToString & ": ") + Conv(tot, VariantType.String) + " " + Traduci("Registrazioni esportate"))
            If bMsgFine Then Messaggio("Operazione eseguita correttamente")

        Catch ex As Exception
            Dim k As New Errore : k.ManagedInternalError("", Me.GetType.ToString, ErrInt.DbSelectFailed, "L'esportazione dei dati è fallita" & vbCrLf & "Estrarre un minor numero di righe e riprovare", Nothing, False)
            If bMsgFine Then Messaggio(Traduci("Operazione fallita"))
        End Try
        Return tot
    End Function

    Protected Overridable Sub EsportaXML_SetRelation(ByVal DS As DataSet)
    End Sub
    ''' <summary>
    ''' Fills DetailTableName into DS and links it to the master table by a DataRelation. With no
    ''' export filter every detail row is loaded. With masters keyed 3 and 7 the filter becomes
    ''' "WHERE &lt;detail field&gt; = 3 OR &lt;detail field&gt; = 7", and with no matching master it
    ''' becomes "WHERE 0 = 1", so no detail rows are loaded.
    ''' </summary>
    Protected Sub EsportaXML_SetRelation_TabDetail(ByVal DS As DataSet, ByVal DetailTableName As String, ByVal DetailTableFieldName As String, ByVal MasterTableFieldName As String)
        Dim mioWHERE As String = ""
        If EsportaXML_Where <> "" Then
            Dim mrd As New DBReader(DBC_Command, DBC_CN, "SELECT " & MasterTableFieldName & " FROM " & Me.Table & " " & EsportaXML_Where)
            While mrd.Read
                If mioWHERE = "" Then
                    mioWHERE = "WHERE "
                Else
                    mioWHERE = mioWHERE & " OR "
                End If
                ' The master value is inserted in the form returned by GetFieldValue_SQL.
                mioWHERE = mioWHERE & DetailTableFieldName & " = " & mrd.GetFieldValue_SQL(MasterTableFieldName) & " "
            End While
            If mioWHERE = "" Then
                mioWHERE = "WHERE 0 = 1 "
            End If
            mrd.Close()
            mrd = Nothing
        End If


        Dim myDA As Object = ApriDataAdapter("select * from " & DetailTableName & " " & mioWHERE)
        myDA.Fill(DS, DetailTableName)

        Try

            Dim relParentMaster As DataRelation

            ' If the relation cannot be built, for example because a column is missing, the error
            ' is ignored and the detail table stays in DS without a link.
            Dim MasterColumns As DataColumn = _
            DS.Tables(Me.Table).Columns(MasterTableFieldName)
            Dim DetailColumns As DataColumn = _
            DS.Tables(DetailTableName).Columns(DetailTableFieldName)
            relParentMaster = New DataRelation("R_" & DetailTableName, _
            MasterColumns, DetailColumns)

            DS.Tables(DetailTableName).ParentRelations.Add(relParentMaster)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies the row into the fields, loads the dependent properties, then writes the fields back
    ''' into the same DataRow.
    ''' </summary>
    Public Sub ReadDataRow(ByVal dr As DataRow)
        Me.DataRow_Salva = dr
        Me.TrattaListaCampi(TipoTrattaCampi.CopyFromDataRow)
        Me.ReadTable_CaricaProprieta()
        Me.TrattaListaCampi(TipoTrattaCampi.CopyToDataRow)
    End Sub


    ''' <summary>
    ''' With an empty body this returns Nothing.
    ''' </summary>
    Public Overridable Function Print_Special_Before() As GestForm_Print_Special
    End Function

    Public Overridable Sub Print_Special_After(ByVal Canale As String, ByVal Oggetto As String, ByVal IndirizzoDest As String, ByVal CliFor As String, ByVal Note As String, ByVal Altro As String)

    End Sub

    ''' <summary>
    ''' Reads the selected row's number, which is 1-based, from its text; with no selection it stays
    ''' at index 0. The parent form's SetManagement is called late-bound before the row is
    ''' reselected.
    ''' </summary>
    Public Sub SetListView(ByRef LV As ListView)
        Dim InvPos As Integer = 0
        Try
            InvPos = Conv(LV.SelectedItems(0).Text, VariantType.Integer) - 1
        Catch ex As Exception
            'Resto alla prima posizione
        End Try
        LV.SelectedItems.Clear()

        Try

            Dim m As Object = LV.Parent
            m.SetManagement()
            LV.Items(InvPos).Selected = True
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Shows one numbered row per item of CollList plus a final "*" row for inserting, and restores
    ''' the previous selection. If the parent form has no callable SetListView, the list is made
    ''' visible again and the method returns.
    ''' </summary>
    Public Sub LoadListView_Details(ByVal ListView1 As ListView, ByVal CollList As Collection, ByVal StruttDetails As Object, Optional ByVal ViewOnly() As String = Nothing)
        Try

            Dim NumProg As Integer

            ListView1.Visible = False

            Dim InvPos As Integer = 0
            Try
                InvPos = Conv(ListView1.SelectedItems(0).Text, VariantType.Integer) - 1
            Catch ex As Exception
                'Resto alla prima posizione
            End Try
            Dim DBCLASSMANAG As String = ""
            Try
                Dim m As Object = ListView1.Parent
                m.SetListView(DBCLASSMANAG)
            Catch ex As Exception
                ListView1.Visible = True
                Exit Sub
            End Try


            ' A new ToolTip is created on every load.
            Dim ToolTip1 As New System.Windows.Forms.ToolTip()
            ToolTip1.SetToolTip(ListView1, Traduci("Per inserire una riga posizionarsi sulla riga con '*' e premere INVIO"))

            ListView1.MultiSelect = False
            ListView1.HeaderStyle = ColumnHeaderStyle.Nonclickable

            ' The LoadGrid fields must be set before TrattaDettagliListaCampi runs, because they
            ' tell it which control and table to fill.
            Me.LoadGrid_Control = ListView1
            Me.LoadGridWhereClause = Me.WhereClause
            Me.LoadGridIsDetails = False
            If ViewOnly Is Nothing Then
                Me.LoadGridViewOnly = Nothing
            Else
                Me.LoadGridViewOnly = ViewOnly
            End If
            Me.LoadGridTable = Me.Table


            Me.TrattaDettagliListaCampi(TipoTrattaCampi.LoadListViewCaption, StruttDetails)

            ListView1.Items.Clear()

            NumProg = 0
            ' The StruttDetails parameter is reused as the loop variable; each item is numbered
            ' from 1 in the row's text.
            For Each StruttDetails In CollList
                Form.DoEvents()
                NumProg = NumProg + 1

                Dim Riga As New ListViewItem("", 0)
                Riga.ForeColor = System.Drawing.Color.Black
                Riga.BackColor = System.Drawing.Color.White
                Riga.Checked = False
                Riga.Text = NumProg

                Me.LoadGrid_ListViewItem = Riga
                Me.TrattaDettagliListaCampi(TipoTrattaCampi.LoadListViewRows_FromObject, StruttDetails)
                ListView1.Items.AddRange(New ListViewItem() {Riga})
            Next
            ' The insert row takes the next number, so 3 items give rows 1 to 3 and "*" as row 4.
            NumProg = NumProg + 1
            Dim RigaVuota As New ListViewItem("", 0)
            RigaVuota.ForeColor = System.Drawing.Color.Black
            RigaVuota.BackColor = System.Drawing.Color.White
            RigaVuota.Checked = False
            RigaVuota.Text = NumProg
            RigaVuota.SubItems.Add("*")

            ListView1.Items.AddRange(New ListViewItem() {RigaVuota})

            Try
                ListView1.Refresh()
                ListView1.Focus()
                ListView1.SelectedItems.Clear()
                ' The old position is clamped to the last row; with a previous index of 6 and 4
                ' rows, InvPos becomes 3.
                If InvPos > NumProg - 1 Then InvPos = NumProg - 1
                ListView1.Items(InvPos).Selected = True
                ListView1.Focus()
                If InvPos > 0 Then
                    For i As Integer = 1 To InvPos + 1
                        SendKeys.Send("{DOWN}")
                    Next
                End If
                ListView1.Items(InvPos).EnsureVisible()
                ListView1.Visible = True
            Catch ex As Exception

            End Try

        Catch ex As Exception
        End Try
        Try
            ' The list is shown again even when loading failed partway.
            ListView1.Visible = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Applies the detail defaults to CurrObj and returns the same object.
    ''' </summary>
    Public Function LoadListView_RowManagement_SetDefault(ByVal CurrObj As Object) As Object
        Me.TrattaDettagliListaCampi(TipoTrattaCampi.SetDefault, CurrObj)
        Return CurrObj
    End Function
End Class
