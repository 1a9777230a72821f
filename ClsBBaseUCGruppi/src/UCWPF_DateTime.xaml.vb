' A WPF user control that joins a date sub-control (UC_Data) with two text boxes for hour and
' minute into one date-time value. DateTimeValue builds the value from the date part plus the
' parsed hour and minute, and its setter splits a value back across the three controls. The
' TextChangedDisabled flag is shared state: the setter and the LostFocus handlers raise it around
' their own text writes, so the TextChanged range checks only run on user typing. DateChanged is
' forwarded only from the date sub-control.
Imports System.Windows.Controls
Imports ClsB_Base.GlobalF35
Imports ClsB_Base.Global

'ASSEGNA DATE FRAMEWORK4.0
Partial Public Class UCWPF_DateTime

    ''' <summary>
    ''' Raised only when the date sub-control reports a change, so editing the hour or minute does
    ''' not raise it.
    ''' </summary>
    Public Event DateChanged(ByVal DateValue As Date) 'Evento quando la data è cambiata
    Private TextChangedDisabled As Boolean = False 'disabilita l'evento textChanged

    '*******************************************************************************
    ' EVENTI:  DateChanged | Quando e' cambiata la data
    Private Sub UCWPF_DateTime_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Removing before adding keeps a single subscription if Loaded fires more than once, for
        ' example when the control is attached to the visual tree again.
        RemoveHandler UC_Data.DateChanged, AddressOf Data_DateChanged
        AddHandler UC_Data.DateChanged, AddressOf Data_DateChanged
    End Sub
    Private Sub Data_DateChanged(ByVal Data As Date) 'Quando cambia la data del controllo data
        RaiseEvent DateChanged(Data)
    End Sub

    '*******************************************************************************
    ' PROPRIETA':  DateTimeValue | Valore della data e dell'ora
    Public Property DateTimeValue() As Date
        Get

            ' Seconds are fixed to zero, and the Date constructor throws if the converted hour is
            ' outside 0–23 or the minute outside 0–59.
            Dim dTemp As New Date( _
                                    UC_Data.DateValue.Year, _
                                    UC_Data.DateValue.Month, _
                                    UC_Data.DateValue.Day, _
                                     Conv(Txt_Ora.Text, VariantType.Integer), Conv(Txt_Minuto.Text, VariantType.Integer), 0 _
                               )
            Return dTemp
        End Get
        Set(ByVal value As Date)
            ' Only the date part goes to the date control, and the time part is carried by the two
            ' text boxes.
            Dim dTemp As Date = Conv(value.Date, VariantType.Date)
            UC_Data.DateValue = dTemp
            ' The flag is raised around both writes so the TextChanged handlers skip them. For
            ' example, a value of 14:05 puts "14" in the hour box.
            TextChangedDisabled = True
            Txt_Ora.Text = Conv(value.Hour, VariantType.String)
            Txt_Minuto.Text = ConvNSConZero(value.Minute, 2)   'Minuto
            TextChangedDisabled = False
        End Set
    End Property


    '*******************************************************************************
    ' EVENTI:  TextChanged | Quando viene premuto un tasto all'interno del controllo orario
    Private Sub Txt_Ora_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Txt_Ora.TextChanged

        If TextChangedDisabled = True Then Return 'Disabilita gli eventi
        ' Empty text is accepted so the user can clear the box before typing a new hour.
        If Txt_Ora.Text = "" Then Return
        Dim Ora As Integer = Conv(Txt_Ora.Text, VariantType.Integer)
        ' Typing "25" clears the box and selects it for retyping, while a value in range is
        ' written back in its converted form.
        If Ora < 0 Or Ora > 23 Then
            Txt_Ora.Text = ""
            TextBox_SelectAll(Txt_Ora)
        Else
            txt_Ora.Text = Conv(Ora, VariantType.String)
        End If

    End Sub
    Private Sub Txt_Minuto_TextChanged(ByVal sender As Object, ByVal e As System.Windows.Controls.TextChangedEventArgs) Handles Txt_Minuto.TextChanged
        If TextChangedDisabled = True Then Exit Sub 'Disabilita gli eventi
        If Txt_Minuto.Text = "" Then Exit Sub
        Dim Minuto As Integer = Conv(Txt_Minuto.Text, VariantType.Integer)
        ' This is the same check as for the hour, with a range of 0–59.
        If Minuto < 0 Or Minuto > 59 Then
            Txt_Minuto.Text = ""
            TextBox_SelectAll(Txt_Minuto)
        Else
            Txt_Minuto.Text = Conv(Minuto, VariantType.String)
        End If
    End Sub

    '*******************************************************************************
    ' EVENTI:  GotFocus | Quando si entra nel controllo: seleziona la parte del controllo (A)
    Private Sub Txt_Ora_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txt_Ora.GotFocus
        ' Pumping pending messages and pausing briefly lets the default focus handling finish
        ' first, so it does not undo the selection of the first two characters. Any error while
        ' selecting is ignored.
        ClsB_Base.Form.DoEvents()
        Wait(0.04)
        Try
            Txt_Ora.SelectionStart = 0
            Txt_Ora.SelectionLength = 2
            Return
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Txt_Minuto_GotFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txt_Minuto.GotFocus
        ClsB_Base.Form.DoEvents()
        Wait(0.04)
        Try
            Txt_Minuto.SelectionStart = 0
            Txt_Minuto.SelectionLength = 2
            Return
        Catch ex As Exception
        End Try
    End Sub
    '*******************************************************************************
    ' EVENTI: LostFocus | Metodo 2 | Quando si esce dal controllo testo: formatta il campo per l'orario
    Private Sub Txt_Ora_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txt_Ora.LostFocus
        ' The hour is normalised when the user leaves the box, and the flag keeps this write from
        ' running the range check again.
        TextChangedDisabled = True
        Txt_Ora.Text = Conv(Conv(Txt_Ora.Text, VariantType.Integer), VariantType.String)
        TextChangedDisabled = False
    End Sub
    Private Sub Txt_Minuto_LostFocus(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Txt_Minuto.LostFocus
        TextChangedDisabled = True
        ' This uses the same ConvNSConZero call with width 2 as the setter, so typed minutes and
        ' assigned minutes end up in the same format.
        Txt_Minuto.Text = ConvNSConZero(Conv(Txt_Minuto.Text, VariantType.Integer), 2)
        TextChangedDisabled = False
    End Sub

End Class
