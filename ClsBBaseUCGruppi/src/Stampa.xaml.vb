' Lets the user view and delete the print settings stored in TA_STAMPE, which are grouped by FNAME
' and NAMEOFPRINT. On load, the FNAME combo is filled with the distinct FNAME values and ClassName
' is preselected. Choosing an FNAME refills the NAMEOFPRINT combo, and a change there loads the
' grid through FGo. VerificaFiltri copies both combo selections into ClassName and NameOfPrint,
' and the delete and edit paths then read those fields. Editing a row opens PrintSettingsForm, and
' when that form returns True only the grid's dataset is reloaded.
Imports ClsB_Base
Imports ClsB_Base.DBFunct
Imports ClsB_BaseUC
Imports ClsB_Base.Global
Imports System.Windows

Partial Public Class TABE09_WPF

    ''' <summary>
    ''' Column list handed to both grid loaders in FGo, so the grid shows only these fields of each
    ''' setting row.
    ''' </summary>
    Dim SoloCampi() As String = {"FIELDNAME", "DESCFIELDNAME", "POSX_IN", "POSY_IN", "POSX_END", "POSY_END", "LENGTH"}
    Public FileNameXML As String = ""
    Dim Tipo_Estrazione As String = ""
    Public ClassName As String = ""
    Public NameOfPrint As String = ""

    ''' <summary>
    ''' Selecting the combo value fires its SelectionChanged handler, which refills NAMEOFPRINT. The
    ''' field also survives the Loaded handler, which clears the items and then selects ClassName
    ''' again.
    ''' </summary>
    Public Sub SetClassName(iClassName As String)
        ClassName = iClassName
        ComboBoxFNAME.SelectedValue = ClassName
    End Sub

    Public Sub New()
        ' La chiamata a InitializeComponent è richiesta da Progettazione 
        Call InitializeComponent()
        UC_MenuBar.Loading_HideControls()
    End Sub

    Private Sub TABE09_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "Impostazioni di Stampa", True, True)

        ClsB_Base.Global.VENDOR_SITE_HELP_PAGETOVIEW = "Base06B"

        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")

        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FNewRecord, AddressOf FNewRecord
        AddHandler UC_MenuBar.FOpenRecord, AddressOf FOpenRecord
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        UC_ListWiew.ListView1.Visibility = Visibility.Hidden

        ' Each distinct FNAME becomes a plain string item, so SelectedValue and SelectedItem both
        ' equal that string.
        ComboBoxFNAME.Items.Clear()
        Dim RsLoc As New ClsB_Base.DBReader
        RsLoc.Open("", Nothing, "SELECT fname FROM TA_STAMPE GROUP BY fname")
        Do While RsLoc.Read
            Dim v As String = Conv(RsLoc.FieldValue("FNAME"), VariantType.String, "")
            ComboBoxFNAME.Items.Add(v)
        Loop
        RsLoc.Close()
        RsLoc = Nothing

        ' When ClassName matches an item, selecting it runs the FNAME handler, which fills
        ' NAMEOFPRINT and loads the grid. The list stays hidden until the menu bar is built.
        Try
            ComboBoxFNAME.SelectedValue = ClassName
        Catch ex As Exception

        End Try

        CreaBarraMenu()
        UC_ListWiew.ListView1.Visibility = Visibility.Visible

        ' If ClassName is not among the stored FNAME values, no print has saved settings for it
        ' yet, so the grid is put into its waiting state.
        If ClassName <> Conv(ComboBoxFNAME.SelectedItem, VariantType.String, "") Then
            Messaggio("Gestione Impostazioni impossibile se prima non è stata fatta una stampa")
            UC_ListWiew.SetGrigliaInAttesa()
        End If
    End Sub

    Public Sub CreaBarraMenu()

        Dim bHash As Boolean = True

        Dim MI1 As System.Windows.Controls.MenuItem = GlobalF35.Wpf_SetMenuItem("Funzioni")
        MI1.Items.Add(GlobalF35.Wpf_SetMenuItem("Elimina tutte le Impostazioni della stampa", Sub(a, b) EliminaImpostazioniDiStampa(), "Delete.png"))
        MI1.Items.Add(New System.Windows.Controls.Separator)
        MI1.Items.Add(GlobalF35.Wpf_SetMenuItem("Gestione file XML (OBSOLETO)", Sub(a, b) GestioneFileXML(), "ExpXML.png"))
        UC_MenuBar.AddMenu(MI1)

    End Sub

    ''' <summary>
    ''' Each table in the XML file is registered with TABE00_WPF under a "Mod." prefix before the
    ''' window is shown modally. If the file is missing, only a message is shown.
    ''' </summary>
    Public Sub GestioneFileXML()
        If ClsB_Base.IO.IOExist(FileNameXML) Then

            GlobalF35.Wpf_MessageBox("Attenzione, le impostazioni di stampa su file XML sono OBSOLETE e le modifiche apportate potrebbero essere IGNORATE.", "", Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None)

            Dim WIN As New TABE00_WPF

            Dim DS As New DataSet

            DS.ReadXml(FileNameXML)
            For Each DT As DataTable In DS.Tables
                Dim TableName As String = DT.TableName
                WIN.CreateTable("Mod." & TableName, TableName, "", "", "", Nothing, FileNameXML)
            Next
            WIN.ShowDialog()
        Else
            Messaggio(FileNameXML & ", " & Traduci("File non trovato"))
        End If

    End Sub

    ''' <summary>
    ''' Both combos must have a selection, and the confirmation defaults to No. On Yes, every row
    ''' for the ClassName and NameOfPrint pair is deleted, and FGo(False) reloads the grid without
    ''' the collection manager.
    ''' </summary>
    Public Sub EliminaImpostazioniDiStampa()
        If VerificaFiltri() = False Then Exit Sub
        Dim Msg As String = Traduci("Si stanno per eliminare le Impostazioni della stampa") & " " & NameOfPrint & "." & vbCrLf
        Msg &= Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & vbCrLf
        Msg &= Traduci("Rieseguendo la stampa saranno ripristinate le impostazioni di base") & vbCrLf
        Msg &= Traduci("Si vuole procedere ?")
        If GlobalF35.Wpf_MessageBox(Msg, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = Forms.DialogResult.Yes Then
            Dim Sql As String = "DELETE FROM TA_STAMPE WHERE FNAME = " & CSQL(ClassName, ConvSQL.CHAR_CV) & " AND NAMEOFPRINT = " & CSQL(NameOfPrint, ConvSQL.CHAR_CV)

            Dim NumRighe As Integer = ExecuteSQL(Sql)
            FGo(False)

        End If
    End Sub

    Public Sub FNewRecord()
        Messaggio("Operazione non consentita in questo contesto")
    End Sub

    ''' <summary>
    ''' Sends the selected row down the same path as a click in the list, so both entry points
    ''' behave alike.
    ''' </summary>
    Public Sub FOpenRecord()
        If UC_ListWiew.ListView1.SelectedIndex >= 0 Then
            Dim rowView As DataRowView = UC_ListWiew.ListView1.SelectedItem
            LV_Selection_Click(rowView)
        Else
            Messaggio("Selezionare la riga da gestire")
        End If
    End Sub

    ''' <summary>
    ''' Besides checking, this overwrites ClassName and NameOfPrint with the current combo
    ''' selections, and both must be non-empty. VisuaMsg False lets the NAMEOFPRINT handler stay
    ''' silent while the combos are being refilled.
    ''' </summary>
    Public Function VerificaFiltri(Optional VisuaMsg As Boolean = True) As Boolean
        ClassName = Conv(ComboBoxFNAME.SelectedItem, VariantType.String, "")
        NameOfPrint = Conv(ComboBoxNAMEOFPRINT.SelectedItem, VariantType.String, "")

        If ClassName = "" Or NameOfPrint = "" Then
            If VisuaMsg Then Messaggio("Selezionare la stampa")
            Return False
        End If

        Return True

    End Function

    Public Sub LV_Selection_Click(DRV As DataRowView)
        If VerificaFiltri() = False Then Exit Sub
        Dim FIELDNAME As String

        FIELDNAME = ""
        Try
            ' If the row has no FIELDNAME column, FIELDNAME stays empty and the settings form
            ' still opens. The outer Catch handles failures raised from GestioneRecord.
            Try

                FIELDNAME = Conv(DRV("FIELDNAME"), VariantType.String, "")
            Catch exField As Exception

            End Try

            GestioneRecord(FIELDNAME, False)
        Catch ex As Exception
            Messaggio("Selezionare la colonna Codice da 'Lista Valori da Visualizzare' per potere eseguire questa funzione")
        End Try
    End Sub
    ''' <summary>
    ''' The callers here always pass IsInsert False. A True dialog result triggers a dataset-only
    ''' reload, so the grid stays in place.
    ''' </summary>
    Public Sub GestioneRecord(FIELDNAME As String, IsInsert As Boolean)
        Dim win As New PrintSettingsForm(ClassName, NameOfPrint, FIELDNAME, IsInsert)
        win.Owner = Me
        If win.ShowDialog() Then
            FGo(False, True)
        End If
    End Sub

    Public Function ComponiSELEZ(Optional RAGGRUPPA As Boolean = False) As String
        Dim Sql As String
        Dim Val As String

        ' Starting with an always-true condition lets each filter be appended with AND. For
        ' example, FNAME "A" with no print selected gives WHERE 0 = 0 AND FNAME = 'A' (quoted by
        ' CSQL) ORDER BY FNAME, NAMEOFPRINT, FIELDNAME.
        Sql = "WHERE 0 = 0"

        Val = ComboBoxFNAME.SelectedValue
        ' With no selection Val is Nothing, which VB compares as equal to "", so no filter is
        ' added for that combo.
        If Val <> "" Then
            Sql &= " AND FNAME = " & CSQL(Val, ConvSQL.CHAR_CV)
            Tipo_Estrazione = Tipo_Estrazione + ", FNAME " + Conv(Val, VariantType.String, "")
        End If

        Val = ComboBoxNAMEOFPRINT.SelectedValue
        If Val <> "" Then
            Sql &= " AND NAMEOFPRINT = " & CSQL(Val, ConvSQL.CHAR_CV)
            Tipo_Estrazione = Tipo_Estrazione + ", NAMEOFPRINT " + Conv(Val, VariantType.String, "")
        End If

        Sql &= " ORDER BY FNAME, NAMEOFPRINT, FIELDNAME"

        Return Sql
    End Function

    ''' <summary>
    ''' The menu bar's FGo event uses the defaults, which give a full load with the collection
    ''' manager. ReloadDataSetOnly chooses the lighter reload used after editing.
    ''' </summary>
    Public Sub FGo(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        Dim DBC As New TabellaStampe

        Dim Sql As String = ComponiSELEZ(False)

        If ReloadDataSetOnly Then
            DBC.LoadGridWpf_ReloadDataSet(UC_ListWiew, Sql, SoloCampi)
        Else
            DBC.LoadGridWpf(UC_ListWiew, Sql, SoloCampi, LoadCollectionManager)
        End If

    End Sub


    Private Sub ComboBoxTipoEstr_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxFNAME.SelectionChanged

        Dim Found As Boolean = False
        ' Clearing the items fires the NAMEOFPRINT SelectionChanged with no selection, and
        ' VerificaFiltri(False) then quietly stops the grid load.
        ComboBoxNAMEOFPRINT.Items.Clear()
        Dim RsLoc As New ClsB_Base.DBReader
        RsLoc.Open("", Nothing, "SELECT NAMEOFPRINT  FROM TA_STAMPE " & _
                    " WHERE FNAME = " & CSQL(ComboBoxFNAME.SelectedItem, ConvSQL.CHAR_CV) & _
                    " GROUP BY NAMEOFPRINT")
        Do While RsLoc.Read
            Dim v As String = Conv(RsLoc.FieldValue("NAMEOFPRINT"), VariantType.String, "")
            ComboBoxNAMEOFPRINT.Items.Add(v)
            ' Only the first name is auto-selected. Its selection change runs the NAMEOFPRINT
            ' handler, which loads the grid.
            If Found = False Then
                ComboBoxNAMEOFPRINT.SelectedItem = v
                Found = True
            End If
        Loop
        RsLoc.Close()
        RsLoc = Nothing

        ' Finding no rows means nothing has been printed yet for this FNAME, so the user is
        ' warned.
        If Found Then

        Else
            Messaggio("Gestione Impostazioni impossibile se prima non è stata fatta una stampa")

        End If

    End Sub

    ''' <summary>
    ''' Reloads the grid each time a complete FNAME and NAMEOFPRINT pair is selected.
    ''' </summary>
    Private Sub ComboBoxNameOfPrint_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboBoxNAMEOFPRINT.SelectionChanged
        If VerificaFiltri(False) = False Then Exit Sub
        FGo(False)
    End Sub



End Class
