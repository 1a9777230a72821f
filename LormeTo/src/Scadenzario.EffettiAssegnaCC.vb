' Assigns a bank account to existing due items listed in a DataTable, up to a total amount. The
' account's commission for the payment mode is read first, then each row is turned into a key,
' loaded as a Scadenzario and saved with the account if it fits the remaining budget.
Imports System.Data.OleDb

Imports ClsB_Base
Imports System.Math
Imports DorroVo
Partial Public Class Scadenzario
    Inherits DBClass

    Public Sub Effetti_AssegnaCC(ByVal DT As DataTable, ByVal ContoAssegnazione As String, ByVal ImpoMax As Double, Optional ByVal iModalita As String = "RB")

        Dim ImpoRes As Double = ImpoMax
        Dim Commissioni As Double = 0

        Dim RS1 As DataRow
        Try

            Dim CC As ContoCorrente = Gea.GetContoCorrente(ContoAssegnazione)

            ' An unknown mode, or a failed account lookup, leaves Commissioni at 0.
            Select Case iModalita

                Case "RB", "TR"
                    Commissioni = CC.Comm_RIBA_Att
                Case "BO"
                    Commissioni = CC.Comm_Bon_Pass
                Case "RI"
                    Commissioni = CC.Comm_RID_Att

            End Select
        Catch ex As Exception

        End Try

        For Each RS1 In DT.Rows
            Dim K As New Scadenzario_Chiave
            K = K.GetKeyDefaultValue
            Dim Scad As Scadenzario
            Try
                ' Defaults to Attive; a missing SC_TIPO column is swallowed and keeps it.
                K.Tipo = GEA_TipoScadenze.Attive
                Try
                    If RS1("SC_TIPO") = "1" Then
                        K.Tipo = GEA_TipoScadenze.Passive
                    End If
                Catch ex As Exception

                End Try

                K.CliFor = Conv(RS1("SC_CLIFOR"), VariantType.String, "")
                K.DataScad = Conv(RS1("SC_DATASCAD"), VariantType.Date, "")
                Try
                    K.TipoDoc = Conv(RS1("SC_TIPODOC"), VariantType.String, "")
                Catch ex As Exception
                    K.TipoDoc = ""
                End Try

                K.NumDoc = Conv(RS1("SC_NUMDOC"), VariantType.Long, "")
                K.DataDoc = Conv(RS1("SC_DATADOC"), VariantType.Date, "")

            Catch ex As Exception

            End Try
            Scad = New Scadenzario(K)
            If Scad.Exist Then
                Try
                    Dim AS1 As Boolean = False
                    ' Selection is greedy in row order, so a skipped item doesn't stop later
                    ' smaller ones: with 1000 and amounts 600, 500, 300, the 600 and the 300 are
                    ' assigned, leaving 100.
                    If Scad.Importo <= ImpoRes Then
                        AS1 = True

                        ' Items that already have an account are never reassigned.
                        If Conv(Scad.ContoCorrente, VariantType.String, "") <> "" Then
                            AS1 = False
                        End If
                    End If


                    If AS1 Then
                        Scad.ContoCorrente = Conv(ContoAssegnazione, VariantType.String, "")
                        ' Any commission already on the item is kept.
                        If Scad.Commissioni = 0 Then
                            Scad.Commissioni = Conv(Commissioni, VariantType.Double, "")
                        End If

                        Scad.Salva()
                        ' The budget drops only after Salva returns, so an item whose save throws
                        ' doesn't use it up.
                        ImpoRes = ImpoRes - Scad.Importo

                    End If
                Catch ex As Exception
                    ' The error is logged and the loop goes on with the next row.
                    Dim wErrore As New Errore
                    wErrore.ManagedInternalError("", "Effetti_AssegnaCC", ErrInt.DbCommandFailed, _
                                                 "Fallita assegnazione effetto al conto corrente")
                End Try

            End If


        Next


    End Sub


End Class
