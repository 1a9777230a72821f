' Shows a quantity grid where each entry of EleTag becomes a column and each entry of EleCol
' labels a row, with cell values carried as one text block: cells separated by tabs, rows by CrLf.
' SetTaglieColori stores the inputs, normalises that block to exactly the grid's shape and fills
' the grid through CaricaDataGridView. When the form closes in edit mode, CalcolaTotali rebuilds
' the sum and the text block from the grid and publishes both to GBL_WQTA and GBL_WQTA_TC. Both
' arrays are read from index 1, so element 0 never reaches the grid.
Imports System.ComponentModel
Imports ClsB_Base.Global
Public Class GrigliaTC1
    Dim EleTag() As String
    Dim EleCol() As String
    Dim QtaTot As Double
    Dim QtaTot_TC As String
    Dim SoloVisualizzazione As Boolean

    ''' <summary>
    ''' Load copies the global values into the fields, overwriting whatever SetTaglieColori stored
    ''' if it ran first; CalcolaTotali recomputes both before they are written back on close.
    ''' </summary>
    Private Sub GrigliaTC1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        QtaTot = GBL_WQTA
        QtaTot_TC = GBL_WQTA_TC
        DataGridView1.AutoResizeColumns()
    End Sub
    ''' <summary>
    ''' Call before showing the form: the grid is built here, not in Load. SoloVisua makes the grid
    ''' read-only and stops the closing handler from writing results back.
    ''' </summary>
    Public Sub SetTaglieColori(ByVal QtaTotIn As Single, ByVal QtaTot_TCIn As String, ByVal EleTagIn() As String, ByVal EleColIn() As String, Optional ByVal DescriForm As String = "", Optional ByVal SoloVisua As Boolean = False)
        SoloVisualizzazione = SoloVisua
        If SoloVisualizzazione Then
            DataGridView1.ReadOnly = True
        End If
        If DescriForm <> "" Then
            Me.Text = DescriForm
        End If
        QtaTot = Conv(QtaTotIn, VariantType.Single, "")
        QtaTot_TC = Conv(QtaTot_TCIn, VariantType.String, "")
        ' With no incoming text, a blank block is built, but only when EleTagIn has an upper bound
        ' above 1. For example, bounds 3 and 2 give two rows of three tabs, each ending in CrLf.
        ' With a bound of 1 the text stays empty.
        If QtaTot_TC = "" Then
            If UBound(EleTagIn) > 1 Then
                Dim x As Integer
                Dim y As Integer
                QtaTot_TC = ""
                For y = 1 To UBound(EleColIn)
                    For x = 1 To UBound(EleTagIn)
                        QtaTot_TC = QtaTot_TC + "" + vbTab
                    Next x
                    QtaTot_TC = QtaTot_TC + "" + vbCrLf
                Next y
            End If
        Else
            Try
                Dim NewTC As String
                Dim x As Integer
                Dim y As Integer
                NewTC = ""
                For y = 1 To UBound(EleColIn)
                    For x = 1 To UBound(EleTagIn)
                        Dim z As String
                        ' Cell (row y, column x) is read from the incoming block. Any value that
                        ' Conv turns into integer 0 is blanked, so zero quantities show as empty
                        ' cells.
                        z = Conv(CampoMemoRigaColonna(QtaTot_TC, y, x, vbTab), VariantType.String, "")
                        If Conv(z, VariantType.Integer, "") = 0 Then
                            z = ""
                        End If
                        NewTC = NewTC + z + vbTab
                    Next x
                    NewTC = NewTC + "" + vbCrLf
                Next y
                QtaTot_TC = NewTC
            Catch ex As Exception
                Dim msg As String = ""
            End Try
        End If
        EleTag = EleTagIn
        EleCol = EleColIn
        CaricaDataGridView()
    End Sub
    Private Sub CaricaDataGridView()
        Dim x As Integer
        Dim y As Integer
        Dim xmax As Integer
        Dim ymax As Integer
        ymax = UBound(EleCol)
        xmax = UBound(EleTag)
        Try
            With Me.DataGridView1
                .Columns.Clear()
                ' Column 0 holds the row label and is locked below, so the grid needs one more
                ' column than there are EleTag entries.
                .ColumnCount = xmax + 1
                ' Colori
                With .ColumnHeadersDefaultCellStyle()
                    .BackColor = System.Drawing.Color.Navy
                    .ForeColor = System.Drawing.Color.White
                    .Font = New System.Drawing.Font(.Font, System.Drawing.FontStyle.Bold)
                End With
                .Columns(0).Name = "Colore"
                For x = 1 To xmax
                    .Columns(x).Name = EleTag(x)
                Next x
                For y = 1 To ymax
                    Dim ss As String
                    ' Grid row y-1 is made of EleCol(y) plus row y of the text block, split on
                    ' tabs so each piece fills the next column.
                    ss = EleCol(y) + vbTab + Conv(RigaCampoMemo(QtaTot_TC, y), VariantType.String, "")
                    Dim sArray() As String
                    sArray = Split(ss, vbTab)
                    .Rows.Add(sArray)
                Next y
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .Columns(0).ReadOnly = True
            End With
        Catch ex As Exception
            Messaggio(Err.Description, "", True, False, False)
        End Try
    End Sub
    ''' <summary>
    ''' Both totals are rebuilt from scratch, reading grid row y-1 for label y and skipping column
    ''' 0. A row holding 2 and 3 adds 5 to QtaTot and appends both converted values, each followed
    ''' by a tab, and then CrLf. If an exception occurs, the partial sums reached so far are kept.
    ''' </summary>
    Public Sub CalcolaTotali()
        Dim x As Integer
        Dim y As Integer
        Dim xmax As Integer
        Dim ymax As Integer
        ymax = UBound(EleCol)
        xmax = UBound(EleTag)
        QtaTot = 0
        QtaTot_TC = ""
        Try
            For y = 1 To ymax
                For x = 1 To xmax
                    Dim v As Double
                    v = Conv(Me.DataGridView1.Rows(y - 1).Cells(x).Value, VariantType.Double, "")
                    QtaTot = QtaTot + v
                    QtaTot_TC = QtaTot_TC + Conv(v, VariantType.String, "") + vbTab
                Next x
                QtaTot_TC = QtaTot_TC + vbCrLf
            Next y
        Catch ex As Exception
            Dim msg As String = ""
        End Try
    End Sub

    ''' <summary>
    ''' Only editable sessions publish results. In read-only use the globals are left untouched.
    ''' </summary>
    Private Sub GrigliaTC_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If Not SoloVisualizzazione Then
            CalcolaTotali()
            GBL_WQTA = QtaTot
            GBL_WQTA_TC = QtaTot_TC
        End If
    End Sub
End Class
