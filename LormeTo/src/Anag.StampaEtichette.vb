' Prints address labels for a list of records, using either a fixed layout or a custom one, and
' writes a calendar reminder file for a single record. StampaEtichette picks the layout, sets up
' one shared PrinterOffice on the calling instance, then loads each listed record and has it draw
' its labels onto that printer. The job runs once, after all records are drawn. The per-record
' label methods expect that printer to be prepared first.
Imports ClsB_Base 
Imports ClsB_Base.Global
Imports ClsB_Base.Printer

Partial Public Class Anag
  Inherits DBClass

    Public Sub StampaEtichette(iTipoStampa As String, ListaAnag As Collection, Optional PDF As Boolean = False, Optional PDF_FileName As String = "", Optional PDF_ViewFile As Boolean = True)
        Dim i As String
        Dim nProgressivo As Integer
        Dim Anag As Anag

        ' An empty selection only shows a hint and prints nothing.
        If ListaAnag.Count = 0 Then Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )") : Exit Sub

        ' In a web project the layout is forced to 'S' without asking. On the desktop an empty
        ' answer cancels, and any value other than S or X asks again.
        Do Until iTipoStampa = "S" OrElse iTipoStampa = "X"

            If IsWebProject() Or IsWebProject() Then
                iTipoStampa = "S"
            Else
                Dim Msg As String
                Msg = Traduci("Quale modello di etichetta Anagrafiche si vuole utilizzare ?") & vbCrLf
                Msg = Msg & "  'S' = " & Traduci("Standard") & vbCrLf
                Msg = Msg & "  'X' = " & Traduci("Personalizzata") & vbCrLf
                iTipoStampa = UCase(Conv(Wpf_InputBox(Msg, Traduci("Stampa Etichette"), "S"), VariantType.String))
                If iTipoStampa = "" Then Exit Sub
            End If

        Loop

        ' This value is never changed below, so it only supplies the default count of 1.
        nProgressivo = 1

        Me.PrinterOffice = Me.Stampa_DbClassSetPrinter(TypePrint.Etichette, PDF, PDF_FileName, PDF_ViewFile)
        Me.PrinterOffice.PDoc.DocumentName = "Stampa Etichette"

        For Each i In ListaAnag

            ' Each entry carries the record code in column 1 and the label count in column 2 of
            ' its first row, split on ';'. A count that converts to 0 falls back to one label.
            Dim sCodAnag As String = Conv(CampoMemoRigaColonna(i, 1, 1, ";"), VariantType.String)
            Dim nNumEtic As Integer = Conv(CampoMemoRigaColonna(i, 1, 2, ";"), VariantType.Integer)
            If nNumEtic = 0 Then nNumEtic = nProgressivo

            Anag = Gea.GetAnag(sCodAnag)
            Select Case iTipoStampa
                Case "S"
                    Anag.StampaEtichettaStandard(Me.PrinterOffice, nNumEtic)
                Case "X"
                    Anag.StampaEtichettaPersonalizzata(Me.PrinterOffice, nNumEtic)
            End Select
        Next

        Select Case iTipoStampa
            Case "X"
                ' The custom layout turns off multiple printing before the job runs.
                Me.PrinterOffice_StampaMultipla = False
        End Select

        ' Label mode is on only for this run and is switched off afterwards, so later prints from
        ' this instance are not treated as labels.
        Me.PrinterOffice.SetIsLabel(True)
        Me.Stampa_DbClassEseguiStampa(Me.PrinterOffice, False)

        Dim Log As New Log("Stampa Etichette Clienti", ClsB_Base.Log.LogType.Generale)
        Me.PrinterOffice.SetIsLabel(False)

    End Sub

    ''' <summary>
    ''' The shared printer is bound first, then PrintLabel runs NETIC times. A count below 1 prints
    ''' nothing.
    ''' </summary>
    Private Sub StampaEtichettaPersonalizzata(PrinterOffice As Object, Optional NETIC As Integer = 1)
        Dim i As Integer
        SetPrinterOffice(PrinterOffice)
        For i = 1 To NETIC
            Me.PrintLabel()
        Next
    End Sub

    Private Sub StampaEtichettaStandard(PrinterOffice As Object, Optional NETIC As Integer = 1)
        Dim i As Integer
        Dim sTxt As String

        '-------------------------------
        ' STANDARD
        '-------------------------------
       
        For i = 1 To NETIC
            ' The name line is bold 12pt. The province is appended in parentheses only when set,
            ' and the country line is skipped when empty. AddAfterPage closes each label.
            sTxt = Conv(Me.DatiAnag.RagSoc, VariantType.String) + " " + Conv(Me.DatiAnag.RagSoc2, VariantType.String)
            PrinterOffice.AddText(sTxt, 0.1, 0.5, , , "Arial", 12, True)
            sTxt = Conv(Me.DatiAnag.Indi, VariantType.String) + " " + Conv(Me.DatiAnag.Indi2, VariantType.String)
            PrinterOffice.AddText(sTxt, 0.1, 1.1, , , "Arial")
            sTxt = Conv(Me.DatiAnag.Zip, VariantType.String) + " " + Conv(Me.DatiAnag.Com, VariantType.String)
            If Conv(Me.DatiAnag.Prov, VariantType.String) <> "" Then sTxt = sTxt + " (" + Conv(Me.DatiAnag.Prov, VariantType.String) + ")"
            PrinterOffice.AddText(sTxt, 0.1, 1.5, , , "Arial")
            If Conv(Me.DatiAnag.Naz, VariantType.String) <> "" Then
                sTxt = Conv(Me.DatiAnag.Naz, VariantType.String)
                PrinterOffice.AddText(sTxt, 0.1, 1.9, , , "Arial")
            End If
            PrinterOffice.AddAfterPage()
        Next
       
    End Sub


    ''' <summary>
    ''' Writes one ICS event dated ContattareIl, with a "Contattare" description plus the name and
    ''' an address-and-city location, using the company email.
    ''' </summary>
    Public Sub InserisciSuCalendario()
        Dim Descr As String = Traduci("Contattare") + " " + Conv(Me.DatiAnag.RagSoc, VariantType.String)
        Dim Luogo As String = Conv(Me.DatiAnag.Indi, VariantType.String) + " " + Conv(Me.DatiAnag.Indi2, VariantType.String) + " - " + Conv(Me.DatiAnag.Com, VariantType.String)
        Dim Email As String = GetCOMPANY_EMAIL()
        Dim DataEvento As Date = Me.ContattareIl

        Dim Eventi(0) As Calendar_WriteEvent
        Eventi(0).SetDefault(DataEvento, 0, 0, Descr, Note, Luogo)
        Calendar_WriteFileICS(Eventi, Email)

    End Sub

End Class
