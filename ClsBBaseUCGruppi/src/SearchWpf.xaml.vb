' Shows a search dialog that lets the user pick one row from a database table, filtered by code
' and description text boxes. The constructor stores the query settings, labels the two filter
' boxes and runs an initial search right away. BtnOpen_Click builds the SELECT from the filters
' plus an optional extra condition and binds the result to the list control. Picking a row, either
' by the list's selection event or the OK handler, copies the code into CodRet and, when a column
' list was given, each named column into ValueRitorno. It then closes the dialog with a result.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports System.Windows.Media.Effects

Public Class SearchWpf
#Region " Dichiarazioni "
    Public TableName As String = ""
    Public CodeFieldName As String = ""
    Public DescFieldName As String = ""
    Public ValueCod As String = ""
    Public ValueDesc As String = ""
    Public Caption As String = ""
    Public ExternalWhere As String = ""
    ''' <summary>
    ''' Column headers, parallel to NomeCampi by index; a header's leading word also picks the
    ''' column's data type.
    ''' </summary>
    Public DescHeader() As String = Nothing
    Public NomeCampi() As String = Nothing
    ''' <summary>
    ''' Column widths in the same order as NomeCampi; a missing entry falls back to 100.
    ''' </summary>
    Public LunghezzaCampi() As Integer = Nothing
    ''' <summary>
    ''' Receives the chosen row's values at the same indexes as NomeCampi. It holds the caller's
    ''' array itself, so the caller sees these writes.
    ''' </summary>
    Public ValueRitorno() As String = Nothing
    ''' <summary>
    ''' Code of the chosen row, read from the column named by CodeFieldName without any table
    ''' prefix.
    ''' </summary>
    Public CodRet As String = ""
#End Region

#Region " Load "

    Public Sub New(ByVal iTableName As String, _
                   ByVal iCodeFieldName As String, _
                   ByVal iDescFieldName As String, _
                   ByVal iValueCod As String, _
                   ByVal iValueDesc As String, _
                   ByVal iCaption As String, _
                   ByVal iExternalWhere As String, _
                   Optional ByRef iDescHeader() As String = Nothing, _
                   Optional ByRef iNomeCampi() As String = Nothing, _
                   Optional ByRef iLunghezzaCampi() As Integer = Nothing, _
                   Optional ByRef iValueRitorno() As String = Nothing)


        InitializeComponent()

        ClsB_Base.GlobalF35.SetWindow(Me, "", True, True)
        ' Picking a row in the list confirms the dialog at once, without pressing OK.
        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        '*************************
        ' Initialize Parameters
        TableName = iTableName
        CodeFieldName = iCodeFieldName
        DescFieldName = iDescFieldName
        ValueCod = iValueCod
        ValueDesc = iValueDesc
        ' When both a code and a description are preset, both are dropped, so the first search
        ' runs with no filter; one preset value on its own still filters.
        If ValueCod <> "" And ValueDesc <> "" Then
            ValueCod = ""
            ValueDesc = ""
        End If
        Caption = iCaption

        ExternalWhere = iExternalWhere
        DescHeader = iDescHeader
        NomeCampi = iNomeCampi
        LunghezzaCampi = iLunghezzaCampi
        ValueRitorno = iValueRitorno

        '*************************
        ' Fill TextBoxes
        txtHeader.Text = Conv(Caption, VariantType.String)

        '*************************
        'Imposta le Interfacce
        Try
            Dim I As Integer = 0
            ' Finds the headers of the code and description fields by matching NomeCampi entries.
            ' A missing or shorter array raises an error that the empty Catch absorbs, and the
            ' labels keep their defaults.
            For I = 0 To iDescHeader.Count - 1
                If iNomeCampi(I) = iCodeFieldName Then
                    LabelCod.Text = (iDescHeader(I))
                End If
                If iNomeCampi(I) = iDescFieldName Then
                    LabelDesc.Text = (iDescHeader(I))
                End If
            Next I
        Catch ex As Exception
        End Try

        '*************************
        TextCod.Text = Conv(ValueCod, VariantType.String)
        TextDesc.Text = Conv(ValueDesc, VariantType.String)

        ' Runs the search with the preset values, so the list is already filled when the window
        ' opens.
        BtnOpen_Click(Me, Nothing)


        ' The shadow is optional decoration; any failure applying it is ignored.
        Try
            Dim ds As New DropShadowEffect
            Me.Effect = ds
        Catch ex As Exception
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Pressing the left button anywhere on the window drags it.
    ''' </summary>
    Private Sub Info_MouseLeftButtonDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        Me.DragMove()
    End Sub

    Private Sub BtnOpen_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnOpen.Click
        ' The always-true condition lets every filter below be appended with " AND " whether or
        ' not an earlier one was added.
        Dim tmpWhere As String = " WHERE 0 = 0"

        If Conv(TextCod.Text, VariantType.String) <> "" Then
            ' A field name without a dot gets the table name in front. For example, COD on table
            ' ART gives "ART.COD LIKE …", while an already qualified X.COD is used as it stands.
            If InStr(CodeFieldName, ".") = 0 Then
                tmpWhere = tmpWhere + " AND " + TableName + "." + _
                           Conv(CodeFieldName, VariantType.String) + _
                           " LIKE " + CSQL(Conv(TextCod.Text, VariantType.String), ConvSQL.CHAR_CV, True)
            Else
                tmpWhere = tmpWhere + " AND " + Conv(CodeFieldName, VariantType.String) + _
                           " LIKE " + CSQL(Conv(TextCod.Text, VariantType.String), ConvSQL.CHAR_CV, True)
            End If
        End If

        If Conv(TextDesc.Text, VariantType.String) <> "" Then
            If InStr(DescFieldName, ".") = 0 Then
                tmpWhere = tmpWhere + " AND " + TableName + "." + _
                           Conv(DescFieldName, VariantType.String) + _
                           " LIKE " + CSQL(Conv(TextDesc.Text, VariantType.String), ConvSQL.CHAR_CV, True)
            Else
                tmpWhere = tmpWhere + " AND " + Conv(DescFieldName, VariantType.String) + _
                           " LIKE " + CSQL(Conv(TextDesc.Text, VariantType.String), ConvSQL.CHAR_CV, True)
            End If
        End If

        ' ExternalWhere is pasted in verbatim, so it must be a valid SQL condition on its own.
        If ExternalWhere <> "" Then
            tmpWhere = tmpWhere & " AND " & ExternalWhere
        End If

        ' The sort uses DescFieldName exactly as given, without adding the table prefix.
        tmpWhere = tmpWhere + " ORDER BY " + Conv(DescFieldName, VariantType.String)

        '*************************
        ' Refill
        Dim SQL As String = ""
        SQL = SQL + "SELECT " + Conv(CodeFieldName, VariantType.String) + "," + Conv(DescFieldName, VariantType.String) + _
              " FROM " + Conv(TableName, VariantType.String)
        SQL = SQL & tmpWhere

        Dim I As Integer

        ' A caller-supplied column list replaces the SELECT list, but the same FROM and
        ' WHERE/ORDER BY are reused.
        If NomeCampi Is Nothing = False Then
            SQL = "SELECT "
            For I = 0 To NomeCampi.Count - 1
                If Conv(NomeCampi(I), VariantType.String) <> "" Then
                    SQL = SQL + Conv(NomeCampi(I), VariantType.String) + ", "
                End If
            Next I
            ' Drops the trailing ", " left by the loop. For example, NomeCampi {"A","","B"} gives
            ' "SELECT A, B, ", which is trimmed to "SELECT A, B"; empty names are skipped.
            SQL = Mid(SQL, 1, Len(SQL) - 2)

            SQL = SQL + " FROM " + Conv(TableName, VariantType.String)
            SQL = SQL & tmpWhere
        End If

        Dim DBT As New DBMaster
        DBT.Open(, , SQL)

        ' The list receives the query's DataSet before the connection object is closed below.
        UC_ListWiew.SetControl(DBT.DS)

        DBT.Close()
        DBT = Nothing

        '***************************************
        ' Se non hanno messo tracciato allora lo carico con codice descrizione
        If NomeCampi Is Nothing = True Then
            ' With no column list, only code and description are shown, with fixed widths of 100
            ' and 270.
            UC_ListWiew.AddColumn(Conv(CodeFieldName, VariantType.String), 100, "Codice", GetType(String), True)
            UC_ListWiew.AddColumn(Conv(DescFieldName, VariantType.String), 270, "Descrizione", GetType(String), True)
        Else
            For I = 0 To NomeCampi.Count - 1
                If Conv(NomeCampi(I), VariantType.String) <> "" Then
                    Dim tmpLunghezza As Int32 = 100
                    Try
                        If LunghezzaCampi Is Nothing = False Then
                            ' If LunghezzaCampi is shorter than NomeCampi, the error is caught and
                            ' the width stays 100.
                            tmpLunghezza = Conv(LunghezzaCampi(I), VariantType.Integer)
                        End If
                    Catch ex As Exception
                    End Try

                    ' The header's leading word decides the type. "Data…" gives a Date column,
                    ' "Importo…" and "Prezzo…" give Double and "QTA…" gives Single, the last three
                    ' with the shared number formats; anything else is a String.
                    If Mid(DescHeader(I), 1, 4) = "Data" Then
                        UC_ListWiew.AddColumn(Conv(NomeCampi(I), VariantType.String), tmpLunghezza, _
                                              DescHeader(I), GetType(Date), True)
                    ElseIf Mid(DescHeader(I), 1, 7) = "Importo" Then
                        UC_ListWiew.AddColumn(Conv(NomeCampi(I), VariantType.String), tmpLunghezza, _
                                              DescHeader(I), GetType(Double), True, , , , _
                                              GetGBL_FORMAT_DOUBLE_S)
                    ElseIf Mid(DescHeader(I), 1, 6) = "Prezzo" Then
                        UC_ListWiew.AddColumn(Conv(NomeCampi(I), VariantType.String), tmpLunghezza, _
                                              DescHeader(I), GetType(Double), True, , , , _
                                              GetGBL_FORMAT_DOUBLE_S)
                    ElseIf Mid(DescHeader(I), 1, 3) = "QTA" Then
                        UC_ListWiew.AddColumn(Conv(NomeCampi(I), VariantType.String), tmpLunghezza, _
                                              DescHeader(I), GetType(Single), True, , , , _
                                              GetGBL_FORMAT_SINGLE_S)
                    Else
                        UC_ListWiew.AddColumn(Conv(NomeCampi(I), VariantType.String), tmpLunghezza, _
                                              DescHeader(I), GetType(String), True)
                    End If

                End If
            Next I
        End If


        UC_ListWiew.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub btnOk_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        '###' Selezionati
        Dim ListaOK As IList = UC_ListWiew.GetRigheSelezionate()
        Dim tmpDRV As DataRowView
        Dim tmpNomeColonna As String = Conv(CodeFieldName, VariantType.String)
        ' DataRowView columns carry no table prefix, so "ART.COD" is cut after the dot: posPunto
        ' is 4, leaving "COD".
        Dim posPunto As Integer = InStr(tmpNomeColonna, ".")
        If posPunto > 0 Then
            tmpNomeColonna = Mid(tmpNomeColonna, posPunto + 1)
        End If

        ' Only the first selected row is used; Exit For ends the loop after copying it, and an
        ' empty selection leaves CodRet unchanged.
        For i = 0 To ListaOK.Count - 1
            tmpDRV = ListaOK(i)

            CodRet = tmpDRV.Item(Conv(tmpNomeColonna, VariantType.String))

            ' Any error copying the extra columns is absorbed, so CodRet is still returned and the
            ' dialog still closes.
            Try
                If NomeCampi Is Nothing = False Then
                    For J = 0 To NomeCampi.Count - 1
                        If Conv(NomeCampi(J), VariantType.String) <> "" Then
                            ValueRitorno(J) = Conv(tmpDRV.Item(Conv(NomeCampi(J), VariantType.String)), VariantType.String)
                        End If
                    Next J
                End If
            Catch ex As Exception
            End Try

            Exit For
        Next

        ' Setting DialogResult closes a window opened with ShowDialog and gives the caller its
        ' return value.
        Me.DialogResult = True
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        Me.DialogResult = False
    End Sub

    Public Sub LV_Selection_Click(DRV As DataRowView)
        Dim tmpNomeColonna As String
        Dim posPunto As Integer

        ' Same prefix stripping as the OK handler, so both ways of choosing fill CodRet the same
        ' way.
        tmpNomeColonna = Conv(CodeFieldName, VariantType.String)
        posPunto = InStr(tmpNomeColonna, ".")
        If posPunto > 0 Then
            tmpNomeColonna = Mid(tmpNomeColonna, posPunto + 1)
        End If

        CodRet = DRV.Item(Conv(tmpNomeColonna, VariantType.String))
        If NomeCampi Is Nothing = False Then
            For I = 0 To NomeCampi.Count - 1
                If Conv(NomeCampi(I), VariantType.String) <> "" Then
                    ' Unlike the OK path, this copy has no Try, so a missing column or a
                    ' ValueRitorno shorter than NomeCampi raises an error here.
                    ValueRitorno(I) = Conv(DRV.Item(Conv(NomeCampi(I), VariantType.String)), VariantType.String)
                End If
            Next I
        End If
        ' True tells the caller that CodRet and ValueRitorno now hold the chosen row.
        Me.DialogResult = True
    End Sub

    Private Sub TextCod_TextChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TextCod.TextChanged
        Dim tmp As String = ""
    End Sub
End Class
