' Partial window class that holds a key string, a Boolean flag and a Maga object.
Imports ClsB_Base
Imports LormeTo
Imports System.Data.SqlClient

Partial Public Class ArticleEditWindow
    Inherits System.Windows.Window

    Private KeyCod As String
    Private IsInsert As Boolean
    Private ClsObj As LormeTo.Maga

    ''' <summary>
    ''' WithEvents field of this window's own type, so Handles clauses can bind to its events.
    ''' </summary>
    Friend WithEvents MAGA01_WPF As AlriNo.ArticleEditWindow

End Class
