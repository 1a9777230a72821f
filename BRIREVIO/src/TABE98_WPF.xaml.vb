' Provides a window where the user types an SQL command, runs it, and saves or reloads commands as
' named XML configurations. A statement beginning with SELECT is opened through DBMaster and its
' result set is shown in UC_ListWiew. Any other statement runs through ExecuteSQL only after a
' Yes/No confirmation. Saved commands live in APPLICATION_PATH as TABE98_<name>.XML, and
' ComboTipoSel lists those names. Choosing a name loads its command into TxtComandoSQL, and
' GetNomeFileConfig turns the combo's selection or a typed name into the file path.
Imports System.Windows.Controls
Imports System.Windows
Imports System.Linq
Imports System.Windows.Media.Effects
Imports ClsB_Base
Imports GarroNor
Imports LormeTo
Imports ClsB_BaseUC


Partial Public Class Tabe98Window

    ''' <summary>
    ''' Holds name/value pairs for XML configurations; saving fills only index 1, and loading reads
    ''' from index 1 up, so index 0 is never used.
    ''' </summary>
    Public ConfSet_Array() As XMLConfSet

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
        UC_MenuBar.Loading_HideControls()
        ' The selection panel stays hidden until the Loaded handler has filled the combo and set
        ' up the buttons.
        PanelSel.Visibility = Windows.Visibility.Hidden
        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub TABE98_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Interrogazione Database", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        ' The menu bar's FGo event calls RunQuery with its default arguments.
        AddHandler UC_MenuBar.FGo, AddressOf RunQuery

        CaricaComboTipoSel()


        Try
            Dim fileName As String = APPLICATION_PATH & "\Save.png"
            If IOExist(fileName) Then
                Dim i As Image = GlobalF35.Wpf_CreaImagine(fileName, 32, 32)
                GlobalF35.ShowImageToButton(i, BtnSaveConfig)
                BtnSaveConfig.Width = 32
                BtnSaveConfig.ToolTip = Traduci("Salva Configurazione", GlobalLanguage.Corrente, True, True, False)
            End If
            fileName = APPLICATION_PATH & "\Delete.png"
            If IOExist(fileName) Then
                Dim i As Image = GlobalF35.Wpf_CreaImagine(fileName, 32, 32)
                GlobalF35.ShowImageToButton(i, BtnDeleteConfig)
                BtnDeleteConfig.Width = 32
                BtnDeleteConfig.ToolTip = Traduci("Elimina Configurazione", GlobalLanguage.Corrente, True, True, False)
            End If
        Catch ex As Exception
        End Try

        UC_ListWiew.Visibility = Windows.Visibility.Hidden
        PanelSel.Visibility = Windows.Visibility.Visible

    End Sub

    Public Sub RunQuery(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)
        Dim SQL As String = TxtComandoSQL.Text
        Dim i As Integer
        Dim Field As String

        'verifico che ci sia il comando
        If Conv(SQL, VariantType.String, "") = "" Then
            Messaggio("Inserire il comando", "", True, False, False)
            Exit Sub
        End If

        'Controllo che sia una SELECT
        If UCase(Mid(SQL, 1, 6)) <> "SELECT" Then
            Dim strmsg As String = ""
            strmsg &= Traduci("Questo comando potrebbe compromettere la struttura del database e i dati in esso contenuti", GlobalLanguage.Corrente, True, True, False) & vbCrLf
            strmsg &= Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI", GlobalLanguage.Corrente, True, True, False) & vbCrLf
            strmsg &= Traduci("Si vuole procedere ?", GlobalLanguage.Corrente, True, True, False) & vbCrLf

            Dim ret As Windows.Forms.DialogResult = GlobalF35.Wpf_MessageBox(strmsg, "Comando SQL", Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Windows.Forms.MessageBoxDefaultButton.Button2, False, False)
            If ret <> Windows.Forms.DialogResult.Yes Then Exit Sub

            ' A return value of 0 from ExecuteSQL is reported as success, and any other value as
            ' failure.
            If CInt(ExecuteSQL(SQL, Nothing, "", Nothing, False, False, 0, -1, False, Nothing, "", True, True)) = 0 Then
                Messaggio("Operazione eseguita correttamente", "", True, False, False)
            Else
                Messaggio("Operazione fallita", "", True, False, False)
            End If
            Exit Sub
        End If

        'eseguo query
        Me.Cursor = System.Windows.Input.Cursors.Wait
        Dim myDBAccess = New DBMaster(Nothing, Nothing, "", False, Nothing, True)
        myDBAccess.Open("", Nothing, SQL, False, Nothing)


        'Imposto il picker
        UC_ListWiew.SetControl(myDBAccess.DS, True, False, "", "", Nothing, 24)

        ' Errors while building columns are swallowed, so a result with no table still shows the
        ' list view without columns.
        Try
            For i = 0 To myDBAccess.DS.Tables(0).Columns.Count - 1
                Field = myDBAccess.DS.Tables(0).Columns(i).ColumnName
                UC_ListWiew.AddColumn(Field, 120, Field, GetType(String), True, "", Nothing, Nothing, "", True)
            Next i
        Catch ex As Exception

        End Try

        myDBAccess.Close()
        myDBAccess = Nothing
        Me.Cursor = Nothing
        UC_ListWiew.Visibility = Windows.Visibility.Visible

    End Sub


    Public Property TextComandoSQL() As TextBox
        Get
            Return TxtComandoSQL
        End Get
        Set(ByVal value As TextBox)
            TxtComandoSQL = value
        End Set
    End Property

    Private Sub BtnSaveConfig_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)

        Try
            Dim i As Integer

            i = 1

            ' ReDim gives two slots (0 and 1), and only slot 1 receives the single "Command"
            ' entry.
            ReDim ConfSet_Array(1)

            ConfSet_Array(i).FieldName = "Command"
            ConfSet_Array(i).Fieldvalue = Conv(TxtComandoSQL.Text, VariantType.String, "")


            Dim FileName As String

            ' The user is asked for a name, with the current combo selection as the default; an
            ' empty answer cancels the save.
            FileName = GetNomeFileConfig(True)
            If Conv(FileName, VariantType.String, "") = "" Then Exit Sub     '== VALORI PER OGGETTO e TIPO SELEZIONATI PER SELEZIONE ==

            'eseguo la scrittura
            XMLSerialize(FileName, ConfSet_Array)

            ' The combo is reloaded so a newly saved name appears.
            CaricaComboTipoSel()

        Catch ex As Exception
            Messaggio("Operazione fallita", "", True, False, False)
        End Try
    End Sub

    Private Sub BtnDeleteConfig_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim FileName As String

        '== ESISTENZA VALORI PER OGGETTO e TIPO SELEZIONATI ==
        FileName = GetNomeFileConfig(True)
        If Conv(FileName, VariantType.String, "") = "" Then Exit Sub
        IOKill(FileName, True, False)

        CaricaComboTipoSel()

    End Sub


    Public Sub CaricaComboTipoSel()

        Try
            Dim i As Integer
            Dim M As String
            Dim ListaFile() As String

            ' Clearing the items fires SelectionChanged, which finds no selected name and blanks
            ' TxtComandoSQL, so the text is saved here and put back afterwards.
            Dim TestoComando As String = TxtComandoSQL.Text
            ComboTipoSel.Items.Clear()
            TxtComandoSQL.Text = TestoComando
            ListaFile = IOGetFileList(APPLICATION_PATH, "TABE98_*.xml")
            If ListaFile Is Nothing Then Exit Sub
            For i = 0 To UBound(ListaFile)
                M = ListaFile(i)
                ' Replace is case-sensitive, so only an uppercase ".XML" suffix is removed; e.g.
                ' APPLICATION_PATH & "\TABE98_Clienti.XML" becomes "Clienti".
                M = M.Replace(".XML", "")
                M = M.Replace(APPLICATION_PATH & "\TABE98_", "")
                ' A blank first entry is added only when at least one file exists; selecting it
                ' clears the command text.
                If i = 0 Then ComboTipoSel.Items.Add("")
                ComboTipoSel.Items.Add(M)

            Next i
        Catch ex As Exception
            Dim strErr As String = ""
        End Try

    End Sub

    Private Sub ComboTipoSel_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboTipoSel.SelectionChanged
        Dim FileName As String
        Dim i As Integer, FieldName As String, Fieldvalue As Object


        Try
            ' No prompt is shown here, so the selected combo text alone names the file to load.
            FileName = GetNomeFileConfig(False)
            If Conv(FileName, VariantType.String, "") = "" Then
                TxtComandoSQL.Text = ""
                Exit Sub
            End If

            XMLDeserialize(FileName, ConfSet_Array)


            ' Starting at 1 matches the save layout; a "Command" entry copies its value into the
            ' text box, and other field names are ignored.
            For i = 1 To UBound(ConfSet_Array)
                Fieldvalue = ConfSet_Array(i).Fieldvalue
                FieldName = ConfSet_Array(i).FieldName

                Select Case FieldName
                    Case "Command"
                        TxtComandoSQL.Text = Fieldvalue
                End Select
            Next i
        Catch ex As Exception
            Messaggio("Operazione fallita", "", True, False, False)
        End Try
    End Sub



    'Ritorna il nome file delle configurazioni
    Public Function GetNomeFileConfig(Optional ByVal ChiediConferma As Boolean = True) As String
        Dim Modello As String, descrModello As String


        Modello = Conv(ComboTipoSel.SelectedItem, VariantType.String, "")
        ' When ChiediConferma is True, an input box lets the user confirm or change the name
        ' before it is used.
        If ChiediConferma = True Then Modello = GlobalF35.Wpf_InputBox("Inserire il tipo di Selezione", "", Modello, False)
        If Modello = "" Then Return ""

        'salvataggio peculiarita'
        descrModello = ""
        ' The path mirrors the pattern CaricaComboTipoSel strips, so a listed name maps back to
        ' the same file.
        Return APPLICATION_PATH & "\TABE98_" & Modello & ".XML"

    End Function




End Class
