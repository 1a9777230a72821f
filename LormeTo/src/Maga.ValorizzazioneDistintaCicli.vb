' Values a stock article and manages its bill-of-materials and work-cycle detail rows, all keyed
' by `_Codice`. GetValore finds a unit cost from a chain of sources: the stored current cost, then
' a quotation, then the supplier purchase cost, then a roll-up. The roll-up calls GetValore
' recursively on each component and on the derived article, and adds the cycle step costs. It
' stores what it found back as current cost, multiplies by the stock quantity, and can replace
' that with an average, LIFO or FIFO figure taken from MM_MOV movements. The load methods fill
' DistintaBases and CicliLavoraziones, which GetValore and the cycle helpers iterate. Passing
' CodInput to a load, delete or save method changes `_Codice` for the whole instance.
Imports DorroVo
Imports ClsB_Base
Imports ClsB_Base.[Global]

Partial Public Class Maga
    Inherits ClsB_Base.DBClass

#Region "Valorizzazione"
    ''' <summary>
    ''' Returns the rounded value of QTAGiac units of this article, or 0 for zero stock or a cycle
    ''' in the component tree; CodPadri holds the codes of the ancestors, indexed by Livello, so
    ''' recursion can detect an article that contains itself.
    ''' </summary>
    Public Function GetValore(ByVal TipoVal As GEA_TipoValorizzazione, ByVal DataIn As Date, ByVal DataFin As Date, Optional ByVal Variante As String = "", Optional ByVal Magazzino As String = "", Optional ByVal QTAGiacIn As Single = 0, Optional ByVal Livello As Integer = 0, Optional ByVal ValoreArrotondamento As Single = 0, Optional ByVal CodPadri As String() = Nothing, Optional ByVal IgnoraStoricoCosto As Boolean = False, Optional ByVal IgnoraDaListino As Boolean = False) As Double
        Const NullValue As Double = 0

        ' A zero rounding step means the global euro rounding is used.
        If ValoreArrotondamento = 0 Then ValoreArrotondamento = GBL_ARROTONDAMENTO_EURO

        'controllo ricorsione
        If CodPadri Is Nothing Then
            ' Because the array is passed ByVal, ReDim and ReDim Preserve give this call its own
            ' array one slot past Livello, so the caller's ancestor chain is left unchanged for
            ' its next component.
            ReDim CodPadri(Livello)
        Else
            ReDim Preserve CodPadri(Livello)
        End If
        CodPadri(Livello) = _Codice
        ' Example: A at level 0 contains B, and B contains A; at level 2 CodPadri is A,B,A, the
        ' loop finds A at index 0 and 0 is returned.
        For i As Integer = 0 To Livello - 1
            If CodPadri(i) = _Codice Then Return NullValue
        Next

        Dim ValoreTotale As Double = 0
        Dim ValoreUnitario As Double = 0

        Dim QTAGiac As Single = QTAGiacIn
        ' A zero input quantity means the stock is read from GetGiacenza over the date range,
        ' using its first element.
        If QTAGiacIn = 0 Then
            Dim Gg As Single() = GetGiacenza(DataIn, DataFin, Variante, Magazzino)
            QTAGiac = Gg(0)
        End If
        Dim ElencoCausaliAcquisto As String = GetElencoCausaliAcquisto()

        ' Zero stock short-circuits before any cost lookup or database query for valuation.
        If QTAGiac = 0 Then Return NullValue

        Try
            Dim Costo_Totale As Double = 0
            ' The stored cost for the variant at DataFin is the first source; when it is nonzero,
            ' the quotation, supplier and roll-up sources below are all skipped.
            If IgnoraStoricoCosto = False Then Costo_Totale = GetCostoCorrente(Variante, DataFin)

            Dim CorrenteAggiorna As Double = 0          'se 0 ricalcolo / invece se > 0 aggiorno costo corrente
            Dim PrecedenteAggiorna As Double = 0

            ' CorrenteAggiorna records a cost found from quotation or supplier, PrecedenteAggiorna
            ' one built by roll-up; each is written back by SetCostoCorrente with a different
            ' flag.
            If Me.CALCOLAVALORE_DAQUOTAZIONE = True Then
                'quotazione oggi (o " " ) e data calcolo minore di oggi
                If DataFin <= #1/1/2000# Then DataFin = Now.Date
                ' Quotation is tried only when no stored cost exists; any exception is swallowed
                ' so Costo_Totale stays 0 and the next source is tried.
                If Costo_Totale = 0 Then
                    Try
                        Dim Val As New Quotazioni("", #1/1/2000#)
                        Costo_Totale = Val.CalcolaQuotazione(_Codice, DataFin)
                        If Costo_Totale > 0 Then CorrenteAggiorna = Costo_Totale
                    Catch ex As Exception
                        Dim PIPPO As String = ""
                    End Try
                End If
            End If

            'costo da listino fornitore: Prendo l'ultimo costo del fornitore di riferimento.Utile per l'evasione automatica dei documenti. 
            'Il nome vecchio era DA PREVENTIVO/fornitore corrente : FORNITORE studio
            If Costo_Totale = 0 And IgnoraDaListino = False Then
                Try
                    ' The supplier cost is looked up only when a supplier code is set; errors are
                    ' swallowed as above.
                    If Conv(Forn, VariantType.String) <> "" Then
                        Costo_Totale = GetCostoAcquisto(_Codice, Forn)
                        If Costo_Totale > 0 Then CorrenteAggiorna = Costo_Totale
                    End If
                Catch ex As Exception
                    Dim PIPPO As String = ""
                End Try
            End If

            'se non ho valore lo cerco nelle distinte
            If Costo_Totale = 0 And CorrenteAggiorna = 0 Then
                'read distinte
                If DistintaBases.Count = 0 Then LoadDistintaBase()
                ' Details load lazily only when the collections are empty, so an article with no
                ' rows queries again on each call.
                If CicliLavoraziones.Count = 0 Then LoadCicliLavorazione()
                'load del suo ciclo dX
                Dim ValoreTotal_Temp As Double = 0

                'leggo le distinte e chiamo la funzio ricorsivamente
                Dim Di As Maga_DistintaBase
                For Each Di In DistintaBases
                    If Di.Qta <> 0 Then
                        ' Each child is valued at its Qta with Livello+1; its result is already
                        ' child cost times Qta and rounded, so summing gives the component cost
                        ' per unit of this article, e.g. unit cost 2.5 with Qta 4 adds 10.
                        ' Children always use CostoCorrente and ArrotondamentoPrezzi, and do not
                        ' receive IgnoraDaListino.
                        Dim PP As New Maga(Di.CodFiglio, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)

                        Dim ValoreUnitarioDistnte As Double = PP.GetValore(GEA_TipoValorizzazione.CostoCorrente, DataIn, DataFin, "", Magazzino, Di.Qta, Livello + 1, ArrotondamentoPrezzi, CodPadri, IgnoraStoricoCosto)

                        ValoreTotal_Temp = ValoreTotal_Temp + ValoreUnitarioDistnte
                    End If
                Next

                'dal ciclo della variante deriv:  ARTICOLO/Variante di partenza del magazzino 
                If Conv(Cicli_Deriv_Cod, VariantType.String) <> "" Then
                    ' The derived article contributes in the same way, valued at its own variant
                    ' and quantity.
                    If Cicli_Deriv_Qta > 0 Then
                        Dim PP As New Maga(Cicli_Deriv_Cod, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)

                        Dim ValoreUnitarioDistinte_DERIV As Double = PP.GetValore(GEA_TipoValorizzazione.CostoCorrente, DataIn, DataFin, Cicli_Deriv_Var, Magazzino, Cicli_Deriv_Qta, Livello + 1, ArrotondamentoPrezzi, CodPadri, IgnoraStoricoCosto)

                        ValoreTotal_Temp = ValoreTotal_Temp + ValoreUnitarioDistinte_DERIV
                    End If
                End If


                'e poi dX dal ciclo cX se è presente
                If UCase(Conv(Variante, VariantType.String)) <> UCase(Conv(Gea.GBL_VARIANTE_GREZZO, VariantType.String)) Then
                    'cerco nel ciclo lav
                    Dim CDL As Maga_CicliLavorazione
                    ' Cycle steps are added in order up to and including the step whose variant
                    ' equals the requested one; if none matches, every step is added, and the
                    ' whole loop is skipped for the raw variant.
                    For Each CDL In CicliLavoraziones
                        ' A step without cost is priced as working time times the resource cost
                        ' per minute, e.g. 12 minutes at 0.5 gives 6.
                        If CDL.Costo = 0 Then
                            'prendo il costo minuto della risorsa
                            Dim DALRIVIK As DALRIVIK = GetDALRIVIK(CDL.CDL)
                            'ricostruisco il costo della MA_DCICLO
                            CDL.Costo = Conv(CDL.TLav, VariantType.Double) * Conv(DALRIVIK.CostoMinuto, VariantType.Double)
                        End If
                        ValoreTotal_Temp = ValoreTotal_Temp + CDL.Costo
                        'il ciclo è costruito in modo che vì una successione di partenza 
                        'la variante di magazzino deve essere essere incuso tra la prima (articolo) e la variante del ciclo
                        'e considerare anche l'ultima 
                        If UCase(Conv(Variante, VariantType.String)) = UCase(Conv(CDL.Variante, VariantType.String)) Then Exit For
                    Next
                End If
                ' The rolled-up sum becomes both the unit cost and the value saved with the False
                ' flag; a zero sum is not saved.
                PrecedenteAggiorna = ValoreTotal_Temp
                Costo_Totale = ValoreTotal_Temp
            End If
            'memorizzo il valore salvo se EURO = 0
            If CorrenteAggiorna > 0 Then SetCostoCorrente(Variante, CorrenteAggiorna, True, DataFin)
            If PrecedenteAggiorna > 0 Then SetCostoCorrente(Variante, PrecedenteAggiorna, False, DataFin)

            ' Cost times quantity is the fallback result, used whenever the methods below leave
            ' ValoreUnitario at 0.
            ValoreTotale = Costo_Totale * QTAGiac

            ' Average cost is the quantity-weighted mean of MM_COSTO over loads in the date range
            ' with purchase causals and positive cost, e.g. 10 at 2 and 30 at 4 give 140/40 = 3.5.
            If TipoVal = GEA_TipoValorizzazione.CostoMedio Then
                'leggo costi registrazioni sommandole
                Dim Str9 As String = ""
                Dim fQtaCar As String = "Sum(MM_MOV.MM_QTACAR)"
                Dim fTotCPM As String = "Sum(MM_MOV.MM_COSTO * MM_MOV.MM_QTACAR)"
                Str9 = Str9 & "SELECT MM_MOV.MM_CODART, "
                If Variante <> "" Then Str9 = Str9 & "MM_MOV.MM_VAR, "
                Str9 = Str9 & fQtaCar & " AS QC, "
                Str9 = Str9 & fTotCPM & " / " & fQtaCar & " AS COSTOMEDIO, "
                Str9 = Str9 & "(" & fTotCPM & ") AS TOTCOSTO "
                Str9 = Str9 & " FROM MM_MOV "
                Str9 = Str9 & " WHERE MM_MOV.MM_CODART = " & DBFunct.CSQL(Codice, ConvSQL.StringType, False)
                If Variante <> "" Then Str9 = Str9 & "AND MM_MOV.MM_VAR = " & DBFunct.CSQL(Variante, ConvSQL.StringType, False)
                Str9 = Str9 & " AND (MM_DATAMOV BETWEEN " & DBFunct.CSQL(Conv(DataIn, VariantType.Date), ConvSQL.DataType, False)
                Str9 = Str9 & " AND " & DBFunct.CSQL(Conv(DataFin, VariantType.Date), ConvSQL.DataType, False) & ") "
                If ElencoCausaliAcquisto <> "" Then Str9 = Str9 & " AND " & ElencoCausaliAcquisto
                Str9 = Str9 & " AND MM_COSTO > 0 "

                Str9 = Str9 & " GROUP BY MM_MOV.MM_CODART, "
                If Variante <> "" Then Str9 = Str9 & "MM_MOV.MM_VAR, "
                ' Removes the trailing ", " left after the last GROUP BY column.
                Str9 = Mid(Str9, 1, Len(Str9) - 2)

                Dim DBR As New ClsB_Base.DBReader(DBC_Command, DBC_CN, Str9, False, Nothing, True)

                ' No matching movements leaves ValoreUnitario at 0, so the cost-times-quantity
                ' fallback applies.
                If DBR.Read = True Then
                    ValoreUnitario = Conv(DBR.FieldValue("COSTOMEDIO"), VariantType.Double)
                Else
                    ValoreUnitario = 0
                End If
                DBR.Close()
                DBR = Nothing
            End If

            ' Loads are read ascending by date for LIFO and descending for FIFO, and consumed in
            ' that order until the stock quantity is covered.
            If TipoVal = GEA_TipoValorizzazione.LIFO Or TipoVal = GEA_TipoValorizzazione.FIFO Then

                Dim Str9 As String = ""
                Str9 = Str9 & "SELECT MM_MOV.MM_CODART, "
                If Variante <> "" Then Str9 = Str9 & "MM_MOV.MM_VAR, "

                Str9 = Str9 & "(MM_MOV.MM_QTACAR) AS QC, "
                Str9 = Str9 & "(MM_MOV.MM_COSTO) AS COSTO "
                Str9 = Str9 & " FROM MM_MOV "
                Str9 = Str9 & " WHERE MM_MOV.MM_CODART = " & DBFunct.CSQL(Codice, ConvSQL.StringType, False)
                If Variante <> "" Then Str9 = Str9 & "AND MM_MOV.MM_VAR = " & DBFunct.CSQL(Variante, ConvSQL.StringType, False)
                Str9 = Str9 & " AND (MM_DATAMOV BETWEEN " & DBFunct.CSQL(Conv(DataIn, VariantType.Date), ConvSQL.DataType, False)
                Str9 = Str9 & " AND " & DBFunct.CSQL(Conv(DataFin, VariantType.Date), ConvSQL.DataType, False) & ") "
                If ElencoCausaliAcquisto <> "" Then Str9 = Str9 & " AND " & ElencoCausaliAcquisto

                Str9 = Str9 & " AND MM_COSTO > 0 "
                Str9 = Str9 & " ORDER BY MM_DATAMOV "
                If TipoVal = GEA_TipoValorizzazione.FIFO Then
                    Str9 = Str9 & " DESC "
                End If

                Dim QTaEstrazione As Single = QTAGiac
                ' When the quantity came from the caller, the actual stock is re-read to decide
                ' how much to draw from the loads; a computed quantity is used as is.
                If QTAGiac = QTAGiacIn Then 'ricalcolo giacenza
                    Dim Gg As Single() = GetGiacenza(DataIn, DataFin, Variante, Magazzino)
                    QTaEstrazione = Gg(0)
                End If

                Dim LIFO_QC As Single = 0
                Dim SUMLIFO_VALORE As Double = 0

                Dim DBR As New ClsB_Base.DBReader(DBC_Command, DBC_CN, Str9, False, Nothing, True)

                ' Each load contributes at most the quantity still needed. Example: need 15 with
                ' loads 10 at 2 and 10 at 3 gives 10×2 + 5×3 = 35 over 15 units.
                Do While DBR.Read = True
                    If QTaEstrazione > 0 Then
                        Dim Qcar As Single = Conv(DBR.FieldValue("QC"), VariantType.Single)
                        If Qcar > QTaEstrazione Then Qcar = QTaEstrazione
                        LIFO_QC = LIFO_QC + Qcar
                        SUMLIFO_VALORE = SUMLIFO_VALORE + Qcar * Conv(DBR.FieldValue("COSTO"), VariantType.Double)

                        QTaEstrazione = QTaEstrazione - Qcar
                    End If
                Loop
                DBR.Close()
                DBR = Nothing

                If LIFO_QC > 0 Then
                    ' The weighted unit cost of the drawn loads is multiplied by QTAGiac; with no
                    ' drawn quantity ValoreUnitario stays 0.
                    ValoreUnitario = (SUMLIFO_VALORE / LIFO_QC) * QTAGiac
                End If
            End If
        Catch ex As Exception
        End Try

        ' Any exception in the block above is swallowed, so a failure also falls back to cost
        ' times quantity.
        If ValoreUnitario = 0 Then ValoreUnitario = ValoreTotale

        ' The result is rounded to the chosen step.
        Return Arrotonda(ValoreUnitario, ValoreArrotondamento, False)
    End Function

#End Region


#Region "Descrizioni"
    ''' <summary>
    ''' Returns the description in the requested language, falling back to Descri when the language
    ''' is not listed or its text is empty.
    ''' </summary>
    Public Function GetLenguage_Descri(ByVal Lingua As ClsB_Base.Global.GlobalLanguage) As String
        Dim EleDescri As String = ""
        Try
            EleDescri = Descri
            Select Case Lingua
                Case ClsB_Base.Global.GlobalLanguage.GB
                    EleDescri = DescriGB
                Case ClsB_Base.Global.GlobalLanguage.DE
                    EleDescri = DescriD
                Case ClsB_Base.Global.GlobalLanguage.FR
                    EleDescri = DescriF
                Case ClsB_Base.Global.GlobalLanguage.ES
                    EleDescri = DescriE
                Case Else
                    EleDescri = Descri
            End Select
            If EleDescri = "" Then EleDescri = Descri

        Catch ex As Exception

        End Try
        Return EleDescri
    End Function
    ''' <summary>
    ''' Same rule as GetLenguage_Descri, applied to the additional notes with DesAgg as the
    ''' fallback.
    ''' </summary>
    Public Function GetLenguage_Note(ByVal Lingua As ClsB_Base.Global.GlobalLanguage) As String
        Dim EleDescri As String = ""
        Try
            EleDescri = DesAgg
            Select Case Lingua
                Case ClsB_Base.Global.GlobalLanguage.GB
                    EleDescri = DesAggGB
                Case ClsB_Base.Global.GlobalLanguage.DE
                    EleDescri = DesAggD
                Case ClsB_Base.Global.GlobalLanguage.FR
                    EleDescri = DesAggF
                Case ClsB_Base.Global.GlobalLanguage.ES
                    EleDescri = DesAggE
                Case Else
                    EleDescri = DesAgg
            End Select
            If EleDescri = "" Then EleDescri = DesAgg

        Catch ex As Exception

        End Try
        Return EleDescri
    End Function
#End Region

#Region "Distinta Base"
    ''' <summary>
    ''' Fills DistintaBases with the MA_DISTINTA rows of the article, ordered by MA_PROGR, which is
    ''' the order GetValore sums them.
    ''' </summary>
    Public Sub LoadDistintaBase(Optional ByVal CodInput As String = "")
        If CodInput <> "" Then _Codice = CodInput
        Dim Str9 As String = ""

        Str9 = Str9 & "SELECT * FROM MA_DISTINTA " & WhereDistintaBase() & " ORDER BY MA_PROGR"

        Me.ReadTableDetails(Str9, DistintaBases, DistintaBase_Current, "MA_DISTINTA")

    End Sub

    Private Function WhereDistintaBase() As String
        ' Every bill-of-materials operation filters on the current Codice, so rows of other
        ' articles are never touched.
        Return " WHERE MA_COD = " & DBFunct.ConvertSQL(Codice, "System.String", False)
    End Function

    ''' <summary>
    ''' Removes all component rows of the article and returns the result of the base delete.
    ''' </summary>
    Public Function DeleteDistintaBase(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput
        Dim EleTabellaSQL As String = "MA_DISTINTA"
        Dim EleWhereSQL As String = WhereDistintaBase()

        Return Me.DeleteRecordsDetails(EleTabellaSQL, EleWhereSQL, "Dettagli non eliminati")
    End Function
    ''' <summary>
    ''' Writes DistintaBases back through the base class, giving it MA_COD and MA_PROGR as the key
    ''' fields to fill on each row.
    ''' </summary>
    Public Function SaveDistintaBase(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput
        Dim EleTabellaSQL As String = "MA_DISTINTA"
        Dim EleWhereSQL As String = WhereDistintaBase()
         

        Dim CollFields As New Collection
        Dim EleCampoObj As ClsB_Base.Cls_ListFields

        EleCampoObj.FieldName = "MA_COD"
        EleCampoObj.FieldObject = Codice
        CollFields.Add(EleCampoObj)
        EleCampoObj.FieldName = "MA_PROGR"
        ' MA_PROGR receives the global GBL_StringGetCodeFromTable value rather than a fixed
        ' number.
        EleCampoObj.FieldObject = ClsB_Base.Global.GBL_StringGetCodeFromTable
        CollFields.Add(EleCampoObj)

        Return Me.WriteRecordsDetails(DistintaBases, DistintaBase_Current, CollFields, EleTabellaSQL, EleWhereSQL)
    End Function


#End Region

#Region "Cicli Lavorazione"

    Public Sub LoadCicliLavorazione(Optional ByVal CodInput As String = "", Optional ByVal EleCampi As String = "*")
        If CodInput <> "" Then _Codice = CodInput
        Dim Str9 As String = ""

        ' COSTO is computed in SQL as working time times the resource cost per minute; when no
        ' AN_DALRIVIK row matches, the left join yields a null, and GetValore rebuilds zero costs
        ' from the resource.
        Str9 = Str9 & "SELECT " & EleCampi & " , (MA_TLAV * AN_COSTOMINUTO) AS COSTO " & ComponiFromJoinCicliLavorazione() & WhereCicliLavorazione() & " ORDER BY MA_PROGR"


        Me.ReadTableDetails(Str9, CicliLavoraziones, CicliLavorazione_Current, "MA_DCICLO")

    End Sub

    ''' <summary>
    ''' Builds the FROM clause: cycle rows left-joined to resources on MA_CDL, plus the MA_VARIANTI
    ''' join on MA_VAR passed to the base helper.
    ''' </summary>
    Public Function ComponiFromJoinCicliLavorazione() As String
        Dim EleFrom As String = Table_Details_Cicli
        EleFrom = EleFrom & " LEFT JOIN AN_DALRIVIK ON " & Table_Details_Cicli & ".MA_CDL = AN_DALRIVIK.AN_COD"

        EleFrom = MyBase.ComponiFromJoin_TestLinkTable_Details(Table_Details_Cicli, EleFrom, "MA_VARIANTI", Table_Details_Cicli & ".MA_VAR = MA_VARIANTI.MA_COD", False)

        EleFrom = "FROM " & EleFrom

        Return EleFrom
    End Function

    Private Function WhereCicliLavorazione() As String
        ' The filter is qualified with the cycle table name because the joined tables also have an
        ' MA_COD column.
        Return " WHERE " & Table_Details_Cicli & ".MA_COD = " & DBFunct.ConvertSQL(Codice, "System.String", False)
    End Function

    ''' <summary>
    ''' Removes all cycle steps of the article and returns the result of the base delete.
    ''' </summary>
    Public Function DeleteCicliLavorazione(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput
        Dim EleTabellaSQL As String = "MA_DCICLO"
        Dim EleWhereSQL As String = WhereCicliLavorazione()

        Return Me.DeleteRecordsDetails(EleTabellaSQL, EleWhereSQL, "Dettagli non eliminati")
    End Function
    ''' <summary>
    ''' Writes CicliLavoraziones back with MA_COD and MA_PROGR as key fields, as SaveDistintaBase
    ''' does.
    ''' </summary>
    Public Function SaveCicliLavorazione(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput
        Dim EleTabellaSQL As String = "MA_DCICLO"
        Dim EleWhereSQL As String = WhereCicliLavorazione()


        Dim CollFields As New Collection
        Dim EleCampoObj As ClsB_Base.Cls_ListFields

        EleCampoObj.FieldName = "MA_COD"
        EleCampoObj.FieldObject = Codice
        CollFields.Add(EleCampoObj)
        EleCampoObj.FieldName = "MA_PROGR"
        EleCampoObj.FieldObject = ClsB_Base.Global.GBL_StringGetCodeFromTable
        CollFields.Add(EleCampoObj)

        Return Me.WriteRecordsDetails(CicliLavoraziones, CicliLavorazione_Current, CollFields, EleTabellaSQL, EleWhereSQL)
    End Function

    ''' <summary>
    ''' Returns the variant of the step before wLAV, the raw variant when wLAV is the first step,
    ''' and "" when there is no cycle or wLAV is not found. Example: steps V1,V2,V3 give V2 for V3
    ''' and the raw variant for V1.
    ''' </summary>
    Public Function CicliLavorazione_Precedente(ByVal wLAV As String) As String

        Dim wRET As String = ""
        Dim wTrovato As Boolean = False
        If HasCiclo() = True Then
            wRET = GBL_VARIANTE_GREZZO

            Dim CDL As Maga_CicliLavorazione
            For Each CDL In CicliLavoraziones
                If UCase(Conv(CDL.Variante, VariantType.String)) = UCase(Conv(wLAV, VariantType.String)) Then wTrovato = True : Exit For
                wRET = Conv(CDL.Variante, VariantType.String)
            Next
        End If
        If wTrovato = False Then wRET = ""

        Return wRET
    End Function
    Public Function CicliLavorazione_Ultimo() As String

        Dim wRET As String = ""
        If HasCiclo() = True Then
            ' Uses Count as the index of the last step, so its variant is the final variant of the
            ' cycle.
            Dim CDL As Maga_CicliLavorazione = CicliLavoraziones.Item(CicliLavoraziones.Count)
            wRET = Conv(CDL.Variante, VariantType.String)
        End If
        Return wRET
    End Function
#End Region

End Class
