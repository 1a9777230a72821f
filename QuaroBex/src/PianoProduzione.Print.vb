' Sets up the print layouts for a production plan and fills a WPF list with quality-control
' statistics. The two print overrides register header fields and detail-table columns through
' SetPrintFieldValue. CQ_Statistiche_Wpf sums produced, conforming and rejected quantities per
' article from MM_PPROD_D joined to MA_ANAG. It can optionally split those totals by DALRIVIK and
' TERZISTA. It then computes the verified quantity and the percentages for each row before adding
' it to the list's table.
Imports ClsB_Base
Imports LormeTo


Partial Public Class PianoProduzione
    Inherits DBClass

    ''' <summary>
    ''' Header layout for a print, chosen by print name. Any name other than "LABEL" gets the three
    ''' header fields and a detail area.
    ''' </summary>
    Protected Overrides Sub Print_LoadModuleCollection_DefaultValue(ByVal CM As ClsB_Base.DbClass_Module, ByVal NameOfPrint As String)

        Select Case NameOfPrint
            ' The "LABEL" print registers nothing here, so it gets no default header fields from
            ' this method.
            Case "LABEL"

            Case Else

                SetPrintFieldValue(Table & ".TM_NUMERO", 1, 1, 3.8, 1.8, 0, 1, 0, "Numero")
                SetPrintFieldValue(Table & ".TM_DATA", 1 + 3, 1, 6.8, 1.8, 0, 1, 0, "Data")
                SetPrintFieldValue(Table & ".TM_DESCRI", 4 + 3, 1, 19.5, 1.8, 0, 1, 0, "Descrizione Piano Produzione")

                ' Registers the named entry "COLL.DETAILSPACE" as a Text field, with more
                ' parameters than the header fields above.
                SetPrintFieldValue("COLL.DETAILSPACE", 1, 2, 19.5, 25.8, 0, 100, 0, "RIGHE", DbClass_Module_Struct_Type.Text, False, "", 8, True)

        End Select

    End Sub

    ''' <summary>
    ''' Registers the detail-table columns, each flagged IsTableDetail. The same columns are
    ''' registered whatever NameOfPrint is.
    ''' </summary>
    Protected Overrides Sub Print_LoadModuleCollection_Detail_DefaultValue(ByVal CM As ClsB_Base.DbClass_Module, ByVal NameOfPrint As String)

        SetPrintFieldValue("DETAIL.MM_CAUSALE_LAVORAZIONE", 1, 0, 0, 0, 0, 1, 4, "Tipo", IsTableDetail:=True)
        SetPrintFieldValue("DETAIL.MM_TIPO_LAVORAZIONE", 2, 0, 0, 0, 0, 1, 4, "Lavorazione", IsTableDetail:=True)

        SetPrintFieldValue("DETAIL.MM_CODART", 3, 0, 0, 0, 0, 1, 18, "Cod.Articolo", IsTableDetail:=True)
        SetPrintFieldValue("DETAIL.MA_DESCRI", 4, 0, 0, 0, 0, 1, 25, "Descrizione", IsTableDetail:=True)
        ' MM_VAR passes 0 as its second argument, while the other columns pass 1 to 11 in
        ' sequence.
        SetPrintFieldValue("DETAIL.MM_VAR", 0, 0, 0, 0, 0, 1, 4, "Var.", IsTableDetail:=True)

        SetPrintFieldValue("DETAIL.MM_UNMIS", 5, 0, 0, 0, 0, 1, 3, "U.M", IsTableDetail:=True)
        SetPrintFieldValue("DETAIL.MM_QTA", 6, 0, 0, 0, 0, 1, 6, "Quant.", IsTableDetail:=True)

        SetPrintFieldValue("DETAIL.MM_PRIORITA", 7, 0, 0, 0, 0, 1, 5, "Priorità", IsTableDetail:=True)
        SetPrintFieldValue("DETAIL.MM_DALRIVIK", 8, 0, 0, 0, 0, 1, 5, "DALRIVIK", IsTableDetail:=True)
        SetPrintFieldValue("DETAIL.MM_TERZISTA", 9, 0, 0, 0, 0, 1, 5, "Terzista", IsTableDetail:=True)

        SetPrintFieldValue("DETAIL.MM_DDT_TERZISTA", 10, 0, 0, 0, 0, 1, 10, "Invio Lavorazione", IsTableDetail:=True)

        SetPrintFieldValue("DETAIL.MM_ESEGUITO", 11, 0, 0, 0, 0, 1, 10, "Eseguito", IsTableDetail:=True)


    End Sub

    ''' <summary>
    ''' The caller's WHERE string is appended verbatim between the FROM and GROUP BY parts. It must
    ''' be empty or a complete clause that starts with the WHERE keyword.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Overloads Sub CQ_Statistiche_Wpf(ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, ByVal WHERE As String, Optional ByVal bRipartizXCDC As Boolean = False)

        ' These hold the last code looked up, so a description is fetched only when the code
        ' differs from the previous row. Because split results are ordered by DALRIVIK and then
        ' TERZISTA, most rows reuse the cached text.
        Dim oldValmm_DALRIVIK As String = ""
        Dim oldValmm_terzista As String = ""

        Dim DALRIVIK_Descri As String = ""
        Dim ANA_Ragsoc As String = ""

        Dim MySQL As String

        MySQL = "SELECT "

        ' The same optional prefix appears in SELECT, GROUP BY and ORDER BY. All three must change
        ' together, or the selected non-aggregated columns would fall outside the grouping.
        If bRipartizXCDC Then
            MySQL &= "MM_DALRIVIK, MM_TERZISTA,  "
        End If


        ' MM_CAUSALE_LAVORAZIONE is grouped on but never copied to the list, so rows can look
        ' duplicated when they differ only by that value.
        MySQL &= " MM_CODART, " & _
                 "MA_DESCRI," & _
                 " MM_VAR, " & _
                  " MM_CAUSALE_LAVORAZIONE, " & _
                  " MM_TIPO_LAVORAZIONE, " & _
                  " SUM(MM_QTA) AS QTAPROD, SUM(MM_CQ_QTAOK) AS QTAOK, SUM(MM_CQ_QTASCARTATA) AS QTASCARTATA "

        Dim tab As String = "MM_PPROD_D"
        ' Joins each plan row to its article by code, which provides MA_DESCRI.
        tab = DBCreaJoin(tab, "MA_ANAG", "MM_PPROD_D.MM_CODART = MA_ANAG.MA_COD")
        MySQL &= "FROM " & tab & " "

        MySQL &= WHERE

        MySQL &= " GROUP BY "

        If bRipartizXCDC Then
            MySQL &= "MM_DALRIVIK, MM_TERZISTA,  "
        End If

        MySQL &= " MM_CODART, " & _
                 "MA_DESCRI," & _
                 " MM_VAR, " & _
                  " MM_CAUSALE_LAVORAZIONE, " & _
                  " MM_TIPO_LAVORAZIONE "

        MySQL &= " ORDER BY "

        If bRipartizXCDC Then
            MySQL &= "MM_DALRIVIK, MM_TERZISTA,  "
        End If

        ' Within each split group, rows are sorted by article code and variant.
        MySQL &= " MM_CODART, MM_VAR"


        Try

            UC_ListWiew.SetControl(Nothing, False, False, "", "", Nothing, 24)

            ' These four columns exist only in split mode, matching the cells filled further down
            ' under the same condition.
            If bRipartizXCDC Then
                UC_ListWiew.AddColumn("MM_DALRIVIK", 100, "CDL", GetType(System.String), True)
                UC_ListWiew.AddColumn("DESCCDC", 200, "Centro di Lavorazione", GetType(System.String), True)
                UC_ListWiew.AddColumn("MM_TERZISTA", 100, "Cod.Terzista", GetType(System.String), True)
                UC_ListWiew.AddColumn("DESCTERZISTA", 200, "Terzista", GetType(System.String), True)
            End If

            UC_ListWiew.AddColumn("MM_TIPO_LAVORAZIONE", 60, "Tipo Lavorazione", GetType(System.String), True)
            UC_ListWiew.AddColumn("MM_CODART", 80, "Cod.Articolo", GetType(System.String), True)
            UC_ListWiew.AddColumn("MA_DESCRI", 200, "Articolo", GetType(System.String), True)
            UC_ListWiew.AddColumn("QTAPROD", 90, "Qta Prodotta", GetType(System.Single), True)
            ' QTAVER, PERC_OK and PERC_SCARTI come from no query column; they are computed per row
            ' below.
            UC_ListWiew.AddColumn("QTAVER", 90, "Qta Verificata", GetType(System.Single), True)
            UC_ListWiew.AddColumn("QTAOK", 90, "Qta Conforme", GetType(System.Single), True)
            UC_ListWiew.AddColumn("QTASCARTATA", 90, "Qta Scartata", GetType(System.Single), True)
            UC_ListWiew.AddColumn("PERC_OK", 70, "% OK", GetType(System.Single), True)
            UC_ListWiew.AddColumn("PERC_SCARTI", 70, "% Scartata", GetType(System.Single), True)

            ' The reader is declared outside the Try so that Finally can close it if reading fails
            ' midway.
            Dim mReader As DBReader = Nothing
            Try


                mReader = New DBReader
                mReader.Open("", Nothing, MySQL, False)

                Do While mReader.Read

                    Dim row_result As DataRow = UC_ListWiew.table.NewRow()

                    If bRipartizXCDC Then
                        If Conv(mReader.FieldValue("MM_DALRIVIK")) <> oldValmm_DALRIVIK Then
                            oldValmm_DALRIVIK = Conv(mReader.FieldValue("MM_DALRIVIK"))
                            ' An empty code gets an empty description without calling the lookup.
                            If oldValmm_DALRIVIK = "" Then
                                DALRIVIK_Descri = ""
                            Else
                                Dim DALRIVIK As DALRIVIK = Gea.GetDALRIVIK(oldValmm_DALRIVIK)
                                DALRIVIK_Descri = Conv(DALRIVIK.Descri)
                            End If
                        End If
                        ' The terzista cache is separate from the DALRIVIK one. A change of
                        ' DALRIVIK alone does not trigger a new terzista lookup.
                        If Conv(mReader.FieldValue("MM_TERZISTA")) <> oldValmm_terzista Then
                            oldValmm_terzista = Conv(mReader.FieldValue("MM_TERZISTA"))
                            If oldValmm_terzista = "" Then
                                ANA_Ragsoc = ""
                            Else
                                Dim ANA_Terzista As Anag = Gea.GetAnagFromList(oldValmm_terzista)
                                ANA_Ragsoc = ANA_Terzista.DatiAnag.RagSoc
                            End If
                        End If

                        row_result("MM_DALRIVIK") = Conv(mReader.FieldValue("MM_DALRIVIK"))
                        row_result("DESCCDC") = Conv(DALRIVIK_Descri)

                        row_result("MM_TERZISTA") = Conv(mReader.FieldValue("MM_TERZISTA"))
                        row_result("DESCTERZISTA") = Conv(ANA_Ragsoc)
                    End If

                    row_result("MM_TIPO_LAVORAZIONE") = Conv(mReader.FieldValue("MM_TIPO_LAVORAZIONE"))
                    row_result("MM_CODART") = Conv(mReader.FieldValue("MM_CODART"))
                    row_result("MA_DESCRI") = Conv(mReader.FieldValue("MA_DESCRI"))

                    ' Any conversion error here is swallowed. The row is still added, with its
                    ' quantity cells possibly left unset.
                    Try
                        Dim qtaprod As Single = Conv(mReader.FieldValue("QTAPROD"), VariantType.Single)
                        Dim qtaok As Single = Conv(mReader.FieldValue("QTAOK"), VariantType.Single)
                        Dim qtascartata As Single = Conv(mReader.FieldValue("QTASCARTATA"), VariantType.Single)
                        ' Verified means checked: conforming plus rejected. For example, QTAOK 45
                        ' and QTASCARTATA 5 give QTAVER 50, PERC_OK 90 and PERC_SCARTI 10. QTAPROD
                        ' does not enter the percentages.
                        Dim qtaver As Single = Conv(qtaok + qtascartata, VariantType.Single)

                        row_result("QTAPROD") = Conv(qtaprod, VariantType.Single)
                        row_result("QTAVER") = Conv(qtaver, VariantType.Single)
                        row_result("QTAOK") = Conv(qtaok, VariantType.Single)
                        row_result("QTASCARTATA") = Conv(qtascartata, VariantType.Single)


                        ' With nothing verified, both percentage cells stay empty and no division
                        ' by zero happens.
                        If qtaver > 0 Then
                            Dim PERC_OK As Single = Arrotonda(qtaok / qtaver * 100, 0.01, False)
                            Dim PERC_SCARTI As Single = Arrotonda(qtascartata / qtaver * 100, 0.01, False)
                            row_result("PERC_OK") = Conv(PERC_OK, VariantType.Single)
                            row_result("PERC_SCARTI") = Conv(PERC_SCARTI, VariantType.Single)
                        End If
                    Catch ex As Exception

                    End Try


                    UC_ListWiew.table.Rows.Add(row_result)
                Loop
                mReader.Close()
                ' Clearing the reference after Close keeps Finally from closing it a second time
                ' on the normal path.
                mReader = Nothing


            Catch ex As Exception
                ' A read failure is only logged. Rows already added stay in the list.
                Dim ObjLog As New Log("Errore caricamento ListView Statistiche CQ. Oggetto " & Me.GetType.ToString & ": " & ex.Message)
            Finally
                If mReader IsNot Nothing Then mReader.Close()
            End Try



        Catch ex As Exception

            ' Reached when SetControl or AddColumn throws. It writes a log entry and then returns
            ' normally.
            Dim ObjLog As New Log("Caricata ListView Statistiche CQ. Oggetto " & Me.GetType.ToString)
        End Try

    End Sub

End Class
