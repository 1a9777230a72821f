' Drives the part of a document form where the invoice recipient and the goods recipient are
' picked. SetControl must run first: it stores the customer/supplier mode, the document type and
' the alternative-address flag, and wires the two link tables so that a code change calls
' CodFatChanged or CodDestChanged. CodFatChanged builds a colored warning strip from the account's
' reminders, plafond, SDI code, solvency and balance. CodDestChanged fills the address panel and
' passes control to CaricaComboIndirizziAlternativi, which loads alternative addresses into
' ComboDest. Selecting a combo entry then swaps the panel's address, and this relies on
' ElencoIndAlt staying aligned with the combo items.
Imports System
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class UCWPF_Documenti_CliFor
    Inherits UserControl
    ''' <summary>
    ''' When False, CaricaComboIndirizziAlternativi skips loading and ComboDest_SelectionChanged
    ''' ignores selections, so the combo stays hidden.
    ''' </summary>
    Private _GestioneIndAlt As Boolean
    ''' <summary>
    ''' Holds the alternative addresses in the same order as ComboDest. Collection is 1-based and
    ''' combo item 0 is a blank entry, so combo index i maps to ElencoIndAlt(i).
    ''' </summary>
    Private ElencoIndAlt As Collection
    Private ElencoIndAlt_Combo As Collection
    Dim IndAlt As ClsB_Base.Global_DatiAnag
    ''' <summary>
    ''' Decides whether the destination is read from the customer's own master data (True) or from
    ''' the company plus the CodMagaz_DestOrdiniPassivi record (False).
    ''' </summary>
    Private _IsCliente As Boolean = True

    ''' <summary>
    ''' Selects the reminder text read in CodFatChanged: "O", "D" or "F". Only "F" also triggers the
    ''' SDI code check. Any other value adds no reminder.
    ''' </summary>
    Private _TIPODOCUMENTO As String = "F"
    ''' <summary>
    ''' Case-insensitive substring that an address must contain in its name, street or city to be
    ''' listed. An empty value lists every address.
    ''' </summary>
    Dim _FiltroComboDest As String = ""
    ''' <summary>
    ''' The last code and row passed to CodDestChanged, kept so that a new filter can rerun the same
    ''' load without a fresh code change.
    ''' </summary>
    Dim _FiltroComboDest_SalvaCod As String = ""
    Dim _FiltroComboDest_SalvaDataRow As System.Data.DataRow = Nothing

    <CLSCompliant(False)>
    Public Property LinkTableCliForFatt() As ClsB_BaseUC.UCWPF_LinkTable
        Get
            Return LinkTable_CliForFatt
        End Get
        Set(ByVal value As ClsB_BaseUC.UCWPF_LinkTable)
            LinkTable_CliForFatt = value
        End Set
    End Property

    <CLSCompliant(False)>
    Public Property LinkTableCliForDest() As ClsB_BaseUC.UCWPF_LinkTable
        Get
            Return LinkTable_CliForDest
        End Get
        Set(ByVal value As ClsB_BaseUC.UCWPF_LinkTable)
            LinkTable_CliForDest = value
        End Set
    End Property

    <CLSCompliant(False)>
    Public Property UC_DatiAnag1() As ClsB_BaseUC_Gruppi.UCWPF_DatiAnag
        Get
            Return UC_Dati_Anag1
        End Get
        Set(ByVal value As ClsB_BaseUC_Gruppi.UCWPF_DatiAnag)
            UC_Dati_Anag1 = value
        End Set
    End Property


    Public Property TextCodSedeOp() As TextBox
        Get
            Return Text_CodSedeOp
        End Get
        Set(ByVal value As TextBox)
            Text_CodSedeOp = value
        End Set
    End Property


    ''' <summary>
    ''' Set when the control is built. Callers may change it before a destination change, because in
    ''' supplier mode it chooses whose alternative addresses are loaded.
    ''' </summary>
    Public CodMagaz_DestOrdiniPassivi As String = LormeTo.Gea.GetGBL_MAGAZ()

    ''' <summary>
    ''' Must be called before the control is used: the events CodChanged and CodChanged_Blank only
    ''' reach this control after these handlers are added. Each call adds them again.
    ''' </summary>
    Public Sub SetControl(ByVal iGestioneIndAlt As Boolean, ByVal iCliente As Boolean, ByVal iTipoDocumento As String)
        _GestioneIndAlt = iGestioneIndAlt
        UC_DatiAnag1.SetControl(False, False)
        IsCliente = iCliente
        _TIPODOCUMENTO = iTipoDocumento
        ALRINO.SetLinkTables(LinkTableCliForFatt, Nothing, "Destinatario Fattura", "", True, True)
        AddHandler LinkTableCliForFatt.CodChanged, AddressOf CodFatChanged
        AddHandler LinkTableCliForFatt.CodChanged_Blank, AddressOf CodFatChanged_Blank
        ALRINO.SetLinkTables(LinkTableCliForDest, Nothing, "Destinatario Merce", "", True, True)
        AddHandler LinkTableCliForDest.CodChanged, AddressOf CodDestChanged


        ' The destination combo and site code stay hidden until CaricaComboIndirizziAlternativi
        ' finds at least one address that passes the filter.
        LabelDest.Visibility = Windows.Visibility.Hidden
        ComboDest.Visibility = Windows.Visibility.Hidden
        TextCodSedeOp.Visibility = Windows.Visibility.Hidden

        ComboDest.ToolTip = ClsB_Base.Traduci("Elenco degli Indirizzi Alternativi definiti sulla scheda Cliente")

        UC_DatiAnag1.LabelRagSoc.text = ClsB_Base.Traduci("Destinazione Merce")

        Dim ContMenu As New ContextMenu
        Dim MI As New MenuItem
        MI.Header = ClsB_Base.Traduci("Filtra")
        AddHandler MI.Click, AddressOf ComboDestFiltro
        ContMenu.Items.Add(MI)
        ComboDest.ContextMenu = ContMenu

    End Sub

    Private Sub ComboDestFiltro()
        ' An empty answer clears the filter. The reload reuses the saved code and row, so it lists
        ' the same account again.
        _FiltroComboDest = ClsB_Base.Conv(ClsB_Base.GlobalF35.Wpf_InputBox("Inserire filtro di ricerca"), VariantType.String, "")
        CodDestChanged(_FiltroComboDest_SalvaCod, _FiltroComboDest_SalvaDataRow)
    End Sub

    ''' <summary>
    ''' Runs when the invoice code is cleared and resets the warning strip to an empty, transparent
    ''' label.
    ''' </summary>
    Public Sub CodFatChanged_Blank()
        LabelNoteCliFor.Background = Brushes.Transparent
        LabelNoteCliFor.Text = ""
    End Sub

    Public Sub CodFatChanged(ByVal Cod As String, ByVal DR As System.Data.DataRow)
        ' And evaluates both operands, so Cod must not be Nothing even when no minimum length is
        ' set. With a minimum of 4, the code "AB1" is ignored.
        If LormeTo.Gea.GBL_MINCAR_ANAG > 0 And Cod.Length < LormeTo.Gea.GBL_MINCAR_ANAG Then Exit Sub

        Dim OAnagRead As LormeTo.AnagRead = LormeTo.Gea.GetAnagRead(Cod)

        ' An empty goods-recipient description means no destination has been chosen yet, so the
        ' invoice code is copied into it as a default.
        If LinkTableCliForDest.TxtDesc.Text = "" Then
            LinkTableCliForDest.TxtCod.Text = LinkTableCliForFatt.TxtCod.Text
        End If

        Dim T As String = ""

        ' Each check appends a "; "-terminated message to T and sets the background. Later checks
        ' overwrite earlier colors, so the strip shows the color of the last condition that
        ' matched.
        If OAnagRead.Exist Then
            If _IsCliente Then
                LabelNoteCliFor.Background = Brushes.Transparent
                Dim STR As String = ""
                Select Case _TIPODOCUMENTO
                    Case "O"
                        STR = ClsB_Base.Conv(OAnagRead.PromemoriaOrdini, VariantType.String, "")
                    Case "D"
                        STR = ClsB_Base.Conv(OAnagRead.PromemoriaDDT, VariantType.String, "")
                    Case "F"
                        STR = ClsB_Base.Conv(OAnagRead.PromemoriaFatture, VariantType.String, "")
                End Select
                If ClsB_Base.Conv(STR, VariantType.String, "") <> "" Then
                    LabelNoteCliFor.Background = Brushes.Yellow
                    T = T + ClsB_Base.Conv(STR, VariantType.String, "") + "; "
                End If

                ' A plafond is only evaluated when the account has one. A computed available
                ' amount of zero or less is reported as used up, in red.
                If OAnagRead.PlafondArt8C > 0 Then
                    Dim OAnag As LormeTo.Anag = LormeTo.Gea.GetAnag(Cod)

                    Dim PlafondDisp As Double = OAnag.CalcolaPlafond
                    If PlafondDisp > 0 Then
                        LabelNoteCliFor.Background = Brushes.Yellow
                        T &= "Plafond disponibile : " & ClsB_Base.ConvNSFormat(PlafondDisp, 2, , True) & " " & LormeTo.Gea.GetGBL_EURO & " ; "
                    Else
                        LabelNoteCliFor.Background = Brushes.Red
                        T += "Plafond esaurito (rimuoverlo); "
                    End If

                End If


                Select Case _TIPODOCUMENTO
                    Case "F"
                        ' When the invoice e-mail does not pass the PEC check, the invoice needs
                        ' an SDI code. A code of "0000000" or an empty one counts as missing.
                        If Not ClsB_Base.ControllaEmail_IsPEC(ClsB_Base.Conv(OAnagRead.EmailFattCli, VariantType.String, "")) Then
                            If ClsB_Base.Conv(OAnagRead.CodDestinatarioFatturaPA, VariantType.String, "") = "0000000" Or ClsB_Base.Conv(OAnagRead.CodDestinatarioFatturaPA, VariantType.String, "") = "" Then
                                LabelNoteCliFor.Background = Brushes.Yellow
                                T = T + ClsB_Base.Conv("Manca Cod.Univoco SDI", VariantType.String, "") + "; "
                            End If
                        End If

                End Select

                ' Insolvent takes precedence over at-risk, so at most one of the two messages is
                ' added.
                If OAnagRead.INSOLVENTE Then
                    LabelNoteCliFor.Background = Brushes.Red
                    T += "Cliente insolvente; "
                Else
                    If OAnagRead.RISCHIO Then
                        LabelNoteCliFor.Background = Brushes.Red
                        T += "Cliente a rischio insolvenza; "
                    End If
                End If
            End If

            ' Only runs with advance handling and accounting both enabled. The ledger account is
            ' the customer or supplier master prefix followed by Cod.
            If LormeTo.Gea.GBL_GESTIONE_ANTICIPI And LormeTo.Gea.GetGBL_CONTABILITA() Then
                If _IsCliente Then
                    Dim OConto As New LormeTo.Conti(LormeTo.Gea.GBL_MASTROCLIENTE & Cod, Nothing)
                    Dim Saldo As Double = OConto.GetSaldo()
                    ' For a customer, a negative balance is an advance, shown as a positive
                    ' amount: -250 becomes "Anticipo attivo : 250". Otherwise the credit limit is
                    ' checked only when it is above zero: balance 1200 with limit 1000 turns red,
                    ' and a limit of 0 skips the check.
                    If Saldo < 0 Then
                        Saldo *= -1
                        T += ClsB_Base.Traduci("Anticipo attivo") & " : " & String.Format(ClsB_Base.GBL_FORMAT_DOUBLE_S, ClsB_Base.Conv(Saldo, VariantType.Double, "")) & " ; "
                        LabelNoteCliFor.Background = Brushes.LightSalmon
                    Else
                        If Saldo > OAnagRead.Fido And OAnagRead.Fido > 0 Then
                            LabelNoteCliFor.Background = Brushes.Red
                            T += "Superato il fido; "
                        End If
                    End If
                Else
                    Dim OConto As New LormeTo.Conti(LormeTo.Gea.GBL_MASTROFORNITORE & Cod, Nothing)
                    Dim Saldo As Double = OConto.GetSaldo()
                    ' For a supplier the sign is the other way round: a positive balance is the
                    ' advance.
                    If Saldo > 0 Then
                        T += ClsB_Base.Traduci("Anticipo attivo") & " : " & String.Format(ClsB_Base.GBL_FORMAT_DOUBLE_S, ClsB_Base.Conv(Saldo, VariantType.Double, "")) & " ; "
                        LabelNoteCliFor.Background = Brushes.LightSalmon
                    End If
                End If
            End If

            ' Raised only for an existing account. An unknown code still reaches the lines below,
            ' which empty the label text.
            RaiseEvent CodCliForFattChanged(LinkTableCliForFatt.TxtCod.Text)
        End If

        LabelNoteCliFor.Text = T

        Dim Str2 As String = T
        ' The tooltip shows the same messages, one per line, and is removed when there are none.
        Str2 = ClsB_Base.SostStringa(Str2, "; ", vbCrLf)
        If ClsB_Base.Conv(Str2, VariantType.String, "") = "" Then
            LabelNoteCliFor.ToolTip = Nothing
        Else
            LabelNoteCliFor.ToolTip = Str2
        End If
    End Sub

    Event CodCliForFattChanged(ByVal NewCode As String)

    Event CodCliForDestChanged(ByVal NewCode As String)

    Public Sub CodDestChanged(ByVal Cod As String, ByVal DR As System.Data.DataRow)
        If LormeTo.Gea.GBL_MINCAR_ANAG > 0 And Cod.Length < LormeTo.Gea.GBL_MINCAR_ANAG Then Exit Sub

        ' Saved before the customer lookup, so ComboDestFiltro can repeat this call even when the
        ' code turns out to be unknown.
        _FiltroComboDest_SalvaCod = Cod
        _FiltroComboDest_SalvaDataRow = DR

        Dim CodAnagXIndAlt As String = ""

        If IsCliente Then
            Dim OAnagRead As LormeTo.AnagRead = LormeTo.Gea.GetAnagRead(Cod)
            UC_DatiAnag1.SetDatiAnag(OAnagRead.DatiAnag)

            ' The panel is filled before the Exist check, so an unknown code still updates it, and
            ' the combo is emptied and hidden instead of reloaded.
            If OAnagRead.Exist = False Then
                ComboDest.Items.Clear()
                ElencoIndAlt = New Collection()
                LabelDest.Visibility = Windows.Visibility.Hidden
                ComboDest.Visibility = Windows.Visibility.Hidden
                TextCodSedeOp.Visibility = Windows.Visibility.Hidden
                Exit Sub
            End If

            CodAnagXIndAlt = Cod
        Else
            ' In supplier mode Cod is not read here: the panel starts with the company's own
            ' address, and the alternative addresses come from the warehouse code.
            SetIndirizzoCompany()
            CodAnagXIndAlt = CodMagaz_DestOrdiniPassivi
        End If

        CaricaComboIndirizziAlternativi(CodAnagXIndAlt)

    End Sub

    Public Sub CaricaComboIndirizziAlternativi(ByVal CodAnagXIndAlt As String)
        ' In supplier mode the panel caption names the warehouse code whose alternative addresses
        ' are listed.
        If _IsCliente = False Then
            Dim STREPLY As String = ClsB_Base.Traduci("Destinazione Merce") & " (" &
            ClsB_Base.Traduci("Indirizzi alternativi") & " in " & CodMagaz_DestOrdiniPassivi & ")"
            UC_DatiAnag1.LabelRagSoc.text = STREPLY
        End If

        Try

            If _GestioneIndAlt Then
                LabelDest.Visibility = Windows.Visibility.Hidden
                ComboDest.Visibility = Windows.Visibility.Hidden
                TextCodSedeOp.Visibility = Windows.Visibility.Hidden

                ComboDest.Items.Clear()
                ' The blank first item stands for "no alternative address". Selecting it restores
                ' the base address in ComboDest_SelectionChanged.
                ComboDest.Items.Add("")

                ElencoIndAlt = New Collection()
                ElencoIndAlt.Clear()

                Dim ODBRead As New ClsB_Base.DBReader
                ' CSQL is applied to the code before it is concatenated into the query.
                ODBRead.Open("", Nothing, "SELECT * FROM AN_INDALT WHERE AN_COD = " & ClsB_Base.DBFunct.CSQL(CodAnagXIndAlt))
                Try
                Do Until ODBRead.Read() = False
                    Dim IndAlt As LormeTo.Anag_IndAlt = Nothing
                    IndAlt.CodSedeOp = ClsB_Base.Conv(ODBRead.FieldValue("AN_CODSEDEOP"), VariantType.String, "")
                    IndAlt.DatiAnag.RagSoc = ClsB_Base.Conv(ODBRead.FieldValue("AN_RAGSOC"), VariantType.String, "")
                    IndAlt.DatiAnag.RagSoc2 = ClsB_Base.Conv(ODBRead.FieldValue("AN_RAGSOC2"), VariantType.String, "")
                    IndAlt.DatiAnag.Indi = ClsB_Base.Conv(ODBRead.FieldValue("AN_INDI"), VariantType.String, "")
                    IndAlt.DatiAnag.Indi2 = ClsB_Base.Conv(ODBRead.FieldValue("AN_INDI2"), VariantType.String, "")
                    ' An empty or non-numeric CAP string is read as 0.
                    Dim CapVal As Long = 0
                    Long.TryParse(Trim(ClsB_Base.Conv(ODBRead.FieldValue("AN_CAP"), VariantType.String, "")), CapVal)
                    IndAlt.DatiAnag.CAP = CapVal
                    IndAlt.DatiAnag.Zip = ClsB_Base.Conv(ODBRead.FieldValue("AN_ZIP"), VariantType.String, "")
                    ' A row with no Zip takes it from the numeric CAP through ConvNSConZero with
                    ' length 5, so a CAP read as 0 also yields a Zip.
                    If ClsB_Base.Conv(IndAlt.DatiAnag.Zip, VariantType.String, "") = "" Then IndAlt.DatiAnag.Zip = ClsB_Base.ConvNSConZero(IndAlt.DatiAnag.CAP, 5)
                    IndAlt.DatiAnag.Com = ClsB_Base.Conv(ODBRead.FieldValue("AN_COM"), VariantType.String, "")
                    IndAlt.DatiAnag.Prov = ClsB_Base.Conv(ODBRead.FieldValue("AN_PROV"), VariantType.String, "")
                    IndAlt.DatiAnag.Naz = ClsB_Base.Conv(ODBRead.FieldValue("AN_NAZ"), VariantType.String, "")

                    Dim VisRow As Boolean = False

                    ' A row is kept when the filter is empty or when it appears,
                    ' case-insensitively, in the name, street or city. For example, the filter
                    ' "mil" keeps an address whose city is "Milano".
                    If ClsB_Base.Conv(_FiltroComboDest, VariantType.String, "") = "" Then VisRow = True
                    If InStr(UCase(ClsB_Base.Conv(IndAlt.DatiAnag.RagSoc, VariantType.String, "")), UCase(_FiltroComboDest)) > 0 Then VisRow = True
                    If InStr(UCase(ClsB_Base.Conv(IndAlt.DatiAnag.Indi, VariantType.String, "")), UCase(_FiltroComboDest)) > 0 Then VisRow = True
                    If InStr(UCase(ClsB_Base.Conv(IndAlt.DatiAnag.Com, VariantType.String, "")), UCase(_FiltroComboDest)) > 0 Then VisRow = True


                    If VisRow Then

                        ' The collection and the combo are appended together, so that their
                        ' indices stay aligned, offset by the blank combo entry.
                        ElencoIndAlt.Add(IndAlt)

                        ComboDest.Items.Add(IndAlt.DatiAnag.RagSoc & " " & IndAlt.DatiAnag.Indi & " " & IndAlt.DatiAnag.Com & " (" & IndAlt.DatiAnag.Prov & ")")

                        LabelDest.Visibility = Windows.Visibility.Visible
                        ComboDest.Visibility = Windows.Visibility.Visible
                        TextCodSedeOp.Visibility = Windows.Visibility.Visible

                    End If

                Loop

                Finally
                    ' The reader is closed even when a row fails to load. The exception then
                    ' reaches the outer Catch.
                    ODBRead.Close()
                End Try
                ODBRead = Nothing
            End If

            ' Raised after loading and also when the address flag is off. A supplier-mode load
            ' never raises it.
            If IsCliente And CodAnagXIndAlt <> "" Then
                RaiseEvent CodCliForDestChanged(LinkTableCliForDest.TxtCod.Text)
            End If

        Catch ex As Exception
            ' Errors are logged through the Log constructor and swallowed, so the combo may be
            ' left partly filled.
            Dim OLog As New ClsB_Base.Log("Errore su Gestione Indirizzi Alternativi (Vedi UC_Documenti_CliFor)")
        End Try
    End Sub

    Sub SetIndirizzoCompany()
        Dim OGBL_DatiAnag As New ClsB_Base.Global_DatiAnag
        ' Mid is 1-based. A 45-character name gives RagSoc characters 1–30 and RagSoc2 characters
        ' 31–45. Anything past 60 characters is dropped, and the same split applies to the
        ' address.
        OGBL_DatiAnag.RagSoc = Mid(ClsB_Base.COMPANY_NAME, 1, 30)
        If ClsB_Base.COMPANY_NAME.Length > 30 Then OGBL_DatiAnag.RagSoc2 = Mid(ClsB_Base.COMPANY_NAME, 31, 30)
        OGBL_DatiAnag.Indi = Mid(ClsB_Base.COMPANY_ADDRESS, 1, 30)
        If ClsB_Base.COMPANY_ADDRESS.Length > 30 Then OGBL_DatiAnag.Indi2 = Mid(ClsB_Base.COMPANY_ADDRESS, 31, 30)
        OGBL_DatiAnag.CAP = ClsB_Base.COMPANY_CAP
        OGBL_DatiAnag.Zip = ClsB_Base.COMPANY_CAP
        OGBL_DatiAnag.Com = ClsB_Base.COMPANY_CITY
        OGBL_DatiAnag.Prov = ClsB_Base.COMPANY_PROV

        UC_DatiAnag1.SetDatiAnag(OGBL_DatiAnag)

        ' When the destination warehouse differs from the default one (ignoring case), that
        ' warehouse's master data replaces the company address just set.
        If UCase(CodMagaz_DestOrdiniPassivi) <> UCase(LormeTo.Gea.GBL_MAGAZ) Then
            Dim OAnagRead As LormeTo.AnagRead = LormeTo.Gea.GetAnagRead(CodMagaz_DestOrdiniPassivi)
            UC_DatiAnag1.SetDatiAnag(OAnagRead.DatiAnag)
        End If

    End Sub


    Public Property IsCliente As Boolean
        Get
            Return _IsCliente
        End Get
        Set(ByVal value As Boolean)
            _IsCliente = value
        End Set
    End Property


    Private Sub ComboDest_SelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboDest.SelectionChanged
        Try
            If _GestioneIndAlt Then
                ' Index 0 is the blank entry and restores the base address. -1, which occurs when
                ' nothing is selected, matches neither branch and changes nothing.
                Dim ID As Integer = ComboDest.SelectedIndex
                If ID = 0 Then
                    If _IsCliente Then
                        Dim OAnagRead As LormeTo.AnagRead = LormeTo.Gea.GetAnagRead(LinkTableCliForDest.TxtCod.Text)
                        UC_DatiAnag1.SetDatiAnag(OAnagRead.DatiAnag)
                    Else
                        SetIndirizzoCompany()
                    End If


                    TextCodSedeOp.Text = ""
                ElseIf ID > 0 Then
                    ' Works because ElencoIndAlt is 1-based and offset by the blank item: combo
                    ' item 3 is ElencoIndAlt(3).
                    UC_DatiAnag1.SetDatiAnag(ElencoIndAlt(ID).DatiAnag)
                    TextCodSedeOp.Text = ElencoIndAlt(ID).CodSedeOp
                End If
            End If
        Catch ex As Exception
            Dim OLog As New ClsB_Base.Log("Errore su Gestione Indirizzi Alternativi (Vedi UC_Documenti_CliFor)")
        End Try


    End Sub

End Class
