' Deletes a customer order and builds a plain-text summary of it. Elimina first checks a premium
' gate, then runs its work between Elimina_Start and Elimina_Stop: it stores the order number in
' W_Numero, optionally deletes the detail rows, folds any error code into DBCLASS_ULTERR, and,
' when GED is enabled, removes the archived documents. Report_DatiOrdine reads the loaded header
' fields and OrdiniCliente_Righe to list the order and compute its total.
Imports ClsB_Base
Imports DorroVo
Imports System.Windows.Forms

Imports System.ServiceModel

Partial Public Class OrdineClienti
    Inherits Documenti

    Public Function Elimina(ByVal NumInp As Long, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing) As Integer
        ' Clear the validation state so a failure from an earlier call does not carry into this
        ' one.
        ValidateOnError = False
        ValidateError = ""
        If GeaPRM.IsPremiumVersion(False, False, "OrdineClienti_Elimina") = False Then
            ErroreValidazione("Funzioni Premium non Attive" & vbCrLf & vbCrLf & _
                              "Attiva Premium Pack (funzioni + servizio di assistenza) a partire da 75 Euro/Anno", "")
            ExecuteWinCmd(VENDOR_SITE_SERVICES & "#ASSANN", "", False, True)
            ' Returns 213 before Elimina_Start, so no data is touched when the gate fails.
            Return 213
        End If

        Me.Elimina_Start(LabelValidate)
        ' W_Numero must be set here, because the row deletion and the Numero property both read
        ' it.
        W_Numero = NumInp

        If DeleteDetails = True Then
            ' SommaErrore merges the row-deletion result with any earlier error, so Elimina_Stop
            ' receives both.
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, DeleteOrdiniCliente_Righe(W_Numero))
        End If

        If Gea.GetGBL_GED() = True Then
            Dim myGED_Documenti As New GED_Documenti(GetGEDKey(""), Me)
            myGED_Documenti.Elimina(GetGEDKey(""), False)

            ' A second GED entry is removed, keyed by the customer/supplier file name instead of
            ' an empty name.
            myGED_Documenti = New GED_Documenti(GetGEDKey(IOFileProperty_Name(NomeFileCliFor)), Me)
            myGED_Documenti.Elimina(GetGEDKey(IOFileProperty_Name(NomeFileCliFor)), False)
        End If

        Return Me.Elimina_Stop(DBCLASS_ULTERR)
    End Function

    Public ReadOnly Property Numero() As Long
        Get
            Return W_Numero
        End Get
    End Property

    Function Report_DatiOrdine() As String
        ' Every line in the report ends with the terminator that TrovaCRLF returns.
        Dim TestoCRLF As String = TrovaCRLF(WEB_CRLF.Brs)
        Dim lStr As String = ""
        lStr = lStr + "Numero ......... : " + Conv(Num_Es.Numero, VariantType.String, "") + " " + Conv(Num_Es.Serie, VariantType.String, "") + TestoCRLF
        lStr = lStr + "Data ........... : " + Conv(Num_Es.Data, VariantType.String, "") + TestoCRLF
        lStr = lStr + "Cliente ........ : " + Conv(DatiAnagSped.RagSoc, VariantType.String, "") + " - Codice " + Conv(CliForFat, VariantType.String, "") + TestoCRLF
        lStr = lStr + "Rif.Cliente .... : " + Conv(VsRif, VariantType.String, "") + TestoCRLF
        lStr = lStr + "Pagamento ...... : " + Conv(DBFunct.ReadRecordDescription("TA_PAGAM", "TA_DESCRI", "TA_COD", Pagam, Nothing, Nothing), VariantType.String, "") + " - Codice " + Conv(Pagam, VariantType.String, "") + TestoCRLF
        lStr &= TestoCRLF
        lStr &= "Elenco Articoli  :" & TestoCRLF

        Dim lsTotOrdine As Double = 0
        For Each lrOrdiniCliente_Riga As OrdiniCliente_Riga In Me.OrdiniCliente_Righe
            ' The unit price is CalcolaImporto with quantity 1, and the total adds unit times Qta,
            ' so 2.5 × 4 adds 10.
            Dim lsUnitario As Double = Gea.CalcolaImporto(lrOrdiniCliente_Riga.Prodotto.Pre, 1, 0)
            lsTotOrdine += (lsUnitario * lrOrdiniCliente_Riga.Prodotto.Qta.Qta)
            lStr = lStr + "-" + Conv(lrOrdiniCliente_Riga.Prodotto.Qta.UnMis, VariantType.String, "")
            lStr = lStr + " " + Conv(lrOrdiniCliente_Riga.Prodotto.Qta.Qta, VariantType.String, "")
            lStr = lStr + " " + Conv(lrOrdiniCliente_Riga.Prodotto.DescrArt, VariantType.String, "")
            lStr = lStr + "(" + Conv(lrOrdiniCliente_Riga.Prodotto.Art, VariantType.String, "")
            ' Art and Var are joined with no separator inside the parentheses.
            lStr = lStr + Conv(lrOrdiniCliente_Riga.Prodotto.Var, VariantType.String, "") + ")"
            lStr = lStr + " - Importo unitario " + Conv(lsUnitario, VariantType.String, "")
            lStr = lStr + " " + Conv(Me.Valuta, VariantType.String, "") + TestoCRLF
        Next

        lStr = lStr + "Totale Ordine .. : " + Conv(lsTotOrdine, VariantType.String, "") + " " + Conv(Me.Valuta, VariantType.String, "") + TestoCRLF
        Return lStr
    End Function


End Class
