' Lets the user choose which entries along the second dimension of the parent form's Matrix to
' keep, then replaces that matrix with a reduced copy. Load fills ListBoxHeader with every header
' in row 0, and fills ListBoxAll and ListBoxSelez only with headers not named in NonNumColumn. The
' buttons and double-clicks move names between ListBoxAll and ListBoxSelez, and each change ends
' with VerificaRigheSelezionate. BtnOK_Click writes the new Matrix, Title_X and ValueMinPieChart
' back to fPadre, so fPadre is expected to be assigned before the form loads.
Imports ClsB_Base.[Global]

Public Class DiagramsForm_SelectColumn
    ''' <summary>
    ''' Parent form whose Matrix is read and replaced; element (0, k) is the header for index k of
    ''' the second dimension.
    ''' </summary>
    Public fPadre As DiagramsForm = Nothing

#Region "INIT"
    Private Sub DiagramsForm_SelectColumn_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        If fPadre Is Nothing Then Me.Close()

        ClsB_Base.Form.SetForm(Me, fPadre.Text, True)

        Dim c As Integer = 0 'colonna
        Dim bOK As Boolean = False
        Dim sName As String = ""

        'raccogli tutti le colonne
        For c = 1 To UBound(fPadre.Matrix, 2) 'colonna

            'aggiungi elementi alla lista
            ListBoxHeader.Items.Add(Conv(fPadre.Matrix(0, c), VariantType.String))

            ' The name comparison ignores case, so "abc" in NonNumColumn excludes a header "ABC";
            ' excluded headers still appear in ListBoxHeader.
            bOK = False
            For Each sName In fPadre.NonNumColumn
                If UCase(Conv(fPadre.Matrix(0, c), VariantType.String)) = UCase(sName) Then
                    bOK = True
                End If
            Next
            If bOK = False Then
                'aggiungi elementi alla lista
                ListBoxAll.Items.Add(Conv(fPadre.Matrix(0, c), VariantType.String))
                ListBoxSelez.Items.Add(Conv(fPadre.Matrix(0, c), VariantType.String))
            End If

        Next

        VerificaRigheSelezionate()
    End Sub

    Sub VerificaRigheSelezionate()
        LabelValMin.Visible = False
        TxtValMin.Visible = False

        ' The minimum-value field is shown only when exactly one column is selected; BtnOK_Click
        ' reads it into ValueMinPieChart.
        If ListBoxSelez.Items.Count = 1 Then
            LabelValMin.Visible = True
            TxtValMin.Visible = True
        End If

    End Sub
#End Region

