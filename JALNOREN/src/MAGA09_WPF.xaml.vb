' A WPF window for viewing, inserting, saving, deleting and printing one vehicle record keyed by
' its plate. On load it fills the combos, routes the menu-bar commands to local handlers and
' copies the record into the controls through AssociaControlliKey and then AssociaControlli in the
' CLS2GUI direction. Saving runs the same binding list in the GUI2CLS direction and then calls
' Salva. KeyCod and ClsObj are shared by every method: KeyCod is read back from TxtCod before a
' save or delete in insert mode, and ClsObj is rebuilt from it. AggiornaScreen and RevisioneOK
' recompute due dates from the vehicle type's year intervals.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ClsB_Base.Global
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports ClsB_Base
Imports ClsB_Base.GlobalF35
Imports System.Net.Mime.MediaTypeNames
Imports LormeTo
Imports GarroNor
Partial Public Class VehicleForm
    Inherits System.Windows.Window

    ''' <summary>
    ''' Plate of the record. It is set by the constructor and, in insert mode only, overwritten from
    ''' TxtCod by AssociaControlliKey in the GUI2CLS direction.
    ''' </summary>
    Private KeyCod As String
    ''' <summary>
    ''' True when creating a record. It keeps PanelKey editable, enables the overwrite warning on
    ''' save and lets AssociaControlliKey read the plate back from the screen.
    ''' </summary>
    Private IsInsert As Boolean
    ''' <summary>
    ''' Record bound to the controls. Each CLS2GUI binding and each delete replace it with a fresh
    ''' Automobili loaded by KeyCod.
    ''' </summary>
    Private ClsObj As Automobili

    ''' <summary>
    ''' Only stores key and mode; loading waits for the Loaded event, when the named controls exist.
    ''' </summary>
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        MyBase.New()
        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub
    Private Sub MAGA09_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        SetWindow(Me, "Gestione Veicoli")
        GeaForm.VerificaCodiceIdentificazione()
        ' The menu bar starts with a blank Automobili; the loaded record is linked later by
        ' SetClsLink at the end of AssociaControlli.
        UC_MenuBar.SetControl(IsInsert, New Automobili(""), False, Nothing, False)
        ' The bar's save, exit, delete and print commands are routed to the handlers below, so
        ' those methods serve both the window buttons and the bar.
        AddHandler UC_MenuBar.FSave, AddressOf Me.btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf Me.btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf Me.EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf Me.FPrint

        AddHandler Me.UC_DataImm.DateChanged, AddressOf DataImm_DateChanged

        ' Each of the five due-date controls highlights a date falling within the next 30 days.
        UC_DataScadAssicurazione.EvidenziaProssimaScadenza_Giorni = 30
        UC_DataProxRevisione.EvidenziaProssimaScadenza_Giorni = 30
        UC_DataProxBollinoBlu.EvidenziaProssimaScadenza_Giorni = 30
        UC_DataProxTachigrafo.EvidenziaProssimaScadenza_Giorni = 30
        UC_DataProxTagliando.EvidenziaProssimaScadenza_Giorni = 30

        Gea.SetComboBox_Auto_Tipo(ComboTipologia)
        Gea.SetComboBox_Auto_Marche(ComboMarca)
        Gea.SetComboBox_Dipendente(ComboConsegna_Collaboratore)
        Gea.SetComboBox_Auto_TipoIntervento(ComboCODICE_INTERVENTO)

        AlriNo.SetLinkTables(LinkTableCliente, GEA_SetLinkTable.Anag, "", "", True, True)
        CreaBarraMenu()
        ' The key must be bound first, because AssociaControlli loads ClsObj from KeyCod.
        AssociaControlliKey(GlobalIOMode.CLS2GUI)
        AssociaControlli(GlobalIOMode.CLS2GUI)

        'Inserita gestione di inserimento impostazione campi
        ' devono essere ripristinati manualmente queste impostazioni
        '  se modificate o aggiungerne delle nuove
        If IsInsert = False Then
            ' In edit mode the plate cannot be changed, so the key stays the one the record was
            ' loaded with.
            PanelKey.IsEnabled = False
        End If
        ' Without write permission this check hides only btnOk.
        If ClsB_Base.Form.IsFormPermit(Me.Name, , FormPermit_Verify.Write) = False Then
            btnOk.Visibility = System.Windows.Visibility.Hidden
        End If

    End Sub

    ''' <summary>
    ''' Adds a "Funzioni" menu whose single entry runs RevisioneOK.
    ''' </summary>
    Public Sub CreaBarraMenu()
        Dim swfunz As Boolean = True
        Dim Menu1 As MenuItem = Wpf_SetMenuItem("Funzioni")
        Menu1.Items.Add(Wpf_SetMenuItem("Revisione Eseguita", AddressOf RevisioneOK, "SchedaLavoro.png"))
        UC_MenuBar.AddMenu(Menu1)
    End Sub

    Private Sub btnCancel_Click()
        ' A False DialogResult closes the window and tells the caller nothing was saved.
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        ' When the save fails or is declined, the window stays open so the user can correct the
        ' fields.
        If FSave() = False Then Exit Sub
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' Returns True only when the plate is not blank and AssociaControlli completes the save;
    ''' ChiediConferma False skips the Yes/No question.
    ''' </summary>
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim iRetSaveState As Boolean 'Ritorna True o False in base all'esito dell'AssociaControlli Direzione GUI --> CLS
        Dim S As String
        'Controllo Chiave Primaria del Record
        If Conv(TxtCod.Text, VariantType.String, "") = "" Then
            Wpf_MessageBox("Inserire la targa", , Forms.MessageBoxButtons.OK, System.Windows.MessageBoxImage.None, , False)
            Return False
        End If
        Dim Old_IsEnabled As Boolean = Me.IsEnabled
        ' The window is disabled during the save to block repeated commands, then restored to its
        ' earlier state instead of being forced to enabled.
        Me.IsEnabled = False
        ' The key is read before the fields, so KeyCod already holds the typed plate when
        ' AssociaControlli checks for an existing record.
        AssociaControlliKey(GlobalIOMode.GUI2CLS)
        iRetSaveState = AssociaControlli(GlobalIOMode.GUI2CLS, ChiediConferma)
        Me.IsEnabled = Old_IsEnabled
        Return iRetSaveState
    End Function
    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        ' In edit mode GUI2CLS does nothing here, so KeyCod keeps the plate loaded at opening.
        If Direction = GlobalIOMode.CLS2GUI Or IsInsert = True Then
            Dim ClsKey As New Automobili
            ClsKey.SetDefaultListaChiavi()
            BindControl(Direction, KeyCod, TxtCod, , , "MA_TARGA")
        End If
    End Sub

    ''' <summary>
    ''' One list of BindControl calls serves both directions; Direction decides whether each value
    ''' flows from ClsObj into its control or back. Returns False when the user answers No or Salva
    ''' reports an error. Otherwise it refreshes the used-vehicle panel, links ClsObj to the menu
    ''' bar and returns True.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        Dim ret As Integer
        Dim S As String
        Dim TestoErrore As String

        If Direction = GlobalIOMode.CLS2GUI Then
            ' ClsObj is created only here, so GUI2CLS writes into the object loaded when the
            ' window opened; a CLS2GUI call must come first.
            ClsObj = New Automobili(KeyCod)
        End If
        If Direction = GlobalIOMode.GUI2CLS Then
            'Se Insert o Update ricarico oggetto perchè codice e Data modificano la chiave primaria
            Dim ClsKey As Automobili
            ' ClsKey is used only to test whether the typed plate already exists.
            ClsKey = New Automobili(KeyCod)
            ' With ChiediConferma False, as used by printing outside insert mode, no question is
            ' asked.
            If ChiediConferma = True Then
                TestoErrore = Traduci("Si vuole salvare la registrazione ?")
                If IsInsert = True Then
                    ' Example: inserting a plate that already exists turns the question into an
                    ' overwrite warning; answering No returns False before any field is copied.
                    If (ClsKey.Exist = True) Then
                        TestoErrore = ""
                        TestoErrore = (TestoErrore & Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " Targa:") + Conv(KeyCod, VariantType.String, "") + vbCrLf
                        TestoErrore = TestoErrore & Traduci("Si vuole sovrascrivere ?")
                    End If
                End If
                ' The default button is Button2 (No), so pressing Enter does not save; Yes falls
                ' through the empty branch to the binding.
                If Wpf_MessageBox(TestoErrore, Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False) = Forms.DialogResult.Yes Then
                Else
                    Return False
                End If
            End If
        End If
        '-------------------------------------------PASSAGGIO GUI->CLASSE-----------------------------------------
        BindControl(Direction, ClsObj.TipoVeicolo, ComboTipologia, 70, , "MA_TIPO_VEICOLO")
        BindControl(Direction, ClsObj.CodCli, LinkTableCliente, 5, , "MA_CODCLI")

        BindControl(Direction, ClsObj.Usato, ChkUsato, , , "MA_USATO")
        BindControl(Direction, ClsObj.Storico, ChkStorico, , , "MA_STORICO")
        BindControl(Direction, ClsObj.NPassaggiProprieta, TxtPassaggiProprieta, , , "MA_NPASSAGGI_PROPRIETA")

        BindControl(Direction, ClsObj.Marca, ComboMarca, 30, , "MA_MARCA")
        BindControl(Direction, ClsObj.Modello, TxtModello, 30, , "MA_MODELLO")
        BindControl(Direction, ClsObj.Allestimento, TxtAllestimento, 100, , "MA_ALLESTIMENTO")
        BindControl(Direction, ClsObj.Telaio, TxtTelaio, 30, , "MA_TELAIO")
        BindControl(Direction, ClsObj.DATA_IMMATR, UC_DataImm, , , "MA_DATA_IMMATR")
        BindControl(Direction, ClsObj.KM, TxtKM, , , "MA_KM")

        ' S is passed as the last argument to a whole group of controls, so the group shares the
        ' same text.
        S = "Persona, data e note di presa in consegna" & vbCrLf & "Può contenere anche note relative al precedente assegnatario"
        BindControl(Direction, ClsObj.Consegna_Collaboratore, ComboConsegna_Collaboratore, 50, , S)
        BindControl(Direction, ClsObj.Consegna_Data, UC_DataConsegna_Data, , , S)
        BindControl(Direction, ClsObj.Consegna_Note, TxtConsegna_Note, 50, , S)

        BindControl(Direction, ClsObj.DATA_SCAD_Assicurazione, UC_DataScadAssicurazione, , , "MA_DATA_SCAD_GARANZIA")

        S = "Blocco Controlli" & vbCrLf & "Data Ultima e Prossima Revisione o Tagliando" & vbCrLf & "Avviso di scadenza al proprietario" & vbCrLf & "Note ultimo intervento/tagliando"
        BindControl(Direction, ClsObj.DATAUltRevisione, UC_DataUltRevisione, , , S)
        BindControl(Direction, ClsObj.DATAProxRevisione, UC_DataProxRevisione, , , S)
        BindControl(Direction, ClsObj.AvvisatoProxRevisione, ChkAvvisatoProxRevisione, , , S)

        BindControl(Direction, ClsObj.DATAUltBollinoBlu, UC_DataUltBollinoBlu, , , S)
        BindControl(Direction, ClsObj.DATAProxBollinoBlu, UC_DataProxBollinoBlu, , , S)
        BindControl(Direction, ClsObj.AvvisatoProxBollinoBlu, ChkAvvisatoProxBollinoBlu, , , S)

        BindControl(Direction, ClsObj.DATAUltTachigrafo, UC_DataUltTachigrafo, , , S)
        BindControl(Direction, ClsObj.DATAProxTachigrafo, UC_DataProxTachigrafo, , , S)
        BindControl(Direction, ClsObj.AvvisatoProxTachigrafo, ChkAvvisatoProxTachigrafo, , , S)

        BindControl(Direction, ClsObj.DATAUltTagliando, UC_DataUltTagliando, , , S)
        BindControl(Direction, ClsObj.DATAProxTagliando, UC_DataProxTagliando, , , S)
        BindControl(Direction, ClsObj.TipoUltTagliando, TxtDescTagliando, 50, , S)

        BindControl(Direction, ClsObj.DATAUltIntervento, UC_DataUltIntervento, , , S)
        BindControl(Direction, ClsObj.TipoUltIntervento, ComboCODICE_INTERVENTO, 50, , S)
        BindControl(Direction, ClsObj.DescUltIntervento, TxtDescIntervento, 50, , S)

        BindControl(Direction, ClsObj.Note, TxtNote, , , "MA_NOTE")
        BindControl(Direction, ClsObj.Richiami, TxtRichiami, , , "MA_RICHIAMI")
        If Direction = GlobalIOMode.GUI2CLS Then
            ' Salva receives the menu bar's skip-validation flag and the typed plate; a positive
            ' result counts as failure, and ClsObj keeps the screen values.
            ret = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text, VariantType.String, ""))
            If ret > 0 Then
                Return False

            End If
        End If
        ' Runs in both directions so the ownership-transfer panel matches the Usato value just
        ' bound.
        ShowPanelPP()
        UC_MenuBar.SetClsLink(ClsObj)
        Return True
    End Function 'AssociaControlli

    ''' <summary>
    ''' In edit mode the record is saved without asking before printing; in insert mode the user is
    ''' asked.
    ''' </summary>
    Public Function FPrint() As Boolean
        Dim ret As Boolean
        Dim RetErr As String
        Dim P As LormeTo.Automobili

        ' The record is saved before printing, asking only in insert mode, so the printout matches
        ' the screen. If the save fails, nothing is printed and the function returns False.
        If FSave(IsInsert) = True Then
            ClsObj.Print()
            Return True
        Else
        End If
    End Function

    ''' <summary>
    ''' The plate is read from the screen first (only in insert mode), then the record is reloaded
    ''' by that plate and deleted. A positive Elimina result shows the error and keeps the window
    ''' open; success closes it with True.
    ''' </summary>
    Public Sub EliminaRecord()
        Dim n As Integer
        Dim RetErr As String
        Dim ClsKey As Automobili

        AssociaControlliKey(GlobalIOMode.GUI2CLS)
        ClsObj = New Automobili(KeyCod)
        n = ClsObj.Elimina(KeyCod)
        If n > 0 Then
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        End If
        Me.DialogResult = True
    End Sub

    Private Sub DataImm_DateChanged(ByVal Data As Date)
        AggiornaScreen()
    End Sub

    ''' <summary>
    ''' Changing the type, like changing the registration date, recomputes visibility and due dates.
    ''' </summary>
    Private Sub ComboTipologia_SelectionChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboTipologia.SelectionChanged
        AggiornaScreen()
    End Sub

    ''' <summary>
    ''' Hides fields the vehicle type does not use, shows the month of the tax stamp and, from the
    ''' registration date, fills any last-check date that is earlier than it.
    ''' </summary>
    Public Sub AggiornaScreen()
        Dim DataImm As Date
        Dim TipoAuto As String
        Dim RecTipoAuto As TipoVeicolo
        Dim VisibilitàTachi As Visibility
        Dim VisibilitàBollino As Visibility

        DataImm = UC_DataImm.DateValue
        TipoAuto = ""
        Try
            ' With no selection, SelectedItem is Nothing; the exception is swallowed and TipoAuto
            ' stays empty for the lookup.
            TipoAuto = Conv(ComboTipologia.SelectedItem.Value, VariantType.String, "")
        Catch ex As Exception

        End Try
        RecTipoAuto = Gea.GetTipoVeicolo(TipoAuto)

        VisibilitàBollino = Visibility.Visible
        ' A type with zero years before the first bollino blu hides all three of its controls; the
        ' tachigrafo block below follows the same rule.
        If RecTipoAuto.ANNI_PRIMA_BOLLINOBLU = 0 Then VisibilitàBollino = Visibility.Hidden
        UC_DataUltBollinoBlu.Visibility = VisibilitàBollino
        UC_DataProxBollinoBlu.Visibility = VisibilitàBollino
        ChkAvvisatoProxBollinoBlu.Visibility = VisibilitàBollino

        VisibilitàTachi = Visibility.Visible
        If RecTipoAuto.ANNI_PRIMA_TACHIGRAFO = 0 Then VisibilitàTachi = Visibility.Hidden
        UC_DataUltTachigrafo.Visibility = VisibilitàTachi
        UC_DataProxTachigrafo.Visibility = VisibilitàTachi
        ChkAvvisatoProxTachigrafo.Visibility = VisibilitàTachi

        LabelBollo.Foreground = Brushes.Black
        ' Registration years of 2000 or earlier leave the label untouched. Example: registered in
        ' July and not historic gives month 5, shown red when the current month is May; months 1
        ' to 4, or a historic vehicle, give January.
        If DataImm.Year > 2000 Then
            Dim MeseInvio As Integer = 1
            If Not ChkStorico.IsChecked Then
                Select Case DataImm.Month
                    Case 5 To 8
                        MeseInvio = 5
                    Case 9 To 12
                        MeseInvio = 9
                End Select
            End If
            If MeseInvio = Now.Month Then LabelBollo.Foreground = Brushes.Red
            LabelBollo.Text = GetDescrizioneMese(MeseInvio)
        End If

        ' Dates only move forward from registration. Example: registration 2021-03-10 with
        ' ANNI_PRIMA_REVISIONE 4 and an earlier last revision gives last 2021-03-10 and next
        ' 2025-03-10; a later last date is left alone.
        If UC_DataUltRevisione.DateValue < DataImm Then
            UC_DataUltRevisione.DateValue = DataImm
            UC_DataProxRevisione.DateValue = DataImm.AddYears(RecTipoAuto.ANNI_PRIMA_REVISIONE)
        End If

        If UC_DataUltBollinoBlu.DateValue < DataImm Then
            UC_DataUltBollinoBlu.DateValue = DataImm
            UC_DataProxBollinoBlu.DateValue = DataImm.AddYears(RecTipoAuto.ANNI_PRIMA_BOLLINOBLU)
        End If

        If UC_DataUltTachigrafo.DateValue < DataImm Then
            UC_DataUltTachigrafo.DateValue = DataImm
            UC_DataProxTachigrafo.DateValue = DataImm.AddYears(RecTipoAuto.ANNI_PRIMA_TACHIGRAFO)
        End If

        If UC_DataUltTagliando.DateValue < DataImm Then
            UC_DataUltTagliando.DateValue = DataImm
            ' The service interval is a fixed year, not read from the type table.
            UC_DataProxTagliando.DateValue = DataImm.AddYears(1)
        End If

    End Sub

    Private Sub ChkUsato_Checked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkUsato.Checked
        ShowPanelPP()
    End Sub

    Private Sub ChkUsato_Unchecked(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles ChkUsato.Unchecked
        ShowPanelPP()
    End Sub


    Public Sub ShowPanelPP()
        If ChkUsato.IsChecked = True Then
            ' Hidden, unlike Collapsed, keeps the panel's layout space.
            PanelPassaggiProprieta.Visibility = Windows.Visibility.Visible
        Else
            PanelPassaggiProprieta.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Asks for the date the checks were done, defaulting to today; empty input cancels and years
    ''' before 2023 are rejected. Only the screen changes, so the record still has to be saved.
    ''' </summary>
    Public Sub RevisioneOK()
        Dim Msg As String
        Dim S As String
        Dim NewDate As Date
        Dim TipoAuto As String = ""
        Dim RecTipoAuto As TipoVeicolo

        Msg = "Inserire la data in cui sono state eseguite le revisioni" & vbCrLf
        Msg = Msg & "Continuare solo se tutte le revisioni programmate sono state fatte" & vbCrLf
        Msg = Msg & "Le date delle prossime revisioni saranno stabilite in base a quanto previsto nella tabella automezzi" & vbCrLf
        S = Wpf_InputBox(Msg, , Now.Date)
        If S = "" Then Exit Sub
        NewDate = Conv(S, VariantType.Date, "")
        If NewDate.Year < 2023 Then
            Messaggio("Inserire una data valida")
            Exit Sub
        End If
        Try
            TipoAuto = Conv(ComboTipologia.SelectedItem.Value, VariantType.String, "")
        Catch ex As Exception

        End Try
        RecTipoAuto = Gea.GetTipoVeicolo(TipoAuto)

        UC_DataUltRevisione.DateValue = NewDate
        ' The revision always advances by ANNI_ALTRE_REVISIONI; bollino blu and tachigrafo advance
        ' only when their interval is nonzero. Example: 2024-05-02 with 2 years gives 2026-05-02.
        UC_DataProxRevisione.DateValue = NewDate.AddYears(RecTipoAuto.ANNI_ALTRE_REVISIONI)
        If RecTipoAuto.ANNI_ALTRE_BOLLINOBLU Then
            UC_DataUltBollinoBlu.DateValue = NewDate
            UC_DataProxBollinoBlu.DateValue = NewDate.AddYears(RecTipoAuto.ANNI_ALTRE_BOLLINOBLU)
        End If
        If RecTipoAuto.ANNI_ALTRE_TACHIGRAFO Then
            UC_DataUltTachigrafo.DateValue = NewDate
            UC_DataProxTachigrafo.DateValue = NewDate.AddYears(RecTipoAuto.ANNI_ALTRE_TACHIGRAFO)
        End If

    End Sub

End Class
