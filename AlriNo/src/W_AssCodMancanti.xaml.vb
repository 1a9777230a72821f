' The window class checks lookup tables for expected codes and, depending on two class-level
' flags, adds missing codes or rewrites their descriptions in English. Each VerificaImpostazioni_
' check method reads the description stored for one code. When that description is empty it
' appends an Italian line to MessaggioErrore. It then builds the table's entity from the code,
' sets the new description and saves it, gated by InsertCodMancanti for missing codes and by
' TraduciDescTabelle for existing ones. Two helpers translate in bulk: one rewrites a multi-line
' memo string, the other rewrites every payment description. Two small methods bring a tab to the
' front.
Imports ClsB_Base
Imports LormeTo

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Effects
Imports System.Drawing.Color

Partial Public Class SettingsWindow
    Inherits System.Windows.Window

#Region "       VAR"
#End Region

#Region "       VerificaImpostazioni"

#Region "       VerificaImpostazioni_TraduciListe"
    ''' <summary>
    ''' Rebuilds the memo row by row and keeps only column 1 of each row, passed through Traduci to
    ''' English; every other column is dropped. Each translated line is followed by vbCrLf, so three
    ''' rows give three lines and a trailing line break. When NRigheCampoMemo returns 0 the loop
    ''' does not run, and the caller's variable becomes an empty string.
    ''' </summary>
    Sub VerificaImpostazioni_TraduciListe(ByRef wGBL_LISTA As String)
        Dim StrDaSostituire As String = ""
        Dim NRighe As Integer = NRigheCampoMemo(wGBL_LISTA)
        Dim wRiga As Integer = 0
        For wRiga = 1 To NRighe
            Dim Desc As String = Traduci(Conv(CampoMemoRigaColonna(wGBL_LISTA, wRiga, 1), VariantType.String), GlobalLanguage.ENG, True, True)
            StrDaSostituire &= Desc & vbCrLf
        Next wRiga
        ' The ByRef argument is replaced only once, after the loop, so the caller never holds a
        ' half-translated list.
        wGBL_LISTA = StrDaSostituire
    End Sub
#End Region

