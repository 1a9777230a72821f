' Shows a borderless, always-on-top WPF window with the application's license and data-processing
' terms, and records the user's acceptance in the current user's registry. The constructor builds
' the text and applies styling. Each time the window is activated, it closes itself if acceptance
' was already stored, unless MostraSempre forces it to stay. OK stores the acceptance flag only
' when the "don't show" box is ticked. Cancel terminates the whole process. A minimal App class
' derived from Application is declared alongside.
Imports ClsB_BaseUC
Imports ClsB_Base
Imports GarroNor.ALRINO
Imports System.Windows

Public Class WndLicense

    Dim EleConfig As New ArrayList
    ''' <summary>
    ''' Set this to True before the window is activated to keep it open even when acceptance is
    ''' already recorded in the registry.
    ''' </summary>
    Public MostraSempre As Boolean = False
    Public Sub New()

        ' This call is required by the designer.

        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        GlobalF35.SetWindow(CType(Me, Window), "", True, True)
        Topmost = True
        ' Mid keeps only the first three characters of the version, so "1.25.0" becomes "1.2" in
        ' the header.
        txtHeader.Text = [Global].APPLICATION_NAME & " " & [Global].APPLICATION_NAME_VERSION & " " & Mid([Global].APPLICATION_VERSION, 1, 3)


        Dim Lic As String = ""
        Lic &= "Copyright (c) 2004-" & Now.Year & ", Midanor Jalmevo. Tutti i diritti riservati." & vbNewLine
        Lic &= "Sono permesse la ridistribuzione e l'utilizzo in forma sorgente o binaria, con o senza modifiche, solo se vengono rispettate le seguenti condizioni:" & vbNewLine
        Lic &= "1 - Le ridistribuzioni del codice sorgente devono mantenere la nota sul copyright riportata qui sopra, l'elenco delle condizioni e la successiva avvertenza." & vbNewLine
        Lic &= "2 - Le ridistribuzioni in forma binaria devono riprodurre la nota sul copyright riportata qui sopra, l'elenco delle condizioni e la successiva avvertenza nella documentazione e/o nell'altro materiale fornito con la distribuzione." & vbNewLine
        Lic &= "3 - Il nome dell'autore non potrà essere utilizzato per sostenere o promuovere prodotti derivati da questo software, senza un previo apposito permesso scritto dell'autore." & vbNewLine
        Lic &= "" & vbNewLine
        Lic &= "Il programma è fornito dall'autore 'così com'è', ed è rifiutata ogni garanzia, esplicita o implicita, comprendendo, senza limitarsi a questo, la garanzia implicita di commerciabilità e utilizzabilità per un particolare scopo." & vbNewLine
        Lic &= "" & vbNewLine
        Lic &= "In nessuno caso l'autore sarà responsabile per danni diretti, indiretti, incidentali, esemplari o conseguenti (includendo, senza limitarsi a questo, il conseguimento di beni o servizi sostitutivi, la perdita dell'uso, di dati o di profitto o l'interruzione dell'attività) causati in qualunque modo e per ogni ipotesi di responsabilità (se in contratto, di stretta responsabilità) o torto (inclusa la negligenza o altre fattispecie) che nascono in qualunque modo al di là dell'uso di questo software, persino se avvertito della possibilità di tale danno." & vbNewLine
        Lic &= "" & vbNewLine
        Lic &= "L'autore non assume alcuna responsabilità verso l’azienda utente o verso terzi per eventuali danni diretti o indiretti, di qualsiasi natura e specie, derivanti da informazioni fornite durante il servizio di assistenza. Ci impegniamo ad accettare tale principio tenendo l'autore indenne da ogni pretesa, onere ed azione. Anche nel caso in cui venissero ravvisati gli estremi di dolo o colpa grave l’eventuale risarcimento sarà convenuto entro 1/3 del prezzo pagato per il servizio di assistenza annuale." & vbNewLine
        Lic &= "" & vbNewLine
        Lic &= "Le ridistribuzioni del codice sorgente sono consentite solo previo accordo scritto con l'autore che ne autorizza esplicitamente la diffusione." & vbNewLine
        Lic &= "" & vbNewLine
        Lic &= "I dati anagrafici inseriti potranno essere trattati in relazione alle esigenze contrattuali ed ai conseguenti adempimenti degli obblighi legali e contrattuali dalle stesse derivanti nonché per conseguire una efficace gestione dei rapporti commerciali ivi comprese iniziative promozionali e comunicazioni inerenti AlriNo. " & vbNewLine

        TextBoxLic.Text = Lic
        ' This runs after InitializeComponent, because MainBorder and TextBoxLic must already
        ' exist.
        SetWindowsControls()


    End Sub


    ''' <summary>
    ''' Without this handler the chrome-less window could not be moved, since there is no title bar
    ''' to drag.
    ''' </summary>
    Private Sub Info_MouseLeftButtonDown(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        DragMove()
    End Sub

    Private Sub WndLicense_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        If Not MostraSempre Then
            ' If the value is missing, the read falls back to False, so the window stays open on
            ' first run. Because the check runs on every activation, a flag written while the
            ' window is open closes it the next time it regains focus.
            If CBool([Global].Conv([Global].Registry_Read(Microsoft.Win32.Registry.CurrentUser, "software\" & [Global].APPLICATION_NAME, "WndLicense_Accettata", False), VariantType.Boolean, "")) Then
                Close()
            End If
        End If

        ' The logo is loaded only when the icon file exists. Otherwise the image keeps whatever
        ' the XAML sets.
        If ClsB_Base.IO.IOExist([Global].APPLICATION_ICONA) Then

            LogoImage.Source = GlobalF35.Wpf_SetJpegImage([Global].APPLICATION_ICONA)

        End If
    End Sub

    Public Sub SetWindowsControls()

        ' The border style key comes from the shared window-style lookup, so this dialog matches
        ' the other popup windows.
        MainBorder.Style = Application.Current.Resources(GarroNor.ALRINO.GetWindowStyle(GEA_WindowStyle.BorderBackground_PopupWindows))
        TextBoxLic.Effect = Nothing

    End Sub
    ''' <summary>
    ''' Declining ends the entire application with End rather than just closing the dialog, so no
    ''' code after ShowDialog runs.
    ''' </summary>
    Private Sub btnCancel_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        DialogResult = False
        End
    End Sub

    Private Sub btnOk_Click(sender As System.Object, e As System.Windows.RoutedEventArgs)
        If CheckNonMostrare.IsChecked Then
            ' Acceptance is saved only on request. Without the checkbox, the window appears again
            ' on the next start.
            [Global].Registry_Write(Microsoft.Win32.Registry.CurrentUser, "software\" & [Global].APPLICATION_NAME, "WndLicense_Accettata", True)
        End If
        ' Setting DialogResult throws when the window was not opened with ShowDialog, and the
        ' empty Catch ignores that.
        Try : DialogResult = True : Catch ex As Exception : End Try
    End Sub


End Class

Public Class App
    Inherits Application

    Public Sub New()
    End Sub

End Class
