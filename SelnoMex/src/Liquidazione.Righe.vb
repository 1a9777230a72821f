' Manages the detail rows of a VAT settlement, tied to their header by settlement date (LI_DATALIQ
' in the rows table, LT_DATALIQ in the header table). The field-list routine maps each row
' property to its column, default, width, label and format. The load, delete and save routines
' build one WHERE from _DataLiq, or from WhereClause when that is set, and pass it to the base
' class detail routines. VersaLiquidazione posts the settlement to the accounts and stores the
' movement references back on the header row. Optional date arguments use #1/1/2000# to mean "not
' given", so _DataLiq must already hold the right date when that value is passed.
Imports ClsB_Base
Imports LormeTo
Imports System.Web

Partial Public Class Liquidazione
    Inherits ClsB_Base.DBClass

    ''' <summary>
    ''' When ValueType is empty, the type name comes from CurrentObject, which is first created as a
    ''' new row if it is Nothing. Each TrattaDettagliCampi call then handles one column according to
    ''' TIPO.
    ''' </summary>
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    Case Table_Details_Righe
                        CurrentObject = New Liquidazione_Riga
                    Case Else
                        ' After this error CurrentObject stays Nothing and ValueType stays empty,
                        ' so the Select below matches nothing and no field is handled.
                        ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" + Conv(CurrentTableDatails, VariantType.String) + ")")
                End Select
            End If
            If Not CurrentObject Is Nothing Then ValueType = CurrentObject.GetType.ToString
            'ERR =99 TrattaDettagliListaCampi !Tabella non definita
        End If
        ' Only the first namespace segment is removed. "SelnoMex.Liquidazione_Riga" becomes
        ' "Liquidazione_Riga", but a type name with two dots would match no case.
        Dim Pos As Integer = InStr(ValueType, ".")
        Dim IsPluriTypes As String = ValueType
        If Pos > 0 Then IsPluriTypes = Mid(ValueType, Pos + 1)

        ' Liquidazione_Riga is the only case; any other type name is left untouched without an
        ' error.
        Select Case IsPluriTypes
            Case "Liquidazione_Riga"
                Dim Riga As Liquidazione_Riga = CType(CurrentObject, Liquidazione_Riga)
                With Riga
                    ' Set again here so the following calls are tied to the rows table even when
                    ' the caller passed ValueType explicitly.
                    CurrentTableDatails = Table_Details_Righe
                    ' The date key is listed only when loading the field list, and it has no row
                    ' value. SaveLiquidazione_Righe supplies it from the header instead.
                    If TIPO = TipoTrattaCampi.LoadListFields Then TrattaDettagliCampi(TIPO, ListFields_Details, "LI_DATALIQ", Nothing, Nothing)
                    ' The default VAT rate comes from the global setting through
                    ' Gea.GetGBL_IVAORD(). The {0:n2} format shows two decimals, for example 22 as
                    ' "22.00".
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_PERCIVA", .PERCIVA, Gea.GetGBL_IVAORD(), 5, "%IVA", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_PERCINDED", .PERCINDED, 0, 5, "% IVA Indetraibile", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_ESENZ", .ESENZ, "", 3, "Cod.Esenzione")
                    If TIPO <> TipoTrattaCampi.LoadListFields Then
                        ' DaData and AData are class members, not row members, and are skipped
                        ' when the list fields are loaded, so they never become list columns.
                        TrattaDettagliCampi(TIPO, ListFields_Details, "LI_DADATA", DaData, Date.Now, 10, "Da Data", , , , True)
                        TrattaDettagliCampi(TIPO, ListFields_Details, "LI_ADATA", AData, Date.Now, 10, "A Data", , , , True)
                    End If
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_TOTIMPONACQ", .TOTIMPONACQ, 0, 9, "Tot.Impon.Acq.", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IMPONACQINTRA", .IMPONACQINTRA, 0, 9, "Tot.Impon.Acq.Intra", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IMPONACQEXTRA", .IMPONACQEXTRA, 0, 9, "Tot.Impon.Acq.Extra", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_TOTIMPONVEN", .TOTIMPONVEN, 0, 9, "Tot.Impon.Ven.", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IMPONVENINTRA", .IMPONVENINTRA, 0, 9, "Tot.Impon.Ven.Intra", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IMPONCORR", .IMPONCORR, 0, 9, "Tot.Impon.Corr.", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IMPONACQ_REVERSE_CHARGE", .IMPONACQ_REVERSECHARGE, 0, 9, "Tot.Impon.Acq.Rev.Charge", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_TOTIVAACQ", .TOTIVAACQ, 0, 9, "Tot.IVA Acq.", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IVAACQINTRA", .IVAACQINTRA, 0, 9, "Tot.IVA Acq.Intra", , , , , , "{0:n2}")
                    ' The column name and the property name follow different patterns here, so a
                    ' search for IVAACQEXTRA will not find the property.
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IVAACQEXTRA", .ExtraCommunityPurchaseVat, 0, 9, "Tot.IVA Acq.Extra", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_TOTIVAVEN", .TOTIVAVEN, 0, 9, "Tot.IVA Ven.", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IVAVENINTRA", .IVAVENINTRA, 0, 9, "Tot.IVA Ven.Intra", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IVACORR", .IVACORR, 0, 9, "Tot.IVA Corr.", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IVAACQ_REVERSE_CHARGE", .IVAACQ_REVERSECHARGE, 0, 9, "Tot.IVA Acq.Rev.Charge", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_ACCONTO", .ACCONTO, 0, 9, "Importo Indeducibile", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IMPOSTATRIM", .IMPOSTATRIM, 0, 9, "Imposta Trimestrale", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IVADALIQ", .IVADALIQ, 0, 9, "IVA da Liquidare", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IVAACREDITO", .IVAACREDITO, 0, 9, "IVA a credito", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IVAADEBITO", .IVAADEBITO, 0, 9, "IVA a debito", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_ARROTIVA", .ARROTIVA, 0, 9, "Arrotondamento IVA", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IVAVERSATA", .IVAVERSATA, 0, 9, "IVA Versata", , , , , , "{0:n2}")
                    TrattaDettagliCampi(TIPO, ListFields_Details, "LI_IVADASOSP", .IVADASOSP, 0, 9, "Diff.IVA x Cassa/DataDoc.", , , , , , "{0:n2}")
                End With
                ' Writing Riga back means the caller's ByRef object holds the updated values, even
                ' if CType produced a copy of a value type.
                CurrentObject = Riga
        End Select
    End Sub

    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As DataSet)
        ' Links the exported rows table to the header for XML export through the date columns
        ' LI_DATALIQ and LT_DATALIQ.
        MyBase.EsportaXML_SetRelation_TabDetail(DS, Table_Details_Righe, "LI_DATALIQ", "LT_DATALIQ")
    End Sub

    ''' <summary>
    ''' Builds, for example, "SELECT * FROM &lt;rows joined to header&gt; WHERE LI_DATALIQ =
    ''' &lt;date&gt; ORDER BY LI_PERCIVA", so rows load sorted by VAT rate.
    ''' </summary>
    Public Sub LoadLiquidazione_Righe(Optional ByVal DataLiq As Date = #1/1/2000#)

        ' #1/1/2000# means "keep the current _DataLiq", so that exact date can never be chosen
        ' through this argument.
        If DataLiq <> #1/1/2000# Then
            Me._DataLiq = DataLiq
        End If

        Dim sSQL As String = ""
        sSQL = sSQL & "SELECT * " & _
                    ComponiFromJoinLiquidazione_Righe(True) & _
                    " " & WhereLiquidazione_Righe() & _
                    " ORDER BY LI_PERCIVA"
        MyBase.ReadTableDetails(sSQL, Liquidazione_Righe, Liquidazione_Riga_Current, Table_Details_Righe)
    End Sub
    ''' <summary>
    ''' A non-empty WhereClause replaces the date filter completely. Both branches return a value,
    ''' one through the function name and one through Return.
    ''' </summary>
    Private Function WhereLiquidazione_Righe() As String
        If WhereClause = "" Then
            WhereLiquidazione_Righe = "WHERE LI_DATALIQ = " & CSQL(_DataLiq, ConvSQL.CS_Data)
        Else
            Return WhereClause
        End If
    End Function
    ''' <summary>
    ''' With IsDetails False the result is just "FROM &lt;rows table&gt;". With True, DBCreaJoin
    ''' joins the header table on the settlement date.
    ''' </summary>
    Public Function ComponiFromJoinLiquidazione_Righe(Optional ByVal IsDetails As Boolean = False) As String
        Dim FromJoin As String = Table_Details_Righe
        If IsDetails Then FromJoin = DBCreaJoin(FromJoin, Table, Table_Details_Righe & ".LI_DATALIQ = " & Table & ".LT_DATALIQ")
        ComponiFromJoinLiquidazione_Righe = "FROM " & FromJoin
    End Function
    ''' <summary>
    ''' Deletes every row matched by the same WHERE used for loading, applying the same date
    ''' sentinel rule, and returns the base class result.
    ''' </summary>
    Private Function DeleteLiquidazione_Righe(Optional ByVal DataLiq As Date = #1/1/2000#) As Integer
        If DataLiq <> #1/1/2000# Then
            Me._DataLiq = DataLiq
        End If
        Dim TableDel As String = Table_Details_Righe
        Dim sWhere As String = WhereLiquidazione_Righe()
        Return MyBase.DeleteRecordsDetails(TableDel, sWhere, "Dettagli non eliminati")
    End Function
    ''' <summary>
    ''' Passes the row collection, the current row and the parent key list to the base writer,
    ''' together with the same WHERE used for load and delete.
    ''' </summary>
    Public Function SaveLiquidazione_Righe(Optional ByVal DataLiq As Date = #1/1/2000#) As Integer
        If DataLiq <> #1/1/2000# Then
            Me._DataLiq = DataLiq
        End If
        Dim TableDel As String = Table_Details_Righe
        Dim sWhere As String = WhereLiquidazione_Righe()

        ' The parent key list holds one entry, LI_DATALIQ = _DataLiq, giving the header date to
        ' the rows being written.
        Dim ListFieldsFather As New Collection
        Dim cbl As Cls_ListFields
        cbl.FieldName = "LI_DATALIQ"
        cbl.FieldObject = _DataLiq
        ListFieldsFather.Add(cbl)

        Return MyBase.WriteRecordsDetails(Liquidazione_Righe, Liquidazione_Riga_Current, ListFieldsFather, TableDel, sWhere)
    End Function

    ''' <summary>
    ''' Resets the validation flags before the table switch. An exception is reported through
    ''' ErroreImprevisto and does not propagate. The result is NoValidate if ValidateOnError is True
    ''' afterwards, otherwise NoErr.
    ''' </summary>
    Protected Overrides Function Salva_EseguiMetodiClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object, ByRef CollDett As Collection) As Integer
        'esegue metodi di Totalizzazione,... della classe dettagli
        ValidateOnError = False
        ValidateError = ""
        Try
            Select Case Tabella
                Case "MC_DMOV"
            End Select
        Catch ex As Exception
            ErroreImprevisto(ErrInt.Generic, "Metodi dettagli tabella " & Tabella & " non eseguiti.")
        End Try
        If ValidateOnError Then Return ErrInt.NoValidate 'se fa ValidateData() ed è in errore esco
        Return ErrInt.NoErr
    End Function


    ''' <summary>
    ''' Stores the last VAT-register date in the configuration table under the same key name. In a
    ''' web project it also copies the date into the session.
    ''' </summary>
    Private Sub SalvaDataUltimoRegIVA()
        Dim SQL As String = "GBL_CONTAB_ULTDATA_REGIVA"
        If ClsB_Base.Global.IsWebProject() Then
            HttpContext.Current.Session("GBL_CONTAB_ULTDATA_REGIVA") = Gea.GBL_CONTAB_ULTDATA_REGIVA
        End If
        Gea.InsertTACONFIG(SQL, Gea.GBL_CONTAB_ULTDATA_REGIVA)
    End Sub


    ''' <summary>
    ''' Example: TOTIVAACQ 300, TOTIVAVEN+IVACORR 1000, IVADASOSP 0, IMPOSTATRIM 10 give debits
    ''' 1000+10 and credits 300. DaVersare is then 300-1000-0-10 = -710, so the treasury VAT account
    ''' gets a 710 credit and the entry balances at 1010.
    ''' </summary>
    Public Function VersaLiquidazione() As Long
        'esegue le registrazioni contabili della liquidazione
        Dim IvaVend As Double = Arrotonda(Conv(Me.TOTIVAVEN, VariantType.Double) + Conv(Me.IVACORR, VariantType.Double), GBL_ARROTONDAMENTO_EURO)
        Dim IvaAcq As Double = Arrotonda(Conv(Me.TOTIVAACQ, VariantType.Double), GBL_ARROTONDAMENTO_EURO)
        Dim DiffIVa As Double = Arrotonda(Conv(Me.IVADASOSP, VariantType.Double), GBL_ARROTONDAMENTO_EURO)

        ' A new number is drawn from the "MC" counter in TA_PRGEST only when the reference is
        ' still zero, so running again reuses both numbers. Both numbers are drawn even if the
        ' payment entry is later skipped.
        If RifMovCont = 0 Then RifMovCont = LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True)
        If RifMovCont2 = 0 Then RifMovCont2 = LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True)

        Dim ObjMovCont As New MovimentoContabilita(RifMovCont, True)
        With ObjMovCont
            .DataComp = Me.PAGAM_DATALIQUIDAZIONE
            .DataReg = Me.PAGAM_DATALIQUIDAZIONE
            .Descri = ""
            .NumDoc.Serie = ""
            .NumDoc.Numero = 0
            .NumDoc.Data = #1/1/2000#
            .NumProt.Serie = ""
            .NumProt.Numero = 0
            .NumProt.Data = #1/1/2000#
            .Causale = GetGBL_CAUSCONT_GIROCONTO()
            ClearCollection(.MovimentiContabilita_Righe)
            Dim ObjRigaContab As MovimentiContabilita_Riga
            ' The same row variable is filled and added several times. SetDefault before each fill
            ' stops the previous line's account or amount from carrying over.
            ObjRigaContab.SetDefault()
            ObjRigaContab.CodPC = GetGBL_CONTOIVAACQ()
            ObjRigaContab.ImpAvere = IvaAcq
            .MovimentiContabilita_Righe.Add(ObjRigaContab)
            ObjRigaContab.SetDefault()
            ObjRigaContab.CodPC = GetGBL_CONTOIVAVEND()
            ObjRigaContab.ImpDare = IvaVend
            .MovimentiContabilita_Righe.Add(ObjRigaContab)
            ' A difference line is added only when the difference is non-zero, whatever its sign.
            If DiffIVa <> 0 Then
                ObjRigaContab.SetDefault()
                ObjRigaContab.CodPC = GetGBL_CONTOIVA_DIFFLIQ()
                ObjRigaContab.ImpDare = DiffIVa
                .MovimentiContabilita_Righe.Add(ObjRigaContab)
            End If
            Dim SpeseBanc As Double = Arrotonda(Conv(Me.IMPOSTATRIM, VariantType.Double), GBL_ARROTONDAMENTO_EURO)
            ' Only a positive amount gets its own debit line, but the amount is always subtracted
            ' in DaVersare below.
            If SpeseBanc > 0 Then
                ObjRigaContab.SetDefault()
                ObjRigaContab.CodPC = GetGBL_CONTOINTERESSIPASSIVI()
                ObjRigaContab.ImpDare = SpeseBanc
                .MovimentiContabilita_Righe.Add(ObjRigaContab)
            End If
            Dim DaVersare As Double = Arrotonda(Conv(IvaAcq - IvaVend - DiffIVa - SpeseBanc, VariantType.Double), GBL_ARROTONDAMENTO_EURO)
            ObjRigaContab.SetDefault()
            ObjRigaContab.CodPC = GetGBL_CONTOIVAERARIO()
            ' The sign picks the side: a negative balance becomes a credit of its absolute value,
            ' and zero or positive becomes a debit, including a 0 debit when the balance is
            ' exactly zero.
            If DaVersare < 0 Then
                ObjRigaContab.ImpAvere = Arrotonda(DaVersare * -1, GBL_ARROTONDAMENTO_EURO)
            Else
                ObjRigaContab.ImpDare = Arrotonda(DaVersare, GBL_ARROTONDAMENTO_EURO)
            End If
            .MovimentiContabilita_Righe.Add(ObjRigaContab)
            .Salva(True, Nothing, Nothing, 0, True)
        End With
        ' The payment entry is made only for a positive paid amount. It moves PAGAM_IVALIQ,
        ' unrounded here, from the cash or bank account to the treasury VAT account, and each line
        ' names the other account as its counterpart.
        If Me.PAGAM_IVALIQ > 0 Then
            ObjMovCont = New MovimentoContabilita(RifMovCont2, True)
            With ObjMovCont
                .DataComp = Me.PAGAM_DATALIQUIDAZIONE
                .DataReg = Me.PAGAM_DATALIQUIDAZIONE
                .Descri = ""
                .NumDoc.Serie = ""
                .NumDoc.Numero = 0
                .NumDoc.Data = #1/1/2000#
                .NumProt.Serie = ""
                .NumProt.Numero = 0
                .NumProt.Data = #1/1/2000#
                .Causale = Gea.GetGBL_CAUSCONT_PAGAMENTO
                ClearCollection(.MovimentiContabilita_Righe)
                Dim ObjRigaContab As MovimentiContabilita_Riga
                Dim WSCONTO As String = GetGBL_CONTOCASSA()
                ' A bank account code is the bank master code with PAGAM_CONTOCORRENTE appended.
                ' The cash account is used when no current account is given.
                If Me.PAGAM_CONTOCORRENTE <> "" Then
                    WSCONTO = GetGBL_MASTROBANCHE() & Me.PAGAM_CONTOCORRENTE
                End If
                ObjRigaContab.SetDefault()
                ObjRigaContab.CodPC = WSCONTO
                ObjRigaContab.Controp = Gea.GetGBL_CONTOIVAERARIO
                ObjRigaContab.ImpAvere = Me.PAGAM_IVALIQ
                .MovimentiContabilita_Righe.Add(ObjRigaContab)
                ObjRigaContab.SetDefault()
                ObjRigaContab.CodPC = Gea.GetGBL_CONTOIVAERARIO
                ObjRigaContab.Controp = WSCONTO
                ObjRigaContab.ImpDare = Me.PAGAM_IVALIQ
                .MovimentiContabilita_Righe.Add(ObjRigaContab)
                .Salva(True, Nothing, Nothing, 0, True)
            End With

        End If

        ' Both references are written to the header row for _DataLiq, including RifMovCont2 when
        ' no payment entry was made. The result is 0 if this UPDATE fails, otherwise the first
        ' movement reference. It does not depend on the outcome of the Salva calls.
        Dim SQL As String = ""
        SQL = SQL & "UPDATE " & Me.Table & " SET LT_PAGAM_RIFMOVCONT = " & CSQL(Me.RifMovCont, ConvSQL.CS_Long) & " "
        SQL = SQL & ", LT_PAGAM_RIFMOVCONT2 = " & CSQL(Me.RifMovCont2, ConvSQL.CS_Long) & " "
        SQL = SQL & " WHERE LT_DATALIQ = " & CSQL(Me._DataLiq, ConvSQL.CS_Data)
        If ExecuteSQL(SQL) <> ErrInt.NoErr Then
            Return 0
        Else
            Return RifMovCont
        End If
    End Function

End Class
