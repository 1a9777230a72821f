' Edits a list of entries, each with the fields Impon, IVA, PercIVA, PercINDED and Esenz, held as
' text in a TextBox supplied by the caller. On load the text is parsed row by row into Entries and
' shown in the list box. The add and delete buttons change Entries and redraw the list, and
' selecting a list row copies its fixed-width columns back into the input fields. On save, Entries
' is written back to the same TextBox in the same semicolon-separated format the loader reads.
Imports ClsB_Base
Imports LormeTo
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Public Class IvaCassaWindow
    '-- Dichiarazioni pubbliche
    Public ElemArray As GEA_IVAxCASSA_Imp
    ''' <summary>
    ''' A VB Collection indexed from 1, so list box row n (0-based SelectedIndex) corresponds to
    ''' Entries(n + 1).
    ''' </summary>
    Public Entries As New Collection

    ''' <summary>
    ''' The caller must set this before the window loads: Loaded reads its text and btnOk_Click
    ''' writes the edited list back into it.
    ''' </summary>
    Public TEXTBOX_IVAxCASSA As TextBox = Nothing
    Public WND_PADRE As Object
    Public ValueOut As String = ""

    Public Sub Carica()
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    ''' <summary>
    ''' Each entry becomes one line "Impon;IVA;PercIVA;PercINDED;Esenz;" ended by CR LF. The
    ''' trailing semicolon leaves an empty sixth column that the loader never reads. Setting
    ''' DialogResult to True then closes the dialog.
    ''' </summary>
    Private Sub btnOk_Click()
        Wait(0.1)
        ValueOut = ""
        For Each ElemArray In Entries
            ValueOut += Conv(ElemArray.Impon, VariantType.String, "")
            ValueOut += ";"
            ValueOut += Conv(ElemArray.IVA, VariantType.String, "")
            ValueOut += ";"
            ValueOut += Conv(ElemArray.PercIVA, VariantType.String, "")
            ValueOut += ";"
            ValueOut += Conv(ElemArray.PercINDED, VariantType.String, "")
            ValueOut += ";"
            ValueOut += Conv(ElemArray.Esenz, VariantType.String, "")
            ValueOut += ";"
            ValueOut += Chr(13) + Chr(10)
        Next
        '-- Rincuoro
        TEXTBOX_IVAxCASSA.Text = ValueOut

        '-- Esco
        Me.DialogResult = True
    End Sub

    ''' <summary>
    ''' Builds an entry from the input fields and rejects it when PercIVA and PercINDED are both 0
    ''' and Esenz is empty, or when Impon is 0.
    ''' </summary>
    Private Sub BtnSelez_Click(sender As Object, e As RoutedEventArgs) Handles BtnSelez_Up.Click
        '-- preparo l'ogg
        ElemArray.Impon = Conv(TextImporto.Text, VariantType.Double, "")
        ElemArray.IVA = Conv(TextIVA.Text, VariantType.Double, "")
        ElemArray.PercIVA = Conv(TextPercIVA.Text, VariantType.Single, "")
        ElemArray.PercINDED = Conv(TextPercINDED.Text, VariantType.Single, "")
        ElemArray.Esenz = Form.GetComboBox_Value(ComboEsenz, True)

        '-- Controlli
        If ElemArray.PercIVA = 0 Then
            If ElemArray.PercINDED = 0 Then
                If ElemArray.Esenz = "" Then
                    Messaggio("Inserire l'aliquota", "", True, False, False)
                    Exit Sub
                End If
            End If
        End If
        If ElemArray.Impon = 0 Then
            Messaggio("Inserire l'imponibile", "", True, False, False)
            Exit Sub
        End If

        '-- Aggiungo
        Dim aEl As Integer = ListBoxDALRIVIK.SelectedIndex + 1  'Il primo è il n°1
        Try
            Dim El As GEA_IVAxCASSA_Imp = Entries(aEl)
            If Conv(El.PercIVA, VariantType.Single, "") = ElemArray.PercIVA Then
                If Conv(El.PercINDED, VariantType.Single, "") = ElemArray.PercINDED Then
                    If Conv(El.Esenz, VariantType.String, "") = ElemArray.Esenz Then
                        Entries.Remove(aEl)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        Try
            Entries.Add(ElemArray)
        Catch ex As Exception
        End Try
        CaricaListBox()
    End Sub

    Private Sub BtnDel_Click(sender As Object, e As RoutedEventArgs) Handles BtnDel_Up.Click
        Try
            ' With nothing selected the index is 0, so Remove raises and the inner Catch swallows
            ' it, but the input fields below are still reset.
            Dim aEl As Integer = ListBoxDALRIVIK.SelectedIndex + 1 'Il primo è il n°1
            Try : Entries.Remove(aEl) : CaricaListBox() : Catch ex As Exception : End Try
            '-- Azzero
            TextImporto.Text = "0"
            TextIVA.Text = "0"
            TextPercIVA.Text = "0"
            TextPercINDED.Text = "0"
            Form.SetComboBox_Value(ComboEsenz, "")
        Catch ex As Exception : End Try
    End Sub

    ''' <summary>
    ''' Each row has fixed widths: Impon 15 characters, IVA 15, PercIVA 6, "%   " 4, PercINDED 6, "%
    ''' " 4 and Esenz 2. The columns therefore start at positions 1, 16, 31, 41 and 51. Courier New,
    ''' a monospaced font, keeps them aligned on screen.
    ''' </summary>
    Public Sub CaricaListBox()
        ListBoxDALRIVIK.FontFamily = New FontFamily("Courier New")
        ListBoxDALRIVIK.Items.Clear()
        For Each ElemArray In Entries
            Dim VRiga As String = ""
            VRiga += ConvNSFormat(ElemArray.Impon, 2, 15, True, True, False, False)
            VRiga += ConvNSFormat(ElemArray.IVA, 2, 15, True, True, False, False)
            VRiga += ConvSSFixedLength(Conv(ElemArray.PercIVA, VariantType.String, ""), 6, True)
            VRiga += ConvSSFixedLength("%   ", 4, False)
            VRiga += ConvSSFixedLength(Conv(ElemArray.PercINDED, VariantType.String, ""), 6, True)
            VRiga += ConvSSFixedLength("%   ", 4, False)
            VRiga += ConvSSFixedLength(Conv(ElemArray.Esenz, VariantType.String, ""), 2, False)
            ListBoxDALRIVIK.Items.Add(VRiga)
        Next
    End Sub

    ''' <summary>
    ''' Reads the columns back at the offsets CaricaListBox writes. Changing a width there means
    ''' changing these Mid positions too. For example, Esenz is read from position 51 because 15 +
    ''' 15 + 6 + 4 + 6 + 4 = 50 characters come before it.
    ''' </summary>
    Private Sub ListBoxDALRIVIK_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles ListBoxDALRIVIK.SelectionChanged
        Try
            Dim s As String = ListBoxDALRIVIK.SelectedValue
            TextImporto.Text = Conv(Mid(s, 1, 15), VariantType.String, "")
            TextIVA.Text = Conv(Mid(s, 16, 15), VariantType.String, "")
            TextPercIVA.Text = Conv(Mid(s, 31, 6), VariantType.String, "")
            TextPercINDED.Text = Conv(Mid(s, 41, 6), VariantType.String, "")
            Form.SetComboBox_Value(ComboEsenz, Conv(Mid(s, 51, 2), VariantType.String, ""))
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SCAD12GS_IXC_WPF_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        GlobalF35.SetWindow(Me, "", True, True)
        UC_MenuBarPopup.SetControl(False, True, False)

        '-- Registro gli eventi
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        '-- Riempio i combo
        Gea.SetComboBox_Esenzione(ComboEsenz)

        '-- Recupero i dati
        If Not TEXTBOX_IVAxCASSA Is Nothing Then
            Dim V As String = Conv(TEXTBOX_IVAxCASSA.Text, VariantType.String, "")

            ' Clearing first makes the list reflect only the TextBox content. Each memo row is
            ' split on ";" into the five columns in the order btnOk_Click writes them.
            Entries.Clear()
            Dim NR As Integer = NRigheCampoMemo(V)
            For I = 1 To NR
                Try
                    ElemArray.Impon = Conv(CampoMemoRigaColonna(V, I, 1, ";"), VariantType.Double, "")
                    ElemArray.IVA = Conv(CampoMemoRigaColonna(V, I, 2, ";"), VariantType.Double, "")
                    ElemArray.PercIVA = Conv(CampoMemoRigaColonna(V, I, 3, ";"), VariantType.Single, "")
                    ElemArray.PercINDED = Conv(CampoMemoRigaColonna(V, I, 4, ";"), VariantType.Single, "")
                    ElemArray.Esenz = Conv(CampoMemoRigaColonna(V, I, 5, ";"), VariantType.String, "")
                    ' Only rows with a non-zero taxable amount are kept. Rows that fail to convert
                    ' are skipped by the empty Catch.
                    If ElemArray.Impon <> 0 Then
                        Entries.Add(ElemArray)
                    End If
                Catch ex As Exception
                End Try
            Next
        End If

        '-- Carico
        CaricaListBox()
    End Sub
End Class
