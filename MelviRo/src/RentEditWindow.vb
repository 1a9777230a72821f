' A WPF edit window for one Rent record, opened with a Long key either to insert a new record or
' to modify an existing one. On load it connects the menu bar's save, exit, delete and print
' events to local handlers. It then fills the controls by running the binding routines in the
' Modify direction, which also creates the shared ClsObj. Saving runs the same routines in the
' Verify direction, ending in ClsObj.Salva. Printing, invoicing and price recalculation save or
' rebind first, so they work on the values currently in the controls.
Imports LormeTo
Imports ClsB_Base
Imports IxleTro
Imports ClsB_BaseUC
Imports GarroNor
Imports ClsB_BaseUC_Gruppi
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls

Public Class RentEditWindow

    ''' <summary>
    ''' Record key. AssociaControlli resets it to 0 before an insert is verified.
    ''' </summary>
    Dim KeyID As Long
    Dim IsInsert As Boolean
    ''' <summary>
    ''' The Rent shared by every handler. AssociaControlli creates it in the Modify direction and
    ''' EliminaRecord replaces it, so it must exist before any save, print, invoice or price handler
    ''' runs.
    ''' </summary>
    Dim ClsObj As Rent

    ''' <summary>
    ''' Only stores the key and the mode; the controls are filled later, in the Loaded handler.
    ''' </summary>
    Public Sub New(ByVal iKeyID As Long, ByVal iIsInsert As Boolean)
        MyBase.New()
        InitializeComponent()
        KeyID = iKeyID
        IsInsert = iIsInsert
    End Sub
    ''' <summary>
    ''' The admin panel is shown but disabled for admin users and hidden for everyone else. The key
    ''' panel is locked when editing an existing record, and OK is hidden without write permission.
    ''' </summary>
    Private Sub RENT01_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Gestione Noleggi, Prestiti e Affitti", True, True)
        VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(IsInsert, New Rent)

        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        CreaBarraMenu()

        SetLinkTables(LinkTableCliente, GEA_SetLinkTable.Anag, "Cliente")
        SetLinkTables(LinkTableRentObj, GEA_SetLinkTable.RentObj)
        AddHandler LinkTableRentObj.CodChanged, AddressOf RentObjChanged

        PanelAmministratore.Visibility = Windows.Visibility.Hidden
        If GBLUSER_ADMIN Then
            PanelAmministratore.IsEnabled = False
            PanelAmministratore.Visibility = Windows.Visibility.Visible
        End If

        CaricaControlli()

        If IsInsert = False Then
            PanelKey.IsEnabled = False
        End If

        If IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) = False Then
            btnOk.Visibility = Windows.Visibility.Hidden
        End If

    End Sub

    ''' <summary>
    ''' Binds the key first and then the body. The body's Modify pass is what loads ClsObj.
    ''' </summary>
    Public Sub CaricaControlli()
        AssociaControlliKey(GlobalIOMode.Modify)
        AssociaControlli(GlobalIOMode.Modify)
    End Sub

    ''' <summary>
    ''' The Functions menu is added only with write permission, because its invoicing entries save
    ''' the record.
    ''' </summary>
    Public Sub CreaBarraMenu()

        Dim MenuInsert As MenuItem
        If IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) Then
            MenuInsert = Wpf_SetMenuItem("Funzioni", Nothing)
            MenuInsert.Items.Add(Wpf_SetMenuItem("Ricalcola Prezzo", AddressOf BTNTOTAL_Prezzo_Click))
            MenuInsert.Items.Add(Wpf_SetMenuItem("Fattura Prenotazione", AddressOf FatturaPren))
            MenuInsert.Items.Add(Wpf_SetMenuItem("Gestione Fattura", AddressOf GestioneFattura))
            UC_MenuBar.AddMenu(MenuInsert)
        End If
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' The window closes with True only when FSave succeeds. A declined confirmation or a failed
    ''' save leaves it open.
    ''' </summary>
    Private Sub btnOk_Click()

        Dim Res As Boolean
        Res = FSave()

        If Res = False Then
            Exit Sub
        End If
        Me.DialogResult = True

    End Sub



    ''' <summary>
    ''' Restores the window's previous IsEnabled value rather than forcing it to True, so a window
    ''' that was already disabled stays disabled. The result comes from AssociaControlli.
    ''' </summary>
    Public Function FSave(Optional ChiediConferma As Boolean = True) As Boolean

        Dim blockControl As Boolean
        blockControl = Me.IsEnabled

        Me.IsEnabled = False

        AssociaControlliKey(GlobalIOMode.Verify)

        Dim VerifyResult As Boolean
        VerifyResult = AssociaControlli(GlobalIOMode.Verify, ChiediConferma)

        Me.IsEnabled = blockControl

        Return VerifyResult

    End Function

    Public Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)

        ' Evaluated as (Direction = Modify) = True, Or IsInsert. The key is therefore bound on
        ' every Modify pass, but on Verify only when inserting.
        If Direction = GlobalIOMode.Modify = True Or IsInsert = True Then

            BindControl(Direction, KeyID, TxtCod)
        End If

    End Sub

    ''' <summary>
    ''' In Modify, loads a fresh Rent together with the optionals list. In Verify, asks for
    ''' confirmation, binds the fields, optionally recomputes the price and saves. Returns False on
    ''' a declined confirmation or when the error code is above 0.
    ''' </summary>
    Public Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean

        If Direction = GlobalIOMode.Modify Then
            ClsObj = New Rent(KeyID, , , UC_ListWiew_Optionals)
        End If

        If Direction = GlobalIOMode.Verify Then

            If IsInsert Then
                KeyID = 0
            End If
            Dim ClsApp As New Rent(KeyID)

            If ChiediConferma = True Then

                Dim msg As String = Traduci("Si vuole salvare la registrazione ?", GlobalLanguage.Automatic_Translation)
                If Wpf_MessageBox(msg, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) <> Forms.DialogResult.Yes Then
                    ' Exits with the Function's default value, False, before anything is bound or
                    ' saved.
                    Exit Function
                End If
            End If

        End If

        SoloBindControl(Direction)

        If Direction = GlobalIOMode.Modify Then

            ' These three fields are bound only in Modify, so a save never reads them back from
            ' the controls.
            BindControl(Direction, ClsObj.RifFatt, TxtRifFattura)
            BindControl(Direction, ClsObj.Operatore, TxtOperatore)
            BindControl(Direction, ClsObj.DataUltMod, DateTimeDataUltMod)

        End If


        If Direction = GlobalIOMode.Verify Then

            ' With auto-price checked, the price is recomputed without forcing just before Salva.
            If CheckBoxCalcPrezzoAuto.IsChecked Then
                CalcolaPrezzo()
            End If

            Dim ErrCode As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtCod.Text, VariantType.String))
            ' Only a positive code counts as failure; SetClsLink is reached only after a
            ' successful save or a Modify pass.
            If ErrCode > 0 Then
                Return False
            End If
        End If

        UC_MenuBar.SetClsLink(ClsObj)
        Return True

    End Function

    ''' <summary>
    ''' The single field list used by load, save and price calculation, so a field added here flows
    ''' through all three.
    ''' </summary>
    Private Sub SoloBindControl(ByVal Direction As GlobalIOMode)

        BindControl(Direction, ClsObj.DataOrd, DateTimeDataPren)
        BindControl(Direction, ClsObj.DataIn, DateTimePickerDataIn)
        BindControl(Direction, ClsObj.DataOut, DateTimePickerDataOut)
        BindControl(Direction, ClsObj.Cliente, LinkTableCliente.TxtCod, 5)
        BindControl(Direction, ClsObj.RentObj, LinkTableRentObj.TxtCod, 4)
        BindControl(Direction, ClsObj.Confermato, CheckBoxConfermato)
        BindControl(Direction, ClsObj.CalcPrezzoAuto, CheckBoxCalcPrezzoAuto)
        BindControl(Direction, ClsObj.Pagato, TxtPagato)
        BindControl(Direction, ClsObj.Totale, TxtTotale)
        BindControl(Direction, ClsObj.Note, TxtNote)

    End Sub

    ''' <summary>
    ''' Saves without asking for confirmation and prints only if that save succeeded.
    ''' </summary>
    Public Function FPrint() As Boolean
        If FSave(ChiediConferma:=False) = False Then
            Return False
        End If

        ClsObj.Print("Base")

        Return True
    End Function

    ''' <summary>
    ''' Deletes using the key and closes with True when the error code is not positive; there is no
    ''' confirmation prompt here.
    ''' </summary>
    Public Sub EliminaRecord()

        AssociaControlliKey(GlobalIOMode.Verify)

        ClsObj = New Rent(KeyID)
        Dim ErrCode As Integer = ClsObj.Elimina(KeyID)

        If ErrCode > 0 Then
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        End If


        Me.DialogResult = True


    End Sub

    ''' <summary>
    ''' If RifFatt points to an invoice that exists, the user is told and that invoice is opened
    ''' instead. A nonzero RifFatt whose invoice no longer exists falls through and creates a new
    ''' one.
    ''' </summary>
    Public Sub FatturaPren(sender As Object, e As EventArgs)
        Dim msg As String

        If ClsObj.RifFatt > 0 Then
            Dim ClsApp As New FatturaClienti(ClsObj.RifFatt)
            If ClsApp.Exist Then
                Messaggio("La fattura è già stata generata")
                GestioneFattura(Me, Nothing)
                Exit Sub
            End If
        End If

        msg = "Si vuole creare la fattura ?"
        If Wpf_MessageBox(msg, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) <> Forms.DialogResult.Yes Then
            Exit Sub
        End If

        Dim Res As Boolean
        ' Saves without a second prompt, since the user has just confirmed.
        Res = FSave(False)
        If Res = False Then
            Exit Sub
        End If

        ClsObj.GeneraFattura()

        GestioneFattura(Me, Nothing)


    End Sub

    ''' <summary>
    ''' When RifFatt is 0 this hands over to FatturaPren, and FatturaPren calls back here after
    ''' generating the invoice.
    ''' </summary>
    Public Sub GestioneFattura(sender As Object, e As EventArgs)

        If ClsObj.RifFatt = 0 Then
            FatturaPren(Me, Nothing)
        Else
            ALRINO.FormGestioneFattureCliente(Conv(ClsObj.RifFatt, VariantType.Long))
        End If
    End Sub

    ''' <summary>
    ''' Raised by the object link table; keeps ClsObj's object code in step with the control and
    ''' reloads the optional list.
    ''' </summary>
    Public Sub RentObjChanged(Cod As String, DR As DataRow)
        ClsObj.RentObj = Cod
        ClsObj.CaricaListViewOptional()
    End Sub

    ''' <summary>
    ''' Binds the controls into ClsObj first, so the price uses the current dates, object and
    ''' customer. It then writes the result into TxtTotale and shows UltimoCalcoloPrezzo.
    ''' </summary>
    Public Sub CalcolaPrezzo(Optional ForzaIlCalcolo As Boolean = False)
        SoloBindControl(GlobalIOMode.Verify)
        TxtTotale.Text = Conv(ClsObj.CalcolaPrezzo(ForzaIlCalcolo), VariantType.String)
        Messaggio(Conv(ClsObj.UltimoCalcoloPrezzo))
    End Sub

    Private Sub BTNTOTAL_Prezzo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles BTNTOTAL_Prezzo.Click
        Try
            ' Forced calculation; any exception is shown as a message instead of propagating.
            CalcolaPrezzo(True)
        Catch ex As Exception
            Messaggio(ex.Message)
        End Try
    End Sub

    Private Sub BtnPagato_Click(sender As Object, e As RoutedEventArgs)
        ' Copies the total text as it stands; nothing is stored until the next save.
        TxtPagato.Text = TxtTotale.Text
    End Sub

End Class
