Imports System.Windows
Imports System.Windows.Controls
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports LormeTo.Gea
Imports GarroNor

''' <summary>
''' Logica di interazione per COMU11_WPF.xaml
''' </summary>
Partial Public Class CommunicationsWindow
  ''' <summary>
  ''' Column list passed to both grid loads in FGo, so each grid row carries the channel, date,
  ''' recipient address and subject that GetPKLotto reads back from the selected row, plus the
  ''' customer/supplier code and the joined company name.
  ''' </summary>
  Dim SoloCampi() As String = {"LG_CANALE", "LG_DATACOM", "LG_INDIRIZZODEST", "LG_OGGETTO", "LG_CLIFOR", "AN_ANAG.AN_RAGSOC"}
  ''' <summary>
  ''' Reset to its default key at the start of each FGo, before it is used to build the
  ''' Comunicazioni object that loads the grid.
  ''' </summary>
  Dim LottoKey As Comunicazioni_Chiave

  ''' <summary>
  ''' Controls are hidden here and shown again at the end of the Loaded handler, so the window's
  ''' setup is not seen on screen.
  ''' </summary>
  Public Sub New()
    InitializeComponent()

    UC_MenuBar.Loading_HideControls()    'nasconde tutti i controlli cosi da non notare la creazione della form

    PanelSel.Visibility = Windows.Visibility.Hidden   'forza la non visibilità, se erano sullo schermo (window.show) durante l'execute della New, facevano vedere il menu di sx per un attimo
  End Sub

  ''' <summary>
  ''' The menu bar handlers, link tables, channel combo and date range must be set before the first
  ''' FGo, because ComponiSELEZ reads all of these controls. For a load in March, the default range
  ''' runs from March 1 to the last day of March.
  ''' </summary>
  Private Sub COMU11_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

    GlobalF35.SetWindow(Me, "Comunicazioni")
    GeaForm.VerificaCodiceIdentificazione()

    UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Manager)       'qui non c'è Ripulisci

    AddHandler UC_MenuBar.FGo, AddressOf FGo
    AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
    AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord

    AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

    ALRINO.SetLinkTables(Me.LinkTableCliFor, GEA_SetLinkTable.Anag, , , True, True)
    ALRINO.SetLinkTables(Me.LinkTableArt, GEA_SetLinkTable.Magaz)

    Gea.SetComboBox_CanaleTX(Me.ComboBoxCanale)

    Me.DateTimeDaData.DateValue = New Date(Year(Now), Month(Now), 1)
    Me.DateTimeAData.DateValue = Conv(UltimoDelMese(Month(Now), Year(Now)), VariantType.Date)

    Me.SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, , , New Comunicazioni(New Comunicazioni_Chiave))

    CreaBarraMenu()

    If GetGBL_MSG_TOOLTIP_SHOW() Then
      Me.PanelSel.ToolTip = Traduci("Inserire il valore di filtro sulla selezione")
      Me.SuperTextComandoSQL.ToolTip = Traduci("Permette di eseguire una selezione personalizzata inserendo direttamente il comando SQL") & vbCrLf & Traduci("Se a destra è visibile il pulsante di generazione, è possibile comporre il comando in modo più semplice")
    End If

    Me.PanelSel.Visibility = Windows.Visibility.Visible   'riporta la visibilità che precedentemente era stata forzata a non visibile

    ' When automatic loading is off, the grid is only put into a waiting state, and the query runs
    ' when FGo is triggered from the menu bar.
    If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO = True Then FGo(False) Else UC_ListWiew.SetGrigliaInAttesa() 'autorizzazione sui singoli elenchi

  End Sub

  Public Sub CreaBarraMenu()
    Dim Permesso As Boolean = True

    Dim miPredefinito As MenuItem = GlobalF35.Wpf_SetMenuItem("Gestione", Nothing, , , , Nothing)
    miPredefinito.Items.Add( _
         (GlobalF35.Wpf_SetMenuItem("Invio EMail", AddressOf InvioEMail, "mail.png")))

    UC_MenuBar.AddMenu(miPredefinito)

  End Sub

  ''' <summary>
  ''' If the e-mail dialog closes with a true result, only the grid's dataset is reloaded and the
  ''' collection manager is left untouched.
  ''' </summary>
  Public Sub InvioEMail()
    Dim frm As New COMU11EM_WPF
    frm.Owner = Me
    frm.ShowDialog()

    If frm.DialogResult Then FGo(False, True)
  End Sub

  ''' <summary>
  ''' Each key field first takes the current filter value and then the row's value. If reading the
  ''' row throws, the filter value stays, or today's date for DataCom. Each exception is swallowed
  ''' on its own, so one failing field does not stop the others.
  ''' </summary>
  Public Function GetPKLotto(ByVal DRV As System.Data.DataRowView) As Comunicazioni_Chiave
    Dim Lotto As New Comunicazioni_Chiave

    Try
      Lotto.Canale = Conv(ComboBoxCanale.Text, VariantType.String)
      Lotto.Canale = Conv(DRV("LG_CANALE"), VariantType.String)
    Catch ex As Exception
    End Try
    Try
      Lotto.IndirizzoDest = Conv(TxtIndirizzoDest.Text, VariantType.String)
      Lotto.IndirizzoDest = Conv(DRV("LG_INDIRIZZODEST"), VariantType.String)
    Catch ex As Exception
    End Try
    Try
      Lotto.Oggetto = Conv(TxtOggettoRic.Text, VariantType.String)
      Lotto.Oggetto = Conv(DRV("LG_OGGETTO"), VariantType.String)
    Catch ex As Exception
    End Try
    Try
      Lotto.DataCom = Now.Date
      Lotto.DataCom = Conv(DRV("LG_DATACOM"), VariantType.Date)
    Catch ex As Exception
    End Try

    Return Lotto

  End Function

  ''' <summary>
  ''' New records start from the default key. GestioneRecord then fills it from the filter controls
  ''' and today's date.
  ''' </summary>
  Sub FNewRecord()
    Dim Lotto As New Comunicazioni_Chiave
    Lotto = Lotto.GetKeyDefaultValue

    GestioneRecord(Lotto, True)
  End Sub

  Sub FOpenRecord()
    ' With no selected row the index is -1, so the user gets a message instead of the edit window.
    If Me.UC_ListWiew.ListView1.SelectedIndex >= 0 Then
      Dim DRV As DataRowView = CType(UC_ListWiew.ListView1.SelectedItem, DataRowView)
      LV_Selection_Click(DRV)
    Else
      Messaggio("Selezionare la riga da gestire")
    End If
  End Sub


  Sub LV_Selection_Click(ByVal DRV As System.Data.DataRowView)
    Dim Lotto As New Comunicazioni_Chiave

    Lotto = GetPKLotto(DRV)
    GestioneRecord(Lotto, False)
  End Sub

  ''' <summary>
  ''' For an insert, the key comes from the current filters; for an edit, it is the key built from
  ''' the row. In both cases the grid is reloaded only when the detail window returns a true
  ''' DialogResult.
  ''' </summary>
  Sub GestioneRecord(ByVal PK As Comunicazioni_Chiave, ByVal IsInsert As Boolean)
    If IsInsert Then
      PK.Canale = Conv(Me.ComboBoxCanale.Text, VariantType.String)
      PK.Oggetto = Conv(Me.TxtOggettoRic.Text, VariantType.String)
      PK.IndirizzoDest = Conv(Me.TxtIndirizzoDest.Text, VariantType.String)
      PK.DataCom = Now.Date
    End If


    Dim F As New CommunicationWindow(PK, IsInsert)
    F.Owner = Me
    F.ShowDialog()
    If F.DialogResult Then FGo(False, True)
  End Sub

#Region "Query"

  Function ComponiSELEZ() As String

    Dim Where As String
    Dim strSql As String
    Dim TmpCampo As String

    'Costruisce la Where con tutte le variabili di select
    Where = "WHERE 0 = 0"

    TmpCampo = TxtIndirizzoDest.Text
    If TmpCampo <> "" Then Where = Where & " AND LG_INDIRIZZODEST LIKE " & CSQL(TmpCampo, ConvSQL.NORMALE, True)

    TmpCampo = TxtOggettoRic.Text
    If TmpCampo <> "" Then Where = Where & " AND LG_OGGETTO LIKE " & CSQL(TmpCampo, ConvSQL.NORMALE, True)

    TmpCampo = Form.GetComboBox_Value(ComboBoxCanale, True)
    If TmpCampo <> "" Then Where = Where & " AND LG_CANALE = " & CSQL(TmpCampo)

    TmpCampo = LinkTableCliFor.TxtCod.Text
    If TmpCampo <> "" Then Where = Where & " AND LG_CLIFOR = " & CSQL(TmpCampo)

    Where = Where & " AND LG_DATACOM BETWEEN " & CSQL(Conv(DateTimeDaData.DateValue, VariantType.Date), ConvSQL.DATA)
    ' The end date is pushed to the last second of its day, so a To date of 31/03 becomes 31/03
    ' 23:59:59 and includes communications timed during that day.
    Where = Where & " AND " & CSQL(Conv(DateTimeAData.DateValue.AddDays(1).AddSeconds(-1), VariantType.Date), ConvSQL.DATA)

    TmpCampo = Conv(SuperTextComandoSQL.TextBase, VariantType.String)
    ' The custom command is wrapped in parentheses so any OR inside it stays grouped and does not
    ' split the AND conditions before it.
    If TmpCampo <> "" Then Where = Where & " AND (" & TmpCampo & ")"

    Where = Where & " ORDER BY LG_DATACOM DESC"
    Return Where
  End Function


  ''' <summary>
  ''' LoadCollectionManager only matters for the full load. The Loaded handler and the reloads after
  ''' dialogs pass False.
  ''' </summary>
  Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

    LottoKey = LottoKey.GetKeyDefaultValue()

    Dim strWhere As String = ComponiSELEZ()
    If strWhere = "" Then Exit Sub

    Dim Lotto As New Comunicazioni(LottoKey)

    If ReloadDataSetOnly Then
      Lotto.LoadGridWpf_ReloadDataSet(Me.UC_ListWiew, strWhere, SoloCampi)
    Else
      Lotto.LoadGridWpf(Me.UC_ListWiew, strWhere, SoloCampi, LoadCollectionManager)
    End If
  End Sub

#End Region

End Class
