' Edits one print-layout field record of TabellaStampe in a WPF dialog. The record is identified
' by a three-part key: file name, print name and field name. On load, the key and the record's
' values are copied into the controls. Saving copies them back in the Output direction and calls
' Salva, and deleting calls Elimina. The menu bar's save, exit, delete and print events are routed
' to this window's methods, and the dialog closes by setting DialogResult. ClsObj is created only
' during the Input binding, so the load handler must run before saving or printing uses it.
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Forms
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Form

Partial Public Class PrintSettingsForm
    ''' <summary>
    ''' Key parts from the caller. In insert mode they are overwritten from the key text boxes
    ''' before saving or deleting.
    ''' </summary>
    Dim KeyFNAME$
    Dim KeyNAMEOFPRINT$
    Dim KeyFIELDNAME$
    ''' <summary>
    ''' True for a new record. It unlocks the key panel and lets the key boxes write back into the
    ''' key fields.
    ''' </summary>
    Dim IsInsert As Boolean
    ''' <summary>
    ''' The record being edited. It is rebuilt from the current key on each Input binding and on
    ''' delete, and handed to the menu bar through SetClsLink.
    ''' </summary>
    Dim ClsObj As TabellaStampe

    '29-04-2014
    Sub New(iKeyFNAME$, iKeyNAMEOFPRINT$, iKeyFIELDNAME$, iIsInsert As Boolean)

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        KeyFNAME = iKeyFNAME
        KeyNAMEOFPRINT = iKeyNAMEOFPRINT
        KeyFIELDNAME = iKeyFIELDNAME
        IsInsert = iIsInsert
    End Sub

    '************************************************************
    'Metodo per la gestione degli eventi al caricamento della pagina
    '************************************************************
    Private Sub TABE09DT_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'inizializzo variabili, elenchi etc..

        SetWindow(Me, "Impostazioni di Stampa", True, True)
        ' The menu bar gets an empty-key placeholder here; the real record is linked later in
        ' AssociaControlli.
        UC_MenuBar.SetControl(IsInsert, New TabellaStampe("", "", ""))
        AddHandler UC_MenuBar.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBar.FExit, AddressOf btnCancel_Click
        AddHandler UC_MenuBar.FDelete, AddressOf EliminaRecord
        AddHandler UC_MenuBar.FPrint, AddressOf FPrint

        ComboTIPOCAMPO.Items.Clear()

        ' The blank first entry allows no type selection; every other entry starts with its
        ' numeric code.
        ComboTIPOCAMPO.Items.Add("")
        ComboTIPOCAMPO.Items.Add("0 - Testo")
        ComboTIPOCAMPO.Items.Add("1 - Immagine")
        ComboTIPOCAMPO.Items.Add("2 - Codice a Barre")
        ComboTIPOCAMPO.Items.Add("9 - Campo Nascosto")

        ' Keys are bound first because AssociaControlli builds ClsObj from the three key
        ' variables.
        AssociaControlliKey(GlobalIOMode.Input)
        AssociaControlli(GlobalIOMode.Input)

        ' In edit mode the key cannot change, so the panel holding the key boxes is disabled.
        If Not IsInsert Then PanelKey.IsEnabled = False


        'controllo permessi utenti
        If Not IsFormPermit(Me.Name, "", FormPermit_Verify.Scrittura) Then
            ' Users without write permission only lose the OK button; the rest of the form stays
            ' open.
            btnOk.Visibility = Windows.Visibility.Hidden
            Return
        End If
    End Sub

    '29-04-2014
    Private Sub btnCancel_Click()
        ' Setting DialogResult closes the dialog, and ShowDialog returns False to the caller.
        Me.DialogResult = False
    End Sub

    '29-04-2014
    Private Sub btnOk_Click()
        ' Empty keys, a declined confirmation or a save error all keep the dialog open.
        If Not FSave() Then Return

        Me.DialogResult = True
    End Sub

    '''<summary>
    ''' Salvataggio del record sul db
    '''</summary>
    Public Function FSave(Optional ChiediConferma As Boolean = True) As Boolean
        ' All three key parts are required; if any is empty, nothing is written.
        If Conv(TxtFNAME.Text, VariantType.String) = "" Or
            Conv(TxtNAMEOFPRINT.Text, VariantType.String) = "" Or
            Conv(TxtFIELDNAME.Text, VariantType.String) = "" Then
            Wpf_MessageBox("Inserire i codici")
            Return False
        End If

        'assegna i valori da SOURCE (video) a DEST (memory table, oggetto db o collection)
        Dim flgIsEnable As Boolean = Me.IsEnabled
        ' The window is disabled during binding and the confirmation prompt, then restored to its
        ' previous state rather than forced on.
        Me.IsEnabled = False
        ' Keys are copied back first so the save uses the values typed in insert mode.
        AssociaControlliKey(GlobalIOMode.Output)
        Dim bRet As Boolean = AssociaControlli(GlobalIOMode.Output, ChiediConferma)
        Me.IsEnabled = flgIsEnable

        Return bRet
    End Function

    ''' <summary>
    ''' Input always fills the key boxes. Output writes them back only in insert mode, so in edit
    ''' mode the constructor's key is kept.
    ''' </summary>
    Public Sub AssociaControlliKey(Direction As GlobalIOMode)
        If Direction = GlobalIOMode.Input Or IsInsert Then
            BindControl(Direction, KeyFNAME, TxtFNAME)
            BindControl(Direction, KeyNAMEOFPRINT, TxtNAMEOFPRINT)
            BindControl(Direction, KeyFIELDNAME, TxtFIELDNAME)
        End If
    End Sub
    ''' <summary>
    ''' Binds every non-key field between ClsObj and the controls and, on Output, saves. It returns
    ''' False when the user declines or Salva reports an error.
    ''' </summary>
    Public Function AssociaControlli(Direction As GlobalIOMode, Optional ChiediConferma As Boolean = True) As Boolean
        If Direction = GlobalIOMode.Input Then
            ' Only loading builds a new record object from the key; Output reuses the existing
            ' ClsObj.
            ClsObj = New TabellaStampe(KeyFNAME, KeyNAMEOFPRINT, KeyFIELDNAME)
        End If

        If Direction = GlobalIOMode.Output Then
            ' objT is used only for the existence check behind the overwrite warning.
            Dim objT As New TabellaStampe(KeyFNAME, KeyNAMEOFPRINT, KeyFIELDNAME)

            If ChiediConferma Then
                Dim sRes$ = Traduci("Si vogliono salvare le impostazioni ?")
                ' In insert mode, an existing record with the same key turns the prompt into an
                ' overwrite warning that lists the three key parts.
                If IsInsert Then
                    If objT.Exist Then
                        sRes = ""
                        sRes &= Traduci("Attenzione !!") & " " & Traduci("Esiste già una registrazione con lo stesso codice o chiave") & " : " &
                                    Conv(KeyFNAME, VariantType.String) & " " &
                                    Conv(KeyNAMEOFPRINT, VariantType.String) & " " &
                                    Conv(KeyFIELDNAME, VariantType.String) & vbNewLine
                        sRes &= Traduci("Si vuole sovrascrivere ?")
                    End If
                End If

                ' The default button is No (Button2); any answer other than Yes aborts without
                ' writing.
                If Wpf_MessageBox(sRes, Title, MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxDefaultButton.Button2) = Forms.DialogResult.Yes Then
                Else
                    Return False
                End If
            End If
        End If

        BindControl(Direction, ClsObj.Descri, TxtDescri, 100, , "DESCFIELDNAME")
        BindControl(Direction, ClsObj.TIPOCAMPO, ComboTIPOCAMPO, 1, , "TYPE")
        BindControl(Direction, ClsObj.POSX_IN, TxtPOSX_IN, 0, , "POSX_IN")
        BindControl(Direction, ClsObj.POSX_END, TxtPOSX_END, 0, , "POSX_END")
        BindControl(Direction, ClsObj.POSY_IN, TxtPOSY_IN, 0, , "POSY_IN")
        BindControl(Direction, ClsObj.POSY_END, TxtPOSY_END, 0, , "POSY_END")

        BindControl(Direction, ClsObj.LENGTH, TxtLength, 0, , "LENGTH")
        BindControl(Direction, ClsObj.PAGE, TxtPage, 0, , "PAGE")
        BindControl(Direction, ClsObj.LINES, TxtLines, 0, , "LINES")
        BindControl(Direction, ClsObj.PrintLine, CheckPRINTLINE, 0, , "PRINTLINE")
        BindControl(Direction, ClsObj.VIEWZERO, CheckVIEWZERO, 0, , "VIEWZERO")
        BindControl(Direction, ClsObj.BOLD, CheckBold, 0, , "BOLD")

        BindControl(Direction, ClsObj.FONTNAME, TxtFontName, 30, , "FONTNAME")
        BindControl(Direction, ClsObj.FONTSIZE, TxtFontSize, 0, , "FONTSIZE")
        BindControl(Direction, ClsObj.COLOR, TxtCOLOR, 30, , "COLOR")
        BindControl(Direction, ClsObj.PRINTHEADER, CheckPrintHeader, 0, , "PRINTHEADER")
        BindControl(Direction, ClsObj.HEADER_BOLD, CheckHeader_Bold, 0, , "HEADER_BOLD")
        BindControl(Direction, ClsObj.HEADER_FONTNAME, TxtHeader_FontName, 30, , "HEADER_FONTNAME")

        BindControl(Direction, ClsObj.HEADER_FONTSIZE, TxtHeader_FontSize, 0, , "HEADER_FONTSIZE")
        BindControl(Direction, ClsObj.HEADER_COLOR, TxtHeader_COLOR, 30, , "HEADER_COLOR")

        If Direction = GlobalIOMode.Output Then
            Dim err As Integer
            ' Salva gets the key straight from the text boxes plus the menu bar's skip-validation
            ' flag; any positive return counts as failure.
            err = ClsObj.Salva(UC_MenuBar.SaltaControlliValidazione, Nothing, Nothing, Conv(TxtFNAME.Text, VariantType.String), Conv(TxtNAMEOFPRINT.Text, VariantType.String), Conv(TxtFIELDNAME.Text, VariantType.String))
            If err > 0 Then Return False
        End If

        ' The menu bar is re-linked to the record after each load and each successful save.
        UC_MenuBar.SetClsLink(ClsObj)

        Return True
    End Function
    Function FPrint() As Boolean
        Dim bret As Boolean

        ' Saving first (asking only in insert mode) means the printout reflects the stored record.
        ' If the save fails, nothing is printed and False is returned.
        If FSave(IsInsert) Then
            ClsObj.Print("Base", "", Nothing, Nothing)
            bret = True
        Else
        End If

        Return bret
    End Function

    '28-04-2014
    Sub EliminaRecord()
        'assegna i valori da SOURCE (video) a DEST (memory table, oggetto db o collection)
        AssociaControlliKey(GlobalIOMode.Output)
        ' The record is rebuilt from the key so the deletion targets the key currently held.
        ClsObj = New TabellaStampe(KeyFNAME, KeyNAMEOFPRINT, KeyFIELDNAME)

        Dim iErr% = ClsObj.Elimina(KeyFNAME, KeyNAMEOFPRINT, KeyFIELDNAME)
        ' On failure the record shows its own error and the dialog stays open; on success it
        ' closes with True, as after a save.
        If iErr > 0 Then
            ClsObj.WPF_VisuaErrore()
            Return
        End If


        Me.DialogResult = True
    End Sub

    Private Sub TxtHeader_COLOR_GotFocus(sender As Object, e As RoutedEventArgs) Handles TxtHeader_COLOR.GotFocus
        ' An empty colour box is prefilled on focus with Color.Black.ToString, which gives "Color
        ' [Black]".
        If TxtHeader_COLOR.Text = "" Then
            TxtHeader_COLOR.Text = Color.Black.ToString
        End If
    End Sub

    ''' <summary>
    ''' Same prefill as the header colour box, for the field's own colour.
    ''' </summary>
    Private Sub TxtCOLOR_GotFocus(sender As Object, e As RoutedEventArgs) Handles TxtCOLOR.GotFocus
        If TxtCOLOR.Text = "" Then
            TxtCOLOR.Text = Color.Black.ToString
        End If
    End Sub

    Private Sub BtnInsInterlinea_Click(sender As Object, e As RoutedEventArgs)
        ' Only the decimal-comma strings 1,5, 2, 2,5 and 3 are accepted, and an empty answer does
        ' nothing.
        Dim sRes As String = Wpf_InputBox("Inserire il valore dell'interlinea se diverso da 1 (valori consentiti 1,5 - 2 - 2,5 - 3)", , , False)

        If sRes = "" Then Return

        If sRes = "1,5" OrElse sRes = "2" OrElse sRes = "2,5" OrElse sRes = "3" Then
            ' A valid value replaces the whole colour text with black plus a line-spacing suffix;
            ' entering 2 gives "Color [Black](LS=2)".
            TxtCOLOR.Text = Color.Black.ToString & "(LS=" & sRes & ")"
        Else
            Messaggio("Valore non valido")
        End If

    End Sub
End Class
