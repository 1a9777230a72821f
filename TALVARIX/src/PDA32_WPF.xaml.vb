' A WPF window builds a list of articles with label counts and sends it to a label-printing
' routine. Loading wires the menu bar's Go and Exit events and the Enter key of the article
' lookup, then adds two menu items and builds the grid. Adding an article looks it up, asks for a
' count through a size/colour grid dialog or an input box, and appends a row. Go turns each row
' with a code and a positive count into a "code;-1;count;" string and passes the collection to
' Maga.StampaEtichette. Exit asks for confirmation only while rows remain.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_BaseUC
Imports LormeTo
Imports GarroNor
Imports System.Windows.Forms.DialogResult
Imports System.Windows.MessageBox
Imports System.Windows.MessageBoxButton
Imports System.Windows.MessageBoxImage
Imports System.Windows.MessageBoxResult
Imports System.Data
Imports System.Windows
Imports System.Windows.Input

Public Class LabelPrintWindow

    ''' <summary>
    ''' Size, colour and caption lists are filled by GetEleTC and read right after by Aggiungi for
    ''' the size/colour dialog, so they hold valid data only after GetEleTC runs.
    ''' </summary>
    Dim EleTag() As String
    Dim EleCol() As String
    Dim DescrizGriglia As String

    Private Sub PDA32_WPF_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        GlobalF35.SetWindow(Me, "Stampa Etichette Articolo", True, True)
        GeaForm.VerificaCodiceIdentificazione(False)

        VENDOR_SITE_HELP_PAGETOVIEW = "PDA32"
        UC_MenuBar.SetControl(UCWPF_MenuBar.TypeOfMenuBar.Standard, Nothing, "Stampa Etichette")
        AddHandler UC_MenuBar.FGo, AddressOf FGo
        AddHandler UC_MenuBar.FExit, AddressOf FExit

        'LinkTableArticolo
        AddHandler LinkTableArticolo.PressKeyOnCod, AddressOf PressKeyOnCodArt
        ALRINO.SetLinkTables(LinkTableArticolo, LormeTo.GEA_SetLinkTable.Magaz, "", "", False, True, True)

        CreaBarraMenu()
        CreaGridSelezionati()
    End Sub

    Sub CreaGridSelezionati()
        UC_ListWiew_Ricevuti.SetControl(Nothing, False, True, "AllowInsDel", "CTRL")
        UC_ListWiew_Ricevuti.AllowSort = False
        UC_ListWiew_Ricevuti.AddColumn("CODART", 100, "Cod.")
        UC_ListWiew_Ricevuti.AddColumn("DESCRART", 170, "Articolo", GetType(String))
        Dim w_width As Integer = 0
        ' With variants off the VAR column still exists but has zero width, so rows can leave it
        ' empty.
        If Gea.GBL_VARIANTI Then w_width = 40
        UC_ListWiew_Ricevuti.AddColumn("VAR", w_width, "Variante")
        UC_ListWiew_Ricevuti.AddColumn("QTA_STETIC", 60, "N.Etichette", GetType(Single))
        ' A zero-width column holding the size/colour detail string returned by the grid dialog.
        UC_ListWiew_Ricevuti.AddColumn("QTA_STETIC_TC", 0, "N.Etichette TC")

        UC_ListWiew_Ricevuti.table.Rows.Clear()
    End Sub

    Sub CreaBarraMenu()
        Dim WResult As Boolean = True  'Result dei metodi richiamati

        Dim MI1 As Windows.Controls.MenuItem
        MI1 = GlobalF35.Wpf_SetMenuItem("Aggiungi", AddressOf Me.Aggiungi)
        UC_MenuBar.AddMenu(MI1)
        Dim MI2 As Windows.Controls.MenuItem
        MI2 = GlobalF35.Wpf_SetMenuItem("Pulisci", AddressOf Me.Pulisci)
        UC_MenuBar.AddMenu(MI2)

    End Sub


    Sub FExit()
        ' An empty list closes without asking, since nothing would be lost.
        If UC_ListWiew_Ricevuti.table.Rows.Count = 0 Then Exit Sub
        Dim WMsg = Traduci("Si vuole uscire senza stampare ?")
        If GlobalF35.Wpf_MessageBox(WMsg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Windows.Forms.DialogResult.Yes Then
        Else
            ' Answering No sets AbortExit on the menu bar so the exit is abandoned.
            UC_MenuBar.AbortExit = True
        End If

    End Sub

    Sub FGo(Optional LoadCollectionManager As Boolean = True, Optional ReloadDataSetOnly As Boolean = False)
        Me.Cursor = Cursors.Wait
        [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, "Stampa in corso")
        StampaEtichette()
        [Global].LabelEstr_SetText(UC_MenuBar.LabelEstr, "")
        Me.Cursor = Nothing
    End Sub

    Sub GetEleTC(ByVal CodArt As String)
        Dim tagl As String = ""
        Dim col As String = ""

        If CodArt <> "" Then

            Dim Maga1 = New LormeTo.MagaRead(CodArt)
            tagl = Maga1.TC_Taglie
            col = Maga1.TC_Colori
        End If


        If tagl <> "" Then
            EleTag = LormeTo.Gea.GetLista_TaglieColori(tagl)
        Else
            ' ReDim (1) gives indices 0 and 1; only index 1 is set, so index 0 stays Nothing.
            ReDim EleTag(1)
            EleTag(1) = "T.UN."
        End If

        If col <> "" Then
            ' The same lookup as for sizes, called with "C" for the colour list.
            EleCol = LormeTo.Gea.GetLista_TaglieColori(col, "C")
        Else
            ReDim EleCol(1)
            EleCol(1) = "C.UN."
        End If

        ' The dialog caption, e.g. code ABC gives "Cod.ABC".
        DescrizGriglia = "Cod." + CodArt

    End Sub

    Sub Pulisci()
        Dim WMsg = ""
        WMsg &= Traduci("Sarà svuotata la lista degli articoli selezionati") & vbCrLf
        WMsg &= Traduci("Se non confermato in precedenza il lavoro sarà perduto") & vbCrLf
        WMsg &= Traduci("Si vuole procedere ?")
        If GlobalF35.Wpf_MessageBox(WMsg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Windows.Forms.DialogResult.Yes Then
            UC_ListWiew_Ricevuti.table.Rows.Clear()
        End If
    End Sub


    Sub StampaEtichette()

        Dim WMsg = Traduci("Si vuole procedere ?")
        If GlobalF35.Wpf_MessageBox(WMsg, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Windows.Forms.DialogResult.Yes Then

            Me.Cursor = Cursors.Wait
            Try
                Dim coll As New Collection
                For Each WrowView As DataRow In UC_ListWiew_Ricevuti.table.Rows
                    ' DoEvents keeps the window responsive while rows are read.
                    Form.DoEvents()
                    Dim w_CODART As String = [Global].Conv(WrowView("CODART"), VariantType.String)
                    Dim w_QTA_STETIC As Integer = [Global].Conv(WrowView("QTA_STETIC"), VariantType.Integer)

                    ' Rows with an empty code or a count of zero or less are skipped; e.g. code A1
                    ' with 3 labels becomes "A1;-1;3;".
                    If w_CODART <> "" And w_QTA_STETIC > 0 Then
                        coll.Add([Global].Conv(w_CODART, VariantType.String) + ";-1;" + [Global].Conv(w_QTA_STETIC, VariantType.String) + ";")
                    End If

                Next

                Dim gm = New LormeTo.Maga
                gm.StampaEtichette("", coll, False)

            Catch ex As Exception
                Me.Cursor = Nothing
                GlobalF35.Wpf_MessageBox(ex.Message)
                Exit Sub
            End Try
            Me.Cursor = Nothing

            ' Clearing is offered only after printing returned without an exception.
            Dim Wmsg2 = Traduci("Operazione eseguita correttamente") & vbCrLf
            Wmsg2 &= Traduci("Si vuole svuotare la lista ?")
            If GlobalF35.Wpf_MessageBox(Wmsg2, Me.Title, System.Windows.Forms.MessageBoxButtons.YesNo, MessageBoxImage.Question) = Windows.Forms.DialogResult.Yes Then
                UC_ListWiew_Ricevuti.table.Rows.Clear()
            End If

        End If

    End Sub


    Sub PressKeyOnCodArt(ByVal e As System.Windows.Input.KeyEventArgs)
        'Dopo Scrittura Codice su Link Articolo
        If e.Key = Key.Enter Then
            Aggiungi()
            ' The code box is cleared after every Enter, whether or not a row was added.
            LinkTableArticolo.TxtCod.Text = ""
        End If
    End Sub


    Sub Aggiungi()

        Dim WIdMaga As Long = 0
        Dim WTerm As Integer = 0
        Dim WCodArt As String = [Global].Conv(LinkTableArticolo.TxtCod.Text, VariantType.String)

        Dim Maga1 = New LormeTo.MagaRead(WCodArt)
        ' A missing article ends the add; the warning appears only when a code was typed, so Enter
        ' on an empty box stays quiet.
        If Not Maga1.Exist Then
            If WCodArt <> "" Then GlobalF35.Wpf_MessageBox("Articolo non presente")
            Exit Sub
        End If
        Dim WDescri As String = [Global].Conv(Maga1.Descri, VariantType.String)
        Dim WCodVariante As String = ""
        Dim WQta As Single = 0
        Dim WQtaTC As String = "0"

        ' In size/colour mode the dialog is modal, and its totals are read back from the globals
        ' GBL_WQTA and GBL_WQTA_TC only after it closes.
        If Gea.GBL_TAGLIECOLORI Then
            GetEleTC(WCodArt)
            Dim F1 = New GrigliaTC1
            F1.SetTaglieColori(WQta, WQtaTC, EleTag, EleCol, DescrizGriglia)
            F1.ShowDialog()
            WQta = GBL_WQTA
            WQtaTC = GBL_WQTA_TC
        Else
            WQta = [Global].Conv(GlobalF35.Wpf_InputBox("Etichette da Stampare"), VariantType.Single)
            If WQta = 0 Then Exit Sub
        End If

        ' Covers the dialog path too, so a zero total from the grid also adds nothing.
        If WQta = 0 Then Exit Sub

        Dim rowadd = UC_ListWiew_Ricevuti.table.NewRow()
        rowadd("CODART") = [Global].Conv(WCodArt, VariantType.String)
        rowadd("DESCRART") = [Global].Conv(WDescri, VariantType.String)
        ' VAR is written only when variants are on, and the value is always the empty string set
        ' above.
        If Gea.GBL_VARIANTI Then
            rowadd("VAR") = [Global].Conv(WCodVariante, VariantType.String)
        End If

        ' Printing reads only this total; the size/colour string in QTA_STETIC_TC is stored but
        ' not sent.
        rowadd("QTA_STETIC") = [Global].Conv(WQta, VariantType.Single)
        rowadd("QTA_STETIC_TC") = [Global].Conv(WQtaTC, VariantType.String)

        UC_ListWiew_Ricevuti.table.Rows.Add(rowadd)


    End Sub


End Class
