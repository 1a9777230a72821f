' Adds grid-level commands to the list view control: a settings-management dialog, a sizes/colours
' quantity breakdown, totals, exports, and a fixed-width text printout with a totals footer. The
' sizes/colours feature runs in a set order. AddQty_TC registers the field triples in
' _cEleTaglieColori, and the first registration also adds the menu entry and the Ctrl+S binding.
' CxtMenuTaglieColori_Click then reads those entries for the selected row. Print and PrintTestata
' share one rule for the printout: each column's text width is its pixel width divided by 8, and
' rows are cut at 132 characters. Helper assemblies are loaded by reflection and called
' late-bound, and their failures are caught and reported with messages.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Drawing.Printing
Imports System.Printing
Imports System.Runtime.InteropServices
Imports System.Collections.ObjectModel
Imports ClsB_Base
Imports System.Windows.Input
Imports System.IO
Partial Public Class UCWPF_SuperListView : Inherits UserControl


#Region "Gestione Menu standad grid"
    Private Sub GestioneImpostazioni_Click(sender As Object, e As RoutedEventArgs)
        ' Settings are saved first, so the XML file read below reflects the current layout.
        SalvaImpostazioni(False)

        Dim o As Object
        Dim AssmName As String = APPLICATION_PATH & "\ClsB_BaseUC_Gruppi.dll"
        Try
            Dim ass As System.Reflection.Assembly = [Global].LoadAssembly(AssmName)


            ' The class name is built from the DLL file name without extension, so renaming the
            ' DLL changes the type being looked up.
            Dim Classname As String = IOFileProperty_NameWithoutExt(AssmName) & ".TABE00_WPF"
            Dim Classs = ass.GetType(Classname)
            o = Activator.CreateInstance(Classs)


            ' The settings file is keyed by the hosting window's name plus "Base", so each window
            ' has its own file.
            Dim GL As New ListView_Module(GetWindow(List_View1).Name, "Base")
            If IOExist(GL.GetFileName) Then
                Dim ds As DataSet
                ds = New DataSet
                ds.ReadXml(GL.GetFileName)
                ' Each table in the saved settings becomes a table in the dialog, using its table
                ' name for both name arguments.
                For Each dtRead As DataTable In ds.Tables : Dim nome As String = dtRead.TableName
                    ' This is a late-bound call on Object, so a signature mismatch in the loaded
                    ' class only fails here at run time and lands in the Catch.
                    o.CreateTable(nome, nome, , , , , GL.GetFileName)

                Next
                o.ShowDialog()
            Else
                ' The file only exists after a print, because printing is what runs
                ' SalvaImpostazioni and produces it.
                Messaggio("Gestione Impostazioni impossibile se prima non è stata fatta una stampa")

            End If
        Catch ex As Exception
            ' Any failure in loading, creating, reading or showing the dialog ends up here, with
            ' the DLL path shown to the user.
            [Global].Messaggio(Traduci("Operazione non consentita in questo contesto") & vbCrLf & AssmName & " potrebbe non essere aggiornato.")
        End Try
    End Sub


    ''' <summary>
    ''' inserisce un comando Taglie/Colori 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub AddContextMenu_TaglieColori()
        ' The control must already be inside a window, because the keyboard shortcut is bound on
        ' the window, not on the grid.
        Dim W As Window = GetWindow(Me)

        Dim Taglietaglie As New MenuItem

        Taglietaglie.Header = Traduci("Quantità per Taglie/Colori")

        ' The gesture text is only the label shown in the menu; the real shortcut is the
        ' KeyGesture registered below.
        Taglietaglie.InputGestureText = [Global].Traduci("Ctrl-S")

        AddHandler Taglietaglie.Click, AddressOf CxtMenuTaglieColori_Click

        Dim gc As New RoutedCommand()
        gc.InputGestures.Add(New KeyGesture(Key.S, ModifierKeys.Control))
        ' Ctrl+S and the menu item both run the same handler, so the window-level shortcut works
        ' even when the context menu is closed.
        W.CommandBindings.Add(New CommandBinding(gc, AddressOf CxtMenuTaglieColori_Click))
        AddContextMenu(Taglietaglie)
    End Sub

    ''' <summary>
    ''' Aggiunge una voce di menu
    ''' </summary>
    ''' <param name="L1"></param>
    ''' <remarks></remarks>
    Public Sub AddContextMenu(ByVal L1 As MenuItem)
        ' The menu is hidden while the item is added and then shown again.
        ListView1.ContextMenu.Visibility = Windows.Visibility.Hidden
        ListView1.ContextMenu.Items.Add(L1)
        ListView1.ContextMenu.Visibility = Windows.Visibility.Visible

    End Sub
    Public Sub AddQty_TC(ByVal FieldName_CodArt As String, ByVal FieldName_Qty As String, ByVal FieldName_Qty_TC As String, Optional ByVal Updatable As Boolean = True)
        Try
            ' The sizes/colours helper is created once through reflection and reused by later
            ' calls and by the click handler.
            If ClsMagaTC Is Nothing Then
                Dim AssmName As String = APPLICATION_PATH & "\LormeTo.DLL"
                Dim ass As System.Reflection.Assembly = [Global].LoadAssembly(AssmName)
                Dim Classname As String = IOFileProperty_NameWithoutExt(AssmName) & ".Maga_Reflection"
                Dim Classs = ass.GetType(Classname)
                ClsMagaTC = Activator.CreateInstance(Classs)
            End If
            ' If the application does not use sizes/colours, or loading the helper fails, the
            ' field triple is not registered at all and no menu entry appears.
            If ClsMagaTC.IsTaglieColori = False Then Exit Sub
        Catch : Dim AssmName As String = "" : Exit Sub
        End Try
        ' The menu entry and Ctrl+S binding are added only with the first registered triple, so
        ' repeated calls do not duplicate them.
        If _cEleTaglieColori.Count = 0 Then AddContextMenu_TaglieColori()

        Dim ele As FieldName_TC_Qty
        ele.FieldName_CodArt = FieldName_CodArt
        ele.FieldName_Qty = FieldName_Qty
        ele.FieldName_Qty_TC = FieldName_Qty_TC
        ele.Updatable = Updatable

        ' Registration order matters: the click handler identifies entries by their position in
        ' this collection.
        _cEleTaglieColori.Add(ele)

    End Sub
    Private Sub CxtMenuTaglieColori_Click()
        Dim FieldNameTC As FieldName_TC_Qty
        Dim c As Integer = 1


        ' The prompt's default choice is "1", unless a quantity column's header is "CONSEGNATA".
        ' For example, with three entries where the second header is CONSEGNATA, the default
        ' becomes "2".
        Dim IndexColSel As String = "1"
        If _cEleTaglieColori.Count > 1 Then
            Dim St As String = "Selezionare la quantità da visualizzare esplosa" & vbCrLf
            For Each ele As FieldName_TC_Qty In _cEleTaglieColori
                Try
                    ' Header lookup failures are ignored, so an entry without a header is simply
                    ' left out of the prompt text while still using up its number.
                    St = St & c & " - " & _cEleHeader_FromFieldName(ele.FieldName_Qty) & vbCrLf
                    If _cEleHeader_FromFieldName(ele.FieldName_Qty) = "CONSEGNATA" Then IndexColSel = c
                Catch ex As Exception

                End Try
                c += 1
            Next
again:
            c = [Global].Conv(Wpf_InputBox(St, [Global].Traduci("Esplosione Quantità"), IndexColSel), VariantType.Integer)
            ' Numbers above the entry count show the prompt again, and 0 cancels. With a single
            ' entry no prompt is shown and c stays 1.
            If c > _cEleTaglieColori.Count Then GoTo again
            If c = 0 Then Exit Sub
        End If
        Try
            FieldNameTC = _cEleTaglieColori.Item(CInt(c))

            ' If no row is selected, the first indexer access below fails, and the outer Catch
            ' exits without doing anything.
            Dim roww As DataRowView = ListView1.SelectedItem


            Dim Taglie() As String = ClsMagaTC.GetElencoTaglie([Global].Conv(roww(FieldNameTC.FieldName_CodArt), VariantType.String))
            Dim Colori() As String = ClsMagaTC.GetElencoColori([Global].Conv(roww(FieldNameTC.FieldName_CodArt), VariantType.String))
            Dim wQta As Single = [Global].Conv(roww(FieldNameTC.FieldName_Qty), VariantType.Single)
            Dim WQTA_TC As String = [Global].Conv(roww(FieldNameTC.FieldName_Qty_TC), VariantType.String)
            Try
                ' When the second entry is chosen and it holds the to-deliver breakdown, the
                ' breakdown is checked against the plain quantity. If they differ, it is rebuilt
                ' as entry 1's breakdown minus this one.
                If c = 2 Then
                    Select Case FieldNameTC.FieldName_Qty_TC
                        Case "QTADACONS_TC"
                            'quantità da consegnare dipende dal fatto se sono consegnate o meno, perciò occorre ricalcolare l'altra riga per tenerne conto
                            If ClsB_Base.Reflection.GEAQTA_ClsB_Base_GetQtaFromTC(WQTA_TC) <> wQta Then
                                Dim FieldNameTC2 As FieldName_TC_Qty = _cEleTaglieColori.Item(CInt(1))
                                Dim WQTA_TC1 As String = [Global].Conv(roww(FieldNameTC2.FieldName_Qty_TC), VariantType.String)
                                WQTA_TC = ClsB_Base.Reflection.GEAQTA_ClsB_Base_Operazione("-", WQTA_TC1, WQTA_TC)
                            End If
                    End Select
                End If
            Catch
            End Try
            Dim CaptionPrevista As String = ""
            Try
                ' The dialog caption falls back to an empty string when no header is known for the
                ' quantity field.
                CaptionPrevista = _cEleHeader_FromFieldName(FieldNameTC.FieldName_Qty)
            Catch

            End Try

            ' Entries registered as not updatable open the dialog read-only, and their row values
            ' are never written back.
            Dim ReadOnly_ As Boolean = True
            If FieldNameTC.Updatable Then ReadOnly_ = False
            Dim F As New GrigliaTC1
            F.SetTaglieColori(wQta, WQTA_TC, Taglie, Colori, CaptionPrevista, ReadOnly_)
            F.ShowDialog()
            ' The dialog hands its results back through the global GBL_WQTA and GBL_WQTA_TC, which
            ' are copied into the selected row only after ShowDialog returns.
            If FieldNameTC.Updatable Then
                roww(FieldNameTC.FieldName_Qty) = [Global].GBL_WQTA
                roww(FieldNameTC.FieldName_Qty_TC) = [Global].GBL_WQTA_TC
            End If
        Catch
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The toolbar handlers below forward to the same routines as the context menu. Each export
    ''' passes a format key to CreaStampa: "Excel", "Excel2", "CSV", "HTML" or "XML".
    ''' </summary>
    Private Sub Btn_LW_Cerca_Click(sender As Object, e As RoutedEventArgs)
        TrovaStringa()
    End Sub

    Private Sub Btn_LW_Total_Click(sender As Object, e As RoutedEventArgs)
        CalcolaTotali_Click(Me, Nothing)
    End Sub

    Private Sub Btn_LW_Print_Click(sender As Object, e As RoutedEventArgs)
        Stampa_Click(Me, Nothing)
    End Sub

    Private Sub Btn_LW_PrintEXCEL_Click(sender As Object, e As RoutedEventArgs)
        CreaStampa("Excel")
    End Sub

    Private Sub Btn_LW_PrintEXCEL2_Click(sender As Object, e As RoutedEventArgs)
        CreaStampa("Excel2")
    End Sub

    Private Sub Btn_LW_PrintCSV_Click(sender As Object, e As RoutedEventArgs)
        CreaStampa("CSV")
    End Sub

    Private Sub Btn_LW_PrintHTML_Click(sender As Object, e As RoutedEventArgs)
        CreaStampa("HTML")
    End Sub

    Private Sub Btn_LW_PrintXML_Click(sender As Object, e As RoutedEventArgs)
        CreaStampa("XML")
    End Sub

    Private Sub Btn_LW_SAVE_CONFIG_Click(sender As Object, e As RoutedEventArgs)
        ' Passing True here, rather than the False used before the settings dialog, is the only
        ' difference between the two save paths.
        SalvaImpostazioni(True)
    End Sub
    Private Sub Btn_LW_GEST_CONFIG_Click(sender As Object, e As RoutedEventArgs)
        GestioneImpostazioni_Click(Me, Nothing)
    End Sub

    Public Sub SetGrigliaInAttesa()
        ' Hidden keeps the control's layout space, so the surrounding window does not reflow while
        ' the grid waits.
        Me.Visibility = Windows.Visibility.Hidden
    End Sub
    Public Sub SetGrigliaAttiva()
        Me.Visibility = Windows.Visibility.Visible
    End Sub

    Private Sub Stampa_Click(sender As Object, e As RoutedEventArgs)
        PrintDataGrid()
    End Sub

    Private Sub CalcolaTotali_Click(sender As Object, e As RoutedEventArgs)
        ' The flag chooses between totals over all rows (False) and over the selected rows only
        ' (True).
        Dim St As String = GetTotal(False, "")
        Messaggio(St, "Calcola Totali", True, True, False)
    End Sub

    Private Sub CalcolaTotaliRigheSel_Click(sender As Object, e As RoutedEventArgs)
        Dim St As String = GetTotal(True, "")
        Messaggio(St, "Calcola Totali Righe Selezionate", True, True, False)
    End Sub

    Private Sub Grafici_Click(sender As Object, e As RoutedEventArgs)
        Grafici()
    End Sub

    Private Sub CreaExcel_Click(sender As Object, e As RoutedEventArgs)
        CreaStampa("Excel")
    End Sub

    Private Sub CreaExcel2_Click(sender As Object, e As RoutedEventArgs)
        CreaStampa("Excel2")
    End Sub

    Private Sub CreaCSV_Click(sender As Object, e As RoutedEventArgs)
        CreaStampa("CSV")
    End Sub

    Private Sub CreaHTML_Click(sender As Object, e As RoutedEventArgs)
        CreaStampa("HTML")
    End Sub

    Private Sub CreaXML_Click(sender As Object, e As RoutedEventArgs)
        CreaStampa("XML")
    End Sub

    Public Sub PrintDataGrid()
        Try
            ' Any exception from printing is caught here and turned into diagnostics for the user.
            Print()
        Catch ex As Exception
            ' Each library missing from the application folder gets its own message and opens its
            ' download page, and then the general list of causes is always shown.
            If Not IOExist(APPLICATION_PATH & "\itextsharp.dll") Then
                Messaggio("itextsharp.dll mancante o non compatibile" & vbCrLf & "Questa libreria può essere liberamente scaricata da Internet e copiata nella cartella dell'applicazione")
                ExecuteWinCmd("http://sourceforge.net/projects/itextsharp/", "", False, True)
            End If
            If Not IOExist(APPLICATION_PATH & "\ICSharpCode.SharpZipLib.dll") Then
                Messaggio("ICSharpCode.SharpZipLib.dll mancante o non compatibile" & vbCrLf & "Questa libreria può essere liberamente scaricata da Internet e copiata nella cartella dell'applicazione")
                ExecuteWinCmd("http://www.icsharpcode.net/OpenSource/SharpZipLib/Download.aspx", "", False, True)
            End If
            Messaggio("Non è stato possibile eseguire la stampa. Le possibili cause possono essere :" & vbCrLf & vbCrLf & _
                      "1) Se si è tentato di generare un PDF, un file con lo stesso nome potrebbe essere già presente e aperto in modo esclusivo (ristampa senza avere chiuso il file mostrato in precedenza)" & vbCrLf & _
                      "2) Nel Pannello di Controllo di Windows deve essere presente almeno una stampante attiva tra i dispositivi, questa deve essere correttamente collegata e il suo driver aggiornato" & vbCrLf & _
                      "3) itextsharp.dll potrebbe essere mancante o non aggiornata (installare ver. 4.0.6 del 4/12/2010 o successiva)" & vbCrLf & _
                      "4) Se si è tentato di stampare un documento contenente un immagine o un logo il cui formato non è royalty free, occorre convertire l'immagine aprendola con Microsoft Paint e risalvarla")
        End Try
    End Sub

    Public Sub Print()
        ' Refreshes the header-to-column-index lookup that maps grid columns to table columns.
        Carica_cNumeroColonna()
        Dim MaxCar As Integer = 132
        Dim Riga As String = PrintTestata(MaxCar)
        Dim Separatore As String = "".PadLeft(MaxCar, "-"c)
        Dim Titolo As String = " " & GetWindow(Me).Title
        Dim DB As New DBClass
        ' If no printer object is returned, nothing is printed.
        Dim P As Object = DB.Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Text, False, "", True, "ASK", "")
        If P Is Nothing Then Exit Sub
        P.PDoc.DocumentName = Titolo
        Dim i As Integer = 0
        Dim Col As Integer = 0
        P.AddRow(Riga, ClsB_Base.Printer.TypeOfRow.Header)
        ' There is one total slot per table column index, plus one spare slot, so any index
        ' returned by the header lookup fits.
        Dim Totali(table.Columns.Count) As Double
        Dim Colonna As New GridViewColumn
        Dim NumRighe As Integer = table.Rows.Count
        For i = 0 To NumRighe - 1
            Riga = " "
            Col = -1
            For Each Colonna In Wpfgv.Columns
                Col = 0
                Try
                    ' If a header has no mapping, Col stays 0 and the column shows data from the
                    ' first table column.
                    Col = _cNumeroColonna(Colonna.Header)
                Catch ex As Exception
                End Try
                Dim Testo As String = ""
                ' Pixel width becomes a character count: an 80-pixel column gives 10 characters.
                ' Auto-sized columns (NaN width) get 0.
                Dim Larghezza As Integer = If(Double.IsNaN(Colonna.Width), 0, CInt(Int(Colonna.Width / 8)))
                Try
                    If Print_Colo_IsNumeric(Colonna) Then
                        Dim Numero As Double = [Global].Conv(table.Rows(i)(Col), VariantType.Double)
                        ' Only numeric columns add to the totals; every other slot stays at 0.
                        Totali(Col) = Totali(Col) + Numero
                        If Print_Colo_IsDouble(Colonna) Then
                            Testo = String.Format(GBL_FORMAT_DOUBLE_S, Numero)
                            Testo = Testo.PadLeft(Larghezza)
                        Else
                            Testo = String.Format("{0}", Numero)
                            Testo = Testo.PadLeft(Larghezza)
                        End If
                    Else
                        Testo = ConvSSFixedLength([Global].Conv(table.Rows(i)(Col), VariantType.String), Larghezza, False)
                    End If
                Catch ex As Exception
                    ' A cell that fails to convert prints as blanks of the column width, so later
                    ' columns stay aligned.
                    Testo = ConvSSFixedLength("", Larghezza, False)
                End Try
                Testo = Testo.Replace(vbCrLf, " ")
                ' Columns 10 pixels wide or less are left out. Once the row goes past 132
                ' characters it is cut there, and the remaining columns are skipped.
                If Colonna.Width > 10 Then
                    Riga = Riga & Testo & " "
                    If Len(Riga) > MaxCar Then
                        Riga = Mid(Riga, 1, MaxCar)
                        Exit For
                    End If
                End If
            Next
            P.AddRow(Riga)
        Next

        Try
            Dim TotaleRighe As String = ""
            Riga = " "
            ' The totals row goes through the same column walk, width rule and cut-off as the data
            ' rows, so each total lines up under its column.
            For Each Colonna In Wpfgv.Columns
                Col = 0
                Try
                    Col = _cNumeroColonna(Colonna.Header)
                Catch ex As Exception
                End Try
                ' The row count text is set on the first column only. If the grid has no columns,
                ' it stays empty.
                If TotaleRighe = "" Then TotaleRighe = " Totale Righe : " & NumRighe
                Dim Totale As Double = [Global].Conv(Totali(Col), VariantType.Double)
                Dim TestoTotale As String = ""
                Dim LarghezzaTotale As Integer = If(Double.IsNaN(Colonna.Width), 0, CInt(Int(Colonna.Width / 8)))
                If Print_Colo_IsNumeric(Colonna) Then
                    If Print_Colo_IsDouble(Colonna) Then
                        TestoTotale = String.Format(GBL_FORMAT_DOUBLE_S, Totale)
                        TestoTotale = TestoTotale.PadLeft(LarghezzaTotale)
                    Else
                        TestoTotale = String.Format("{0}", Totale)
                        TestoTotale = TestoTotale.PadLeft(LarghezzaTotale)
                    End If
                Else
                    ' Non-numeric columns get blank padding in the totals row instead of a number.
                    TestoTotale = "".PadLeft(LarghezzaTotale)
                End If
                If Colonna.Width > 10 Then
                    Riga = Riga & TestoTotale & " "
                    If Len(Riga) > MaxCar Then
                        Riga = Mid(Riga, 1, MaxCar)
                        Exit For
                    End If
                End If
            Next
            P.AddRow(Separatore)
            P.AddRow(Riga)
            P.AddRow(TotaleRighe)
        Catch ex As Exception
        End Try
        DB.Stampa_DbClassEseguiStampa(P, False, True, False, True)
    End Sub

    Public Function PrintTestata(ByVal MaxCarPerRows As Integer) As String
        Dim Riga As String = " "
        Try
            Dim Colonna As New GridViewColumn
            For Each Colonna In Wpfgv.Columns
                ' The header text is sized with the same width/8 rule and 10-pixel cut-off as the
                ' data rows. The alignment flag is True for numeric columns, matching the
                ' left-padded numbers in Print.
                Dim Intestazione As String = Colonna.Header
                Dim Larghezza As Integer = If(Double.IsNaN(Colonna.Width), 0, CInt(Int(Colonna.Width / 8)))
                If Print_Colo_IsNumeric(Colonna) Then
                    Intestazione = ConvSSFixedLength(Intestazione, Larghezza, True)
                Else
                    Intestazione = ConvSSFixedLength(Intestazione, Larghezza, False)
                End If
                If Colonna.Width > 10 Then
                    Riga = Riga & Mid(Intestazione, 1, Larghezza) & " "
                    If Len(Riga) > MaxCarPerRows Then
                        Riga = Mid(Riga, 1, MaxCarPerRows)
                        Exit For
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
        ' Any failure returns the header built up to that point, which is at least the single
        ' leading space.
        Return Riga
    End Function

End Class
