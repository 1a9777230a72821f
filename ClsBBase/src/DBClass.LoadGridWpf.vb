' Builds SQL SELECT statements from the class's field settings, loads the results into a
' late-bound WPF list control, and also configures a DataGridManager. LoadGridWpf_Setting fills
' LoadGridViewOnly with table-qualified field names. LoadGridWpf_Run then adds ORDER BY fields
' from LoadGridViewOnly_Order, reconciles the where clause with the one kept on the control, and
' aliases fields from other tables. When group-by fields exist it switches to a GROUP BY/SUM
' query, then opens the SQL through DBMaster and binds the dataset while keeping the selected row.
' State is shared through class fields such as LoadGridViewOnly, the IgnoreLinkTable flags,
' LoadGridWpf_QueryString and LoadGridWpf_UC_ListView.
Imports Microsoft.VisualBasic


Partial Public Class DBClass


    ' Definisce quali campi visualizzare
    ' Colonne su cui fare la somma


    Private Sub LoadGridWpf_Setting(ByVal ViewOnly() As String, ByVal IsDetails As Boolean, ByVal UC_ListWiew As Object)
        ' With no field list, columns come from the class's own field definitions,
        ' LoadGridViewOnly is left as it was, and any error is swallowed.
        If ViewOnly Is Nothing Then
            Try
                If UC_ListWiew IsNot Nothing Then
                    LoadGridWpf_AddColumnFromDbClass(UC_ListWiew)
                End If
            Catch ex As Exception
            End Try
        Else
            ' The fallback of 99 is used only if UBound fails.
            Dim MaxIndex As Integer = 99
            Try
                MaxIndex = UBound(ViewOnly)
            Catch ex As Exception
            End Try
            ' The array gets the input's size, but MaxIndex is then reused as the write position,
            ' so blank entries are skipped and leave Nothing slots at the end; {"Cod","","Descr"}
            ' gives three slots with only the first two filled.
            ReDim LoadGridViewOnly(MaxIndex)
            MaxIndex = -1
            For Each Index As String In ViewOnly
                If Conv(Index, VariantType.String, "") <> "" Then
                    Dim tmpIndex As String = Index
                    ' Entries that already carry an alias (" AS ", any case) or a table prefix (a
                    ' dot) are kept as given; others are qualified, e.g. "Descr" with Table
                    ' "Articoli" becomes "Articoli.Descr".
                    If InStr(UCase(tmpIndex), " AS ") = 0 Then
                        If InStr(tmpIndex, ".") = 0 Then
                            If IsDetails = False Then
                                tmpIndex = Table & "." & Index
                            Else
                                tmpIndex = LoadGridWpf_NomeTabPrincipale & "." & Index
                            End If
                        End If
                    End If
                    MaxIndex += 1
                    LoadGridViewOnly(MaxIndex) = tmpIndex
                End If
            Next Index
            ' Giving an explicit field list resets the matching ignore-link flag, details or
            ' master.
            If IsDetails = True Then
                IgnoreLinkTableDetails = False
            Else
                IgnoreLinkTableMaster = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses collection type "M" for the master or "D" when a detail structure is passed, and
    ''' returns what GlobalF35.LoadCollectionManagerWpf returns.
    ''' </summary>
    Private Function LoadGridWpf_LoadCollectionManager(ByVal WOwner As System.Windows.Window, Optional ByVal StruttDetail As Object = Nothing) As Boolean
        Dim tmpTipoCollection As String = "M"
        If StruttDetail IsNot Nothing Then
            tmpTipoCollection = "D"
        End If
        Dim Risp As Boolean
        Risp = GlobalF35.LoadCollectionManagerWpf(Nothing, tmpTipoCollection, "", Me, WOwner, StruttDetail)
        If Risp = False Then
            Return False
        End If
        Return True
    End Function

    Private Sub LoadGridWpf_Run(ByVal UC_ListWiew As Object, ByVal WhereClause As String, Optional ByVal ReloadDataSetOnly As Boolean = False, Optional ByVal bLoadCollectionManager As Boolean = False, Optional ByVal bLoadCollectionManagerFalse_RefreshQuery As Boolean = False, Optional ByVal StruttDetail As Object = Nothing)

        ' gestione ORDER BY da clsdbclass
        If Not LoadGridViewOnly_Order Is Nothing Then
            If LoadGridViewOnly_Order.Count > 0 Then
                Dim tmpFirstTime As Boolean = True
                Dim I As Integer = -1
                For Each tmpCampo As String In LoadGridViewOnly_Order
                    I = I + 1
                    If Conv(tmpCampo, VariantType.String, "") <> "" Then
                        If tmpFirstTime = True Then
                            ' Only the first non-empty field cuts the clause at its first "ORDER
                            ' BY" (any case); e.g. "WHERE X=1 ORDER BY Y" with fields {Data, Cod}
                            ' and DESC {True, False} becomes "WHERE X=1  ORDER BY Data DESC ,
                            ' Cod".
                            Dim tmpPos As Integer = InStr(UCase(WhereClause), "ORDER BY")
                            If tmpPos > 0 Then WhereClause = Mid(WhereClause, 1, tmpPos - 1)
                            WhereClause &= " ORDER BY "
                            tmpFirstTime = False
                        Else
                            WhereClause &= ", "
                        End If
                        WhereClause &= tmpCampo

                        Try
                            If LoadGridViewOnly_Order_DESC(I) = True Then
                                WhereClause &= " DESC "
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                Next tmpCampo
            End If
        End If

        ' On collection-manager loads or a requested refresh, the clause just built is stored on
        ' the control; otherwise a non-empty stored clause replaces it, including any ORDER BY
        ' built above.
        If bLoadCollectionManager = True Then
            UC_ListWiew.LoadGridWpf_WhereClauseFromCollectionManager = WhereClause
        Else
            If bLoadCollectionManagerFalse_RefreshQuery = True Then
                UC_ListWiew.LoadGridWpf_WhereClauseFromCollectionManager = WhereClause
            Else
                If Conv(UC_ListWiew.LoadGridWpf_WhereClauseFromCollectionManager, VariantType.String, "") <> "" Then
                    WhereClause = UC_ListWiew.LoadGridWpf_WhereClauseFromCollectionManager
                End If
            End If
        End If

        Dim cn As String = "SELECT "
        ' Without a field list the query selects every column; otherwise each field is aliased
        ' with the master or detail rule and the trailing ", " is cut below.
        If LoadGridViewOnly Is Nothing Then
            cn &= " * "
        Else
            For Each tmpCampo As String In LoadGridViewOnly
                If StruttDetail Is Nothing Then
                    tmpCampo = LoadGridWpf_AggiungiASaNomeCampo(tmpCampo)
                Else
                    tmpCampo = LoadGridWpf_AggiungiASaNomeCampo_Dettagli(tmpCampo)
                End If
                If Conv(tmpCampo, VariantType.String, "") <> "" Then
                    cn = cn + Conv(tmpCampo, VariantType.String, "") + ", "
                End If
            Next

            cn = Mid(cn, 1, Len(cn) - 2)
        End If
        ' The FROM/JOIN part comes from the master or the detail builder, and the where clause
        ' follows it.
        If StruttDetail Is Nothing Then
            cn = cn & " " & ComponiFromJoin() & " " & WhereClause
        Else
            cn = cn & " " & ComponiFromJoin_Details(StruttDetail) & " " & WhereClause
        End If


        ' INIZIO gestione campi totali
        If Not LoadGridViewOnly_GroupBy Is Nothing Then
            If LoadGridViewOnly_GroupBy.Count > 0 Then
                Dim tmpsWhereClause As String = ""
                Dim strGroupBy As String = ""
                Dim strORDERBY As String = ""
                Dim PosiOrderBy As Integer

                ' The grouped query is rebuilt from scratch: the where clause is split at ORDER
                ' BY, and the ORDER BY part is kept only when LoadGridViewOnly_Order has entries.
                tmpsWhereClause = WhereClause
                PosiOrderBy = InStr(UCase(WhereClause), "ORDER BY")
                If PosiOrderBy > 0 Then
                    tmpsWhereClause = Mid(WhereClause, 1, PosiOrderBy - 1)
                    strORDERBY = Mid(WhereClause, PosiOrderBy)

                    If LoadGridViewOnly_Order Is Nothing Then
                        strORDERBY = ""
                    Else
                        If LoadGridViewOnly_Order.Count <= 0 Then
                            strORDERBY = ""
                        End If
                    End If
                End If
                cn = "SELECT "

                strGroupBy = " GROUP BY "
                ' GROUP BY gets the raw names, while the SELECT gets them with the alias that
                ' LoadGridWpf_AggiungiASaNomeCampo (or its _Dettagli form) adds for other tables.
                For Each tmpCampo As String In LoadGridViewOnly_GroupBy
                    strGroupBy = strGroupBy & tmpCampo & ", "
                    Dim tmpNomeCampo As String = If(StruttDetail Is Nothing, LoadGridWpf_AggiungiASaNomeCampo(tmpCampo), LoadGridWpf_AggiungiASaNomeCampo_Dettagli(tmpCampo))
                    cn = cn & tmpNomeCampo & ", "
                Next

                If Not LoadGridViewOnly_Total Is Nothing Then
                    If LoadGridViewOnly_Total.Count > 0 Then
                        For Each tmpCampoTotal As String In LoadGridViewOnly_Total

                            ' A total containing +, -, * or / is treated as a formula:
                            ' "A.Qta*A.Prezzo AS Importo" becomes "SUM(<result of
                            ' DB_NomeCampo_SenzaFormulaAS>) AS Importo", or takes the alias
                            ' SCONOSCIUTO when no " AS " is present.
                            If InStr(tmpCampoTotal, "+") > 0 Or InStr(tmpCampoTotal, "-") > 0 Or InStr(tmpCampoTotal, "*") > 0 Or InStr(tmpCampoTotal, "/") > 0 Then
                                cn = cn & "SUM(" & DB_NomeCampo_SenzaFormulaAS(tmpCampoTotal, True) & ") "
                                Dim PosAS As Integer
                                PosAS = InStr(tmpCampoTotal, " AS ")
                                If PosAS > 0 Then
                                    cn = cn & Mid(tmpCampoTotal, PosAS + 1)
                                Else
                                    cn = cn & " AS SCONOSCIUTO"
                                End If
                                cn = cn & ", "
                            Else
                                ' A plain total is aliased with the text after its first dot, e.g.
                                ' "Righe.Qta" gives "SUM(Righe.Qta)  AS Qta".
                                cn = cn & "SUM(" & tmpCampoTotal & ") "
                                cn = cn & " AS "

                                Dim tmpTotal As String = tmpCampoTotal
                                Dim PosPunto As Integer
                                PosPunto = InStr(tmpTotal, ".")
                                If PosPunto > 0 Then
                                    tmpTotal = Mid(tmpTotal, PosPunto + 1)
                                End If
                                cn = cn & tmpTotal
                                cn = cn & ", "

                            End If
                        Next
                    End If
                End If
                ' The resulting order is: grouped fields, sums, FROM/JOIN, the where clause
                ' without ORDER BY, GROUP BY, then the kept ORDER BY.
                cn = Mid(cn, 1, Len(cn) - 2)
                strGroupBy = Mid(strGroupBy, 1, Len(strGroupBy) - 2)
                If StruttDetail Is Nothing Then
                    cn = cn & " " & ComponiFromJoin() & " " & tmpsWhereClause & " " & strGroupBy & " " & strORDERBY
                Else
                    cn = cn & " " & ComponiFromJoin_Details(StruttDetail) & " " & tmpsWhereClause & " " & strGroupBy & " " & strORDERBY
                End If
            End If
        End If
        ' FINE gestione campi totali

        Dim t As New DBMaster(Nothing, Nothing, "", False, Nothing, True)
        t.Open("", Nothing, cn, False, Nothing)

        ' The final SQL is recorded even when opening it failed.
        LoadGridWpf_QueryString = cn

        ' If a collection-manager query fails, its saved registry setting for this table and type
        ' is deleted under HKCU\software\APPLICATION_NAME.
        If t.FoundError = True Then
            If bLoadCollectionManager = True Then
                Dim TipoCollectionManager As String = "M"
                Try
                    If StruttDetail IsNot Nothing Then
                        TipoCollectionManager = "D"
                    End If
                Catch ex As Exception
                    Dim tmpNothing As String
                    tmpNothing = ""
                End Try
                Dim tmpChiaveDiversaDaChiaveStandard As String

                tmpChiaveDiversaDaChiaveStandard = GlobalF35.GetRegistryKey_CollectionManager(CStr(Conv(Table, VariantType.String, "")), TipoCollectionManager)
                Registry_Delete(Microsoft.Win32.Registry.CurrentUser, "software\" & APPLICATION_NAME, tmpChiaveDiversaDaChiaveStandard)
            End If
        End If

        ' UC_ListWiew is Object, so its members are resolved at run time. The list stays hidden
        ' while it reloads, and the old SelectedIndex (-1 when nothing is selected) is kept to
        ' restore the selection.
        With CType(UC_ListWiew.ListView1, System.Windows.Controls.ListView)
            .Visibility = System.Windows.Visibility.Collapsed
            Dim OldPosition As Integer
            OldPosition = 0
            Try
                Dim tmpPos As Object = .SelectedIndex
                OldPosition = Conv(tmpPos, VariantType.Integer, "")
            Catch ex As Exception

            End Try

            Try
                ' ReloadDataSetOnly refreshes only the data through ReloadDataset; otherwise
                ' SetControl binds the dataset, and any exception is shown as an invalid query
                ' along with its SQL.
                If ReloadDataSetOnly = True Then
                    UC_ListWiew.ReloadDataset(t.DS)
                    Exit Try
                End If

                UC_ListWiew.SetControl(t.DS)
            Catch ex As Exception
                Messaggio("Il comando richiesto non può essere interpretato (Query non valida)" & vbCrLf & vbCrLf & cn, "Comando non valido", True, False, False)

            End Try

            t.Close()
            t = Nothing
            LoadGridWpf_UC_ListView = UC_ListWiew
            ' The list is re-sorted by the last clicked column only on loads that don't come from
            ' the collection manager.
            If bLoadCollectionManager = False Then
                UC_ListWiew.SortByLastClickedColumn()
            End If


            ' Key and field processing runs only on full loads; for details,
            ' IgnoreLinkTableDetails is forced False for the call and then restored, so the
            ' caller's value survives.
            If StruttDetail Is Nothing Then
                If ReloadDataSetOnly = False Then
                    TrattaListaChiavi(TipoTrattaCampi.LoadGridWpf)
                    TrattaListaCampi(TipoTrattaCampi.LoadGridWpf)
                End If
            Else
                If ReloadDataSetOnly = False Then
                    Dim tmpDbClassIgnoreLinkTableDetails As Boolean

                    tmpDbClassIgnoreLinkTableDetails = IgnoreLinkTableDetails
                    IgnoreLinkTableDetails = False
                    TrattaDettagliListaCampi(TipoTrattaCampi.LoadGridWpf, StruttDetail, "")
                    IgnoreLinkTableDetails = tmpDbClassIgnoreLinkTableDetails
                End If
            End If

            Try
                .SelectedItems.Clear()
                ' The old index is clamped to the last item; restoring happens only when it is
                ' above 0, so an old first row or an empty list leaves nothing selected.
                If OldPosition > .Items.Count - 1 Then OldPosition = .Items.Count - 1
                If OldPosition > 0 Then
                    .SelectedIndex = OldPosition
                    .Items.MoveCurrentToPosition(OldPosition)
                    Try
                        ' ContainerFromIndex returns Nothing for rows whose container hasn't been
                        ' generated, so the inner Try absorbs that case.
                        Dim item As System.Windows.Controls.ListViewItem = CType(.ItemContainerGenerator.ContainerFromIndex(.SelectedIndex), System.Windows.Controls.ListViewItem)
                        item.BringIntoView()
                        item.Focus()
                    Catch ex As Exception

                    End Try
                    .Focus()
                End If
            Catch ex As Exception

            End Try
            ' The list and its control are made visible and enabled at the end, even after a query
            ' error.
            .BringIntoView()
            UC_ListWiew.Visibility = System.Windows.Visibility.Visible
            UC_ListWiew.IsEnabled = True
            .Visibility = System.Windows.Visibility.Visible
            .IsEnabled = True
            .Focus()
        End With
    End Sub

    ''' <summary>
    ''' Registers the control and runs the key and field routines in LoadGridWpf mode against it.
    ''' </summary>
    Public Sub LoadGridWpf_AddColumnFromDbClass(ByVal UC_ListWiew As Object)
        LoadGridWpf_UC_ListView = UC_ListWiew
        TrattaListaChiavi(TipoTrattaCampi.LoadGridWpf)
        TrattaListaCampi(TipoTrattaCampi.LoadGridWpf)
    End Sub
    ''' <summary>
    ''' A field whose table part differs from Table (case-insensitive) gets an alias with dots
    ''' turned into underscores, e.g. "Clienti.Nome" with Table "Ordini" gives "Clienti.Nome AS
    ''' Clienti_Nome"; main-table and unqualified fields come back unchanged.
    ''' </summary>
    Private Function LoadGridWpf_AggiungiASaNomeCampo(ByVal NomeCampo As String) As String
        Dim risp As String

        risp = NomeCampo
        Dim tmpNomeCampo As String
        tmpNomeCampo = DB_NomeCampo_GetTableName(NomeCampo)
        If UCase(tmpNomeCampo) <> "" And UCase(tmpNomeCampo) <> UCase(Table) Then
            Dim tmpNomeCampoLung As String
            tmpNomeCampoLung = NomeCampo.Replace(".", "_")
            NomeCampo = NomeCampo & " AS " & tmpNomeCampoLung
            risp = NomeCampo
        End If

        Return risp
    End Function

    ''' <summary>
    ''' Works like the master rule, but compares against LoadGridWpf_NomeTabPrincipale for detail
    ''' queries.
    ''' </summary>
    Private Function LoadGridWpf_AggiungiASaNomeCampo_Dettagli(ByVal NomeCampo As String) As String
        Dim risp As String

        risp = NomeCampo
        Dim tmpNomeCampo As String
        tmpNomeCampo = DB_NomeCampo_GetTableName(NomeCampo)
        If UCase(tmpNomeCampo) <> "" And UCase(tmpNomeCampo) <> UCase(LoadGridWpf_NomeTabPrincipale) Then
            Dim tmpNomeCampoLung As String
            tmpNomeCampoLung = NomeCampo.Replace(".", "_")
            NomeCampo = NomeCampo & " AS " & tmpNomeCampoLung
            risp = NomeCampo
        End If

        Return risp
    End Function


    ''' <summary>
    ''' Errors in either block are swallowed, so a failure while storing settings still lets the
    ''' grid configuration run on whatever state was set.
    ''' </summary>
    Sub LoadDataGridManager(ByVal DGM As DataGridManager, Optional ByVal WhereCl As String = "", Optional ByVal TableDetails As String = "", Optional ByVal IsDetails As Boolean = False, Optional ByVal ViewOnly() As String = Nothing, Optional ByVal FormSelectField As Boolean = True)

        Try
            LoadGrid = DGM
            LoadGridWhereClause = WhereCl
            If LoadGridWhereClause <> "" Then
                Dim PosiOrderBy As Integer = InStr(UCase(LoadGridWhereClause), "ORDER BY")
                ' InStr is 1-based, so PosiOrderBy - 1 is the 0-based cut point: "WHERE A=1 ORDER
                ' BY B" keeps "WHERE A=1 ".
                If PosiOrderBy > 0 Then LoadGridWhereClause = LoadGridWhereClause.Substring(0, PosiOrderBy - 1)
            End If
            LoadGridIsDetails = IsDetails
            ' A details load clears any previous field list unless ViewOnly provides a new one.
            If IsDetails = True Then
                LoadGridViewOnly = Nothing
            End If
            If Not ViewOnly Is Nothing Then LoadGridViewOnly = ViewOnly
            LoadGridTable = TableDetails
            If TableDetails = "" Then LoadGridTable = Table
            LoadGridFormSelectField = FormSelectField
            ' Resets the ignore-link flag for master when the target is the master table,
            ' otherwise for details.
            If TableDetails = Table Or TableDetails = "" Then
                IgnoreLinkTableMaster = False
            Else
                IgnoreLinkTableDetails = False
            End If
        Catch ex As Exception
            Dim tmp As String
            tmp = ""
        End Try

        Try
            DGM.ClsDbClass = Me
            If TableDetails = "" Then
                DGM.MasterTable = Table

                ' Each listed field first gets its own pass with W_TrattaSoloCampo set to that
                ' field and then cleared, after which both routines run once more without that
                ' restriction.
                ClearCollection(W_TrattaSoloCampo_CampiTrattati)
                If LoadGridViewOnly Is Nothing Then
                Else
                    For Each kk As String In LoadGridViewOnly
                        W_TrattaSoloCampo = kk
                        TrattaListaChiavi(TipoTrattaCampi.LoadDataGridManagerFields)
                        TrattaListaCampi(TipoTrattaCampi.LoadDataGridManagerFields)
                        W_TrattaSoloCampo = ""
                    Next
                End If
                TrattaListaChiavi(TipoTrattaCampi.LoadDataGridManagerFields)
                TrattaListaCampi(TipoTrattaCampi.LoadDataGridManagerFields)

            Else
                ' A detail table is recorded as CurrentTableDatails and assigned as DetailsTable
                ' or as MasterTable, depending on IsDetails.
                CurrentTableDatails = TableDetails
                If IsDetails = True Then
                    DGM.DetailsTable = TableDetails
                Else
                    DGM.MasterTable = TableDetails
                End If
                TrattaDettagliListaCampi(TipoTrattaCampi.LoadDataGridManagerFields, Nothing, "")
            End If
            ' Creates an info log entry naming this object's description and type.
            Dim l As New Log("Lettura dettagli " & DescrizioneOggettoDBClass & ". Oggetto " & Me.GetType.ToString, Log.LogType.LTInfo, "", #1/1/1900#, "")
        Catch ex As Exception
            Dim tmp As String
            tmp = ""
        End Try

    End Sub

End Class
