' Lets the user view and edit up to five components of an article's bill of materials, with
' quantities scaled to a given number of pieces. On load the window fills five code pickers and
' quantity boxes, first from the caller-set CodComp fields with zero quantities, then from the
' article's stored rows read by LeggiMaga. ClsMaga, created in LeggiMaga, is the record that
' btnOk_Click later rebuilds and saves, so saving depends on the load having run. Quantities are
' shown multiplied by QtaPezzi and stored divided by it.
Imports ClsB_Base
Imports LormeTo
Imports GarroNor

Public Class BomComponentWindow

    Public CodArt As String = "", DescArt As String = ""
    ''' <summary>
    ''' Number of pieces the shown quantities refer to; each displayed quantity is the stored
    ''' per-piece quantity times this, and saving divides by it, so a zero value would divide by
    ''' zero.
    ''' </summary>
    Public QtaPezzi As Single = 1
    ''' <summary>
    ''' Initial component codes set by the caller before the window is shown; any row that the
    ''' stored bill of materials fills replaces them.
    ''' </summary>
    Public CodComp1 As String = "", CodComp2 As String = "", CodComp3 As String = "", _
           CodComp4 As String = "", _
           CodComp5 As String = ""
    ''' <summary>
    ''' Record of the article CodArt, loaded in LeggiMaga; its component list is cleared, refilled
    ''' and saved by btnOk_Click.
    ''' </summary>
    Private ClsMaga As LormeTo.Maga

    Private Sub DDT01_InsDB_WPF_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
        GlobalF35.SetWindow(Me, "", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)
        UC_MenuBarPopup.SetControl(False, True, False)
        ' The menu bar's save and exit actions are routed to the OK and Cancel handlers, which
        ' close the dialog by setting DialogResult.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        '------------------------------
        txtHeader.Text = "Componenti usati per n." + Conv(QtaPezzi, VariantType.String, "") + " " + Conv(DescArt, VariantType.String, "") + " [" + Conv(CodArt, VariantType.String, "") + "]"
        '------------------------------
        ALRINO.SetLinkTables(LinkTable1, GEA_SetLinkTable.Magaz, "Componente", "", True, True, False)
        ALRINO.SetLinkTables(LinkTable2, GEA_SetLinkTable.Magaz, "Componente", "", True, True, False)
        ALRINO.SetLinkTables(LinkTable3, GEA_SetLinkTable.Magaz, "Componente", "", True, True, False)
        ALRINO.SetLinkTables(LinkTable4, GEA_SetLinkTable.Magaz, "Componente", "", True, True, False)
        ALRINO.SetLinkTables(LinkTable5, GEA_SetLinkTable.Magaz, "Componente", "", True, True, False)
        LinkTable1.TxtCod.Text = CodComp1
        LinkTable2.TxtCod.Text = CodComp2
        LinkTable3.TxtCod.Text = CodComp3
        LinkTable4.TxtCod.Text = CodComp4
        LinkTable5.TxtCod.Text = CodComp5
        '------------------------------
        TextBox1.Text = "0"
        TextBox2.Text = "0"
        TextBox3.Text = "0"
        TextBox4.Text = "0"
        TextBox5.Text = "0"
        '------------------------------
        LeggiMaga()
    End Sub

    Sub LeggiMaga()
        '------------------------
        ClsMaga = New LormeTo.Maga(CodArt, True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        ' For an article not yet stored, the description passed by the caller is set on the new
        ' record so it is saved with it.
        If Not ClsMaga.Exist Then
            ClsMaga.Descri = DescArt
        End If
        '-----------------------
        Dim BaseMat As Maga_DistintaBase
        Dim riga As Integer = 0
        ' Rows are placed in order. A sixth or later row is not shown, and because saving clears
        ' the list and re-adds at most five rows, such rows are dropped on save.
        For Each BaseMat In ClsMaga.DistintaBases
            riga += 1
            Select Case riga
                Case 1
                    LinkTable1.TxtCod.Text = Conv(BaseMat.CodFiglio, VariantType.String, "")
                    ' Example: a stored Qta of 0.5 with QtaPezzi 4 is shown as 2.
                    TextBox1.Text = Conv(BaseMat.Qta * QtaPezzi, VariantType.String, "")
                Case 2
                    LinkTable2.TxtCod.Text = Conv(BaseMat.CodFiglio, VariantType.String, "")
                    TextBox2.Text = Conv(BaseMat.Qta * QtaPezzi, VariantType.String, "")
                Case 3
                    LinkTable3.TxtCod.Text = Conv(BaseMat.CodFiglio, VariantType.String, "")
                    TextBox3.Text = Conv(BaseMat.Qta * QtaPezzi, VariantType.String, "")
                Case 4
                    LinkTable4.TxtCod.Text = Conv(BaseMat.CodFiglio, VariantType.String, "")
                    TextBox4.Text = Conv(BaseMat.Qta * QtaPezzi, VariantType.String, "")
                Case 5
                    LinkTable5.TxtCod.Text = Conv(BaseMat.CodFiglio, VariantType.String, "")
                    TextBox5.Text = Conv(BaseMat.Qta * QtaPezzi, VariantType.String, "")
            End Select
        Next
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        Dim mystring As String = Traduci("Si vuole salvare la distinta base ?", GlobalLanguage.Corrente, True, True, False)
        ' The default button is No, so pressing Enter does not save; any answer other than Yes
        ' leaves the window open and the record unchanged.
        If GlobalF35.Wpf_MessageBox(mystring, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2, False, False) _
            = System.Windows.Forms.DialogResult.Yes Then
        Else
            Exit Sub
        End If
        '-----------------------
        ClsMaga.DistintaBases.Clear()
        Dim BaseMat As New Maga_DistintaBase
        For riga As Integer = 1 To 5
            Dim qta As Single = 0, CodComp As String = ""
            Select Case riga
                Case 1
                    CodComp = Conv(LinkTable1.TxtCod.Text, VariantType.String, "")
                    qta = Conv(TextBox1.Text, VariantType.Single, "")
                Case 2
                    CodComp = Conv(LinkTable2.TxtCod.Text, VariantType.String, "")
                    qta = Conv(TextBox2.Text, VariantType.Single, "")
                Case 3
                    CodComp = Conv(LinkTable3.TxtCod.Text, VariantType.String, "")
                    qta = Conv(TextBox3.Text, VariantType.Single, "")
                Case 4
                    CodComp = Conv(LinkTable4.TxtCod.Text, VariantType.String, "")
                    qta = Conv(TextBox4.Text, VariantType.Single, "")
                Case 5
                    CodComp = Conv(LinkTable5.TxtCod.Text, VariantType.String, "")
                    qta = Conv(TextBox5.Text, VariantType.Single, "")
            End Select
            If CodComp <> "" Then
                ' Converts back to a per-piece quantity: 2 entered with QtaPezzi 4 gives 0.5,
                ' which is then passed to Arrotonda with 0.01.
                BaseMat.Qta = CSng(Arrotonda(qta / QtaPezzi, 0.01F, False))
                BaseMat.CodFiglio = CodComp
                ' The description comes from the component's own record rather than from user
                ' input.
                Dim ClsMagaTmp As New LormeTo.Maga(CodComp, True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                BaseMat.Descri = ClsMagaTmp.Descri
                BaseMat.PosDis = ""
                BaseMat.Note = ""
                ClsMaga.DistintaBases.Add(BaseMat, Nothing, Nothing, Nothing)
            End If
        Next
        '-----------------------------
        If ClsMaga.DistintaBases.Count > 0 OrElse ClsMaga.Exist Then
            ClsMaga.Salva(True, Nothing, Nothing, "", True, False)
        End If

        Me.DialogResult = True
    End Sub

End Class
