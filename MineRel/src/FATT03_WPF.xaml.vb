' A WPF dialog edits one commission-history record, made of header fields (agent, dates, notes)
' and a list of rows with a displayed commission total. On load it wires the menu-bar and list
' events, fills the agent combo, and reads the record for KeyID into the Provvigioni object held
' in ClsObj, which every later handler depends on. Row actions open an InvoiceRowWindow, pass the
' result back through the object's row-management methods, and then recompute the total. Save,
' print and delete all write the key back first, and save and delete close the window with
' DialogResult True when they succeed.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.Sql
Imports ClsB_Base.Form
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.GlobalVar
Imports LormeTo
Imports LormeTo.Gea
Imports GarroNor.GeaForm
Imports ClsB_BaseUC

Public Class CommissionHistoryWindow
    ''' <summary>
    ''' Record key supplied by the caller; it is reset to 0 before an insert is written.
    ''' </summary>
    Dim KeyID As Long
    Dim IsInsert As Boolean
    ''' <summary>
    ''' Loaded record; it is Nothing until CaricaControlli runs, and every handler below uses it.
    ''' </summary>
    Dim ClsObj As Provvigioni

    ''' <summary>
    ''' Only stores the arguments; all loading waits for the Loaded event.
    ''' </summary>
    Public Sub New(ByVal iKeyID As Long, ByVal iIsInsert As Boolean)
        InitializeComponent()

        KeyID = iKeyID
        IsInsert = iIsInsert
    End Sub

    Private Sub FATT03_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        SetWindow(Me, "Gestione Storico Provvigioni", True, True)
        VerificaCodiceIdentificazione(False)
        'Menubar
        UC_MenuBar.SetControl(IsInsert, New Provvigioni(0, False, Nothing, Nothing, Nothing, Nothing), False, Nothing, False, False, False, False)
        ' Save and print both go through FSave, and print skips the confirmation prompt.
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        'Eventi lista
        AddHandler UC_ListWiew.Selection_Click_NRiga, AddressOf LV_Selection_Click_NRiga
        ' Row clicks reach ListView_Row_KeyManagement as SET through LV_Selection_Click_NRiga;
        ' other key actions arrive here directly.
        AddHandler UC_ListWiew.Row_KeyManagement, AddressOf ListView_Row_KeyManagement

        'COMBOBOX
        SetComboBox_CliFor(ComboAgente, GetGBL_LISTE_TIPOLOGIAANAG_AGENTE(), 0)

        CaricaControlli()
        ' When editing an existing record the key panel is disabled, so the key cannot change.
        If IsInsert = False Then PanelKey.IsEnabled = False
        If IsFormPermit(Name) = False Then btnOk.Visibility = Visibility.Hidden

    End Sub

#Region "Carica Controlli"
    ''' <summary>
    ''' Reading the key first matters because the field read builds ClsObj from KeyID.
    ''' </summary>
    Public Sub CaricaControlli()
        AssociaControlliKey(GlobalIOMode.Read)
        AssociaControlli(GlobalIOMode.Read, True)

        ValorizzaTotaliProvvigioni()

    End Sub

#End Region