#Region "       VerificaImpostazioni_TraduciTabellaPagam"
    ''' <summary>
    ''' All descriptions are read into memory first and the reader is closed; only then are the
    ''' UPDATE statements run. Only TA_PAGAM has translation rules. For any other table name the
    ''' message is shown on the first description and the method returns without updating. If that
    ''' table has no rows, the loop never runs and no message appears.
    ''' </summary>
    Sub VerificaImpostazioni_TraduciTabellaPagam(ByVal NomeTabella As String)
        ' If any step throws, the remaining descriptions are not processed, and updates already
        ' executed stay in the table.
        Try
            Dim ListaPagam As New ArrayList
            Dim DBR As New DBReader
            With DBR
                .Open(,, "SELECT TA_DESCRI FROM " & NomeTabella)
                While .Read
                    ListaPagam.Add(.FieldValue("TA_DESCRI").ToString)
                End While
                .Close()
            End With
            DBR = Nothing

            Dim Desc As String = "", DescNew As String = ""
            For Each Desc In ListaPagam
                Select Case NomeTabella

                    Case "TA_PAGAM"
                        DescNew = Desc
                        ' Payment wording is rewritten with fixed token swaps instead of Traduci.
                        ' For example, "RIMESSA DIRETTA 30 GG.F.M" becomes "DIRECT REMITT. 30
                        ' E.O.M". A text matched only through "RI.BA" has just its other known
                        ' tokens replaced.
                        If InStr(Desc, "RIMESSA") > 0 Or InStr(Desc, "RI.BA") > 0 Or InStr(Desc, "BONIFICO") > 0 Then
                            DescNew = DescNew.Replace("RIMESSA DIRETTA", "DIRECT REMITT.")
                            DescNew = DescNew.Replace("BONIFICO", "TRANSFER")
                            DescNew = DescNew.Replace("GG.F.M", "E.O.M")
                            DescNew = DescNew.Replace("GG.DT.FT", "INV.DT")
                        ElseIf InStr(Desc, "DIRECT REMITT.") > 0 Or InStr(Desc, "BONIFICO") > 0 Or InStr(Desc, "E.O.M") > 0 Or InStr(Desc, "INV.DT") > 0 Then
                            DescNew = Desc
                        Else
                            ' Any other payment description goes through the general translator.
                            DescNew = Traduci(Desc, GlobalLanguage.ENG, True, True)
                        End If

                    Case Else
                        Messaggio("Table " & NomeTabella & " : Translation not allowed")
                        Exit Sub

                End Select

                ' The row is found by its old description rather than by code, so every row
                ' sharing that text receives the same new value. A repeated description in the
                ' list finds no rows on its second pass, because the first UPDATE has already
                ' changed it.
                Dim sql As String = "UPDATE " & NomeTabella & " Set TA_DESCRI = " & CSQL(DescNew) & " WHERE TA_DESCRI = " & CSQL(Desc)
                Dim NumRec As Long = 0
                NumRec = ExecuteSQL(sql)

            Next Desc

        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "       VerificaImpostazioni_VerificaConti"
    ''' <summary>
    ''' Each check method in this group follows the same steps. An empty or unreadable description
    ''' counts as "not found", so a row that exists with a blank description is reported and takes
    ''' the insert path. The message is appended whether or not the insert then happens. Both
    ''' branches save the same object built from the code; only the gating flag differs.
    ''' </summary>
    Sub VerificaImpostazioni_VerificaConti(ByVal Cod As String, ByVal DescNew As String)
        Try
            Dim Desc As String = Conv(LeggiTabella("PC_PIANOCONTI", "WHERE PC_COD = " & CSQL(Cod), "PC_DESCR"), VariantType.String, "")
            If Desc = "" Then
                MessaggioErrore &= "Codice piano dei conti " & Conv(Cod, VariantType.String, "") & " non trovato in tabella" & vbCrLf
                If InsertCodMancanti Then
                    ' inserisco il codice mancante in tabella
                    Dim NewConto As New Conti(Cod)
                    ' The same DescNew serves as the description of a newly created account and as
                    ' the translation of an existing one.
                    NewConto.Descr = DescNew
                    NewConto.Salva(True)
                End If
            Else
                If TraduciDescTabelle Then
                    ' traduco la descrizione nella tabella 
                    Dim NewConto As New Conti(Cod)
                    NewConto.Descr = DescNew
                    NewConto.Salva(True)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "       VerificaImpostazioni_TipoOrdine"
    ''' <summary>
    ''' Works like the account check, but on the order type table through TipoOrdine.
    ''' </summary>
    Sub VerificaImpostazioni_TipoOrdine(ByVal Cod As String, ByVal DescNew As String)
        Try
            Dim Desc As String = Conv(LeggiTabella("TA_TIPOORDINE", "WHERE TA_COD = " & CSQL(Cod), "TA_DESCRI"), VariantType.String, "")
            If Desc = "" Then
                MessaggioErrore &= "Codice tipo ordine " & Conv(Cod, VariantType.String, "") & " non trovato in tabella" & vbCrLf
                If InsertCodMancanti Then
                    ' inserisco il codice mancante in tabella
                    Dim x As New LormeTo.TipoOrdine(Cod)
                    x.Descri = DescNew
                    x.Salva(True)
                End If
            Else
                If TraduciDescTabelle Then
                    ' traduco la descrizione nella tabella 
                    Dim x As New LormeTo.TipoOrdine(Cod)
                    x.Descri = DescNew
                    x.Salva(True)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "       VerificaImpostazioni_TipoFatture"
    ''' <summary>
    ''' Works like the account check, but on the invoice type table through TipoFatture.
    ''' </summary>
    Sub VerificaImpostazioni_TipoFatture(ByVal Cod As String, ByVal DescNew As String)
        Try
            Dim Desc As String = Conv(LeggiTabella("TA_TIPOFATTURA", "WHERE TA_COD = " & CSQL(Cod), "TA_DESCRI"), VariantType.String, "")
            If Desc = "" Then
                MessaggioErrore &= "Codice tipo fattura " & Conv(Cod, VariantType.String, "") & " non trovato in tabella" & vbCrLf
                If InsertCodMancanti Then
                    ' inserisco il codice mancante in tabella
                    Dim x As New LormeTo.TipoFatture(Cod)
                    x.Descri = DescNew
                    x.Salva(True)
                End If
            Else
                If TraduciDescTabelle Then
                    ' traduco la descrizione nella tabella 
                    Dim x As New LormeTo.TipoFatture(Cod)
                    x.Descri = DescNew
                    x.Salva(True)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "       VerificaImpostazioni_CausMag"
    ''' <summary>
    ''' A warehouse reason created here gets Carico and Scarico set to True and VENDITA set to
    ''' False. On the translation path only Descri changes, and the other fields are left as they
    ''' are.
    ''' </summary>
    Sub VerificaImpostazioni_CausMag(ByVal Cod As String, ByVal DescNew As String)
        Try
            Dim Desc As String = Conv(LeggiTabella("TA_CAUSALE", "WHERE TA_COD = " & CSQL(Cod), "TA_DESCRI"), VariantType.String, "")
            If Desc = "" Then
                MessaggioErrore &= "Codice causale magazzino " & Conv(Cod, VariantType.String, "") & " non trovato in tabella" & vbCrLf
                If InsertCodMancanti Then
                    ' inserisco il codice mancante in tabella
                    Dim x As New LormeTo.CausaleMagazzino(Cod)
                    x.Descri = DescNew
                    x.Carico = True
                    x.Scarico = True
                    x.VENDITA = False
                    x.Salva(True)
                End If
            Else
                If TraduciDescTabelle Then
                    ' traduco la descrizione nella tabella 
                    Dim x As New LormeTo.CausaleMagazzino(Cod)
                    x.Descri = DescNew
                    x.Salva(True)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "       VerificaImpostazioni_CausCont"
    ''' <summary>
    ''' Works like the account check, but on accounting reasons through CausaleContabilita.
    ''' </summary>
    Sub VerificaImpostazioni_CausCont(ByVal Cod As String, ByVal DescNew As String)
        Try
            Dim Desc As String = Conv(LeggiTabella("TA_CAUSCONT", "WHERE TA_COD = " & CSQL(Cod), "TA_DESCRI"), VariantType.String, "")
            If Desc = "" Then
                MessaggioErrore &= "Codice causale contabile " & Conv(Cod, VariantType.String, "") & " non trovato in tabella" & vbCrLf
                If InsertCodMancanti Then
                    ' inserisco il codice mancante in tabella
                    Dim x As New LormeTo.CausaleContabilita(Cod)
                    x.Descri = DescNew
                    x.Salva(True)
                End If
            Else
                If TraduciDescTabelle Then
                    ' traduco la descrizione nella tabella 
                    Dim x As New LormeTo.CausaleContabilita(Cod)
                    x.Descri = DescNew
                    x.Salva(True)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "       VerificaImpostazioni_Pagamenti"
    ''' <summary>
    ''' Checks a single payment code in TA_PAGAM, the same table the bulk translator rewrites. This
    ''' entity takes its text through Descrizione rather than Descri.
    ''' </summary>
    Sub VerificaImpostazioni_Pagamenti(ByVal Cod As String, ByVal DescNew As String)
        Try
            Dim Desc As String = Conv(LeggiTabella("TA_PAGAM", "WHERE TA_COD = " & CSQL(Cod), "TA_DESCRI"), VariantType.String, "")
            If Desc = "" Then
                MessaggioErrore &= "Codice Pagamento " & Conv(Cod, VariantType.String, "") & " non trovato in tabella" & vbCrLf
                If InsertCodMancanti Then
                    ' inserisco il codice mancante in tabella
                    Dim x As New LormeTo.Pagamento(Cod)
                    x.Descrizione = DescNew
                    x.Salva(True)
                End If
            Else
                If TraduciDescTabelle Then
                    ' traduco la descrizione nella tabella 
                    Dim x As New LormeTo.Pagamento(Cod)
                    x.Descrizione = DescNew
                    x.Salva(True)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "       VerificaImpostazioni_Assenze"
    ''' <summary>
    ''' Works like the account check, but on the absence table through Assenze.
    ''' </summary>
    Sub VerificaImpostazioni_Assenze(ByVal Cod As String, ByVal DescNew As String)
        Try
            Dim Desc As String = Conv(LeggiTabella("TA_ASSENZE", "WHERE TA_COD = " & CSQL(Cod), "TA_DESCRI"), VariantType.String, "")
            If Desc = "" Then
                MessaggioErrore &= "Codice assenza " & Conv(Cod, VariantType.String, "") & " non trovato in tabella" & vbCrLf
                If InsertCodMancanti Then
                    ' inserisco il codice mancante in tabella
                    Dim x As New LormeTo.Assenze(Cod)
                    x.Descri = DescNew
                    x.Salva(True)
                End If
            Else
                If TraduciDescTabelle Then
                    ' traduco la descrizione nella tabella 
                    Dim x As New LormeTo.Assenze(Cod)
                    x.Descri = DescNew
                    x.Salva(True)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "       VerificaImpostazioni_Esenz"
    ''' <summary>
    ''' Natura is written only when the exemption code is inserted. On the translation path
    ''' FPA_Natura keeps its stored value, and only the description is replaced.
    ''' </summary>
    Sub VerificaImpostazioni_Esenz(ByVal Cod As String, ByVal DescNew As String, ByVal Natura As String)
        Try
            Dim Desc As String = Conv(LeggiTabella("TA_ESENZ", "WHERE TA_COD = " & CSQL(Cod), "TA_DESCRI"), VariantType.String, "")
            If Desc = "" Then
                MessaggioErrore &= "Codice esenzione " & Conv(Cod, VariantType.String, "") & " non trovato in tabella" & vbCrLf
                If InsertCodMancanti Then
                    ' inserisco il codice mancante in tabella
                    Dim x As New LormeTo.Esenzione(Cod)
                    x.Descrizione = DescNew
                    x.FPA_Natura = Natura
                    x.Salva(True)
                End If
            Else
                If TraduciDescTabelle Then
                    ' traduco la descrizione nella tabella 
                    Dim x As New LormeTo.Esenzione(Cod)
                    x.Descrizione = DescNew
                    x.Salva(True)
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

#End Region

#Region "       Tabs"

#Region "       ImpostaTabEtichette"
    ''' <summary>
    ''' Setting IsSelected on a TabItem makes it the active tab of its TabControl.
    ''' </summary>
    Sub ImpostaTabEtichette()
        TabEtichette.IsSelected = True
    End Sub
#End Region

#Region "       ImpostaTabListe"
    ''' <summary>
    ''' Brings the lists tab to the front in the same way.
    ''' </summary>
    Sub ImpostaTabListe()
        TabListe.IsSelected = True
    End Sub
#End Region

#End Region


End Class
