Imports System.Windows.Forms
Imports ZedGraph

''' <summary>
''' The chart window: Matrix(row, column) holds the headers in row 0 and each row's label in column
''' 0; every other column whose header is not in NonNumColumn is a series. The column selection
''' (DiagramsForm_SelectColumn, or its WPF twin inside the WPF program) rewrites Matrix, Title_X
''' and ValueMinPieChart.
''' </summary>
Public Class DiagramsForm
    Inherits Form

    ''' <summary>
    ''' Disegna reads rows 1 to UBound(Matrix, 1) and columns 1 to UBound(Matrix, 2). For example,
    ''' Matrix(3, 2) gives three labels and up to two series.
    ''' </summary>
    Public Matrix As String(,)
    Public NonNumColumn As String() = {}
    Public Title_X As String = ""
    ''' <summary>
    ''' Only pie slices with a value of at least this one are drawn, so 0 drops negative values.
    ''' </summary>
    Public ValueMinPieChart As Double = 0
    Public Tipo As Diagrams_Type = Diagrams_Type.FilledBarGraph

    Private WithEvents ComboTipo As New System.Windows.Forms.ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 220}
    Private WithEvents BtnColonne As New System.Windows.Forms.Button With {.Text = Traduci("Colonne"), .Width = 100}
    Public ReadOnly Grafico As New ZedGraphControl With {.Dock = DockStyle.Fill}

    Public Sub New()
        Text = Traduci("Grafico")
        Width = 900
        Height = 600
        Dim Barra As New FlowLayoutPanel With {.Dock = DockStyle.Top, .Height = 32}
        Barra.Controls.Add(ComboTipo)
        Barra.Controls.Add(BtnColonne)
        Controls.Add(Grafico)
        Controls.Add(Barra)
        ' The combo lists every Diagrams_Type value, and changing the selection sets Tipo and
        ' redraws.
        For Each T As Diagrams_Type In [Enum].GetValues(GetType(Diagrams_Type))
            ComboTipo.Items.Add(T)
        Next
    End Sub

    Private Sub DiagramsForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Setting SelectedItem can raise SelectedIndexChanged, so the chart may be drawn twice at
        ' load. Disegna clears the curves first, so the result is the same.
        ComboTipo.SelectedItem = Tipo
        Disegna()
    End Sub

    Private Sub ComboTipo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboTipo.SelectedIndexChanged
        Tipo = ComboTipo.SelectedItem
        Disegna()
    End Sub

    Private Sub BtnColonne_Click(sender As Object, e As EventArgs) Handles BtnColonne.Click
        ' A WPF selection dialog is used when a WPF application is running, otherwise the WinForms
        ' one. The redraw afterwards picks up the Matrix it rewrote.
        If System.Windows.Application.Current IsNot Nothing Then
            Dim W As New DiagramsForm_SelectColumn_WPF
            W.fPadre = Me
            W.ShowDialog()
        Else
            Dim F As New DiagramsForm_SelectColumn
            F.fPadre = Me
            F.ShowDialog()
        End If
        Disegna()
    End Sub

    Public Sub Disegna()
        Dim P As GraphPane = Grafico.GraphPane
        ' Curves are cleared and the bar settings reset to vertical clusters on every draw, so
        ' changing type does not pile up series or keep a horizontal base.
        P.CurveList.Clear()
        P.Title.Text = Text
        P.BarSettings.Base = BarBase.X
        P.BarSettings.Type = BarType.Cluster
        Dim Colori() As System.Drawing.Color = {System.Drawing.Color.SteelBlue, System.Drawing.Color.IndianRed, System.Drawing.Color.SeaGreen, System.Drawing.Color.Goldenrod, System.Drawing.Color.MediumPurple, System.Drawing.Color.Gray}
        Dim Righe As Integer = UBound(Matrix, 1)
        ' With only the header row, Righe is 0 and the label array is empty.
        Dim Etichette(Righe - 1) As String
        For r As Integer = 1 To Righe
            Etichette(r - 1) = Conv(Matrix(r, 0), VariantType.String)
        Next

        Dim n As Integer = 0
        For c As Integer = 1 To UBound(Matrix, 2)
            Dim Nome As String = Conv(Matrix(0, c), VariantType.String)
            ' Names are compared without regard to case. Skipped columns do not advance n, so
            ' colours cycle over drawn series only: the seventh one reuses SteelBlue.
            If NonNumColumn.Any(Function(x) UCase(x) = UCase(Nome)) Then Continue For
            Dim Valori(Righe - 1) As Double
            For r As Integer = 1 To Righe
                Valori(r - 1) = Conv(Matrix(r, c), VariantType.Double)
            Next
            Dim Colore As System.Drawing.Color = Colori(n Mod Colori.Length)
            Select Case Tipo
                Case Diagrams_Type.PieChart
                    ' One pie, of the first series; slices under ValueMinPieChart are left out.
                    If n = 0 Then
                        For r As Integer = 0 To Righe - 1
                            ' Slice colours cycle by row, not by series.
                            If Valori(r) >= ValueMinPieChart Then P.AddPieSlice(Valori(r), Colori(r Mod Colori.Length), 0, Etichette(r))
                        Next
                    End If
                Case Diagrams_Type.LineGraphBand
                    P.AddCurve(Nome, Nothing, Valori, Colore, SymbolType.Circle)
                Case Diagrams_Type.FilledBarGraph
                    P.AddBar(Nome, Nothing, Valori, Colore).Bar.Fill = New Fill(Colore, System.Drawing.Color.White, Colore)
                Case Else
                    ' The values go in as the X list, to match the Y base that the horizontal
                    ' types set below.
                    P.AddBar(Nome, Valori, Nothing, Colore)
            End Select
            n += 1
        Next

        Select Case Tipo
            Case Diagrams_Type.HorizontalBarSample_Percent
                ' The horizontal types switch the base after the curves exist, and the axes below
                ' follow the base.
                P.BarSettings.Base = BarBase.Y
                P.BarSettings.Type = BarType.PercentStack
            Case Diagrams_Type.HorizontalBarSample_Stacked
                P.BarSettings.Base = BarBase.Y
                P.BarSettings.Type = BarType.Stack
        End Select
        Dim AsseEtichette As Axis = If(P.BarSettings.Base = BarBase.Y, CType(P.YAxis, Axis), P.XAxis)
        Dim AsseValori As Axis = If(P.BarSettings.Base = BarBase.Y, CType(P.XAxis, Axis), P.YAxis)
        AsseEtichette.Type = AxisType.Text
        AsseEtichette.Scale.TextLabels = Etichette
        AsseEtichette.Title.Text = Title_X
        AsseValori.Type = AxisType.Linear
        AsseValori.Title.Text = ""
        ' AxisChange recomputes the scales from the new data, and Invalidate repaints the control.
        Grafico.AxisChange()
        Grafico.Invalidate()
    End Sub

End Class
