' Dialog for creating or editing one vehicle type, whose key code and six year counts for
' revisions, bollino blu and tachigrafo are copied between the text boxes and a
' LormeTo.TipoVeicolo object. On load the object is built from the key and its values are bound
' into the controls. Saving from the menu bar or btnOk binds in the other direction, asks for
' confirmation and calls Salva. Delete and print are also wired to the menu bar, and the print
' path saves first. Success closes the dialog with DialogResult True, and cancel closes it with
' False.
#Region "IMPORT"
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Form

Imports System.Windows
Imports System.Windows.Controls
#End Region ' IMPORT

Public Class VehicleTypeWindow
    ' Parameter
    Private KeyCod As String
    ''' <summary>
    ''' True means the window creates a new record, so the key stays editable and may be bound back
    ''' to the object.
    ''' </summary>
    Private IsInsert As Boolean

    ' DBObject
    Private ClsObj As LormeTo.TipoVeicolo
    Private Property LinkTableArt As Object


    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        ' QUESTA CHIAMATA è RICHIESTA DALLA PROGETTAZIONE.
        InitializeComponent()
        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        KeyCod = iKeyCod
        IsInsert = iIsInsert
    End Sub

    Private Sub TABE08VEICOLO_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        SetWindow(Me, "Gestione Tipo Automezzo")

        ' Verifica il codice identificazione
        GarroNor.GeaForm.VerificaCodiceIdentificazione()

        ' The menu bar is given an object with an empty key, not the record being edited.
        UC_MenuBar.SetControl(IsInsert, New LormeTo.TipoVeicolo(""))

        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        ' Both bindings must run in FillControl mode here, because that pass creates ClsObj, which
        ' later saves and deletes rely on.
        AssociaControlliKey(GlobalIOMode.FillControl)

        AssociaControlli(GlobalIOMode.FillControl)

        If IsInsert = False Then
            ' In edit mode the key panel is locked, so the code of an existing record cannot be
            ' changed.
            PanelKey.IsEnabled = False
        End If

        ' Verifica permessi di inserimento modifica
        If Not IsFormPermit(Name) Then
            btnOk.Visibility = Windows.Visibility.Hidden
        End If
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        ' If saving fails, DialogResult is left unset and the dialog stays open.
        If FSave() = False Then Exit Sub

        ' Variabile utilizzata per riposizionarsi sulla tabella dopo il salvataggio di un elemento
        GBL_W_CODICE_MODIFICATO = TxtCod.Text

        Me.DialogResult = True
    End Sub

    Public Function FSave(Optional ByVal ChiediConferma As Boolean = True) As Boolean

        ' An empty code stops the save before any binding or confirmation happens.
        If Conv(TxtCod.Text, VariantType.String) = "" Then
            Wpf_MessageBox("Inserire il codice")
            Return False
        End If

        ' Associa i controlli (salva)
        AssociaControlliKey(GlobalIOMode.FillClass)
        ' Exit Function leaves the default False, so a refused confirmation or a failed Salva both
        ' count as a failed save.
        If AssociaControlli(GlobalIOMode.FillClass, ChiediConferma) = False Then Exit Function

        Return True
    End Function

    Sub AssociaControlliKey(ByVal Direction As GlobalIOMode)
        ' In edit mode a FillClass call does nothing, so the key is only read back from TxtCod
        ' when inserting.
        If Direction = GlobalIOMode.FillControl Or IsInsert = True Then 'Aggiunto IsInsert = True per effettuare il binding su tutti in inserimento

            BindControl(Direction, KeyCod, TxtCod, 70, , "")

        End If
    End Sub

    Function AssociaControlli(ByVal Direction As GlobalIOMode, Optional ByVal ChiediConferma As Boolean = True) As Boolean
        ' Campi Chiave
        If Direction = GlobalIOMode.FillControl Then ClsObj = New LormeTo.TipoVeicolo(KeyCod)

        If Direction = GlobalIOMode.FillClass Then
            ' LocClass is used only to test whether the key already exists, while the values are
            ' written into the ClsObj built on load.
            Dim LocClass = New LormeTo.TipoVeicolo(KeyCod)
            If ChiediConferma = True Then
                Dim Msg As String = Traduci("Si vuole salvare la registrazione ?")
                If IsInsert = True Then
                    If LocClass.Exist = True Then
                        ' For example, inserting a code that already exists replaces the plain
                        ' question with a warning that names KeyCod and asks whether to overwrite.
                        Msg = ""
                        Msg += Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " + Conv(KeyCod, VariantType.String) + vbCrLf
                        Msg += Traduci("Si vuole sovrascrivere ?")
                    End If
                End If
                ' Any answer other than Yes cancels the save, and the default button is the second
                ' one, No.
                If Wpf_MessageBox(Msg, Title, Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                Else
                    Return False
                End If
            End If
        End If

        TxtCod.ToolTip = "La descrizione indicata può comparire sulla stampa dei documenti"


        BindControl(Direction, ClsObj.ANNI_PRIMA_REVISIONE, TxtPRIMA_REVISIONE, , , "TA_ANNI_PRIMA_REVISIONE")
        BindControl(Direction, ClsObj.ANNI_ALTRE_REVISIONI, TxtALTRE_REVISIONI, , , "TA_ANNI_ALTRE_REVISIONI")
        BindControl(Direction, ClsObj.ANNI_PRIMA_BOLLINOBLU, TxtPRIMA_BOLLINOBLU, , , "TA_ANNI_PRIMA_BOLLINOBLU")
        BindControl(Direction, ClsObj.ANNI_ALTRE_BOLLINOBLU, TxtALTRE_BOLLINOBLU, , , "TA_ANNI_ALTRE_BOLLINOBLU")
        BindControl(Direction, ClsObj.ANNI_PRIMA_TACHIGRAFO, TxtPRIMA_TACHIGRAFO, , , "TA_ANNI_PRIMA_TACHIGRAFO")
        BindControl(Direction, ClsObj.ANNI_ALTRE_TACHIGRAFO, TxtALTRE_TACHIGRAFO, , , "TA_ANNI_ALTRE_TACHIGRAFO")
        ' Salva
        If Direction = GlobalIOMode.FillClass Then
            ' Salva receives the menu bar's skip-validation flag and the typed code, and any
            ' positive result is treated as failure.
            Dim Err As Integer = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, , , Conv(TxtCod.Text, VariantType.String))
            If Err > 0 Then
                Return False
            End If
        End If

        ' ClsObj is handed to the menu bar again after every binding pass, both on load and on
        ' save.
        UC_MenuBar.SetClsLink(ClsObj)

        Return True
    End Function

    Function FPrint() As Boolean
        ' Printing saves first, asking only in insert mode, and if the save fails the function
        ' returns False by default.
        If FSave(IsInsert) Then
            ClsObj.Print("Base")
            Return True
        End If
    End Function

    Sub EliminaRecord()
        AssociaControlliKey(GlobalIOMode.FillClass)

        ClsObj = New LormeTo.TipoVeicolo(KeyCod)
        ' The object is rebuilt from KeyCod and deleted by that key, and a positive result shows
        ' the object's error while leaving the window open.
        Dim Err As Integer = ClsObj.Elimina(KeyCod)
        If Err > 0 Then
            ClsObj.WPF_VisuaErrore()
            Exit Sub
        End If

        ' A successful delete closes the dialog the same way a successful save does.
        Me.DialogResult = True
    End Sub
End Class
