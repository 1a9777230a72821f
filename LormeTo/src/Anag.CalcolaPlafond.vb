' Works out how much of the customer's PlafondArt8C is left over a date range. It sums the taxable
' amounts of the FA_TFAT invoices billed to this Codice under the exemption code from
' Gea.GetGBL_ESENZ_ART8C(), then subtracts that sum from the plafond. The result is never below
' zero.
Imports ClsB_Base

Partial Public Class Anag
    Inherits DBClass


    Public Function CalcolaPlafond(Optional ByVal DataIn As Date = #12:00:00 AM#, Optional ByVal DataFin As Date = #12:00:00 AM#) As Double
        Dim dblUlt As Double, dblUti As Double
        Dim PlafUlt As Double
        Dim dbl As Double

        PlafUlt = Me.PlafondArt8C
        dblUti = 0

        ' Any error while reading is passed on to the caller, and no remainder is
        ' returned.
        Try
            ' The whole current calendar year is used only when both dates are left at their
            ' default; a single supplied date is kept, and the other stays at the default midnight
            ' value.
            If DataIn = #12:00:00 AM# And DataFin = #12:00:00 AM# Then
                'Anno corrente
                DataIn = Conv("01/01/" & Year(Now), VariantType.Date, "")
                DataFin = Conv("31/12/" & Year(Now), VariantType.Date, "")
            End If

            Dim rsuWrk As New DBReader(Nothing, Nothing, "", False, Nothing, True)
            Dim conSQL As String
            conSQL = "Select TF_IMPONLIRE, TF_IMPONVAL FROM FA_TFAT "
            conSQL = conSQL & " WHERE TF_CLIFAT = " & CSQL(Me.Codice, ConvSQL.Testo, False)
            conSQL = conSQL & " And TF_ESENZ = " & CSQL(Gea.GetGBL_ESENZ_ART8C(), ConvSQL.Testo, False)
            conSQL = conSQL & " And TF_DATAFAT_ES BETWEEN " & CSQL(Conv(DataIn, VariantType.Date, ""), ConvSQL.Data, False) & " And " & CSQL(Conv(DataFin, VariantType.Date, ""), ConvSQL.Data, False)
            rsuWrk.Open("", Nothing, conSQL, False, Nothing)
            Try
                Do While rsuWrk.Read
                    dbl = Conv(rsuWrk.FieldValue("TF_IMPONLIRE"), VariantType.Double, "")
                    ' TF_IMPONVAL is used only when TF_IMPONLIRE converts to zero; for example, 0
                    ' and 500 adds 500 to the total.
                    If dbl = 0 Then dbl = Conv(rsuWrk.FieldValue("TF_IMPONVAL"), VariantType.Double, "")
                    dblUti = dblUti + dbl
                Loop
            Finally
                rsuWrk.Close()
            End Try
            rsuWrk = Nothing

        Catch ex As Exception
            Throw
        End Try

        ' If the invoices exceed the plafond, the remainder is clamped; for example, 10000 − 12000
        ' = −2000, which becomes 0.
        dblUlt = PlafUlt - dblUti
        If dblUlt < 0 Then dblUlt = 0

        CalcolaPlafond = dblUlt
    End Function


End Class
