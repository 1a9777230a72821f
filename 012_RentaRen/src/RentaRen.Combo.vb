Imports ClsB_Base
Imports LormeTo

''' <summary>
''' Combo fillers the add-in's DoSomething names and the module Gea (LormeTo) does not hold yet:
''' the charts of accounts, absences from their tables; season, line and account type from the settings lists.
''' </summary>
Module RentaRen_Combo
    Public Sub SetComboBox_Conti(ByVal CB As Object)
        SetComboBox_Table(CB, "PC_PIANOCONTI", "PC_DESCR", "PC_COD")
    End Sub
    Public Sub SetComboBox_ContoCEE(ByVal CB As Object)
        SetComboBox_Table(CB, "PC_PIANOCEE", "PC_DESCR", "PC_CODCEE")
    End Sub
    Public Sub SetComboBox_Pres_Assenze(ByVal CB As Object)
        SetComboBox_Table(CB, "TA_ASSENZE", "TA_DESCRI", "TA_COD")
    End Sub
    Public Sub SetComboBox_Stagione(ByVal CB As Object)
        SetComboBox_Lista(CB, Gea.GetGBL_LISTE_TC_STAGIONE())
    End Sub
    Public Sub SetComboBox_Linea(ByVal CB As Object)
        SetComboBox_Lista(CB, Gea.GetGBL_LISTE_TC_LINEA())
    End Sub
    Public Sub SetComboBox_TipologiaConto(ByVal CB As Object)
        SetComboBox_Lista(CB, Gea.GetGBL_LISTE_TIPOLOGIACONTO())
    End Sub

    Private Sub SetComboBox_Lista(ByVal CB As Object, ByVal Lista As String)
        SetComboBox_AddValue(CB, "", "")
        For i As Integer = 1 To NRigheCampoMemo(Lista)
            Dim Riga As String = Conv(RigaCampoMemo(Lista, i), VariantType.String, "")
            If Riga <> "" Then SetComboBox_AddValue(CB, Riga, Riga)
        Next
    End Sub
End Module
