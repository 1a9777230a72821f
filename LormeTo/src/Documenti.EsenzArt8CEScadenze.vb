' Builds on the Documenti class two routines that work on invoices and their due dates.
' AssegnaEsenzArt8C reads the customer invoices of one day and applies the Art.8/c exemption to
' each one whose customer has enough plafond left. It builds a text report of one line per
' invoice, returns it and may also save it to a log file and open it. ScadenzeFATT01_Estrai_Wpf
' loads a due-date grid and adds a note column to it. For each row the note says the invoice is
' paid, written off, overdue or when its next instalment falls, and row colours follow that note.
Imports System.Data.SqlClient
Imports System.ServiceModel
Imports System.Linq

Imports ClsB_Base
Imports DorroVo
Imports ClsB_BaseUC
Imports ClsB_BaseUC.wpfClassUtility

Partial Public Class Documenti
  Inherits DBClass


#Region " Esenzione Art.8/c "

#Region " AssegnaEsenzArt8C "

  ''' <summary>
  ''' Applica Esenzione Art.8/c e scala il plafond in automatico
  ''' alla data indicata. Ricerca le fatture emesse alla data indicata ed
  ''' applica l'Esenzione Art.8/c
  ''' </summary>
  Public Function AssegnaEsenzArt8C(ByVal DataIn As Date, Optional ByVal ShowMsg As Boolean = True) As String
    ' Collects both success and error lines, and is returned and logged as is, so an empty result
    ' means no selected invoice had a positive plafond.
    Dim ErrMsg As String = ""

    Try

      Dim rs_tf As New DBReader()

      Dim sql_in As String

      sql_in = "Select TF_NUMERO, TF_CLIFAT, TF_IMPONLIRE, TF_IMPONVAL, AN_BLOB FROM FA_TFAT "
      sql_in &= " INNER JOIN AN_ANAG ON FA_TFAT.TF_CLIFAT = AN_ANAG.AN_COD "
      sql_in &= " WHERE TF_ESENZ = " & CSQL("")
      ' Both bounds of BETWEEN are DataIn, so only invoices dated on that single day are read.
      sql_in &= " And TF_DATAFAT_ES BETWEEN " & CSQL(Conv(DataIn, VariantType.Date), ConvSQL.Data)
      sql_in &= " And " & CSQL(Conv(DataIn, VariantType.Date), ConvSQL.Data)

      rs_tf.Open(, , sql_in)

      While rs_tf.Read()

        Dim ID_Fatt As Long
        ID_Fatt = Conv(rs_tf.FieldValue("TF_NUMERO"), VariantType.Long)

        ' This inner Try handles one invoice, so a failure there adds a message and the loop goes
        ' on with the next row.
        Try

          Dim BLOB As String
          Dim PlafondArt8C As Double
          Dim ImpFatt As Double


          BLOB = Conv(rs_tf.FieldValue("AN_BLOB"), VariantType.String)
          PlafondArt8C = Conv(Gea.GetFromBlob(BLOB, "PlafondArt8C"), VariantType.Double)
          ' The local-currency taxable amount is used first, and the currency amount only when the
          ' local one is zero; for example TF_IMPONLIRE 0 and TF_IMPONVAL 500 give ImpFatt 500.
          ImpFatt = Conv(rs_tf.FieldValue("TF_IMPONLIRE"), VariantType.Double)
          If ImpFatt = 0 Then
            ImpFatt = Conv(rs_tf.FieldValue("TF_IMPONVAL"), VariantType.Double)
          End If
          Dim ClienteFat As String
          ClienteFat = Conv(rs_tf.FieldValue("TF_CLIFAT"), VariantType.String)

          ' A missing or zero PlafondArt8C in the customer blob skips the invoice silently, with
          ' no report line.
          If PlafondArt8C > 0 Then

            Dim Anagr As Anag

            Anagr = Gea.GetAnag(ClienteFat)

            Dim Desc As String = "Fattura del " + Conv(DataIn, VariantType.String) + " di " + _
                                Conv(Anagr.DatiAnag.RagSoc, VariantType.String) + " (" + _
                                ClienteFat + ") : "

            ' The remaining plafond must be strictly greater than the invoice amount, so a plafond
            ' of 1000 against an invoice of 1000 goes to the partial-exemption message.
            Dim PlafondAttuale As Double = Anagr.CalcolaPlafond()
            If PlafondAttuale > 0 Then
              If PlafondAttuale > ImpFatt Then

                ' The invoice is reloaded by its internal number, and the global Art.8/c code is
                ' set on it before saving; Salva returning 0 counts as success.
                Dim CliFat As New FatturaClienti(ID_Fatt, True)
                CliFat.Iva.Esenz = Gea.GetGBL_ESENZ_ART8C
                If CliFat.Salva(True) = 0 Then
                  ErrMsg &= Desc & "Applicata Esenzione Art.8/c" & vbCrLf
                Else
                  ErrMsg &= Desc & "ERRORE, NON E' STATO POSSIBILE APPLICARE ESENZIONE Art.8/c" & vbCrLf
                End If

              Else
                ErrMsg &= Desc & "NON E' POSSIBILE APPLICARE INTEGRALMENTE L'ESENZIONE Art.8/c. " & vbCrLf
                ErrMsg &= "     Modificare la fattura applicando esenzione parziale " & vbCrLf
                ErrMsg &= "     e successivamente rimuovere il plafond dalla scheda anagrafica" & vbCrLf
              End If
            Else
              ErrMsg &= Desc & "Il plafond per Art 8/c è stato esaurito. Rimuovere l'importo dalla scheda anagrafica" & vbCrLf
            End If
          End If


        Catch ex As Exception
          ErrMsg = ErrMsg + "Si è verificato un errore nella funzione che tentava di applicare l'Esenzione Art.8/c alla fattura con numero interno " + Conv(ID_Fatt, VariantType.String)
        End Try
      End While

      rs_tf.Close()
      rs_tf = Nothing


    Catch ex As Exception
      ' An error outside the per-invoice block, such as opening the reader, ends the loop, but the
      ' lines gathered so far are kept.
      ErrMsg = ErrMsg + "Si è verificato un errore nella funzione che applica l'Esenzione Art.8/c. Verificare le fatture del " + Conv(DataIn, VariantType.String)
    End Try

    Try

      ' In web projects no file is written or opened, and the caller gets only the returned text.
      If IsWebProject() Then Exit Try

      If ShowMsg Then
        If ErrMsg <> "" Then
          ' There is one log per date, deleted first so that a rerun for the same day replaces it,
          ' and then opened with ExecuteWinCmd.
          Dim wFileName As String = GetPath_Log() & "\AssegnaEsenzArt8C_" & ConvD_AAAAMMGG(DataIn) & ".txt"
          IOKill(wFileName, True)
          Dim tr As New ArrayList
          tr.Add(ErrMsg)
          IOWriteTextFile(wFileName, tr, False)
          If IOExist(wFileName) Then
            ExecuteWinCmd(wFileName)
          End If
        End If
      End If

    Catch ex As Exception

    End Try

    Return ErrMsg
  End Function

#End Region

#End Region

#Region " ScadenzeFATT01_Estrai_Wpf "

  <CLSCompliant(False)>
  Sub ScadenzeFATT01_Estrai_Wpf(ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, ByVal wSoloCampi_Scad() As String, ByVal SELEZ As String, Optional ByVal Window As Object = Nothing)

    ' ProcessNumber snapshots the window counter, read late-bound; if the read fails it stays 0.
    Dim ProcessNumber As Integer = 0

    Try

      If Not Window Is Nothing Then
        ProcessNumber = Window.ProcessNumber
      End If

    Catch ex As Exception
    End Try

    Form.DoEvents()

    LoadGridWpf(UC_ListWiew, SELEZ, wSoloCampi_Scad)

    Try

      ' The note column is added after LoadGridWpf, so it extends the rows already loaded.
      UC_ListWiew.AddColumn("DATAPROXSCAD", 150, "Note", GetType(String), True)

      For Each dr_row As DataRowView In UC_ListWiew.ListView1.Items

        Form.DoEvents()

        Try

          If Not Window Is Nothing Then
            ' A different counter means a newer extraction has started, and Exit Sub stops this
            ' fill before any colour trigger is added.
            If ProcessNumber <> Window.ProcessNumber Then Exit Sub
          End If

        Catch ex As Exception
        End Try

        Try

          Dim SCAD_PAGATE As Boolean = False

          ' The FA_ or FF_ field set is chosen by whether customer or supplier invoices are shown.
          If IsCliente() Then

            SCAD_PAGATE = Conv(dr_row("FA_TOTSCAD_TF_SCAD_PAGATE"), VariantType.Boolean, "")

          Else

            SCAD_PAGATE = Conv(dr_row("FF_TOTSCAD_TF_SCAD_PAGATE"), VariantType.Boolean, "")

          End If

          Dim DA_PAGARE As Double = Conv(dr_row("DAPAGARE"), VariantType.Double, "")


          If SCAD_PAGATE Then

            dr_row("DATAPROXSCAD") = ""

          Else


            ' A residual below 1 is treated as a write-off; for example 0.40 still due gives
            ' "Abbuono".
            If DA_PAGARE < 1 Then

              dr_row("DATAPROXSCAD") = "Abbuono"

            Else

              ' The note defaults to "Scaduta" and is cleared when the row's next due date is
              ' after today.
              dr_row("DATAPROXSCAD") = "Scaduta"

              Dim FieldName As String = ""

              If IsCliente() Then

                FieldName = "FA_TOTSCAD_TF_SCAD_DATAPROXSCAD"

              Else

                FieldName = "FF_TOTSCAD_TF_SCAD_DATAPROXSCAD"

              End If

              If Conv(dr_row(FieldName), VariantType.Date, "") > Now.Date Then
                dr_row("DATAPROXSCAD") = ""
              End If

              Dim SCADENZEFUTUREAPAGARE As Double = 0
              Dim DATAPROXSCAD As Date = #12/31/2100#
              Dim TF_PAGAM As String = Conv(dr_row("TF_PAGAM"), VariantType.String, "")
              Dim TF_NUMERO As Long = Conv(dr_row("TF_NUMERO"), VariantType.Long, "")


              ' For "as agreed" payments the instalments come from the invoice blob; otherwise
              ' they are recomputed from the payment terms on SALDOTOTFAT starting from the
              ' invoice date.
              If IsPagamentoComeConvenuto(UCase(TF_PAGAM)) Then

                ' CopiaDaBlob reads from Me.Blob, so the row blob is swapped in here and the
                ' previous one is restored once the loop ends.
                Dim CurrentBlob As String = Me.Blob
                Me.Blob = Conv(dr_row("TF_BLOB"), VariantType.String, "")

                Dim ooF_Documenti_Scadenza As New Documenti_Scadenza
                ooF_Documenti_Scadenza.SetDefault()

                Me.Documenti_Scadenze = ConvStringToCollection(Conv(Me.CopiaDaBlob("Documenti_Scadenze"), VariantType.String, ""), ooF_Documenti_Scadenza, Chr(59))

                Dim xxF_Documenti_Scadenza As Documenti_Scadenza

                For Each xxF_Documenti_Scadenza In Me.Documenti_Scadenze

                  ' Only instalments due now or later are summed, and the earliest of them becomes
                  ' DATAPROXSCAD.
                  If Conv(xxF_Documenti_Scadenza.ScadRata, VariantType.Date, "") >= Now Then
                    SCADENZEFUTUREAPAGARE += Conv(xxF_Documenti_Scadenza.ImpRata, VariantType.Double, "")
                    If Conv(xxF_Documenti_Scadenza.ScadRata, VariantType.Date, "") < DATAPROXSCAD Then
                      DATAPROXSCAD = Conv(xxF_Documenti_Scadenza.ScadRata, VariantType.Date, "")
                    End If
                  End If

                Next

                Me.Blob = CurrentBlob

              Else

                Dim DATAFAT As Date = Conv(dr_row("TF_DATAFAT_ES"), VariantType.Date, "")
                Dim SALDOTOTFAT As Double = Conv(dr_row("SALDOTOTFAT"), VariantType.Double, "")
                Dim CODPagamentoAlt As String = ""
                Dim NRIFPAGAM As String = ""

                Dim Scadenze As New Collection
                Dim Pagam As Pagamento
                Pagam = GetPagam(TF_PAGAM)

                Scadenze = Pagam.CalcolaScadenze(SALDOTOTFAT, DATAFAT, CODPagamentoAlt, NRIFPAGAM)

                For Each Scad As Scadenze In Scadenze
                  If Not Scad.DataScad < Now Then
                    SCADENZEFUTUREAPAGARE += Conv(Scad.ImpRata, VariantType.Double, "")
                    If Conv(Scad.DataScad, VariantType.Date, "") < DATAPROXSCAD Then
                      DATAPROXSCAD = Conv(Scad.DataScad, VariantType.Date, "")
                    End If
                  End If
                Next

              End If

              ' If the amount owed, less the 1-unit tolerance, is below the future instalments,
              ' the invoice is not overdue. For example, DA_PAGARE 200 with 250 still to fall due
              ' gives 199 < 250, so the note shows the first due date; with 300 owed it stays
              ' "Scaduta" or empty.
              If Conv(DA_PAGARE - 1, VariantType.Double, "") < Conv(SCADENZEFUTUREAPAGARE, VariantType.Double, "") Then
                dr_row("DATAPROXSCAD") = "1'Scad.: " + Conv(DATAPROXSCAD.Date, VariantType.String, "")
              End If
            End If

          End If


        Catch ex As Exception
        End Try

      Next

    Catch ex As Exception
    End Try

    ' Row colours follow the note text; paid rows are coloured separately below through the paid
    ' flag matching "true".
    UC_ListWiew.AddRowDataTrigger("DATAPROXSCAD", "Scaduta", System.Windows.Media.Colors.Red)
    UC_ListWiew.AddRowDataTrigger("DATAPROXSCAD", "Abbuono", System.Windows.Media.Colors.DarkGreen)


    Dim FieldNam As String = ""
    If IsCliente() Then
      FieldNam = "FA_TOTSCAD_TF_SCAD_PAGATE"
    Else
      FieldNam = "FF_TOTSCAD_TF_SCAD_PAGATE"
    End If

    UC_ListWiew.AddRowDataTrigger(FieldNam, "true", System.Windows.Media.Colors.Green)

  End Sub

#End Region

End Class
