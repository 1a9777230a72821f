' A WPF dialog for editing one size/color range row. On load it counts the rows of the parent
' article's size and color tables to set upper limits, then copies the row into the controls. On
' save it copies the controls back into the row and checks the indexes. It then offers to create
' the child article if it does not exist, and closes with DialogResult True. Riga and ClsMagaPadre
' must be assigned before the window loads.
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports GarroNor
Imports LormeTo

Public Class SizeColorRangeWindow
    Public Riga As LormeTo.Distinta_TC_DistBase_Gen
    Public ClsMagaPadre As LormeTo.MagaRead
    ''' <summary>
    ''' Row counts of the size and color tables, raised to at least 1. They serve as both the
    ''' default end index and the upper bound checked on save.
    ''' </summary>
    Dim MAXTAGLIE As Integer = 0
    Dim MAXCOLORI As Integer = 0

    Private Sub MAGA08DB_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles MAGA08DB_WPF.Loaded
        ClsB_Base.GlobalF35.SetWindow(Me)
        UC_MenuBarPopup.SetControl(False, True)
        ' Save and exit on the menu bar run the OK and cancel logic.
        AddHandler UC_MenuBarPopup.FSave, AddressOf btnOk_Click
        AddHandler UC_MenuBarPopup.FExit, AddressOf btnCancel_Click

        ALRINO.SetLinkTables(LinkTableCodFiglio, LormeTo.GEA_SetLinkTable.Magaz, "Codice/Descrizione Articolo", , True)
        LinkTableCodFiglio.TxtDesc.Background = System.Windows.Media.Brushes.White
        LinkTableCodFiglio.TxtDesc.MaxLength = 50

        Dim ClsTaglie As New LormeTo.TaglieColori("T", ClsMagaPadre.TC_Taglie, True)
        Dim ClsColori As New LormeTo.TaglieColori("C", ClsMagaPadre.TC_Colori, True)
        MAXTAGLIE = ClsTaglie.TaglieColori_Righe.Count
        ' An empty table counts as one row, so the defaults and limits never become 0.
        If MAXTAGLIE = 0 Then MAXTAGLIE = 1
        MAXCOLORI = ClsColori.TaglieColori_Righe.Count
        If MAXCOLORI = 0 Then MAXCOLORI = 1

        ' This must run after the limits are set, because zero end indexes default to them.
        AssociaControlli(GlobalIOMode.Dati_a_Controllo)
        LinkTableCodFiglio.Focus()
    End Sub

    Private Sub btnCancel_Click()
        Me.DialogResult = False
    End Sub

    Private Sub btnOk_Click()
        AssociaControlli(GlobalIOMode.Controllo_a_Dati)

        ' Each failed check shows a message and leaves the dialog open. Only start indexes below 1
        ' and end indexes above the limit are rejected; for example, with 5 sizes, an end index of
        ' 6 fails.
        If Riga.DaTag < 1 Then
            Messaggio("Inserire l'indice taglia iniziale")
            Exit Sub
        End If

        If Riga.ATag > MAXTAGLIE Then
            Messaggio(Traduci("L'indice taglia finale non è valido (l'indice è il numero della riga della tabella Taglie)" & vbCrLf & "Max : " & MAXTAGLIE))
            Exit Sub
        End If

        If Riga.DaCol < 1 Then
            Messaggio("Inserire l'indice colore iniziale")
            Exit Sub
        End If

        If Riga.ACol > MAXCOLORI Then
            Messaggio(Traduci("L'indice colore finale non è valido (l'indice è il numero della riga della tabella Taglie)" & vbCrLf & "Max : " & MAXCOLORI))
            Exit Sub
        End If

        Wait(0.1)

        ' If the article is missing and the user answers Yes, it is saved with the typed
        ' description. A No answer still closes with True.
        Dim ClsMaga As New Maga(Riga.DB.CodFiglio)
        If Not ClsMaga.Exist Then
            Dim Msg As String = Traduci("Si vuole inserire su database il nuovo articolo") & " " & Riga.DB.CodFiglio
            If ClsB_Base.GlobalF35.Wpf_MessageBox(Msg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.MessageBoxImage.Question, CType(System.Windows.Forms.MessageBoxDefaultButton.Button2, System.Windows.MessageBoxResult), False) = System.Windows.Forms.DialogResult.Yes Then
                ClsMaga.Descri = Riga.DB.CodFiglio_Desc
                ClsMaga.Salva(True)
            End If
        End If

        Me.DialogResult = True
    End Sub

    Public Sub AssociaControlli(Direzione As GlobalIOMode)
        If Direzione = GlobalIOMode.Dati_a_Controllo Then
            ' A zero index counts as unset and becomes the full range; for example, 4 colors gives
            ' 1 to 4.
            If Riga.DaTag = 0 Then Riga.DaTag = 1
            If Riga.ATag = 0 Then Riga.ATag = MAXTAGLIE
            If Riga.DaCol = 0 Then Riga.DaCol = 1
            If Riga.ACol = 0 Then Riga.ACol = MAXCOLORI
        End If

        BindControl(Direzione, Riga.DaTag, TxtDaTaglia, 0)
        BindControl(Direzione, Riga.ATag, TxtATaglia, 0)
        BindControl(Direzione, Riga.DaCol, TxtDaColore, 0)
        BindControl(Direzione, Riga.ACol, TxtAColore, 0)
        BindControl(Direzione, Riga.StessaTaglia, CheckStessaTaglia)

        '****** CODICE ARTICOLO FIGLIO
        BindControl(Direzione, Riga.DB.CodFiglio, LinkTableCodFiglio.TxtCod, 18)
        BindControl(Direzione, Riga.DB.CodFiglio_Desc, LinkTableCodFiglio.TxtDesc, 50)

        BindControl(Direzione, Riga.DB.Note, TxtNote)
        BindControl(Direzione, Riga.DB.Qta, TxtQta)
        BindControl(Direzione, Riga.DB.PosDis, TxtPosDis, 200)
    End Sub

End Class
