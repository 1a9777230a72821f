Imports ClsB_BaseUC
Imports LormeTo
Imports System.Windows.Controls

''' <summary>
''' As a structure, assigning a row copies its fields, so editing a copy taken from a collection
''' leaves the stored row unchanged.
''' </summary>
Public Structure PianiProduzione_Riga
#Region "Dichiarazioni"
    Public CAUSALE_LAVORAZIONE As String
    Public TIPO_LAVORAZIONE As String
    Public Art As String
    Public Art_Desc As String
    Public Var As String
    Public QtaPP As GEA_Quantita
    Public RifOrd As Int64 '--RIF DELL'ORDINE DA CUI PROVIENE
    Public Priorita As String
    Public DALRIVIK As String
    Public Terzista As String
    Public ComponentiAccessori As String
    Public Data_Pianificazione As Date
    Public Data_Produzione As Date
    Public OrdineTerzista As Boolean
    Public DDTTerzista As Boolean
    Public Eseguito As Boolean
    Public AggiornareQtaPronta As Boolean '-> Si è scelto di avere un CHECKBOX nel PP che abilita il prog. a scrivere la Quantità pronta del Cliete nel movimento multiplo, CONF1, collegato con tutte le lavorazioni finite (come avveniva nella vecchia versione)
    Public RifMovMag As Int64
    Public OperatoreAddettoProduzione As String
    Public Note As String
    Public PartProgram As String
    Public QtaPP_TotaleOrdine As GEA_Quantita
    Public QtaPP_GiaInLavorazione As GEA_Quantita
    Public LottoOrdine As String
    Public DataConsegnaOrdine As Date

    '---PARAMETRI DA PASSARE
    Public CQ_DATAVERIFICA As Date
    Public CQ_QtaOK As GEA_Quantita
    Public CQ_QtaScartata As GEA_Quantita
    Public CQ_Descri As String
    Public CQ_Note As String
    Public CQ_Controllore As String
    Public CQ_TipoNC As String
#End Region
    ''' <summary>
    ''' Visual Basic does not allow a parameterless Sub New in a structure. This one sets nothing,
    ''' so every field keeps its default (Nothing, 0, False, Date.MinValue).
    ''' </summary>
    Public Sub New(ByVal NOP As Integer)
    End Sub

End Structure
