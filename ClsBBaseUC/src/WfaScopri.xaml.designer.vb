Partial Public Class UCWPF_MenuBar
    Inherits System.Windows.Controls.UserControl

End Class