#Region "CLICK"
    'COLONNE
    Private Sub BtnSelAll_Click(sender As Object, e As System.EventArgs) Handles BtnSelAll.Click
        Dim k As Integer
        ' Clearing first keeps repeated Select All presses from adding duplicates.
        ListBoxSelez.Items.Clear()

        For k = 0 To ListBoxAll.Items.Count - 1
            'aggiungi elementi alla lista
            ListBoxSelez.Items.Add(ListBoxAll.Items(k))
        Next

        VerificaRigheSelezionate()
    End Sub

    Private Sub BtnSelez_Click(sender As Object, e As System.EventArgs) Handles BtnSelez.Click
        Dim k As Integer

        'Verifica che non esista già
        Try
            ' Compares the text of the current ListBoxAll selection with each chosen entry; any
            ' exception here is swallowed and the add continues to the null check.
            For k = 0 To ListBoxSelez.Items.Count - 1
                If Conv(Me.ListBoxSelez.Items(k), VariantType.String) = Conv(Me.ListBoxAll.Text, VariantType.String) Then
                    Messaggio(Conv(Me.ListBoxAll.Text, VariantType.String) + " " + Traduci("già selezionato"))
                    Exit Sub
                End If
            Next
        Catch ex As Exception

        End Try

        If ListBoxAll.SelectedItem Is Nothing Then
            Messaggio("Selezionare la riga da aggiungere")
            Exit Sub
        End If

        'aggiungi elementi alla lista
        ListBoxSelez.Items.Add(ListBoxAll.SelectedItem)
        'fine aggiungi
        VerificaRigheSelezionate()
    End Sub

    Private Sub BtnDel_Click(sender As Object, e As System.EventArgs) Handles BtnDel.Click
        If ListBoxSelez.SelectedItem Is Nothing Then
            Messaggio("Selezionare la riga da eliminare")
            Exit Sub
        End If

        ListBoxSelez.Items.Remove(ListBoxSelez.SelectedItem)

        VerificaRigheSelezionate()
    End Sub

    Private Sub BtnDelAll_Click(sender As Object, e As System.EventArgs) Handles BtnDelAll.Click
        ListBoxSelez.Items.Clear()

        VerificaRigheSelezionate()
    End Sub

    'DOPPIO CLICK
    Private Sub ListBoxAll_DoubleClick(sender As Object, e As System.EventArgs) Handles ListBoxAll.DoubleClick
        ' The handlers called here do not read their arguments, so passing Nothing is harmless.
        BtnSelez_Click(Me, Nothing)
    End Sub

    Private Sub ListBoxSelez_DoubleClick(sender As Object, e As System.EventArgs) Handles ListBoxSelez.DoubleClick
        BtnDel_Click(Me, Nothing)
    End Sub

    Private Sub BtnOK_Click(sender As Object, e As System.EventArgs) Handles BtnOK.Click
        Dim i As Integer = 0
        Dim c As Integer = 0 'colonna
        Dim r As Integer = 0
        Dim s As Object

        'righe
        Dim al As New ArrayList 'righe avanzate selezionate
        al.Clear()

        'colonne
        Dim al_c As ArrayList 'colonne selezionate
        Dim matrix2(,) As String

        '---------------------------------------------------------------------
        'ricostruisce la griglia selezionando solo le righe e colonne selez.
        '---------------------------------------------------------------------

        'RIGHE ---------------------------------------
        'creo elenco con geni selezionati
        For r = 0 To UBound(fPadre.Matrix, 2)
            ' Indices whose header matches a name selected in ListBoxHeader are collected; Exit
            ' For adds each index at most once.
            For Each s In ListBoxHeader.SelectedItems
                'modificato cambiamento n.61
                If Conv(s, VariantType.String) = Conv(fPadre.Matrix(0, r), VariantType.String) Then
                    al.Add(r) 'aggiungi elementi alla lista
                    Exit For
                End If
            Next
        Next

        'COLONNE -----------------------------------------
        al_c = New ArrayList 'colonne selezionate
        al_c.Clear()

        'colonne scelte
        For i = 0 To ListBoxSelez.Items.Count - 1
            ' There is no early exit here, so if two entries share the header "A", selecting "A"
            ' once adds both indices.
            For r = 0 To UBound(fPadre.Matrix, 2)
                If Conv(ListBoxSelez.Items(i), VariantType.String) = Conv(fPadre.Matrix(0, r), VariantType.String) Then
                    al_c.Add(r) 'aggiungi elementi alla lista
                End If
            Next
        Next

        'incolla senza spazi vuoti; se abbiamo strumenti da clsB_Base incolla dopo ogni rigo
        If al_c.Count < 1 Then
            Messaggio("Selezionare almeno una riga ( [Click]+[Shift-Click] per selezionare un blocco di righe )")
            Exit Sub
        End If

        Dim c_new As Integer 'colonna


        'avvia incolla
        ReDim matrix2(UBound(fPadre.Matrix, 1), al_c.Count)
        c = 0
        r = 0

        For c = 0 To UBound(fPadre.Matrix, 1) 'colonne
            matrix2(c, 0) = Conv(fPadre.Matrix(c, 0), VariantType.String) 'intestazione

            'intestazione da considerare
            For Each r In al

                ' Each value is appended with a trailing space. For example, "X" with al = {2} and
                ' Matrix(c, 2) = "5" becomes "X5 ".
                matrix2(c, 0) = matrix2(c, 0) + Conv(fPadre.Matrix(c, r), VariantType.String) + " "
            Next

            ' Reset for every row, so the values fill slots 1 to al_c.Count in ListBoxSelez order.
            c_new = 0
            For Each r In al_c
                c_new += 1
                matrix2(c, c_new) = Conv(fPadre.Matrix(c, r), VariantType.String)
            Next
        Next

        ' Title_X changes only when the combined label at (0, 0) is not empty.
        If Conv(matrix2(0, 0), VariantType.String) <> "" Then fPadre.Title_X = matrix2(0, 0)

        fPadre.Matrix = matrix2

        'Valore minimo per Grafico a Torta
        fPadre.ValueMinPieChart = Conv(TxtValMin.Text, VariantType.Double)

        Me.Close()
    End Sub

#End Region
End Class
