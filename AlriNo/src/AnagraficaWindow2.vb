' Holds per-window state for a WPF Window subclass: a string key, two Boolean flags defaulting to
' False, and an Anag object reference initially Nothing.
Imports System.Windows.Forms
Imports ClsB_Base
Imports ClsB_Base.ClsB_MsgBox
Imports ClsB_BaseUC
Imports LormeTo
Imports LormeTo.Anag
Imports GarroNor
Imports System.Windows
Imports System.Windows.Controls

Partial Public Class AnagraficaWindow2
    Inherits System.Windows.Window

    Private KeyCod As String
    Private IsInsert As Boolean
    Private CostoForzato As Boolean
    Private ClsObj As Anag











































































End Class
