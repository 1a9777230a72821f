' Declares per-instance state for a partial class derived from DBClass: a counter, Double running
' totals, default dates and year, print-position fields and empty lists, with no methods in this
' part.
Imports System.data.SqlClient
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Partial Public Class BilancioChiusure

    Inherits DBClass

#Region "Function, SubRutine e definizione variabili"

    Public Chiusura_REGSALTATE As Integer = 0
    ''' <summary>
    ''' The four Double totals start at zero in every new instance.
    ''' </summary>
    Private Bilancio_AVERE_PATR As Double = 0
    Private Bilancio_DARE_PATR As Double = 0
    Private Bilancio_AVERE_ECO As Double = 0
    Private Bilancio_DARE_ECO As Double = 0

    ''' <summary>
    ''' Both dates take the moment the instance is built, so an unchanged range spans one instant;
    ''' StaBil_Anno likewise takes that year.
    ''' </summary>
    Dim StaBil_DaData As Date = Now
    Dim StaBil_AData As Date = Now
    Private StaBil_Anno As Integer = Now.Year
    Dim StaBil_Pag As Integer = 0
    Dim StaBil_TipoStampaConti As String = ""
    Dim StaBil_Totali_ATT As Double = 0
    Dim StaBil_Totali_PASS As Double = 0
    Dim StaBil_Totali_COSTI As Double = 0
    Dim StaBil_Totali_RICAVI As Double = 0
    Dim StaBil_Totali_ORDINE As Double = 0
    Dim StaBil_TIPOSTA As String = ""
    Dim StaBil_RIGA As Integer = 0
    Dim StaBil_OldMastro As String = ""
    Dim StaBil_OldSottoMastro As String = ""
    Dim StaBil_TotMastro As Double = 0
    Dim StaBil_TotSottoMastro As Double = 0
    Dim StaBil_SM_EsisteMovCont As Boolean = False
    Dim StaBil_M_EsisteMovCont As Boolean = False
    ''' <summary>
    ''' Each list is a new empty instance member and is not shared between objects.
    ''' </summary>
    Dim BilCEE_Lista_VociValori_CSV As New ArrayList

    Dim XBRL_Lista_Voci_itcc As New ArrayList
    ''' <summary>
    ''' The VB Collection is one-based and may be keyed by string.
    ''' </summary>
    Dim XBRL_cVal_Voci_itcc As New Collection
    Dim StaBil_AL_Attivita As New ArrayList
    Dim StaBil_AL_Passivita As New ArrayList
    Dim StaBil_AL_Costi As New ArrayList
    Dim StaBil_AL_Ricavi As New ArrayList
#End Region

#Region "Scrittura Movimenti di Bilancio Chiusure"

#End Region

#Region "Movimenti Patrimoniali e Economici"

#End Region

End Class
