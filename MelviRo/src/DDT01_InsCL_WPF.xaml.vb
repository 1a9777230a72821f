' A WPF dialog that edits one article's processing cycle for a given number of pieces: the raw
' material code and quantity, the article type, the notes and up to eight rows, each with a
' variant, a work centre combo and a time. The caller sets CodArt, DescArt and QtaPezzi before the
' window loads, because the Loaded handler reads them for the header and then calls LeggiMaga.
' LeggiMaga loads the Maga record and shows its stored per-piece quantity and times multiplied by
' QtaPezzi. On save, btnOk_Click divides the edited totals by QtaPezzi, rounds them, rebuilds the
' cycle list from the eight rows and saves the record.
Imports Microsoft.VisualBasic
Imports System.Windows
Imports ClsB_Base
Imports LormeTo
Imports GarroNor


Public Class ProcessCycleWindow

    ''' <summary>
    ''' Article code the Maga record is loaded by; it must be set before the window loads.
    ''' </summary>
    Public CodArt As String = ""
    Public DescArt As String = ""
    ''' <summary>
    ''' Number of pieces the dialog works on: shown values are stored per-piece values multiplied by
    ''' it, and saved values are divided by it.
    ''' </summary>
    Public QtaPezzi As Single = 1
    ''' <summary>
    ''' Record loaded in LeggiMaga and written back in btnOk_Click; btnOk_Click relies on LeggiMaga
    ''' having run first.
    ''' </summary>
    Private ClsMaga As Maga

    Private Sub DDT01_InsCL_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "", True, True)

        GeaForm.VerificaCodiceIdentificazione(False)

        UC_MenuBarPopup.SetControl(False, True, False)
        ' Routes the menu bar's save and exit events to the same handlers that confirm-and-save or
        ' cancel the dialog.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        ' Header reads like "Lavorazioni per n.4 <description> [<code>]", built from the three
        ' public fields set by the caller.
        txtHeader.Text = "Lavorazioni per n." + Conv(QtaPezzi, VariantType.String, "") + " " + Conv(DescArt, VariantType.String, "") + " [" + Conv(CodArt, VariantType.String, "") + "]"

        ALRINO.SetLinkTables(LinkTableCodMP, GEA_SetLinkTable.Magaz, "Materia Prima", "", True, True, False)

        ' The combos are filled before LeggiMaga runs, because LeggiMaga selects values in them
        ' and needs their items to be there.
        Gea.SetComboBox_TipoArt(ComboTipoArt)
        Gea.SetComboBox_Variante(ComboVariante1)
        Gea.SetComboBox_Variante(ComboVariante2)
        Gea.SetComboBox_Variante(ComboVariante3)
        Gea.SetComboBox_Variante(ComboVariante4)
        Gea.SetComboBox_Variante(ComboVariante5)
        Gea.SetComboBox_Variante(ComboVariante6)
        Gea.SetComboBox_Variante(ComboVariante7)
        Gea.SetComboBox_Variante(ComboVariante8)
        Gea.SetComboBox_DALRIVIK(ComboDALRIVIK1)
        Gea.SetComboBox_DALRIVIK(ComboDALRIVIK2)
        Gea.SetComboBox_DALRIVIK(ComboDALRIVIK3)
        Gea.SetComboBox_DALRIVIK(ComboDALRIVIK4)
        Gea.SetComboBox_DALRIVIK(ComboDALRIVIK5)
        Gea.SetComboBox_DALRIVIK(ComboDALRIVIK6)
        Gea.SetComboBox_DALRIVIK(ComboDALRIVIK7)
        Gea.SetComboBox_DALRIVIK(ComboDALRIVIK8)

        ' Rows with no stored cycle keep "0", so the save loop always has a number to convert in
        ' each of the eight boxes.
        TextBox1.Text = "0"
        TextBox2.Text = "0"
        TextBox3.Text = "0"
        TextBox4.Text = "0"
        TextBox5.Text = "0"
        TextBox6.Text = "0"
        TextBox7.Text = "0"
        TextBox8.Text = "0"

        ' Runs last so the loaded record replaces the defaults set above.
        LeggiMaga()

    End Sub

    ''' <summary>
    ''' Loads the record for CodArt and copies its values into the controls, scaling quantity and
    ''' times from per piece to the whole batch.
    ''' </summary>
    Public Sub LeggiMaga()

        ClsMaga = New Maga(CodArt, True, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
        ' A code with no stored record still gets a usable object, with a default description of
        ' "Lavorazione " followed by today's date, so saving creates it.
        If Not ClsMaga.Exist Then ClsMaga.Descri = "Lavorazione " & Now.Date

        LinkTableCodMP.TxtCod.Text = Conv(ClsMaga.Cicli_Deriv_Cod, VariantType.String, "")
        ' Example: a stored per-piece quantity of 2.5 with QtaPezzi = 4 is shown as 10.
        TextBoxQtaMP.Text = Conv(ClsMaga.Cicli_Deriv_Qta * QtaPezzi, VariantType.String, "")
        ComboTipoArt.Text = Conv(ClsMaga.TipoArt, VariantType.String, "")
        TxtNote.Text = Conv(ClsMaga.NOTE, VariantType.String, "")

        Dim mCicliLavorazione As Maga_CicliLavorazione
        Dim n As Integer = 0
        ' Cycles fill the eight rows in list order; Select Case has no Case Else, so any cycle
        ' after the eighth is not shown.
        For Each mCicliLavorazione In ClsMaga.CicliLavoraziones
            n = n + 1
            Select Case n
                Case 1
                    Form.SetComboBox_Value(ComboVariante1, Conv(mCicliLavorazione.Variante, VariantType.String, ""))
                    Form.SetComboBox_Value(ComboDALRIVIK1, Conv(mCicliLavorazione.CDL, VariantType.String, ""))
                    ' The stored time is per piece; a stored 0.75 with QtaPezzi = 4 is shown as 3.
                    TextBox1.Text = Conv(mCicliLavorazione.TLav * QtaPezzi, VariantType.String, "")
                Case 2
                    Form.SetComboBox_Value(ComboVariante2, Conv(mCicliLavorazione.Variante, VariantType.String, ""))
                    Form.SetComboBox_Value(ComboDALRIVIK2, Conv(mCicliLavorazione.CDL, VariantType.String, ""))
                    TextBox2.Text = Conv(mCicliLavorazione.TLav * QtaPezzi, VariantType.String, "")
                Case 3
                    Form.SetComboBox_Value(ComboVariante3, Conv(mCicliLavorazione.Variante, VariantType.String, ""))
                    Form.SetComboBox_Value(ComboDALRIVIK3, Conv(mCicliLavorazione.CDL, VariantType.String, ""))
                    TextBox3.Text = Conv(mCicliLavorazione.TLav * QtaPezzi, VariantType.String, "")
                Case 4
                    Form.SetComboBox_Value(ComboVariante4, Conv(mCicliLavorazione.Variante, VariantType.String, ""))
                    Form.SetComboBox_Value(ComboDALRIVIK4, Conv(mCicliLavorazione.CDL, VariantType.String, ""))
                    TextBox4.Text = Conv(mCicliLavorazione.TLav * QtaPezzi, VariantType.String, "")
                Case 5
                    Form.SetComboBox_Value(ComboVariante5, Conv(mCicliLavorazione.Variante, VariantType.String, ""))
                    Form.SetComboBox_Value(ComboDALRIVIK5, Conv(mCicliLavorazione.CDL, VariantType.String, ""))
                    TextBox5.Text = Conv(mCicliLavorazione.TLav * QtaPezzi, VariantType.String, "")
                Case 6
                    Form.SetComboBox_Value(ComboVariante6, Conv(mCicliLavorazione.Variante, VariantType.String, ""))
                    Form.SetComboBox_Value(ComboDALRIVIK6, Conv(mCicliLavorazione.CDL, VariantType.String, ""))
                    TextBox6.Text = Conv(mCicliLavorazione.TLav * QtaPezzi, VariantType.String, "")
                Case 7
                    Form.SetComboBox_Value(ComboVariante7, Conv(mCicliLavorazione.Variante, VariantType.String, ""))
                    Form.SetComboBox_Value(ComboDALRIVIK7, Conv(mCicliLavorazione.CDL, VariantType.String, ""))
                    TextBox7.Text = Conv(mCicliLavorazione.TLav * QtaPezzi, VariantType.String, "")
                Case 8
                    Form.SetComboBox_Value(ComboVariante8, Conv(mCicliLavorazione.Variante, VariantType.String, ""))
                    Form.SetComboBox_Value(ComboDALRIVIK8, Conv(mCicliLavorazione.CDL, VariantType.String, ""))
                    TextBox8.Text = Conv(mCicliLavorazione.TLav * QtaPezzi, VariantType.String, "")
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Closes the dialog with a False result and saves nothing.
    ''' </summary>
    Private Sub btnCancel_Click()

        Me.DialogResult = False

    End Sub

    ''' <summary>
    ''' Asks for confirmation, converts the shown batch totals back to per-piece values, replaces
    ''' the cycle list with the filled rows, and saves.
    ''' </summary>
    Private Sub btnOk_Click()

        Dim mMsg As String
        mMsg = Traduci("Si vuole salvare il ciclo di lavorazione ?", GlobalLanguage.Corrente, True, True, False)
        ' Leaves without changes unless the user picks Yes; the default button is the second one
        ' (No).
        If Wpf_MessageBox(mMsg, Me.Title, Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question, Forms.MessageBoxDefaultButton.Button2, False, False) <> Forms.DialogResult.Yes Then Exit Sub

        ClsMaga.Cicli_Deriv_Cod = Conv(LinkTableCodMP.TxtCod.Text, VariantType.String, "")
        ' Reverses the scaling done in LeggiMaga: with QtaPezzi = 4, an entered 10 becomes 2.5,
        ' passed through Arrotonda with 0.01.
        ClsMaga.Cicli_Deriv_Qta = Arrotonda(Conv(TextBoxQtaMP.Text, VariantType.Single, "") / QtaPezzi, 0.01F, False)
        ClsMaga.TipoArt = Conv(ComboTipoArt.Text, VariantType.String, "")
        ClsMaga.NOTE = Conv(TxtNote.Text, VariantType.String, "")

        Dim newCicliLavorazione As New Maga_CicliLavorazione
        ' The list is cleared and rebuilt only from the eight rows, so any stored cycle beyond the
        ' eighth, which the form never showed, is not kept.
        ClsMaga.CicliLavoraziones.Clear()
        For t = 1 To 8
            Dim val_Variante As String = ""
            Dim val_CDL As String = ""
            Dim val_TLav As Single = 0
            Select Case t
                Case 1
                    val_Variante = Form.GetComboBox_Value(ComboVariante1, True)
                    val_CDL = Form.GetComboBox_Value(ComboDALRIVIK1, True)
                    val_TLav = Conv(TextBox1.Text, VariantType.Single, "")
                Case 2
                    val_Variante = Form.GetComboBox_Value(ComboVariante2, True)
                    val_CDL = Form.GetComboBox_Value(ComboDALRIVIK2, True)
                    val_TLav = Conv(TextBox2.Text, VariantType.Single, "")
                Case 3
                    val_Variante = Form.GetComboBox_Value(ComboVariante3, True)
                    val_CDL = Form.GetComboBox_Value(ComboDALRIVIK3, True)
                    val_TLav = Conv(TextBox3.Text, VariantType.Single, "")
                Case 4
                    val_Variante = Form.GetComboBox_Value(ComboVariante4, True)
                    val_CDL = Form.GetComboBox_Value(ComboDALRIVIK4, True)
                    val_TLav = Conv(TextBox4.Text, VariantType.Single, "")
                Case 5
                    val_Variante = Form.GetComboBox_Value(ComboVariante5, True)
                    val_CDL = Form.GetComboBox_Value(ComboDALRIVIK5, True)
                    val_TLav = Conv(TextBox5.Text, VariantType.Single, "")
                Case 6
                    val_Variante = Form.GetComboBox_Value(ComboVariante6, True)
                    val_CDL = Form.GetComboBox_Value(ComboDALRIVIK6, True)
                    val_TLav = Conv(TextBox6.Text, VariantType.Single, "")
                Case 7
                    val_Variante = Form.GetComboBox_Value(ComboVariante7, True)
                    val_CDL = Form.GetComboBox_Value(ComboDALRIVIK7, True)
                    val_TLav = Conv(TextBox7.Text, VariantType.Single, "")
                Case 8
                    val_Variante = Form.GetComboBox_Value(ComboVariante8, True)
                    val_CDL = Form.GetComboBox_Value(ComboDALRIVIK8, True)
                    val_TLav = Conv(TextBox8.Text, VariantType.Single, "")
            End Select
            ' A row is saved only when its variant is selected; the work centre and time of a row
            ' with an empty variant are ignored.
            If val_Variante <> "" Then
                newCicliLavorazione.Variante = val_Variante
                newCicliLavorazione.CDL = val_CDL
                ' With QtaPezzi = 4, an entered time of 3 is saved as 0.75 per piece.
                newCicliLavorazione.TLav = Arrotonda(val_TLav / QtaPezzi, 0.01F, False)
                ' Every saved row gets TipoCalc 0, whatever value the loaded cycle had.
                newCicliLavorazione.TipoCalc = 0
                ClsMaga.CicliLavoraziones.Add(newCicliLavorazione, Nothing, Nothing, Nothing)
            End If
        Next

        ' The record is saved before DialogResult is set to True, so a True result tells the
        ' caller the save call has already run.
        ClsMaga.Salva(True, Nothing, Nothing, "", True, False)
        Me.DialogResult = True

    End Sub


End Class
