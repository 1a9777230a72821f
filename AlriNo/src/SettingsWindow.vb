' Drives the settings window's interactive behaviour. Most checkbox Checked/Unchecked pairs send a
' Boolean to a Gestisci method, which enables or disables that option's dependent controls.
' VerificaCartelle checks the folder fields and returns a text report. ImportaListeDaTabelle fills
' the empty list boxes from database tables, then calls VisuaBtnRecupero to hide the recovery
' buttons for lists that now have content. Two pieces of shared state are changed here: the
' translation checkbox writes the global APPLICATION_TRANSLATE, and bMenuSpeciali ensures the
' extra menu is added to MenuPrinc only once.
Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Media.Effects
Imports ClsB_Base
Imports ClsB_Base.PrivacyApp
Imports ClsB_Base.DatiOggetti
Imports ClsB_Base.NumForm
Imports GarroNor.ControlliMaschera
Imports ClsB_Base.Funzioni_DB
Imports GarroNor.FinestreGestione
Imports ClsB_Base.Funzioni_Stringa
Imports LormeTo.Costanti_e_istanze
Imports ClsB_BaseUC_Gruppi

Imports ClsB_Base.Infos
Imports ClsB_Base.Database
Imports ClsB_Base.Funzioni_Dtype

Imports LormeTo
Imports GarroNor
Imports IxleTro.MapiMail

