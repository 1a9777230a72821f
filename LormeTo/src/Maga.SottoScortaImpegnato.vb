' Works out the default print layouts and the detail-grid columns for an article, and answers
' whether the article falls below its minimum stock. The print method picks a label or
' product-sheet layout from the first five characters of the print name. Detail rows are
' bill-of-materials components or work-cycle phases, and one class is chosen from the shared
' CurrentTableDatails field or from a runtime type name. The sub-minimum check reads stock up to
' today, subtracts the quantity being removed and, when asked, the committed quantity. The
' committed quantity comes from GetImpegnato_GEAQTA, which adds order commitments to production
' commitments.
Imports ClsB_Base
Partial Public Class Maga
    Inherits DBClass

    Protected Overrides Sub Print_LoadModuleCollection_DefaultValue(ByVal CM As DbClass_Module, ByVal NameOfPrint As String)
        Dim P As String
        ' Only the first five characters decide the layout, so any print name starting with
        ' "LABEL" gets the label layout and every other name gets the product sheet.
        P = Mid(NameOfPrint, 1, 5)
        Select Case P
            Case "LABEL"
                'ETICHETTA
                SetPrintFieldValue(Table & ".MA_COD", 0.1, 0, 0, 0, 0, 1, 0, "", 0, True, "Arial", 6, False, False, False, "Arial", 8, False, True, "", "", 1) 'CODICE
                SetPrintFieldValue(Table & ".MA_DESCRI", 0.1, 0.2, 0, 0, 0, 1, 0, "", 0, True, "Arial", 12, False, False, False, "Arial", 8, False, True, "", "", 1) 'DESCR
                SetPrintFieldValue(Table & ".MA_NOTEETICH", 0.1, 0.4, 10, 1.3, 1, 2, 50, "", 0, False, "Arial", 6, False, False, False, "Arial", 8, False, True, "", "", 1)
                SetPrintFieldValue(Table & ".MA_CODBAR(1)", 0.1, 1.3, 10, 3, 1, 1, 0, "", 2, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1) 'CODICE A BARRE
                SetPrintFieldValue(Table & ".MA_CODBAR", 0.1, 2.3, 0, 0, 0, 1, 0, "", 0, True, "Arial", 0, False, False, False, "Arial", 8, False, True, "", "", 1) 'TESTO X CODICE A BARRE
                SetPrintFieldValue("COLL.PRZETIC_DIVISA", 5, 2.3, 0, 0, 0, 1, 0, "Divisa", 0, True, "Arial", 6, False, False, False, "Arial", 8, False, True, "", "", 1)
                SetPrintFieldValue("COLL.PRZETIC", 5, 2.5, 0, 0, 0, 1, 0, "Prezzo", 0, True, "Arial", 15, False, False, False, "Arial", 8, False, True, "", "", 1)
            Case Else
                'SCHEDA PRODOTTO
                SetPrintFieldValue("CONST.Stampa Scheda Prodotto", 1, 1, 15, 2, 0, 1, 0, "Intestazione Stampa", 0, False, "Arial", 16, False, False, False, "Arial", 8, False, True, "", "", 1) 'TESTO DI INIZIO
                SetPrintFieldValue(Table & ".MA_COD", 1, 2, 6, 2.8, 1, 1, 0, "", 0, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1) 'CODICE
                SetPrintFieldValue(Table & ".MA_DESCRI", 6.2, 2, 20, 2.8, 1, 1, 0, "", 0, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1) 'DESCR
                SetPrintFieldValue(Table & ".MA_NOTEETICH", 1, 3, 6, 4.8, 1, 4, 20, "Note su Etichette", 0, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1) 'NOTE ESTERNE ETICH
                SetPrintFieldValue(Table & ".MA_DESAGG", 6.2, 3, 20, 4.8, 1, 4, 0, "", 0, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1) 'NOTE INTERNE AGG
                SetPrintFieldValue(Table & ".MA_CODBAR", 1, 5, 6, 5.8, 1, 1, 0, "", 0, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1) 'CODICI A BARRA ESTERNI
                SetPrintFieldValue(Table & ".MA_CODBAR(1)", 6.2, 5, 20, 6.8, 1, 1, 0, "", 2, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1) 'CODICE A BARRE

                SetPrintFieldValue(Table & ".MA_MULTIMEDIA1", 1, 7, 7, 11.8, 1, 1, 0, "MM1", 1, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)
                SetPrintFieldValue(Table & ".MA_MULTIMEDIA2", 7.5, 7, 13.5, 11.8, 1, 1, 0, "MM2", 1, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)
                SetPrintFieldValue(Table & ".MA_MULTIMEDIA3", 14, 7, 20, 11.8, 1, 1, 0, "MM3", 1, True, "Arial", 0, True, True, False, "Arial", 8, False, True, "", "", 1)

                ' The base class's default fields are added only for the product sheet, after the
                ' article-specific ones; the label layout skips them.
                Print_LoadModuleCollection_DefaultValue_DBClass(CM, NameOfPrint, 1, 12)
        End Select
    End Sub

    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        ' An empty ValueType means the caller gives no type name. The type is then taken from
        ' CurrentObject, which is created first if it is Nothing.
        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    Case "MA_DISTINTA"
                        CurrentObject = New Maga_DistintaBase
                    Case "MA_DCICLO"
                        CurrentObject = New Maga_CicliLavorazione
                    Case Else
                        ' For an unknown detail table the error is reported and CurrentObject
                        ' stays Nothing. ValueType then stays empty and the Select below falls to
                        ' the base-table handling.
                        [Global].ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" & Conv(CurrentTableDatails, VariantType.String) & ")", Nothing)
                End Select
            End If
            If Not CurrentObject Is Nothing Then
                ValueType = CurrentObject.GetType.ToString
            End If
        End If
        Dim x As Integer
        ' Only the text after the first dot is compared, so "LormeTo.Maga_DistintaBase" becomes
        ' "Maga_DistintaBase".
        x = InStr(ValueType, ".")
        Dim Tp As String
        Tp = ValueType
        If x > 0 Then
            Tp = Mid(ValueType, x + 1)
        End If

        ' The stripped name must match a class name exactly. Anything else, including an empty
        ' name, goes to TrattaDettagliListaCampi_TabellaBase.
        Select Case Tp
            Case "Maga_DistintaBase"
                Dim NR As Maga_DistintaBase
                NR = CType(CurrentObject, Maga_DistintaBase)
                With NR
                    'DISTIBTA BASE : COMPONENTI
                    CurrentTableDatails = "MA_DISTINTA"
                    TrattaDettagliCampi(TIPO, ListFields_Details, "MA_CODFIGLIO", .CodFiglio, "", 18, "Cod.Componente")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "MA_DESCRI", .Descri, "", 50, "Componente")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "MA_QTA", .Qta, 0, 7, "Quantità")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "MA_POSDIS", .PosDis, "", 200, "Posizione Disegno")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "MA_NOTE", .Note, "", 32000, "Note")
                End With
                ' CurrentObject is ByRef, so assigning NR back hands the created or updated row to
                ' the caller.
                CurrentObject = NR
            Case "Maga_CicliLavorazione"
                Dim NR As Maga_CicliLavorazione
                NR = CType(CurrentObject, Maga_CicliLavorazione)
                With NR
                    CurrentTableDatails = "MA_DCICLO"
                    TrattaDettagliCampi(TIPO, ListFields_Details, "MA_VAR", .Variante, "", 4, "Cod.Fase/Variante")
                    ' The description columns take their values from MA_VARIANTI and AN_DALRIVIK.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "MA_DESCRI", .Variante_Desc, "", 50, "Fase/Variante", "MA_VARIANTI", "", True)

                    TrattaDettagliCampi(TIPO, ListFields_Details, "MA_CDL", .CDL, "", 5, "CDL")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "AN_DESCRI", .CDL_Desc, "", 50, "Centro di Lavoro", "AN_DALRIVIK", "", True)
                    TrattaDettagliCampi(TIPO, ListFields_Details, "MA_TIPOCALC", .TipoCalc, 0, 10, "Tipo Calcolo")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "MA_TLAV", .TLav, 0, 10, "Minuti di Lavorazione")
                    ' COSTO is the only column here given an explicit number format, the global
                    ' double format.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "COSTO", .Costo, 0, 11, "Costo", "", "", True, False, False, [Global].GetGBL_FORMAT_DOUBLE_S)

                    TrattaDettagliCampi(TIPO, ListFields_Details, "MA_PPROD_TERZISTA", .PPROD_Terzista, "", 5, "Terzista")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "MA_GG_PRODUZIONE_CICLO", .ggProdCiclo, 0, 10, "GG.Previsti")
                End With
                CurrentObject = NR
            Case Else
                TrattaDettagliListaCampi_TabellaBase(TIPO)
        End Select

    End Sub

    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As System.Data.DataSet)
        ' Both detail tables are linked to the article on MA_COD, so an XML export nests
        ' components and cycle phases under their article.
        EsportaXML_SetRelation_TabDetail(DS, Table_Details_DistintaBase, "MA_COD", "MA_COD")
        EsportaXML_SetRelation_TabDetail(DS, Table_Details_Cicli, "MA_COD", "MA_COD")
    End Sub

    Protected Overrides Function Salva_ValidaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer
        ' The validation flags are reset at the start of each call, so an error from an earlier
        ' row does not carry over to this one.
        ValidateOnError = False
        ValidateError = ""
        CurrentTableDatails = Tabella
        Select Case CurrentTableDatails
            Case "MA_DISTINTA"
                Dim NR As Maga_DistintaBase
                ' A row index above zero with no object means the row is read from the article's
                ' own collection. In every other case the object passed in is validated.
                If CurrentObject Is Nothing And Riga > 0 Then
                    NR = DistintaBases.Item(Riga)
                Else
                    NR = CurrentObject
                End If
                If NR.CodFiglio = "" Then ErroreValidazione("Componente obbligatoria")
            Case "MA_DCICLO"
                Dim NR As Maga_CicliLavorazione
                If CurrentObject Is Nothing And Riga > 0 Then
                    NR = CicliLavoraziones.Item(Riga)
                Else
                    NR = CurrentObject
                End If
                If NR.Variante = "" Then ErroreValidazione("Variante obbligatoria")
        End Select
        ' When no error is raised the function reaches its end without a Return and so returns the
        ' Integer default, 0.
        If ValidateOnError Then
            Return ErrInt.NoValidate
        Else
        End If
    End Function

    Public Function IsSottoScorta(Optional ByVal QtaDaTogliere As Single = 0, Optional ByVal QtaDaTogliere_TC As String = "", Optional ByVal Variante As String = "", Optional ByVal Magazzino As String = "", Optional ByVal GiveMsg As Boolean = True, Optional ByVal VerificaDispo As Boolean = True) As Boolean
        Dim Mess As String
        Try
            ' Each of these guards returns False, meaning "not below minimum": no article code, a
            ' variant given, an article without stock movements, or a minimum stock of zero or
            ' less.
            If Conv(_Codice, VariantType.String) = "" Then
                Return False
            End If
            If Conv(Variante, VariantType.String) <> "" Then
                Return False
            End If
            If NoMovMag Then
                Return False
            End If
            If GIACMIN.Qta <= 0 Then
                Return False
            End If

            ' The check runs only when the global sub-minimum setting is on. Otherwise the
            ' function falls through to the final Return False.
            If Gea.GetGBL_SOTTOSCORTA() Then
                'Giacenza Attuale Magazzino
                Dim GiacBase As Single
                Dim GiacSOT As Single
                ' Stock is taken from the day after the warehouse closing date up to today, and
                ' element 0 of the returned result is used.
                GiacBase = GetGiacenza(Gea.GetGBL_DATACH_MAGAZ.Date.AddDays(1), Now.Date, Variante, Magazzino)(0)
                ' Worked example: GIACMIN.Qta 10, GiacBase 15, QtaDaTogliere 8 gives GiacSOT 7.
                ' That is below 10, so the function returns True even though current stock is
                ' above the minimum.
                GiacSOT = GiacBase - QtaDaTogliere
                If Gea.GetGBL_TAGLIECOLORI() Then
                    Dim GiacTC As String
                    Dim GiacTC_Finale As String
                    GiacTC = GetGiacenza_TC(Gea.GetGBL_DATACH_MAGAZ.Date.AddDays(1), Now.Date, Variante, Magazzino)(0)
                    ' With sizes/colours the per-size breakdown is reduced and compared against
                    ' the per-size minimum. The total derived from that breakdown replaces the
                    ' plain subtraction above.
                    GiacTC_Finale = Gea.GEAQTA_Sottrae(GiacTC, QtaDaTogliere_TC)
                    GiacTC_Finale = Gea.GEAQTA_GetMinoreTC(GiacTC_Finale, GIACMIN.Qta_TC)
                    GiacSOT = Gea.GEAQTA_GetQtaFromTC(GiacTC_Finale)
                End If

                Dim GiacBaseOK As Single
                Dim GiacSOTOK As Single

                ' Without VerificaDispo the availability figures stay equal to the stock figures,
                ' so the test below compares stock only.
                GiacBaseOK = GiacBase
                GiacSOTOK = GiacSOT

                Dim QIMP As GEA_Quantita = Nothing
                QIMP = Gea.GEAQTA_SetQta(QIMP)
                Dim QORDATT As GEA_Quantita = Nothing
                QORDATT = Gea.GEAQTA_SetQta(QORDATT)
                If VerificaDispo Then
                    QIMP = GetImpegnato_GEAQTA(Variante, "")
                    ' Availability is stock minus committed quantity plus the quantity on supplier
                    ' order, for both current stock and stock after the removal.
                    GiacBaseOK = GiacBase - QIMP.Qta + QORDATT.Qta
                    GiacSOTOK = GiacSOT - QIMP.Qta + QORDATT.Qta
                End If

                ' Either figure below the minimum is enough to report the article as sub-minimum.
                If GiacBaseOK < GIACMIN.Qta Or GiacSOTOK < GIACMIN.Qta Then
                    ' GiveMsg only controls the message. The True result is the same either way.
                    If GiveMsg Then
                        Mess = ""
                        Mess &= Me.Descri & " (cod." & _Codice & ") " & vbCrLf
                        Mess &= Traduci("deve essere ordinato") + ". " & Traduci("Giacenza minima prevista") & " : " & Conv(GIACMIN.Qta, VariantType.String) & vbCrLf
                        Mess &= vbCrLf
                        Mess &= Traduci("Giacenza Attuale") + " : " & Conv(GiacBase, VariantType.String) & vbCrLf
                        Mess &= Traduci("Giacenza in seguito all'uscita") + " : " & Conv(GiacSOT, VariantType.String) & vbCrLf
                        If VerificaDispo Then
                            Mess &= Traduci("Impegnato (Ordini Clienti + Lavorazioni)") + " : " & Conv(QIMP.Qta, VariantType.String) & vbCrLf
                            Mess &= Traduci("In Ordine a Fornitore") + " : " & Conv(QORDATT.Qta, VariantType.String) & vbCrLf
                            Mess &= Traduci("Disponibilità Attuale") & " : " & Conv(GiacBaseOK, VariantType.String) & vbCrLf
                            Mess &= Traduci("Disponibilità in seguito all'uscita") + " : " & Conv(GiacSOTOK, VariantType.String) & vbCrLf
                        End If
                        Mess &= vbCrLf
                        Mess &= Traduci("Per eliminare questo messaggio deselezionare 'Sottoscorta' in Configurazione") & vbCrLf
                        [Global].Messaggio(Mess)
                    End If
                    Return True
                End If

            End If

        Catch ex As Exception

        End Try
        Return False
    End Function

    ''' <summary>
    ''' DataConsegnaMax limits only the customer-order part; the production part has no date filter.
    ''' </summary>
    Public Function GetImpegnato_GEAQTA(ByVal Variante As String, ByVal MagazImp As String, Optional ByVal DataConsegnaMax As Date = #12/31/2100#) As GEA_Quantita
        Dim RisICL As GEA_Quantita = Nothing
        Dim RisIL As GEA_Quantita = Nothing

        RisICL.Qta = 0
        RisICL.Qta_TC = ""

        Dim RisIC As GEA_Quantita = GetImpegnatoDaOrdini_GEAQTA(Variante, MagazImp, DataConsegnaMax)
        ' Both sources are summed twice in step: the plain quantity by addition, and the
        ' size/colour breakdown through GEAQTA_Somma.
        RisICL.Qta += Conv(RisIC.Qta, VariantType.Single)
        RisICL.Qta_TC = Gea.GEAQTA_Somma(RisICL.Qta_TC, Conv(RisIC.Qta_TC, VariantType.String))

        RisIL = GetImpegnatoDaLavorazioni_GEAQTA(Variante, MagazImp)
        RisICL.Qta += Conv(RisIL.Qta, VariantType.Single)
        RisICL.Qta_TC = Gea.GEAQTA_Somma(RisICL.Qta_TC, Conv(RisIL.Qta_TC, VariantType.String))

        ' The result always carries the article's first unit of measure, whatever units the two
        ' sources return.
        RisICL.UnMis = UnMis1

        Return RisICL
    End Function

    Public Function GetImpegnatoDaLavorazioni_GEAQTA(ByVal Variante As String, ByVal MagazImp As String) As GEA_Quantita
        Dim Ris As GEA_Quantita = Nothing

        Ris.Qta = 0
        Ris.Qta_TC = ""

        Dim SEstesa As String
        SEstesa = ""
        ' With sizes/colours each row is read separately, because the breakdown strings are summed
        ' in code by GEAQTA_Somma. Otherwise SQL returns one summed row.
        If Gea.GetGBL_TAGLIECOLORI() Then
            SEstesa = "SELECT (MM_QTA) AS DAEVADERE, MM_QTA_TC "
        Else
            SEstesa = "SELECT SUM(MM_QTA) AS DAEVADERE "
        End If
        SEstesa &= " FROM MM_IMPEGNATO "

        SEstesa &= " WHERE MM_IMPEGNATO.MM_CODART = " & DBFunct.CSQL(_Codice, ConvSQL.CString)
        ' The variant filter is added only when variants are enabled globally, and the warehouse
        ' filter only when a warehouse is given. Without them the commitment covers every variant
        ' or warehouse.
        If Gea.GetGBL_VARIANTI() Then
            SEstesa &= " AND MM_IMPEGNATO.MM_VAR = " & DBFunct.CSQL(Variante, ConvSQL.CString)
        End If
        If Conv(MagazImp, VariantType.String) <> "" Then
            SEstesa &= " AND MM_IMPEGNATO.MM_MAGAZ = " & DBFunct.CSQL(MagazImp, ConvSQL.CString)
        End If

        Dim DBR As DBReader
        DBR = New DBReader(DBC_Command, DBC_CN, SEstesa)

        If Gea.GetGBL_TAGLIECOLORI() Then
            While DBR.Read
                Ris.Qta += Conv(DBR.FieldValue("DAEVADERE"), VariantType.Single)
                Ris.Qta_TC = Gea.GEAQTA_Somma(Ris.Qta_TC, Conv(DBR.FieldValue("MM_QTA_TC"), VariantType.String))
            End While
        Else
            If DBR.Read Then
                Ris.Qta = Conv(DBR.FieldValue("DAEVADERE"), VariantType.Single)
                ' In the plain case the breakdown string is just the total written as text, so
                ' callers can still pass it to the GEAQTA functions.
                Ris.Qta_TC = CStr(Ris.Qta)
            End If
        End If
        DBR.Close()
        DBR = Nothing

        ' A negative total is clamped to zero and its breakdown cleared. For example, rows of 5
        ' and -8 sum to -3, and the method returns 0.
        If Ris.Qta < 0 Then
            Ris.Qta = 0
            Ris.Qta_TC = ""
        End If

        Ris.UnMis = UnMis1

        Return Ris
    End Function

End Class