#Region "Salva - Controlli - Pulizia"


    ''' <summary>
    ''' For a record that already exists (Numero &gt; 0), a fresh copy is reloaded and its
    ''' DataUltMod compared. For example, if the record was loaded at 10:00 and another operator
    ''' saved at 10:05, the stored stamp is later, so nothing is written and False is returned.
    ''' </summary>
    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean

        If ClsObj.Numero > 0 Then
            Dim tmpClsProva As New Provvigioni(ClsObj.Numero, False, Nothing, Nothing, Nothing, Nothing)
            If tmpClsProva.DataUltMod > ClsObj.DataUltMod Then
                Dim messaggio As String = Traduci("Attenzione !!") & " " & Traduci("Una o più lavorazioni sono state modificate da un altro operatore.") & vbNewLine
                messaggio = messaggio & Traduci("Per evitare un disallineamento dei dati è impossibile salvare le modifiche senza prima riaprire lo Storico Provvigioni.") & vbNewLine
                Wpf_MessageBox(messaggio, "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
                Return False
            End If
        End If


        Dim tmpEnable As Boolean = Me.IsEnabled
        ' The window stays disabled during the write to block repeated input, and its previous
        ' state is restored afterwards.
        Me.IsEnabled = False
        AssociaControlliKey(GlobalIOMode.Write)
        Dim rc As Boolean = AssociaControlli(GlobalIOMode.Write, ChiediConferma)
        Me.IsEnabled = tmpEnable
        Return rc
    End Function

#Region "Associa Controlli"

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        ' The key is always shown on read but written back only for an insert.
        If Direction = GlobalIOMode.Read Or IsInsert Then
            BindControl(Direction, KeyID, TxtCod, 0, "", "")
        End If

    End Sub

    ''' <summary>
    ''' Read rebuilds ClsObj and binds it to the list view so the rows display. On Write, answering
    ''' No leaves by Exit Function without setting the result, so the function returns False.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean
        If Direction = GlobalIOMode.Read Then
            'carica l'oggetto presente nel DB
            ClsObj = New Provvigioni(KeyID, False, Nothing, Nothing, Nothing, UC_ListWiew)
        End If

        If Direction = GlobalIOMode.Write Then
            If IsInsert = True Then KeyID = 0
            Dim tmpClsProva As New Provvigioni(KeyID, False, Nothing, Nothing, Nothing, Nothing)
            If ChiediConferma = True Then
                Dim tStr As String
                tStr = Traduci("Si vuole salvare la registrazione ?")
                If Wpf_MessageBox(tStr, Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) <> System.Windows.Forms.DialogResult.Yes Then
                    Exit Function
                End If
            End If
        End If

        ' The same calls serve both directions: Read copies object values into the controls, and
        ' Write copies the controls into the object.
        BindControl(Direction, ClsObj.Agente, ComboAgente, 5, "", "")
        BindControl(Direction, ClsObj.Data_Provvigioni, DateTimeDataProvv, 0, "", "")
        BindControl(Direction, ClsObj.Data_Inizio, DateTimeDataInizio, 0, "", "")
        BindControl(Direction, ClsObj.Data_Fine, DateTimeDataFine, 0, "", "")
        BindControl(Direction, ClsObj.Note, TxtNote, 0, "", "")


        If Direction = GlobalIOMode.Read Then ValorizzaTotaliProvvigioni()

        If Direction = GlobalIOMode.Write Then

            'Salvo le modifiche
            Dim intERR As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtCod.Text, VariantType.String, ""), True)
            ' Salva returns an error count, and any positive value counts as a failed save.
            If intERR > 0 Then
                AssociaControlli = False
                Exit Function
            End If
        End If
        ' The menu bar is linked to the current object after a read or a successful write.
        UC_MenuBar.SetClsLink(ClsObj)

        AssociaControlli = True
    End Function

#End Region

#End Region