Partial Public Class SettingsWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Returns one line per non-empty folder field whose path does not exist, in the array's order,
    ''' each line ending with CRLF. An empty result means every filled-in folder was found. For
    ''' example, if the images and fax folders are both missing, the result has two lines, images
    ''' first.
    ''' </summary>
    Public Function VerificaCartelle() As String

        Dim Ris As String = ""
        Dim i As Integer = 0
        ' The order of this array sets the order of the report lines. A new folder field must be
        ' added here to be checked at all.
        Dim d() As String = {TxtGED_Dir.Text,
                             TxtEfattSDI_Dir.Text,
                             TxtImmagini_Dir.Text,
                             TxtSchede_Dir.Text,
                             TxtCOMMONFILES_Dir.Text,
                             Txt_Appl_Fax_Folder.Text}

        For i = 0 To UBound(d)
            ' Blank fields are skipped, so an optional folder left empty is never reported as
            ' missing.
            If Conv(d(i), VariantType.String) <> "" Then
                If ClsB_Base.IO.IOPathExist(d(i)) = False Then
                    Ris += Traduci("Cartella non trovata") & " : " & Conv(d(i), VariantType.String) & vbCrLf
                End If
            End If

        Next

        Return Ris

    End Function


    Private Sub CheckBoxTraduzioni_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxTraduzioni.Checked
        CheckBoxTraduzioni_Changed()
    End Sub

    Private Sub CheckBoxTraduzioni_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxTraduzioni.Unchecked
        CheckBoxTraduzioni_Changed()
    End Sub
    ''' <summary>
    ''' Both the Checked and Unchecked handlers land here, and the branch is chosen by reading
    ''' IsChecked, so one method covers both transitions.
    ''' </summary>
    Private Sub CheckBoxTraduzioni_Changed()

        ' IsChecked is a nullable Boolean; an indeterminate state compares as not True and takes
        ' the Else branch.
        If CheckBoxTraduzioni.IsChecked = True Then

            APPLICATION_TRANSLATE = True
            Messaggio(Traduci("Attenzione !!") & vbCrLf & Traduci("La gestione delle traduzioni rallenterà leggermente il caricamento delle finestre"))

            ' Checking the box again after unchecking it would add a second "Speciali" menu
            ' without this flag. Unchecking only clears APPLICATION_TRANSLATE, so a menu added
            ' earlier stays in MenuPrinc.
            If bMenuSpeciali = False Then

                Dim Menu As System.Windows.Controls.MenuItem
                Menu = Wpf_SetMenuItem("Speciali")
                Menu.Items.Add(Wpf_SetMenuItem("Traduzioni", AddressOf TraduzioneDescrizioneTabelle))

                MenuPrinc.Items.Add(Menu)
                bMenuSpeciali = True

            End If

        Else
            APPLICATION_TRANSLATE = False
        End If

    End Sub

    ''' <summary>
    ''' Asks for confirmation before calling VerificaImpostazioni(False, True). The dialog defaults
    ''' to the second button (No), so pressing Enter cancels, and only an explicit Yes runs the
    ''' call.
    ''' </summary>
    Public Sub TraduzioneDescrizioneTabelle()

        Dim Messag As String = ""

        Messag += Traduci("Attenzione !!") & vbCrLf
        Messag += Traduci("Questa funzione modificherà una grossa quantità di dati") & vbCrLf
        Messag += Traduci("Procedere solo DOPO avere effettuato una COPIA DEI DATI") & vbCrLf
        Messag += Traduci("Saranno tradotte le descrizioni presenti nelle principali tabelle e non sarà possibile l'operazione inversa") & vbCrLf
        Messag += Traduci("Se la traduzione è già stata eseguita in precedenza, quasto comando non avrà alcun effetto e si dovrà procedere alla modifica manuale") & vbCrLf

        Messag += vbCrLf
        Messag += Traduci("Si vuole procedere ?") & vbCrLf

        If Wpf_MessageBox(Messag, Me.Title, MessageBoxButtons.YesNo, MessageBoxImage.Question, MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.Yes Then
            ' The wait cursor covers only the VerificaImpostazioni call, and setting Cursor to
            ' Nothing afterwards returns the window to its default cursor.
            Me.Cursor = System.Windows.Input.Cursors.Wait

            VerificaImpostazioni(False, True)

            Me.Cursor = Nothing
        End If

    End Sub

    ''' <summary>
    ''' AssociaControlli runs in Write mode before the prompt, so whatever it does with the form's
    ''' controls is complete before InvioSMS sends the fixed test text to the typed number.
    ''' </summary>
    Private Sub BtnTestSMS_Click(sender As Object, e As RoutedEventArgs)

        AssociaControlli(GlobalIOMode.Write)
        Dim Numero As String = Wpf_InputBox("Inserire il numero di telefono del destinatario")

        InvioSMS(Numero, "Prova Invio SMS")


    End Sub


    Private Sub CheckBoxGED_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxGED.Checked
        GestisciGED(True)
    End Sub

    Private Sub CheckBoxGED_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxGED.Unchecked
        GestisciGED(False)
    End Sub
    ''' <summary>
    ''' Only the GED-specific option and the GED folder field follow the main GED checkbox. The
    ''' folder text is kept when the field is disabled.
    ''' </summary>
    Public Sub GestisciGED(Enab As Boolean)

        CheckBoxGED_PREFPIVA_SUNOMEFILE.IsEnabled = Enab
        TxtGED_Dir.IsEnabled = Enab

    End Sub


    Private Sub CheckBoxContabilita_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxContabilita.Checked
        GestisciContabilita(True)
    End Sub

    Private Sub CheckBoxContabilita_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxContabilita.Unchecked
        GestisciContabilita(False)
    End Sub
    ''' <summary>
    ''' Every accounting sub-option is switched together with the main accounting checkbox, so none
    ''' of them can be edited while accounting is off.
    ''' </summary>
    Public Sub GestisciContabilita(Enab As Boolean)

        CheckBoxGestioneAnticipi.IsEnabled = Enab
        CheckBoxIVAXCassa.IsEnabled = Enab
        CheckBoxLiqIVAperDATADOC.IsEnabled = Enab
        CheckBoxLiqIVAperDATADOC_DATAUTENTE.IsEnabled = Enab
        CheckBoxIVAXAutoTrasportatori.IsEnabled = Enab


    End Sub


    Private Sub CheckBoxProvvigioni_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxProvvigioni.Checked
        GestisciProvvigioni(True)
    End Sub

    Private Sub CheckBoxProvvigioni_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxProvvigioni.Unchecked
        GestisciProvvigioni(False)
    End Sub
    ''' <summary>
    ''' The four commission sub-options are editable only while commissions are enabled.
    ''' </summary>
    Public Sub GestisciProvvigioni(Enab As Boolean)

        CheckBoxProvvigioniScaglioni.IsEnabled = Enab
        CheckBoxProvvigioni_1ScadenzaPerRiga.IsEnabled = Enab
        CheckBoxProvvigioni_ScadenzaDaStorico.IsEnabled = Enab
        CheckBoxProvvigioni_DetraiImpSegn.IsEnabled = Enab

    End Sub


    Private Sub CheckBoxTaglieColori_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxTaglieColori.Checked
        GestisciTaglieColori(True)
    End Sub

    Private Sub CheckBoxTaglieColori_UnChecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxTaglieColori.Unchecked
        GestisciTaglieColori(False)
    End Sub
    ''' <summary>
    ''' Includes the whole PanelTCListe container, so every control inside it is enabled or disabled
    ''' at once together with the individual size/colour options.
    ''' </summary>
    Public Sub GestisciTaglieColori(Enab As Boolean)


        CheckBoxTaglieColori_Cod1044.IsEnabled = Enab

        CheckBoxTaglieColori_BLOCCAINSERTQTA.IsEnabled = Enab

        TxtTaglieColori_MaxTaglie.IsEnabled = Enab

        CheckBoxTaglieColori_StampaSuOrdini.IsEnabled = Enab
        CheckBoxTaglieColori_StampaSuDDT.IsEnabled = Enab
        CheckBoxTaglieColori_StampaSuFatture.IsEnabled = Enab
        PanelTCListe.IsEnabled = Enab

    End Sub
    Private Sub CheckBoxVariante_Checked(sender As Object, e As RoutedEventArgs)
        GestisciVarianti(True)
    End Sub

    Private Sub CheckBoxVariante_unChecked(sender As Object, e As RoutedEventArgs)
        GestisciVarianti(False)
    End Sub
    ''' <summary>
    ''' Only the two variant text fields depend on the variant checkbox.
    ''' </summary>
    Public Sub GestisciVarianti(Enab As Boolean)


        TxtVarianteGrezzo.IsEnabled = Enab
        TxtVarianteCQ.IsEnabled = Enab

    End Sub

    Private Sub CheckBoxImballi_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxImballi.Checked
        GestisciImballi(True)
    End Sub
    Private Sub CheckBoxImballi_unChecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxImballi.Unchecked
        GestisciImballi(False)
    End Sub
    Public Sub GestisciImballi(Enab As Boolean)


    End Sub

    Private Sub CheckBoxAggiornaListini_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxAggiornaListini.Checked
        GestisciAggList(True)
    End Sub
    Private Sub CheckBoxAggiornaListini_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxAggiornaListini.Unchecked
        GestisciAggList(False)
    End Sub
    ''' <summary>
    ''' Both automatic price-list updates, sale and purchase, follow the main price-list checkbox.
    ''' </summary>
    Public Sub GestisciAggList(Enab As Boolean)


        CheckBoxAggiornaListini_Vendita_Automatico.IsEnabled = Enab
        CheckBoxAggiornaListini_Acquisto_Automatico.IsEnabled = Enab
    End Sub


    ''' <summary>
    ''' Each time the field gains focus, its tooltip text is shown as a message, so the explanation
    ''' appears without hovering.
    ''' </summary>
    Private Sub TxtMINCAR_ANAG_GotFocus(sender As Object, e As RoutedEventArgs) Handles TxtMINCAR_ANAG.GotFocus
        Messaggio(TxtMINCAR_ANAG.ToolTip)
    End Sub

    Private Sub TxtMINCAR_MAGA_GotFocus(sender As Object, e As RoutedEventArgs) Handles TxtMINCAR_MAGA.GotFocus
        Messaggio(TxtMINCAR_MAGA.ToolTip)
    End Sub


    Private Sub CheckBoxLotti_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxLotti.Checked
        GestisciLotti(True)
    End Sub
    Private Sub CheckBoxLotti_UnChecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxLotti.Unchecked
        GestisciLotti(False)
    End Sub
    ''' <summary>
    ''' The lot prefix and the lot option are editable only while lots are enabled.
    ''' </summary>
    Public Sub GestisciLotti(Enab As Boolean)

        CheckBoxLotti_SempreGBL_MAGAZ.IsEnabled = Enab
        TxtLotti_Prefisso.IsEnabled = Enab

    End Sub


    ''' <summary>
    ''' Appends the legal note only when "32-bis" is not already in the invoice notes (InStr returns
    ''' 0), so re-checking the box never duplicates it. Unchecking does not remove the note.
    ''' </summary>
    Private Sub CheckBoxIVAXCassa_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxIVAXCassa.Checked

        If InStr(TxtNoteFattura.Text, "32-bis") = 0 Then

            ' A CRLF is added only when notes already exist, so an empty field does not get a
            ' leading blank line.
            If Conv(TxtNoteFattura.Text, VariantType.String) <> "" Then TxtNoteFattura.Text += vbCrLf
            TxtNoteFattura.Text += "Operazione con Iva per cassa ai sensi dell’art.32-bis del decreto legge 22-6-2012, n.83"

        End If

    End Sub


    Private Sub CheckLOG_ENABLED_Checked(sender As Object, e As RoutedEventArgs) Handles CheckLOG_ENABLED.Checked
        CheckLOG_ENABLED_Changed()
    End Sub

    Private Sub CheckLOG_ENABLED_UnChecked(sender As Object, e As RoutedEventArgs) Handles CheckLOG_ENABLED.Unchecked
        CheckLOG_ENABLED_Changed()
    End Sub

    ''' <summary>
    ''' A warning is shown only on enabling; disabling logs shows nothing.
    ''' </summary>
    Private Sub CheckLOG_ENABLED_Changed()

        If CheckLOG_ENABLED.IsChecked = True Then

            Messaggio(Traduci("Attenzione !!") & vbCrLf & Traduci("L'attivazione dei log occupa diverso spazio su disco e può rallentare l'applicazione"))

        End If

    End Sub

    ''' <summary>
    ''' Hides each recovery button whose list already has text, or every button when bNascondi is
    ''' True. No branch sets Visible, so a hidden button stays hidden even if its list is later
    ''' emptied. For example, with only the zone list filled, just BtnRecupera1 is hidden.
    ''' </summary>
    Public Sub VisuaBtnRecupero(Optional bNascondi As Boolean = False)

        If TxtListe_Zona.Text <> "" Or bNascondi Then BtnRecupera1.Visibility = Visibility.Hidden
        If TxtListe_Famiglia.Text <> "" Or bNascondi Then BtnRecupera2.Visibility = Visibility.Hidden
        If TxtListe_Categ.Text <> "" Or bNascondi Then BtnRecupera3.Visibility = Visibility.Hidden
        If TxtListe_InterventiAuto.Text <> "" Or bNascondi Then BtnRecuperaInterventiAuto.Visibility = Visibility.Hidden
        If TxtListe_MarcheAuto.Text <> "" Or bNascondi Then BtnRecuperaMarcheAuto.Visibility = Visibility.Hidden
        If TxtListe_HRM_Competenza.Text <> "" Or bNascondi Then BtnRecuperaCompetenze.Visibility = Visibility.Hidden

    End Sub

    ''' <summary>
    ''' All six recovery buttons call the same importer, which fills every empty list, not only the
    ''' one next to the clicked button.
    ''' </summary>
    Private Sub BtnRecupera1_Click(sender As Object, e As RoutedEventArgs) Handles BtnRecupera1.Click
        ImportaListeDaTabelle()
    End Sub
    Private Sub BtnRecupera2_Click(sender As Object, e As RoutedEventArgs) Handles BtnRecupera2.Click
        ImportaListeDaTabelle()
    End Sub
    Private Sub BtnRecupera3_Click(sender As Object, e As RoutedEventArgs) Handles BtnRecupera3.Click
        ImportaListeDaTabelle()
    End Sub
    Private Sub BtnRecuperaInterventiAuto_Click(sender As Object, e As RoutedEventArgs) Handles BtnRecuperaInterventiAuto.Click
        ImportaListeDaTabelle()
    End Sub
    Private Sub BtnRecuperaMarcheAuto_Click(sender As Object, e As RoutedEventArgs) Handles BtnRecuperaMarcheAuto.Click
        ImportaListeDaTabelle()
    End Sub
    Private Sub BtnRecuperaCompetenze_Click(sender As Object, e As RoutedEventArgs) Handles BtnRecuperaCompetenze.Click
        ImportaListeDaTabelle()
    End Sub

    ''' <summary>
    ''' Each list is handled in its own Try block with an empty Catch, so a failing query for one
    ''' list does not stop the others, and no error is reported. A list is loaded only when its text
    ''' box is empty, and each loaded list shows a count message.
    ''' </summary>
    Public Sub ImportaListeDaTabelle()

        Messaggio("Questa funzione carica le liste prelevando le voci presenti da tabelle usate nelle versioni precedenti" & vbCrLf &
                  "Ogni lista verrà caricata solo se nella cella non è presente nessuna riga")

        Try
            If TxtListe_Famiglia.Text = "" Then
                Dim Obj As Int32 = 0
                Dim Mydb As DBReader = New DBReader
                ' Try/Finally makes sure the family reader is closed even if reading fails.
                Try
                    ' First source is the distinct family values already used on MA_ANAG records.
                    ' Blank values are skipped, so Obj counts only the non-empty ones.
                    Mydb.Open("", Nothing, "SELECT MA_FAMIGLIA FROM MA_ANAG GROUP BY MA_FAMIGLIA")
                    While Mydb.Read
                        If Conv(Mydb.FieldValue("MA_FAMIGLIA"), VariantType.String) <> "" Then
                            Obj += 1
                            TxtListe_Famiglia.Text += Conv(Mydb.FieldValue("MA_FAMIGLIA"), VariantType.String) & vbCrLf
                        End If
                    End While
                Finally
                    Mydb.Close()
                End Try
                Mydb = Nothing
                ' The TA_FAMIGLIA table is used only when MA_ANAG gave no non-blank family. The
                ' count then comes from the fallback rows.
                If Obj = 0 Then
                    Dim Mydb2 As DBReader = New DBReader
                    Try
                        Mydb2.Open("", Nothing, "SELECT * FROM TA_FAMIGLIA")
                        While Mydb2.Read
                            Obj += 1
                            ' Unlike the MA_ANAG query, fallback rows are appended without a blank
                            ' check.
                            TxtListe_Famiglia.Text += Conv(Mydb2.FieldValue("TA_DESCRI"), VariantType.String) & vbCrLf
                        End While
                    Finally
                        Mydb2.Close()
                    End Try
                    Mydb2 = Nothing
                End If
                Messaggio("Famiglie importate : " & Obj)
            End If
        Catch ex As Exception

        End Try

        Try
            If TxtListe_Categ.Text = "" Then
                Dim Obj As Int32 = 0
                Dim Mydb As DBReader = New DBReader
                ' Categories follow the same two-step pattern as families: distinct MA_CATEG
                ' values first, then TA_CATEG only when none were found.
                Mydb.Open("", Nothing, "SELECT MA_CATEG FROM MA_ANAG GROUP BY MA_CATEG")
                While Mydb.Read
                    If Conv(Mydb.FieldValue("MA_CATEG"), VariantType.String) <> "" Then
                        Obj += 1
                        TxtListe_Categ.Text += Conv(Mydb.FieldValue("MA_CATEG"), VariantType.String) & vbCrLf
                    End If
                End While
                Mydb.Close()
                Mydb = Nothing
                If Obj = 0 Then
                    Dim Mydb2 As DBReader = New DBReader
                    Mydb2.Open("", Nothing, "SELECT * FROM TA_CATEG")
                    While Mydb2.Read
                        Obj += 1
                        TxtListe_Categ.Text += Conv(Mydb2.FieldValue("TA_DESCRI"), VariantType.String)
                        ' A table category is written with its family in brackets when one is set.
                        ' For example, description "Viti" with family "Ferramenta" gives "Viti
                        ' [Ferramenta]", and with no family just "Viti".
                        If Conv(Mydb2.FieldValue("TA_FAMIGLIA"), VariantType.String) <> "" Then TxtListe_Categ.Text += " [" & Conv(Mydb2.FieldValue("TA_FAMIGLIA"), VariantType.String) & "]"
                        TxtListe_Categ.Text += vbCrLf
                    End While
                    Mydb2.Close()
                    Mydb2 = Nothing
                End If
                Messaggio("Categ importate : " & Obj)
            End If
        Catch ex As Exception

        End Try

        Try
            ' Zones, car brands, intervention types and competences have only one source each,
            ' read straight from their table's TA_DESCRI column.
            If TxtListe_Zona.Text = "" Then
                Dim Obj As Int32 = 0
                Dim Mydb2 As DBReader = New DBReader
                Mydb2.Open("", Nothing, "SELECT * FROM TA_ZONA")
                While Mydb2.Read
                    Obj += 1
                    TxtListe_Zona.Text += Conv(Mydb2.FieldValue("TA_DESCRI"), VariantType.String) & vbCrLf
                End While
                Mydb2.Close()
                Mydb2 = Nothing
                Messaggio("Zone importate : " & Obj)
            End If
        Catch ex As Exception

        End Try

        Try
            If TxtListe_MarcheAuto.Text = "" Then
                Dim Obj As Int32 = 0
                Dim Mydb3 As DBReader = New DBReader
                Mydb3.Open("", Nothing, "SELECT * FROM TA_AUTO_MARCHE")
                While Mydb3.Read
                    Obj += 1
                    TxtListe_MarcheAuto.Text += Conv(Mydb3.FieldValue("TA_DESCRI"), VariantType.String) & vbCrLf
                End While
                Mydb3.Close()
                Mydb3 = Nothing
                Messaggio("Marche importate : " & Obj)
            End If
        Catch ex As Exception

        End Try

        Try
            If TxtListe_InterventiAuto.Text = "" Then
                Dim Obj As Int32 = 0
                Dim Mydb3 As DBReader = New DBReader
                Mydb3.Open("", Nothing, "SELECT * FROM TA_AUTO_TIPOINTERVENTI")
                While Mydb3.Read
                    Obj += 1
                    TxtListe_InterventiAuto.Text += Conv(Mydb3.FieldValue("TA_DESCRI"), VariantType.String) & vbCrLf
                End While
                Mydb3.Close()
                Mydb3 = Nothing
                Messaggio("Interventi importate : " & Obj)
            End If
        Catch ex As Exception

        End Try

        Try
            If TxtListe_HRM_Competenza.Text = "" Then
                Dim Obj As Int32 = 0
                Dim Mydb3 As DBReader = New DBReader
                ' Competences come from CV_COMPET but are read through the same TA_DESCRI field
                ' name as the other tables.
                Mydb3.Open("", Nothing, "SELECT * FROM CV_COMPET")
                While Mydb3.Read
                    Obj += 1
                    TxtListe_HRM_Competenza.Text += Conv(Mydb3.FieldValue("TA_DESCRI"), VariantType.String) & vbCrLf
                End While
                Mydb3.Close()
                Mydb3 = Nothing
                Messaggio("Competenze importate : " & Obj)
            End If
        Catch ex As Exception

        End Try

        ' Runs after all imports so that buttons for lists that now have content are hidden.
        VisuaBtnRecupero()

    End Sub

    ''' <summary>
    ''' Shows the line format (description;rate;code;CON or RIT) and four numbered presets. A
    ''' matching choice replaces the whole contents of TxtCassaProf_Descri; any other answer,
    ''' including an empty one, leaves the field unchanged. For example, choice 3 writes two lines:
    ''' the INPS contribution and then the ENASARCO withholding.
    ''' </summary>
    Private Sub BtnCreaAccessori_Click(sender As Object, e As RoutedEventArgs)

        Dim Domanda As String = "Contributo o Ritenute Cassa Professionisti su fatture emesse (INPS, Enasarco o altre casse), sono possibili più righe" & vbCrLf &
            "Nella descrizione della cassa previdenziale deve essere inclusa l'aliquota, il codice da utilizzare per la fattura elettronica e specificare se Ritenuta o Contributo" & vbCrLf &
            "Esempio :'INPS;4;TC22;CON;' oppure 'ENASARCO;9;R;TC07;RIT;'" & vbCrLf & vbCrLf

        Domanda += "Elcuni esempi :" & vbCrLf
        Domanda += "1 = Contributo INPS 4%" & vbCrLf
        Domanda += "2 = Rit.Enasarco 9%" & vbCrLf
        Domanda += "3 = Contributo INPS 4% + Rit.Enasarco 9%" & vbCrLf
        Domanda += "4 = Contributo INPS 4% + Contributo 'Cassa Geometri' 2%" & vbCrLf

        Dim Ris As String = Wpf_InputBox(Domanda)

        Select Case Ris
            Case "1"
                TxtCassaProf_Descri.Text = "Rivalsa Contributo INPS 4%;4;TC22;CON"
            Case "2"
                TxtCassaProf_Descri.Text = "Ritenuta ENASARCO TC07;9;TC07;RIT"
            Case "3"
                TxtCassaProf_Descri.Text = "Rivalsa Contributo INPS 4%;4;TC22;CON" & vbCrLf & "Ritenuta ENASARCO TC07;9;TC07;RIT"
            Case "4"
                TxtCassaProf_Descri.Text = "Rivalsa Contributo INPS 4%;4;TC22;CON" & vbCrLf & "Rivalsa Contrib. Cassa Geometri 2%;2,08;TC03;CON"
            ' Any unrecognised input leaves without touching the field.
            Case Else
                Exit Sub
        End Select

    End Sub

    ''' <summary>
    ''' Each appearance control (background, foreground, bold, shadow) calls TestScreenshot on every
    ''' change and passes no arguments, so nothing from the event reaches it.
    ''' </summary>
    Private Sub ComboWindowBackGroundColor_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboWindowBackGroundColor.SelectionChanged
        TestScreenshot()
    End Sub

    Private Sub ComboWindowForeGroundColor_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles ComboWindowForeGroundColor.SelectionChanged
        TestScreenshot()
    End Sub

    Private Sub CheckBoxFontBold_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxFontBold.Checked
        TestScreenshot()
    End Sub

    Private Sub CheckBoxFontBold_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxFontBold.Unchecked
        TestScreenshot()
    End Sub

    Private Sub CheckBoxShadowEnabled_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBoxShadowEnabled.Checked
        TestScreenshot()
    End Sub

    Private Sub CheckBoxShadowEnabled_Unchecked(sender As Object, e As RoutedEventArgs) Handles CheckBoxShadowEnabled.Unchecked
        TestScreenshot()
    End Sub
End Class
