Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.Enumerators

Imports LormeTo
Imports LormeTo.Gea
Imports GarroNor.ALRINO
Imports ClsB_BaseUC


Partial Public Class AbsenceWindow2
    Inherits System.Windows.Window

#Region " Codice generato da Progettazione Windows Form "

    ''' <summary>
    ''' Runs once when the window loads: it sets up the window and menu bar, fills the lookup
    ''' controls, and sets default values before focus goes to the employee selector.
    ''' </summary>
    Private Sub PRES12_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "", True, True)
        UC_MenuBarPopup.SetControl(False, True, False)
        ' The menu bar's save and exit actions go to the OK and Cancel handlers, so saving runs
        ' Esegui and exiting closes with DialogResult False.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click


        SetLinkTables(LinkTableDipe, GEA_SetLinkTable.Pres_Dipe, "", "", True, True, False)
        SetComboBox_Ruolo(ComboRuolo)
        SetComboBox_DALRIVIK(ComboDALRIVIK)

        SetComboBox_Pres_Assenze(ComboAssenza)

        ' Both dates start at the current moment, so the period covers a single day unless the
        ' user changes it.
        DateTimeDal.DateValue = Now
        DateTimeAl.DateValue = Now
        TxtMinutiAssenza.Text = "0"

        ' The progress bar stays hidden here and is later passed to
        ' OperazioniMultipleSuCartellini.
        ProgressBar1.Visibility = Visibility.Hidden

        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.DBfile, New Dipendente("", False))

        LinkTableDipe.Focus()

    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()

        ' The dialog closes with True only when Esegui returns True; a missing absence code or a
        ' "No" answer keeps it open.
        If Esegui() Then
            Me.DialogResult = True
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Starts from "WHERE 0 = 0" so every filter can be appended with " AND ..." whether or not any
    ''' earlier filter was set; with only code A1 entered the result is "WHERE 0 = 0 AND
    ''' CA_ANAG.AN_COD = " followed by CSQL's rendering of A1.
    ''' </summary>
    Public Function ComponiSELEZ() As String
        Dim SEL As String

        SEL = "WHERE 0 = 0"

        Dim s As String

        s = LinkTableDipe.TxtCod.Text
        If s <> "" Then
            SEL = SEL & " AND CA_ANAG.AN_COD = " & CSQL(s, ConvSQL.Stringa, False)
        End If

        s = GetComboBox_Value(ComboRuolo, True)
        If s <> "" Then
            SEL = SEL & " AND CA_ANAG.AN_RUOLO = " & CSQL(s, ConvSQL.Stringa, False)
        End If

        s = GetComboBox_Value(ComboDALRIVIK, True)
        If s <> "" Then
            SEL = SEL & " AND CA_ANAG.AN_DALRIVIK = " & CSQL(s, ConvSQL.Stringa, False)
        End If

        s = CStr(Conv(SuperTextComandoSQL.TextBase, VariantType.String, ""))
        If s <> "" Then
            ' The free SQL text is appended as typed, wrapped in parentheses so an OR inside it
            ' stays grouped and cannot widen the other AND filters.
            SEL = SEL & " AND (" & s & ")"
        End If

        Return SEL

    End Function

    Public Function Esegui() As Boolean
        Dim Testo As String

        Dim SQL As String
        Dim Causale As String

        Dim MinutiAssenza As Integer


        Causale = GetComboBox_Value(ComboAssenza, True)
        If Conv(Causale, VariantType.String, "") = "" Then
            Messaggio("Indicare il Codice Assenza", "", True, False, False)
            ' Exit Function returns the default False, so the dialog stays open.
            Exit Function
        End If

        Testo = ""
        ' An empty employee code means ComponiSELEZ adds no AN_COD filter, so the message warns
        ' that every selected employee is affected.
        If Conv(LinkTableDipe.TxtCod.Text, VariantType.String, "") <> "" Then
            Testo = Testo & Traduci("Verrà registrata l'assenza del collaboratore selezionato nel periodo", GlobalLanguage.Corrente, True, True, False)
        Else
            Testo = Testo & Traduci("Verrà registrata l'assenza del di TUTTI i collaboratore in servizio nel periodo", GlobalLanguage.Corrente, True, True, False)
        End If

        Testo = Testo & " " & ConvDS(DateTimeDal.DateValue) & " - " & ConvDS(DateTimeAl.DateValue) & vbCrLf
        Testo = Testo & Traduci("Si vuole procedere ?", GlobalLanguage.Corrente, True, True, False) & vbCrLf


        ' The default button is Button2, No, so pressing Enter does not start the operation.
        If GlobalF35.Wpf_MessageBox(Testo, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) = Forms.DialogResult.Yes Then

            SQL = ComponiSELEZ()

            Me.Cursor = System.Windows.Input.Cursors.Wait

            MinutiAssenza = CInt(Conv(TxtMinutiAssenza.Text, VariantType.Integer, ""))

            ' Sends the built WHERE clause, the period, the absence code and the minutes, with the
            ' progress bar for feedback.
            Call Cartellini.OperazioniMultipleSuCartellini(SQL, DateTimeDal.DateValue, "IA", ProgressBar1, DateTimeAl.DateValue, CStr(Conv(Causale, VariantType.String, "")), MinutiAssenza)

            Me.Cursor = Nothing

            Return True

        End If


    End Function

    '***************************************
    Private Sub PRES12_WPF_MouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' DragMove lets the user move the window by dragging anywhere on it.
        Me.DragMove()
    End Sub

End Class
