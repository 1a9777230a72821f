' Dialog for editing a list of VAT liquidation rows, each keyed by VAT percentage, indeductible
' percentage and exemption code. The caller fills RowCollection. On load the window snapshots it
' and lists the rows. Picking a list entry copies that row into the input controls. The select
' button reads the controls back into a row and replaces any row with the same key; delete removes
' the picked row. Cancel hands the snapshot back through RowCollection, while OK keeps the edited
' collection, and OK stays disabled until an edit happens.
Imports ClsB_Base
Imports LormeTo

''' <summary>
''' Interaction logic for TABE08LIQ_XALIQ_WPF.xaml
''' </summary>
Partial Public Class VatLiquidationWindow
    Inherits System.Windows.Window

    Public WND_PADRE As Object
    ''' <summary>
    ''' VB Collection, so indices are 1-based; list box entries are built in the same order, so list
    ''' index + 1 addresses the matching row.
    ''' </summary>
    Public RowCollection As New Collection

    ''' <summary>
    ''' Row being edited, and also the loop variable of the For Each loops, so after CaricaListBox
    ''' it refers to the last row enumerated.
    ''' </summary>
    Dim ElemArray As Liquidazione_Riga

    ''' <summary>
    ''' Separate Collection holding the rows present at load, so adds and removes on RowCollection
    ''' do not change it.
    ''' </summary>
    Dim aACC_SALVAORIG As New Collection

    Private Sub TABE08LIQ_XALIQ_WPF_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded


        GlobalF35.SetWindow(Me, "", True, True)

        UC_MenuBarPopup.SetControl(False, True, False)
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click


        Gea.SetComboBox_Esenzione(ComboEsenz)

        PanelVenIntra.Visibility = System.Windows.Visibility.Hidden

        For Each ElemArray In RowCollection
            aACC_SALVAORIG.Add(ElemArray)
        Next

        ' OK starts disabled and is enabled by AbilitaBtnConferma after the first add or delete.
        UC_MenuBarPopup.BtnOK.IsEnabled = False
        UC_MenuBarPopup.BtnOK.Opacity = 0.5
        UC_MenuBarPopup.BtnOK.ToolTip = [Global].Traduci("Il pulsante verrà abilitato solo se vengono apportate modifiche ai valori", [Global].GlobalLanguage.Corrente, True, True, False)
        CaricaListBox()


    End Sub

    Sub Carica()


    End Sub

    ''' <summary>
    ''' Reassigning RowCollection to the snapshot discards additions and removals made here for a
    ''' caller that reads RowCollection afterwards.
    ''' </summary>
    Private Sub btnCancel_Click()

        RowCollection = aACC_SALVAORIG
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()

        [Global].Wait(0.1)
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' Builds a row from the controls and stores it, replacing an existing row with the same
    ''' percentages and exemption code, then refreshes the list.
    ''' </summary>
    Private Sub BtnSelez_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnSelez_Up.Click
        ElemArray.SetDefault()

        ElemArray.PERCIVA = [Global].Conv(TextPercIVA.Text, VariantType.Single, "")
        ElemArray.PERCINDED = [Global].Conv(TextPercINDED.Text, VariantType.Single, "")
        ElemArray.ESENZ = Form.GetComboBox_Value(ComboEsenz, True)

        ElemArray.TOTIMPONACQ = [Global].Conv(TxtTOTIMPONACQ.Text, VariantType.Double, "")
        ElemArray.TOTIVAACQ = [Global].Conv(TxtTOTIVAACQ.Text, VariantType.Double, "")

        ElemArray.IMPONACQEXTRA = [Global].Conv(TxtIMPONACQEXTRA.Text, VariantType.Double, "")
        ElemArray.ExtraCommunityPurchaseVat = [Global].Conv(TxtIVAACQEXTRA.Text, VariantType.Double, "")

        ElemArray.IMPONACQINTRA = [Global].Conv(TxtIMPONACQINTRA.Text, VariantType.Double, "")
        ElemArray.IVAACQINTRA = [Global].Conv(TxtIVAACQINTRA.Text, VariantType.Double, "")

        ElemArray.IMPONACQ_REVERSECHARGE = [Global].Conv(TxtIMPONACQ_REVERSE_CHARGE.Text, VariantType.Double, "")
        ElemArray.IVAACQ_REVERSECHARGE = [Global].Conv(TxtIVAACQ_REVERSE_CHARGE.Text, VariantType.Double, "")

        ElemArray.TOTIMPONVEN = [Global].Conv(TxtTOTIMPONVEN.Text, VariantType.Double, "")
        ElemArray.TOTIVAVEN = [Global].Conv(TxtTOTIVAVEN.Text, VariantType.Double, "")

        ElemArray.IMPONVENINTRA = [Global].Conv(TxtIMPONVENINTRA.Text, VariantType.Double, "")
        ElemArray.IVAVENINTRA = [Global].Conv(TxtIVAVENINTRA.Text, VariantType.Double, "")

        ElemArray.IMPONCORR = [Global].Conv(TxtIMPONCORR.Text, VariantType.Double, "")
        ElemArray.IVACORR = [Global].Conv(TxtIVACORR.Text, VariantType.Double, "")


        ' A row needs a VAT rate, an indeductible rate or an exemption code; all three zero or
        ' empty shows a message and stores nothing.
        If ElemArray.PERCIVA = 0 Then
            If ElemArray.PERCINDED = 0 Then
                If ElemArray.ESENZ = "" Then
                    [Global].Messaggio("Inserire l'aliquota", "", True, False, False)
                    Exit Sub
                End If
            End If
        End If

        Try
            Dim ElemArray1 As Liquidazione_Riga
            Dim Ind As Integer = 0
            ' Finds the first row with the same key and removes it by its 1-based position; Exit
            ' For stops enumeration right after the collection changes. Example: rows
            ' (22,0,""),(10,0,"") and input (22,0,"") remove position 1, and the Add below puts
            ' the new row last, giving (10,0,""),(22,0,"").
            For Each ElemArray1 In RowCollection
                Ind = Ind + 1


                If [Global].Conv(ElemArray1.PERCIVA, VariantType.Single, "") = ElemArray.PERCIVA Then
                    If [Global].Conv(ElemArray1.PERCINDED, VariantType.Single, "") = ElemArray.PERCINDED Then
                        If [Global].Conv(ElemArray1.ESENZ, VariantType.String, "") = ElemArray.ESENZ Then

                            RowCollection.Remove(Ind)

                            Exit For
                        End If
                    End If
                End If

            Next
        Catch ex As Exception
        End Try

        Try
            ' The new or replacing row is always appended at the end, so replacing a row moves it
            ' to the bottom of the list.
            RowCollection.Add(ElemArray)
        Catch ex As Exception
        End Try


        CaricaListBox()

        AbilitaBtnConferma()
    End Sub

    Private Sub BtnDel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles BtnDel_Up.Click
        Try

            ' SelectedIndex is 0-based and -1 with no selection; +1 maps to the Collection index,
            ' so no selection gives 0, Remove fails, the error is swallowed and the list is not
            ' reloaded.
            Dim IND As Integer = ListBoxDALRIVIK.SelectedIndex + 1
            Try
                RowCollection.Remove(IND)
                CaricaListBox()
            Catch ex As Exception
            End Try

            ' Clears the inputs by resetting the current row and showing it, whether or not the
            ' removal succeeded.
            ElemArray.SetDefault()
            CaricaControlDaElemArray()
        Catch ex As Exception

        End Try

        ' Called outside the Try, so OK is enabled even when nothing was deleted.
        AbilitaBtnConferma()
    End Sub

    Sub AbilitaBtnConferma()
        UC_MenuBarPopup.BtnOK.IsEnabled = True
        UC_MenuBarPopup.BtnOK.Opacity = 1
        UC_MenuBarPopup.BtnOK.ToolTip = "Conferma"
    End Sub

    Sub CaricaListBox()

        ' A monospaced font keeps the fixed-width fields below lined up in columns across entries.
        ListBoxDALRIVIK.FontFamily = New System.Windows.Media.FontFamily("Courier New")
        ListBoxDALRIVIK.Items.Clear()

        For Each ElemArray In RowCollection
            Dim STRING1 As String = ""

            ' Each entry holds "%IVA:" and the VAT percentage in a 5-character field, "%Inded.:"
            ' and the indeductible percentage in 5 characters, "Esenz.:" and the code in 2
            ' characters, then the exemption description looked up through Gea.GetEsenz.
            STRING1 = STRING1 & "%IVA:" & [Global].ConvSSFixedLength([Global].Conv(ElemArray.PERCIVA, VariantType.String, ""), 5, True)
            STRING1 = STRING1 & [Global].ConvSSFixedLength("%   - ", 6, False)
            STRING1 = STRING1 & "%Inded.:" & [Global].ConvSSFixedLength([Global].Conv(ElemArray.PERCINDED, VariantType.String, ""), 5, True)
            STRING1 = STRING1 & [Global].ConvSSFixedLength("%   - ", 6, False)
            STRING1 = STRING1 & "Esenz.:" & [Global].ConvSSFixedLength([Global].Conv(ElemArray.ESENZ, VariantType.String, ""), 2, False)

            STRING1 = STRING1 & " "
            Dim Esenzione As LormeTo.Esenzione = Gea.GetEsenz([Global].Conv(ElemArray.ESENZ, VariantType.String, ""))

            STRING1 = STRING1 + [Global].Conv(Esenzione.Descrizione, VariantType.String, "")

            ListBoxDALRIVIK.Items.Add(STRING1)

        Next

    End Sub

    Private Sub ListBoxDALRIVIK_SelectionChanged(sender As System.Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ListBoxDALRIVIK.SelectionChanged

        Try

            ' Clearing the list in CaricaListBox can raise this event with index -1; the lookup at
            ' 0 then fails and is swallowed, leaving the controls unchanged.
            Dim IND As Integer = ListBoxDALRIVIK.SelectedIndex + 1

            ElemArray = RowCollection(IND)
            CaricaControlDaElemArray()

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Inverse of the reads in BtnSelez_Click: percentages are shown as plain strings and amounts
    ''' go through ConvNSFormat, so the select button reads back what is shown here.
    ''' </summary>
    Sub CaricaControlDaElemArray()

        TextPercIVA.Text = [Global].Conv(ElemArray.PERCIVA, VariantType.String, "")
        TextPercINDED.Text = [Global].Conv(ElemArray.PERCINDED, VariantType.String, "")
        Form.SetComboBox_Value(ComboEsenz, [Global].Conv(ElemArray.ESENZ, VariantType.String, ""))

        TxtTOTIMPONACQ.Text = [Global].ConvNSFormat(ElemArray.TOTIMPONACQ, 2, 0, True, True, False, False)
        TxtTOTIVAACQ.Text = [Global].ConvNSFormat(ElemArray.TOTIVAACQ, 2, 0, True, True, False, False)

        TxtIMPONACQINTRA.Text = [Global].ConvNSFormat(ElemArray.IMPONACQINTRA, 2, 0, True, True, False, False)
        TxtIVAACQINTRA.Text = [Global].ConvNSFormat(ElemArray.IVAACQINTRA, 2, 0, True, True, False, False)

        TxtIMPONACQEXTRA.Text = [Global].ConvNSFormat(ElemArray.IMPONACQEXTRA, 2, 0, True, True, False, False)
        TxtIVAACQEXTRA.Text = [Global].ConvNSFormat(ElemArray.ExtraCommunityPurchaseVat, 2, 0, True, True, False, False)

        TxtIMPONACQ_REVERSE_CHARGE.Text = [Global].ConvNSFormat(ElemArray.IMPONACQ_REVERSECHARGE, 2, 0, True, True, False, False)
        TxtIVAACQ_REVERSE_CHARGE.Text = [Global].ConvNSFormat(ElemArray.IVAACQ_REVERSECHARGE, 2, 0, True, True, False, False)

        TxtTOTIMPONVEN.Text = [Global].ConvNSFormat(ElemArray.TOTIMPONVEN, 2, 0, True, True, False, False)
        TxtTOTIVAVEN.Text = [Global].ConvNSFormat(ElemArray.TOTIVAVEN, 2, 0, True, True, False, False)

        TxtIMPONVENINTRA.Text = [Global].ConvNSFormat(ElemArray.IMPONVENINTRA, 2, 0, True, True, False, False)
        TxtIVAVENINTRA.Text = [Global].ConvNSFormat(ElemArray.IVAVENINTRA, 2, 0, True, True, False, False)

        TxtIMPONCORR.Text = [Global].ConvNSFormat(ElemArray.IMPONCORR, 2, 0, True, True, False, False)
        TxtIVACORR.Text = [Global].ConvNSFormat(ElemArray.IVACORR, 2, 0, True, True, False, False)


    End Sub


End Class
