Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_BaseUC
Imports GarroNor
Imports LormeTo



Partial Public Class TimeCardErrorsWindow

    ''' <summary>
    ''' Columns that both grid loads in ReloadGrid are limited to. LV_Selection_Click reads
    ''' ER_CODDIP, ER_DATA and ER_TIMB_STRING back from the selected row.
    ''' </summary>
    Private SoloCampi() As String = {"ER_CODDIP", "CA_ANAG.AN_COGNOME", "ER_DATA", "ER_TIMB_STRING", "ER_SENSO", "ER_OROL", "ER_DESCRI"}

    Public Sub New()
        InitializeComponent()

        UC_MenuBar.Loading_HideControls()
    End Sub
    Private Sub PRES03_WPF_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

        SetWindow(Me, "Errori Cartellini", True, True)  ' imposto titolo e caption
        GeaForm.VerificaCodiceIdentificazione(False)


        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "")
        ' Pressing Go on the menu bar reruns ReloadGrid, which rebuilds the filter from the
        ' current control values.
        AddHandler UC_MenuBar.FGo, AddressOf ReloadGrid


        AddHandler UC_ListWiew.Selection_Click, AddressOf LV_Selection_Click

        ALRINO.SetLinkTables(LinkTableDipe, GEA_SetLinkTable.Pres_Dipe, "", "", True, True, False)

        ' The defaults 01/01/2000 and 31/12/2100 sit exactly on the bounds tested in ComponiSELEZ.
        ' With both untouched, 2000 > 2000 and 2100 < 2100 are both false, so no date clause is
        ' added.
        DateTimePicker_DaDataScad.DateValue = Conv("01/01/2000", VariantType.Date, "")
        DateTimePicker_ADataScad.DateValue = Conv("31/12/2100", VariantType.Date, "")

        ' Text typed in this box is appended by ComponiSELEZ as an extra bracketed condition.
        SuperTextComandoSQL.SetControl(UCWPF_SuperText.TypeOfText.ComandoSQL, "", GlobalFileType.Esterno, New PresenzeErrori("", Now, Now))

        If APPLICATION_ELENCHI_CARICA_GRIGLIA_AUTO Then
            Me.ReloadGrid(False, False)
        Else
            ' Without automatic loading, the list waits until Go is pressed.
            UC_ListWiew.SetGrigliaInAttesa()
        End If

    End Sub

    Public Sub LV_Selection_Click(ByVal DRV As DataRowView)

        Dim XCODDIP As String = Conv(DRV("ER_CODDIP"), VariantType.String, "")
        Dim XDATA As Date = Now.Date
        Dim XTIMB_STRING As Date = ConvSO("00.00")
        ' If a conversion throws, the exception is swallowed. XDATA then stays today and
        ' XTIMB_STRING stays the "00.00" value. The date is set first, so it can succeed even when
        ' the time fails.
        Try
            XDATA = Conv(DRV.Item("ER_DATA"), VariantType.Date, "")
            XTIMB_STRING = ConvSO(Conv(DRV.Item("ER_TIMB_STRING"), VariantType.String, ""))
        Catch ex As Exception

        End Try

        Dim WINMODAL As New PresenzeWindow(Conv(XCODDIP, VariantType.String, ""), Conv(XDATA, VariantType.Date, ""), False)
        WINMODAL.Owner = Me
        ' The error record is deleted only when the dialog returns True. False or Nothing leave it
        ' in place.
        If WINMODAL.ShowDialog() Then

            Dim XPRES As New PresenzeErrori(XCODDIP, XDATA, XTIMB_STRING)

            XPRES.Elimina(Nothing, True)
            ' The reload drops the deleted row from the list.
            Me.ReloadGrid(False, False)

        End If

    End Sub

    Public Function ComponiSELEZ() As String
        ' "WHERE 0 = 0" lets every filter be appended with " AND ..." without tracking which one
        ' comes first.
        Dim RITORNO As String = "WHERE 0 = 0"

        Dim XDADATA As Date = Conv(DateTimePicker_DaDataScad.DateValue, VariantType.Date, "")
        Dim XAD As Date = Conv(DateTimePicker_ADataScad.DateValue, VariantType.Date, "")
        ' For example, a start of 15/03/2020 gives 2020 > 2000, so both picker dates go into the
        ' BETWEEN clause.
        If XDADATA.Year > 2000 Or XAD.Year < 2100 Then
            RITORNO &= " AND ER_DATA BETWEEN " & CSQL(XDADATA, ConvSQL.Data, False)
            RITORNO &= " AND " & CSQL(XAD, ConvSQL.Data, False)
        End If

        Dim TESTO As String = LinkTableDipe.TxtCod.Text
        If TESTO <> "" Then
            RITORNO &= " AND ER_CODDIP = " & CSQL(TESTO, ConvSQL.Testo, False)
        End If

        TESTO = Conv(SuperTextComandoSQL.TextBase, VariantType.String, "")
        If TESTO <> "" Then
            ' The parentheses keep an OR in the typed text from overriding the earlier AND
            ' conditions.
            RITORNO &= " AND (" & TESTO & ")"
        End If

        RITORNO &= " ORDER BY ER_DATA, ER_TIMB, ER_CODDIP"

        Return RITORNO
    End Function

    '########################################################################
    '## FASE DI CARICAMENTO DATI PER LA LISTA O GRIGLIA
    '########################################################################
    Public Sub ReloadGrid(Optional ByVal LoadCollectionManager As Boolean = True, Optional ByVal ReloadDataSetOnly As Boolean = False)

        Dim ClsGeaSEL As New PresenzeErrori("", Now, Now)
        Dim SELEZ As String = ComponiSELEZ()


        ' This keeps the same filter and columns but reloads only the data set, then returns
        ' before the full LoadGridWpf call.
        If ReloadDataSetOnly = True Then
            ClsGeaSEL.LoadGridWpf_ReloadDataSet(UC_ListWiew, SELEZ, SoloCampi, Nothing, "")
            Return
        End If

        ClsGeaSEL.LoadGridWpf(UC_ListWiew, SELEZ, SoloCampi, LoadCollectionManager, False, Nothing, "")

    End Sub

End Class
