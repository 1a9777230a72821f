' Row management for a list view whose rows are DataRowView items of a DataTable: context-menu and
' button handlers all go through EventiGestioneRiga, which raises Row_KeyManagement with an
' insert, delete or modify code and a 1-based row number. Each handler first saves the selected
' index plus one in SalvaRigaEvento, so the row number is still known if the selection is lost
' before the event is raised. When sStileListView is "ALLOWINSDEL", rows are also added to or
' deleted from table before the event fires. GetNumColumn_FromFieldName finds a column by reading
' the Tag of the control inside each cell of the selected row.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media
Imports ClsB_Base
Imports ClsB_Base.Global

Partial Public Class UCWPF_SuperListView
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Its column count sets how many cells GetNumColumn_FromFieldName scans.
    ''' </summary>
    Private Wpfgv As New GridView
    Private sModifierKeysListView As String = ""
    Private sStileListView As String = ""
    Private bDataSetEsterno As Boolean = False
    Private bVistaStatica As Boolean = False
    Private bEditabile As Boolean = False
    Private data As New DataSet("MyDataSet")
    Public table As DataTable = data.Tables.Add("MyTable")
    Public AllowSort As Boolean = True

    Private _lastDirection As ListSortDirection = ListSortDirection.Ascending
    Private _cEleFieldName_FromHeader As New Collection 'Collection dei nomi da usare nel binding
    Private _cEleHeader_FromFieldName As New Collection 'Collection degli header da visualizzare
    Private _cEleTaglieColori As New Collection 'Collection delle taglie colori/font
    Private _cNumeroColonna As New Collection 'Collection nome colonna, numero colonna

    Public RaiseEventFromBtnInsertRow As Boolean = False
    Public EleTrigger As New Collection



    Public NTab As Integer = 0
    Private ContAccessCodChanged As Integer = 0
    ''' <summary>
    ''' 1-based index of the row selected when a row command began; 0 means no row, and in that case
    ''' an insert goes to the end.
    ''' </summary>
    Private SalvaRigaEvento As Integer = 0
    Private MouseOnColonna_NomeCampo_MOUSEENTER As String = ""
    Private MouseOnColonna_NomeCampo_OK As String = ""

    Private UltimaStringaCercata As String = ""


    Public LoadGridWpf_WhereClauseFromCollectionManager As String = ""
    Private bAllowInsRigheVeloci As Boolean = True
    Private tDisabilitaEventoEnter As DateTime = Now

    ''' <summary>
    ''' Returns the 1-based column whose cell control has a Tag equal to NomeCampo, or 0 if none
    ''' matches or an error occurs; if several cells match, the last one found wins.
    ''' </summary>
    Public Function GetNumColumn_FromFieldName(ByVal NomeCampo As String) As Integer
        GetNumColumn_FromFieldName = 0
        Try
            Dim NColumnMin As Integer = 0
            Dim NColumnMax As Integer = Wpfgv.Columns.Count - 1
            For NColumn As Integer = NColumnMin To NColumnMax
                Dim cContPres As ContentPresenter = GetContentPresenter(ListView1.SelectedIndex, NColumn)
                If IsNothing(cContPres) = False Then
                    ' The child's ToString text is searched for the control's type name to pick
                    ' which control type to cast to before reading its Tag.
                    Dim cChild As String = VisualTreeHelper.GetChild(cContPres, 0).ToString
                    If InStr(cChild, "System.Windows.Controls.Label") > 0 Then
                        Try
                            Dim LabelCorrente As Label = VisualTreeHelper.GetChild(cContPres, 0)
                            If Conv(LabelCorrente.Tag, VariantType.String, "") = Conv(NomeCampo, VariantType.String, "") Then
                                GetNumColumn_FromFieldName = NColumn + 1
                            End If
                        Catch ex As Exception
                        End Try
                    ElseIf InStr(cChild, "System.Windows.Controls.CheckBox") > 0 Then
                        Try
                            Dim CBoxCorrente As CheckBox = VisualTreeHelper.GetChild(cContPres, 0)
                            If Conv(CBoxCorrente.Tag, VariantType.String, "") = Conv(NomeCampo, VariantType.String, "") Then
                                GetNumColumn_FromFieldName = NColumn + 1
                            End If
                        Catch ex As Exception
                        End Try
                    ElseIf InStr(cChild, "System.Windows.Controls.TextBox") > 0 Then
                        Try
                            Dim TBoxCorrente As TextBox = VisualTreeHelper.GetChild(cContPres, 0)
                            If Conv(TBoxCorrente.Tag, VariantType.String, "") = Conv(NomeCampo, VariantType.String, "") Then
                                GetNumColumn_FromFieldName = NColumn + 1
                            End If
                        Catch ex As Exception
                        End Try
                    ElseIf InStr(cChild, "System.Windows.Controls.TextBlock") > 0 Then
                        Try
                            Dim TBlockCorrente As TextBlock = VisualTreeHelper.GetChild(cContPres, 0)
                            If Conv(TBlockCorrente.Tag, VariantType.String, "") = Conv(NomeCampo, VariantType.String, "") Then
                                GetNumColumn_FromFieldName = NColumn + 1
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Function

    Private Sub List_View1_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles List_View1.MouseUp
        ' The field name recorded when the mouse entered a column becomes the confirmed one only
        ' on mouse up.
        MouseOnColonna_NomeCampo_OK = MouseOnColonna_NomeCampo_MOUSEENTER
    End Sub

    Private Sub List_View1_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles List_View1.SelectionChanged
        ' SelectedIndex is -1 when the selection is cleared, so the event is raised only for a
        ' real row.
        If ListView1.SelectedIndex >= 0 Then
            Dim dataRowView = CType(ListView1.SelectedItem, DataRowView)
            RaiseEvent Selection_Changed(dataRowView)
        End If
    End Sub

    Public Function GetRigheSelezionate() As System.Collections.IList
        GetRigheSelezionate = ListView1.SelectedItems
    End Function

    Private Sub CxtMenuGest_Mod_Click()
        ' Saved before the event so EventiGestioneRiga can fall back to it if SelectedIndex is -1.
        SalvaRigaEvento = ListView1.SelectedIndex + 1
        EventiGestioneRiga(0)
    End Sub
    Private Sub CxtMenuGest_Insert_Click()
        SalvaRigaEvento = ListView1.SelectedIndex + 1
        InserisciRigaPerAllowInsDel()
        EventiGestioneRiga(1)
    End Sub
    ''' <summary>
    ''' Only in "ALLOWINSDEL" style; the new row always goes to the end of the table, whatever row
    ''' is selected. Each column then gets a default by type: empty string, today's date, False, or
    ''' 0 for any other type.
    ''' </summary>
    Public Sub InserisciRigaPerAllowInsDel()
        If sStileListView = "ALLOWINSDEL" Then
            table.Rows.Add()
            Try
                Dim NRow = table.Rows.Count - 1
                Dim CurrR As DataRow = table.Rows(NRow)
                Dim NCol As Integer
                For NCol = 0 To table.Columns.Count - 1
                    Select Case table.Columns(NCol).DataType.ToString
                        Case "System.String"
                            CurrR(NCol) = ""
                        Case "System.DateTime"
                            CurrR(NCol) = Now.Date
                        Case "System.Boolean"
                            CurrR(NCol) = False
                        Case Else
                            CurrR(NCol) = 0
                    End Select
                Next
            Catch ex As Exception

            End Try
        End If
    End Sub
    Private Sub CxtMenuGest_Delete_Click()
        ' Saved before the delete, because once the row is removed SelectedIndex no longer points
        ' at it and EventiGestioneRiga uses this value instead.
        SalvaRigaEvento = ListView1.SelectedIndex + 1
        If sStileListView = "ALLOWINSDEL" Then
            Try
                '' Elimina la riga corrente
                Dim dataRowView = CType(ListView1.SelectedItem, DataRowView)
                ' DataRow.Delete marks the row as deleted, or removes it at once if it was added
                ' since the last AcceptChanges; either way it leaves the DataView the list shows.
                dataRowView.Row.Delete()
            Catch ex As Exception

            End Try
        End If
        ' Raised whether or not a row was removed from the table, so the event also fires in other
        ' styles.
        EventiGestioneRiga(2)
    End Sub
    Private Sub Btn_LW_InsertRow_Click(sender As Object, e As RoutedEventArgs)
        Dim Riga As String = Conv((ListView1.SelectedIndex + 1), VariantType.String, "")
        ' With no selection, SelectedIndex + 1 is "0", and the string-to-number comparison 0 <= 0
        ' shows the message instead of inserting.
        If Riga <= CDbl(0) Then
            Wpf_MessageBox("Selezionare una riga", "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
        Else
            CxtMenuGest_Insert_Click()
        End If
    End Sub

    Private Sub Btn_LW_InsertRowBelow_Click(sender As Object, e As RoutedEventArgs)
        ' Clearing the selection and SalvaRigaEvento makes EventiGestioneRiga use Items.Count + 1,
        ' so with 5 items the insert event gets row 6.
        ListView1.SelectedIndex = -1
        SalvaRigaEvento = 0
        Dim Riga As String = Conv((ListView1.Items.Count + 1), VariantType.String, "")
        If Riga >= CDbl(0) Then
            InserisciRigaPerAllowInsDel()
            EventiGestioneRiga(1)
        End If
    End Sub
    Private Sub Btn_LW_DeleteRow_Click(sender As Object, e As RoutedEventArgs)
        CxtMenuGest_Delete_Click()
    End Sub

    ''' <summary>
    ''' Works out the 1-based target row from the selection, then from SalvaRigaEvento, and only
    ''' then raises Row_KeyManagement. Any exception is swallowed.
    ''' </summary>
    Public Sub EventiGestioneRiga(ByVal Evento As Integer)
        'Evento = 0 per Modifica, 1 per Inserisci Riga Appena dopo quella selezionata, 2 per Elimina
        Try
            Dim NRiga As String = Conv((ListView1.SelectedIndex + 1), VariantType.String, "")
            ' Selection lost, for example after a delete: use the row number saved by the calling
            ' handler.
            If NRiga <= CDbl(0) Then NRiga = Conv(SalvaRigaEvento, VariantType.String, "")
            ' No row at all: an insert goes after the last item, while modify and delete show a
            ' message and stop without raising the event.
            If Conv(NRiga, VariantType.Integer, "") <= 0 Then
                If Evento = 1 Then
                    NRiga = Conv((ListView1.Items.Count + 1), VariantType.String, "")
                Else
                    Wpf_MessageBox("Selezionare una riga", "", System.Windows.Forms.MessageBoxButtons.OK, MessageBoxImage.None, MessageBoxResult.None, False, False)
                    NRiga = -1
                    Exit Sub
                End If
            End If

            Select Case Evento
                Case 1
                    ' NRiga is passed as a string holding the 1-based row number.
                    RaiseEvent Row_KeyManagement(ClsB_Base.Global.GlobalManagementFunction.MF_Insert, NRiga)
                Case 2
                    RaiseEvent Row_KeyManagement(ClsB_Base.Global.GlobalManagementFunction.MF_Delete, NRiga)
                Case 0
                    RaiseEvent Row_KeyManagement(ClsB_Base.Global.GlobalManagementFunction.MF_Modify, NRiga)
            End Select
        Catch ex As Exception

        End Try
    End Sub

    Public Sub New()
        Me.InitializeComponent()
        ' The main grid and the quick-insert button start hidden.
        MainGrid.Visibility = Windows.Visibility.Hidden
        BtnAllowInsRigheVeloce.Visibility = Windows.Visibility.Hidden
    End Sub

    Private Sub Btn_LW_SelAll_Click(sender As Object, e As RoutedEventArgs)
        SelTutteLeRighe()
    End Sub
End Class
