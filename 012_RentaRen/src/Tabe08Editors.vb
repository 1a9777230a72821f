''' <summary>
''' Editors the add-in opens for TABE08CAUCBI_WPF, TABE08PC_WPF and TABE08PG_WPF (the management windows
''' CausaleCBI, ProgrCont and ProgrGest name): the code/description table window on their tables.
''' </summary>
Public Class Tabe08CaucBiEditor
    Inherits TableRecordEditWindow
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        MyBase.New("TA_CAUSALI_CBI;Causali CBI;" & iKeyCod, iIsInsert)
    End Sub
End Class

Public Class Tabe08PcEditor
    Inherits TableRecordEditWindow
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        MyBase.New("TA_PRCONT;Progressivi Contabili;" & iKeyCod, iIsInsert)
    End Sub
End Class

Public Class Tabe08PgEditor
    Inherits TableRecordEditWindow
    Public Sub New(ByVal iKeyCod As String, ByVal iIsInsert As Boolean)
        MyBase.New("TA_PRGEST;Progressivi Gestionali;" & iKeyCod, iIsInsert)
    End Sub
End Class
