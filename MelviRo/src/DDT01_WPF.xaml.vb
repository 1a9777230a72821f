' WPF window class whose constructor builds the XAML controls and then stores the record key and
' the insert flag; its fields hold per-window state such as enable flags, three byte arrays and
' cached item values.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo
Imports IxleTro
Imports ClsB_BaseUC_Gruppi
Imports GarroNor
Imports System.Array
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Xps.Packaging
Imports System.Printing

Partial Public Class DdtDocumentWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' Starts disabled, like PagamChanged_Enabled, while ValorizzaTotaliFattura_Enabled starts
    ''' enabled.
    ''' </summary>
    Protected DataGridEvent_Enabled As Boolean = False

    Private IsInsert As Boolean
    Private PagamChanged_Enabled As Boolean = False

    Private ValorizzaTotaliFattura_Enabled As Boolean = True

    Public TIPO_FORM As String = ""

    Private Desc_Form As String = "Gestione Documenti di Trasporto"

    ''' <summary>
    ''' Flag Aiuto Utente
    ''' </summary>
    Private bVisualizzatoAiutoNuovoUtente As Boolean = False
    Private AssociaControlli_Read_NRighe As Integer = 0

    Private wMA_CodArt As String = ""
    Private wMA_DescrArt As String = ""
    Private wMA_Qta As Single = 1

    ''' <summary>
    ''' All three byte arrays start as Nothing, so code that reads them must allow for no data.
    ''' </summary>
    Private FirmaCompilatore As Byte() = Nothing
    Private FirmaConducente As Byte() = Nothing
    Private FirmaDestinatario As Byte() = Nothing

    Private wPrezzoLetto As Double = 0


    ''' <summary>
    ''' InitializeComponent runs before KeyID and IsInsert are assigned, so the XAML controls exist
    ''' before any state is stored.
    ''' </summary>
    Public Sub New(ByVal iKeyID As Long, ByVal iIsInsert As Boolean)
        InitializeComponent()
        KeyID = iKeyID
        IsInsert = iIsInsert
    End Sub

End Class
