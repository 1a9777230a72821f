' Keeps the path of a Jet .mdb database file and builds the OLE DB connection string that opens
' it.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports DorroVo.M_Utility

Partial Public Module POPOLA_CRM_COMMERCIALE

    Public ELAZI_DB As String = "C:\AlriNo5\PRIVATO\DB_UtenteEsempio\ELENCO_IMPRESE.mdb"
    ''' <summary>
    ''' Reads ELAZI_DB on every call, so reassigning that public field changes each connection
    ''' string built afterwards.
    ''' </summary>
    Public Function ELAZI_CS() As String
        ELAZI_CS = "Provider=Microsoft.Jet.OleDb.4.0;Data Source=" & ELAZI_DB & ";"
    End Function
    Private IsIncludedInCRM_COMMERCIALE_Value As String = ""

#Region "POPOLA IsIncludedInCRM_COMMERCIALE"
#End Region ' POPOLA IsIncludedInCRM_COMMERCIALE

End Module
