Imports ClsB_Base
Imports LormeTo
Imports DorroVo
Imports GarroNor
Imports IxleTro
Imports ClsB_BaseUC
Imports ClsB_BaseUC_Gruppi
Imports Microsoft.Office.Interop
Imports System.Data.SqlClient
Imports System.Windows


Partial Public Class AnagraficaWindow2
    Inherits System.Windows.Window

#Region " Finestra FOR Generica"

#Region "CheckBoxBolloInFatt"

#End Region

#End Region

#Region " Finestra FOR "

#Region "Tab di Fornitore"

#Region "Dati corrente"
#End Region

#Region "Dati secondari sul Fornitore"

#Region "Tab Contrattuali"

#End Region

#Region "Acquisti"
#End Region

#End Region

#End Region

#Region "Tab dei Contatti del Fornitore"

#Region "Marketing"



#End Region

#End Region

#Region "Indirizzi del Fornitore"
#End Region

#End Region

#Region "Pulsante OK della Finestra"

#End Region

#Region "Pulsante Cancel della Finestra"

#End Region

End Class
