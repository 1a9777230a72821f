<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DiagramsForm_SelectColumn
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtnSelAll = New System.Windows.Forms.Button()
        Me.ListBoxSelez = New System.Windows.Forms.ListBox()
        Me.BtnDelAll = New System.Windows.Forms.Button()
        Me.BtnDel = New System.Windows.Forms.Button()
        Me.BtnSelez = New System.Windows.Forms.Button()
        Me.ListBoxAll = New System.Windows.Forms.ListBox()
        Me.ListBoxHeader = New System.Windows.Forms.ListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BtnOK = New System.Windows.Forms.Button()
        Me.LabelValMin = New System.Windows.Forms.Label()
        Me.TxtValMin = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'BtnSelAll
        '
        Me.BtnSelAll.Location = New System.Drawing.Point(170, 178)
        Me.BtnSelAll.Name = "BtnSelAll"
        Me.BtnSelAll.Size = New System.Drawing.Size(88, 32)
        Me.BtnSelAll.TabIndex = 18
        Me.BtnSelAll.Text = "Seleziona Tutto"
        '
        'ListBoxSelez
        '
        Me.ListBoxSelez.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ListBoxSelez.Location = New System.Drawing.Point(268, 21)
        Me.ListBoxSelez.Name = "ListBoxSelez"
        Me.ListBoxSelez.Size = New System.Drawing.Size(152, 186)
        Me.ListBoxSelez.TabIndex = 17
        '
        'BtnDelAll
        '
        Me.BtnDelAll.Location = New System.Drawing.Point(170, 130)
        Me.BtnDelAll.Name = "BtnDelAll"
        Me.BtnDelAll.Size = New System.Drawing.Size(88, 32)
        Me.BtnDelAll.TabIndex = 16
        Me.BtnDelAll.Text = "Elimina Tutto"
        '
        'BtnDel
        '
        Me.BtnDel.Location = New System.Drawing.Point(170, 82)
        Me.BtnDel.Name = "BtnDel"
        Me.BtnDel.Size = New System.Drawing.Size(88, 32)
        Me.BtnDel.TabIndex = 15
        Me.BtnDel.Text = "Elimina"
        '
        'BtnSelez
        '
        Me.BtnSelez.Location = New System.Drawing.Point(170, 34)
        Me.BtnSelez.Name = "BtnSelez"
        Me.BtnSelez.Size = New System.Drawing.Size(88, 32)
        Me.BtnSelez.TabIndex = 14
        Me.BtnSelez.Text = "Aggiungi"
        '
        'ListBoxAll
        '
        Me.ListBoxAll.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ListBoxAll.Location = New System.Drawing.Point(12, 21)
        Me.ListBoxAll.Name = "ListBoxAll"
        Me.ListBoxAll.Size = New System.Drawing.Size(152, 186)
        Me.ListBoxAll.TabIndex = 13
        '
        'ListBoxHeader
        '
        Me.ListBoxHeader.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ListBoxHeader.Location = New System.Drawing.Point(433, 21)
        Me.ListBoxHeader.Name = "ListBoxHeader"
        Me.ListBoxHeader.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple
        Me.ListBoxHeader.Size = New System.Drawing.Size(152, 186)
        Me.ListBoxHeader.TabIndex = 19
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(430, 2)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(155, 16)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "Intestazione Righe"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(265, 2)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(155, 16)
        Me.Label2.TabIndex = 23
        Me.Label2.Text = "Colonne Selezionate"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(9, 2)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(155, 16)
        Me.Label3.TabIndex = 22
        Me.Label3.Text = "Colonne Disponibili"
        '
        'BtnOK
        '
        Me.BtnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.BtnOK.Location = New System.Drawing.Point(505, 223)
        Me.BtnOK.Name = "BtnOK"
        Me.BtnOK.Size = New System.Drawing.Size(80, 32)
        Me.BtnOK.TabIndex = 21
        Me.BtnOK.Text = "OK"
        '
        'LabelValMin
        '
        Me.LabelValMin.Location = New System.Drawing.Point(265, 210)
        Me.LabelValMin.Name = "LabelValMin"
        Me.LabelValMin.Size = New System.Drawing.Size(155, 16)
        Me.LabelValMin.TabIndex = 24
        Me.LabelValMin.Text = "Valore Minimo"
        '
        'TxtValMin
        '
        Me.TxtValMin.Location = New System.Drawing.Point(268, 229)
        Me.TxtValMin.Name = "TxtValMin"
        Me.TxtValMin.Size = New System.Drawing.Size(100, 20)
        Me.TxtValMin.TabIndex = 25
        Me.TxtValMin.Text = "0"
        Me.TxtValMin.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'DiagramsForm_SelectColumn
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(614, 267)
        Me.Controls.Add(Me.TxtValMin)
        Me.Controls.Add(Me.LabelValMin)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.BtnOK)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ListBoxHeader)
        Me.Controls.Add(Me.BtnSelAll)
        Me.Controls.Add(Me.ListBoxSelez)
        Me.Controls.Add(Me.BtnDelAll)
        Me.Controls.Add(Me.BtnDel)
        Me.Controls.Add(Me.BtnSelez)
        Me.Controls.Add(Me.ListBoxAll)
        Me.Name = "DiagramsForm_SelectColumn"
        Me.Text = "DiagramsForm_SelectColumn"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnSelAll As System.Windows.Forms.Button
    Friend WithEvents ListBoxSelez As System.Windows.Forms.ListBox
    Friend WithEvents BtnDelAll As System.Windows.Forms.Button
    Friend WithEvents BtnDel As System.Windows.Forms.Button
    Friend WithEvents BtnSelez As System.Windows.Forms.Button
    Friend WithEvents ListBoxAll As System.Windows.Forms.ListBox
    Friend WithEvents ListBoxHeader As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents BtnOK As System.Windows.Forms.Button
    Friend WithEvents LabelValMin As System.Windows.Forms.Label
    Friend WithEvents TxtValMin As System.Windows.Forms.TextBox
End Class