#Region "Eventi"

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Public Sub LV_Selection_Click_NRiga(ByVal NRiga As Integer)

        ' This flag blocks re-entrant clicks while a row editor is open.
        If ClsObj.ListView_Row_EventRowClickEnabled = False Then Exit Sub
        ClsObj.ListView_Row_EventRowClickEnabled = False

        ListView_Row_KeyManagement(GlobalManagementFunction.SET, NRiga)

        ClsObj.ListView_Row_EventRowClickEnabled = True
    End Sub

    ''' <summary>
    ''' ADD starts from a default row. SET with an index past the end is handled as a new row: with
    ''' 3 rows and Riga "5", a default row is edited and ReturnFunct becomes False.
    ''' </summary>
    Public Sub ListView_Row_KeyManagement(ByVal Funct As ClsB_Base.[Global].GlobalManagementFunction, ByVal Riga As String)
        Try

            If ClsObj Is Nothing Then Exit Sub
            'SETUP dei parametri
            Select Case Funct
                Case GlobalManagementFunction.ADD
                    ClsObj.Provvigioni_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Provvigioni_Riga_Current)

            End Select
            Dim ANNULLA As Boolean = False
            Dim ReturnFunct As Boolean = False
            ' Cancelling the edit of an existing row (SET) exits without touching the list.
            If Funct = GlobalManagementFunction.SET Then ReturnFunct = True
            Select Case Funct
                Case GlobalManagementFunction.SET, GlobalManagementFunction.ADD
                    If Conv(Riga, VariantType.Integer, "") > ClsObj.Provvigioni_Righe.Count Then
                        ClsObj.Provvigioni_Riga_Current = ClsObj.LoadListView_RowManagement_SetDefault(ClsObj.Provvigioni_Riga_Current)
                        ReturnFunct = False
                    ElseIf Funct = GlobalManagementFunction.SET Then
                        ClsObj.Provvigioni_Riga_Current = ClsObj.Provvigioni_Righe(Conv(Riga, VariantType.Integer, ""))
                    End If

                    'CARICA I PARAMETRI
                    Me.Opacity = 0.5

                    ' The row editor opens modally with the current row and the selected agent
                    ' code, and the parent window is dimmed until it closes.
                    Dim Wind As New InvoiceRowWindow
                    Wind.Riga = ClsObj.Provvigioni_Riga_Current
                    Wind.CodAgente = Conv(GetComboBox_Value(ComboAgente, True), VariantType.String, "")
                    Wind.Owner = Me

                    If Wind.ShowDialog = True Then
                        ClsObj.Provvigioni_Riga_Current = Wind.Riga
                    Else
                        ANNULLA = True
                        If ReturnFunct = True Then
                            Me.Opacity = 1
                            Exit Sub
                        End If
                    End If
                    Me.Opacity = 1

            End Select

            ' Applies Funct to the row list. Functions other than SET or ADD reach this point
            ' without opening the editor.
            ClsObj.Provvigioni_Righe = ClsObj.Load_WpfListView_RowManagement(Funct, Riga, ClsObj.Provvigioni_Righe, ClsObj.Provvigioni_Riga_Current)
            If ANNULLA = True Then
                ' A cancelled new row is first applied and then undone with CANCEL.
                ClsObj.Provvigioni_Righe = ClsObj.Load_WpfListView_RowManagement(GlobalManagementFunction.CANCEL, Riga, ClsObj.Provvigioni_Righe, ClsObj.Provvigioni_Riga_Current)
            End If

            ClsObj.RefreshListView_Righe(True, False)

            ' The total is recalculated only when the edit was accepted.
            If ANNULLA = False Then
                ValorizzaTotaliProvvigioni()
            End If

            Exit Sub


        Catch ex As Exception
            ' Restores full opacity in case the error happened while the editor was open.
            Me.Opacity = 1
            Messaggio(ex.Message, "", True, False, False)
        End Try


    End Sub

    Private Sub btnOk_Click()

        Dim rc As Boolean = FSave()
        If rc = True Then
            Me.DialogResult = True
        Else Exit Sub

        End If
    End Sub

    Public Function FPrint() As Boolean
        ' Printing needs a successful save without a prompt; if the save fails, the function
        ' returns False and nothing prints.
        Dim rc As Boolean = FSave(False)

        If rc = False Then
            Exit Function
        Else
            Me.Cursor = Cursors.Wait
            ClsObj.Stampa("")
            Me.Cursor = Nothing
            Return True
        End If
    End Function

#End Region

    Public Sub EliminaRecord()
        ' The record is reloaded by KeyID before Elimina. Errors are shown, and on success the
        ' window closes with True.
        AssociaControlliKey(GlobalIOMode.Write)
        ClsObj = New Provvigioni(KeyID, False, Nothing, Nothing, Nothing, Nothing)

        Dim intERR As Integer = ClsObj.Elimina(KeyID, Nothing, True, Nothing)
        If intERR > 0 Then
            ClsObj.WPF_VisuaErrore()
        Else
            Me.DialogResult = True

        End If

    End Sub

#Region "Import ordini"
    Public Sub ImportaOrdini(sender As Object, e As EventArgs)
        Messaggio("Funzione non disponibile", "", True, False, False)
    End Sub

    ''' <summary>
    ''' Valorizza recomputes the total, which is shown with two decimals, e.g. 1234.5 becomes
    ''' "1,234.50" under an English culture. Any exception leaves the label unchanged.
    ''' </summary>
    Public Sub ValorizzaTotaliProvvigioni()
        Try
            ClsObj.Valorizza()

            LabelTotProvv.Text = String.Format("{0:n2}", ClsObj.Importo_Provvigioni)

        Catch ex As Exception

        End Try
    End Sub

#End Region

End Class
