' Records a set of takings lines with their VAT breakdown and posts them as one accounting
' movement. The user types a total or taxable amount with a VAT rate or exemption; CalcolaIva
' derives the other amounts, and InserAliq turns the fields into a GEA_ALIQUOTA line stored in
' VatEntries. BtnSelez_Up_Click adds a line and rebuilds the on-screen list. Saving takes the next
' progressive number for the chosen register and hands the date, the lines, that number and the
' series to Gea.Corrispettivi_Inser. Picking a takings type resets the register, series and
' account, then loads them from TA_TIPOCORRISPETTIVI.
Imports ClsB_BaseUC_Gruppi
Imports ClsB_Base
Imports ClsB_Base.DBFunct
Imports LormeTo
Imports GarroNor.ALRINO
Imports GarroNor

Imports System.Windows.Controls.Border
Imports System.Windows.Controls.Textblock


Partial Public Class CorrispettiviWindow

    '========================================
    '==    DICHIARAZIONI VARIABILI GLOBALI  ==
    '========================================
    Public NumMovCont As Long = 0
    ''' <summary>
    ''' Lines collected so far, one GEA_ALIQUOTA each. Saving posts all of them together, and the
    ''' collection is emptied when the window loads.
    ''' </summary>
    Public VatEntries As New Collection

    '========================================
    '==    EVENTI DEL FORM 
    '========================================
    Private Sub CONT02CO_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        '====== Impostazioni Form BASE ==========================
        '========================================================
        GlobalF35.SetWindow(Me, "", True, True)
        UC_MenuBarPopup.SetControl(False, True, False)
        ' The menu bar's save and exit commands run the same code as the OK and Cancel buttons.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click


        '====== Impostazioni Controlli dipendenti da azienda    ========
        '=============================================================!
        TxtTabProgrGest.Text = "ZC"

        ' The register code holds at most two characters and can only be changed by picking a
        ' takings type.
        TxtTabProgrGest.MaxLength = 2
        TxtTabProgrGest.IsEnabled = False

        TxtSerie.Text = ""

        TxtSerie.MaxLength = 1
        TxtSerie.IsEnabled = False

        ' The counterpart account starts as the global takings account. A takings type can replace
        ' it.
        SetLinkTables(LinkTableCodPC, GEA_SetLinkTable.Contropartita, "", "", True, True, False)
        LinkTableCodPC.TxtCod.Text = Gea.GetGBL_CONTOCORRISPETTIVI
        DateTimeDataReg.DateValue = Conv(Now.Date, VariantType.Date)

        Gea.SetComboBox_TipoCorrispettivo(ComboTipoCorr)
        Gea.SetComboBox_Esenzione(ComboEsenz)
        ClearCollection(VatEntries)
        '------------------------------------

        DateTimeDataReg.Focus()
    End Sub

    '====  Click sui bottoni della TOOLBAR
    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        Dim TabProgrGest As String
        Dim NumProgrGest As Long

        Wait(0.1)

        ' A line still sitting in the input fields is added first, so the user can save without
        ' pressing the add button.
        If VatEntries.Count = 0 Then
            BtnSelez_Up_Click(Me, Nothing)
        End If

        If VatEntries.Count = 0 Then
            Exit Sub
        Else
            TabProgrGest = TxtTabProgrGest.Text
            ' Next progressive number for the register code in TxtTabProgrGest, counted separately
            ' for each year of the registration date.
            NumProgrGest = Conv(Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", TabProgrGest, True, Year(Conv(DateTimeDataReg.DateValue, VariantType.Date))), VariantType.Long)

            NumMovCont = Gea.Corrispettivi_Inser(Conv(DateTimeDataReg.DateValue, VariantType.Date), _
                                                 VatEntries, _
                                                 NumProgrGest, _
                                                 "", _
                                                 Conv(TxtSerie.Text, VariantType.String))
            ' A movement number of zero means nothing was posted, so the dialog closes with False.
            If NumMovCont <> 0 Then Me.DialogResult = True Else Me.DialogResult = False
        End If

    End Sub

    '====== Click sui Controlli   ==================
    Private Sub TxtTotale_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TxtTotale.TextChanged
        CalcolaIva()
    End Sub
    Private Sub TxtIva_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles TxtIva.TextChanged
        CalcolaIva()
    End Sub
    Public Sub CalcolaIva()

        Dim Totale As Double
        Dim Impon As Double
        Dim Perciva As Single
        Dim Impos As Double
        Dim arrot As Single

        Try
            Totale = Conv(TxtTotale.Text, VariantType.Double)
            Impon = Conv(TxtImpon.Text, VariantType.Double)
            Perciva = Conv(TxtIva.Text, VariantType.Single)
            Impos = Conv(TxtImpos.Text, VariantType.Double)
            '---=== Imponibile  ===----
            arrot = Gea.GBL_ARROTONDAMENTO_EURO
            If Totale > 0 Then
                ' Works the taxable base back out of a VAT-inclusive total. For example, a total
                ' of 122 at 22% gives 122 / 122 * 100 = 100 before rounding. When the total is not
                ' positive, the base typed in TxtImpon is used as it is.
                Impon = Arrotonda(Totale / (100.0! + Perciva) * 100, arrot)
                TxtImpon.Text = Impon
            End If
            '---=== Imposta  ===----
            Dim arr_iva_eu As Single = 0.0049!
            ' By default 0.0049 is added before rounding the tax, so 100 at 22% reaches Arrotonda
            ' as 22.0049. The global mathematical-rounding setting removes this addition.
            If Gea.GBL_IVAVEND_ARROTONDAMENTO_MATEMATICO = True Then
                arr_iva_eu = 0
            End If
            Impos = Arrotonda(Impon * Perciva / 100.0 - 0 + arr_iva_eu, arrot)
            ' Setting TxtImpos does not raise CalcolaIva again, because only TxtTotale and TxtIva
            ' are handled. Any conversion error leaves the fields unchanged.
            TxtImpos.Text = Impos
        Catch ex As Exception
        End Try

    End Sub

    Private Sub BtnSelez_Up_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs)
        Dim Aliq As GEA_ALIQUOTA
        Dim Key As Object

        ' The fields below are cleared only when a line was added.
        Dim nPrima As Integer = VatEntries.Count
        InserAliq()
        If VatEntries.Count = nPrima Then
            Exit Sub
        End If

        LabelLista.Text = ""
        ' Rebuilds the whole list from every stored line, one text line each: account, taxable
        ' amount and tax to two decimals, then the rate.
        For Each Key In VatEntries
            Aliq = Key
            LabelLista.Text = LabelLista.Text + Traduci("Conto") + " " + _
                                                Conv(Aliq.Controp, VariantType.String) + _
                                                " - "

            LabelLista.Text = LabelLista.Text + Traduci("Impon.") + " " + String.Format("{0:n2}", Aliq.Impon) + " - "
            LabelLista.Text = LabelLista.Text + Traduci("IVA") + " " + String.Format("{0:n2}", Aliq.Impos)

            LabelLista.Text = LabelLista.Text + " (" + Conv(Aliq.IVA.PercIVA, VariantType.String) + "%) " + _
                                                      vbCrLf
        Next
        ' Clearing TxtTotale and TxtIva raises CalcolaIva, which writes TxtImpos again. TxtImpos
        ' is therefore cleared after them.
        TxtTotale.Text = ""
        TxtImpon.Text = ""
        TxtIva.Text = ""
        TxtImpos.Text = ""

        ComboEsenz.Text = ""
    End Sub
    Public Sub InserAliq()
        Dim Perciva As Single
        Dim Impon As Double
        Dim Impos As Double
        Dim Aliq As GEA_ALIQUOTA

        Impon = Conv(TxtImpon.Text, VariantType.Double)
        ' A line needs a non-zero taxable amount. Otherwise a message is shown and nothing is
        ' added, which the caller detects from the unchanged count.
        If Impon = 0 Then
            Messaggio("Inserire l'importo Imponibile")
            Exit Sub
        End If

        Perciva = Conv(TxtIva.Text, VariantType.Single)

        ' An empty rate text passes if an exemption is chosen. A typed "0" counts as a rate and
        ' passes the check.
        If Conv(TxtIva.Text, VariantType.String) = "" And Conv(GetComboBox_Value(ComboEsenz, True), VariantType.String) = "" Then
            Messaggio("Inserire % IVA o Esenzione")
            Exit Sub
        End If

        Impos = Conv(TxtImpos.Text, VariantType.Double)
        Aliq.Controp = Conv(LinkTableCodPC.TxtCod.Text, VariantType.String)
        Aliq.Impon = Impon
        Aliq.IVA.PercIVA = Perciva
        Aliq.IVA.PercINDED = 0
        Aliq.IVA.Esenz = GetComboBox_Value(ComboEsenz, True)
        Try
            ' A failure reading the exemption description is ignored, and the line is still added.
            Aliq.IVA.Esenz_Desc = Conv(ComboEsenz.SelectedValue, VariantType.String)
        Catch ex As Exception
        End Try

        Aliq.IVA.Omaggio = False
        Aliq.Impos = Impos

        ' A zero rate with no exemption is settled from the tax. A zero tax gets the global gift
        ' exemption code. Otherwise the rate is worked back from the amounts, so a base of 100
        ' with a tax of 10 gives 10 before Arrotonda with 1.
        If Perciva = 0 And Aliq.IVA.Esenz = "" Then
            If Impos = 0 Then
                Aliq.IVA.Esenz = Gea.GetGBL_ESENZ_OMAGGI
            Else
                Perciva = Arrotonda(Impos / Impon * 100, 1)
                Aliq.IVA.PercIVA = Perciva
            End If
        End If
        VatEntries.Add(Aliq)

    End Sub
    Private Sub ComboTipoCorr_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboTipoCorr.SelectionChanged
        Dim wrk As String
        Dim t_corr As DataRow

        ' The register, series and account go back to their defaults first, so an empty selection
        ' or a failed lookup leaves the defaults in place.
        TxtTabProgrGest.Text = "ZC"
        TxtSerie.Text = ""

        LinkTableCodPC.TxtCod.Text = Gea.GetGBL_CONTOCORRISPETTIVI

        wrk = ""
        BindControl(Global.ClsB_Base.GlobalIOMode.Output, wrk, ComboTipoCorr, 20)
        If Conv(wrk, VariantType.String) <> "" Then
            Try
                ' Reads the row for the selected type code. Any error in the lookup or the field
                ' reads is ignored.
                t_corr = LeggiTabella("TA_TIPOCORRISPETTIVI", "WHERE TA_COD = " + _
                                                       CSQL(wrk, ConvSQL.CHAR_CV), "*", Nothing, Nothing)
                If Conv(t_corr.Item("TA_PROGRGEST"), VariantType.String) <> "" Then
                    TxtTabProgrGest.Text = Conv(t_corr.Item("TA_PROGRGEST"), VariantType.String)
                    If TxtTabProgrGest.Text <> "ZC" Then
                        ' A register other than "ZC" takes its second character as the series. For
                        ' example, "C1" gives series "1".
                        TxtSerie.Text = Mid(TxtTabProgrGest.Text, 2, 1)
                    End If
                End If
                If Conv(t_corr.Item("TA_CONTO"), VariantType.String) <> "" Then
                    ' An empty account field on the type row keeps the global takings account.
                    LinkTableCodPC.TxtCod.Text = Conv(t_corr.Item("TA_CONTO"), VariantType.String)
                End If
            Catch ex As Exception
            End Try

        End If

    End Sub

    Private Sub ComboEsenz_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboEsenz.SelectionChanged
        Dim key = Form.GetComboBox_Value(ComboEsenz, True)
        Dim e1 = Gea.GetEsenz(key)
        If e1.Exist Then
            ' Putting the exemption's rate into TxtIva raises CalcolaIva, so the taxable amount
            ' and tax are recomputed. An unknown exemption leaves the rate as it was.
            TxtIva.Text = Conv(e1.PercIVA, VariantType.String)
        End If

    End Sub

End Class
