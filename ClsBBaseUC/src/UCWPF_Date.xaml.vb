'ASSEGNA DATE: caption, date picker and text after the date
Public Class UCWPF_Date

    ''' <summary>
    ''' Raised on every change of selection, clearing included, when it carries Date.MinValue. By
    ''' then Evidenzia has already recoloured the picker.
    ''' </summary>
    Public Event DateChanged(ByVal DateValue As Date) 'Evento quando la data è cambiata

    ' EvidenziaScadenza: a date already past shows in red.
    ' EvidenziaProssimaScadenza_Giorni: a date due within that many days shows in orange (0 = no).
    Private _EvidenziaScadenza As Boolean = False
    Private _EvidenziaProssimaScadenza_Giorni As Integer = 0

    '*******************************************************************************
    ' PROPRIETA':  DateValue | Valore della data (Date.MinValue se vuota)
    Public Property DateValue() As Date
        Get
            ' The time of day is dropped, so Evidenzia counts whole days between dates.
            If Dtp_Data.SelectedDate.HasValue Then Return Dtp_Data.SelectedDate.Value.Date
            Return Date.MinValue
        End Get
        Set(ByVal value As Date)
            ' Date.MinValue is the empty marker both ways: setting it clears the picker, and an
            ' empty picker reads back as MinValue.
            If value = Date.MinValue Then
                Dtp_Data.SelectedDate = Nothing
            Else
                Dtp_Data.SelectedDate = value.Date
            End If
        End Set
    End Property

    ' DateValueStd: date text used when the control is empty ("" = stays empty)
    Public Property DateValueStd() As String = ""

    Public Property Label() As String
        Get
            Return Label_Data.Text
        End Get
        Set(ByVal value As String)
            Label_Data.Text = value
        End Set
    End Property
    Public Property LabelWidth() As Double
        Get
            Return Label_Data.Width
        End Get
        Set(ByVal value As Double)
            Label_Data.Width = value
        End Set
    End Property
    Public Property TextWidth() As Double
        Get
            Return Dtp_Data.Width
        End Get
        Set(ByVal value As Double)
            Dtp_Data.Width = value
        End Set
    End Property
    Public Property PostText() As String
        Get
            Return Label_Post.Text
        End Get
        Set(ByVal value As String)
            Label_Post.Text = value
        End Set
    End Property
    Public Property IsDropDownOpen() As Boolean
        Get
            Return Dtp_Data.IsDropDownOpen
        End Get
        Set(ByVal value As Boolean)
            Dtp_Data.IsDropDownOpen = value
        End Set
    End Property
    Public Property EvidenziaScadenza() As Boolean
        Get
            Return _EvidenziaScadenza
        End Get
        Set(ByVal value As Boolean)
            _EvidenziaScadenza = value
            ' The colour is refreshed at once, so the two highlight options can be set in either
            ' order.
            Evidenzia()
        End Set
    End Property
    Public Property EvidenziaProssimaScadenza_Giorni() As Integer
        Get
            Return _EvidenziaProssimaScadenza_Giorni
        End Get
        Set(ByVal value As Integer)
            _EvidenziaProssimaScadenza_Giorni = value
            Evidenzia()
        End Set
    End Property

    Private Sub UCWPF_Date_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' DateValueStd is applied only here and only when no date was set beforehand. Text that
        ' IsDate rejects leaves the control empty. Setting DateValue fires SelectedDateChanged, so
        ' DateChanged is raised too.
        If Not Dtp_Data.SelectedDate.HasValue AndAlso IsDate(DateValueStd) Then DateValue = CDate(DateValueStd)
    End Sub

    Private Sub Dtp_Data_SelectedDateChanged(ByVal sender As Object, ByVal e As SelectionChangedEventArgs) Handles Dtp_Data.SelectedDateChanged
        Evidenzia()
        RaiseEvent DateChanged(DateValue)
    End Sub

    Private Sub Evidenzia()
        Dim Colore As Brush = Brushes.White
        If Dtp_Data.SelectedDate.HasValue Then
            ' Yesterday gives -1, today 0, tomorrow 1.
            Dim Giorni As Integer = (DateValue - Date.Today).Days
            ' The past-due check wins. If it is off, a past date also passes the test below, since
            ' any negative count is within the window. With a window of 7, a date 5 days ahead
            ' turns orange and one 8 days ahead stays white.
            If _EvidenziaScadenza AndAlso Giorni < 0 Then
                Colore = Brushes.Red
            ElseIf _EvidenziaProssimaScadenza_Giorni > 0 AndAlso Giorni <= _EvidenziaProssimaScadenza_Giorni Then
                Colore = Brushes.Orange
            End If
        End If
        ' White is the default on every call, so clearing the date or turning the options off
        ' removes an earlier colour.
        Dtp_Data.Background = Colore
    End Sub
End Class
