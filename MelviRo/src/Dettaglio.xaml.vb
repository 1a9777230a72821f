' Saves the customer order shown in this window once write permission is confirmed and, for one
' company name match, once a five-day edit limit for non-administrators is met. FSave disables the
' window, binds the key through AssociaControlliKey, then runs AssociaControlli in output
' direction and restores the prior enabled state.
Imports System.Windows
Imports ClsB_Base
Imports ClsB_Base.Attributi.Attributi
Imports ClsB_Base.Collection_T
Imports ClsB_BaseUC.UCBase_tabellaWPF
Imports LormeTo.base.Partite.INDIRIZZI_DI_CONSEGNA
Imports GarroNor.NumDocPanel
Imports System.Windows.Markup

Partial Public Class CustomerOrderWindow
    Inherits System.Windows.Window


    Private KeyID As Long
    ''' <summary>
    ''' Output binding of KeyID to TxtCod happens only when this is set.
    ''' </summary>
    Private IsInsert As Boolean

    Public Function FSave(Optional ChiediConferma As Boolean = True) As Boolean
        If ClsB_Base.Form.IsFormPermit(Name, , FormPermit_Verify.Scrittura) = False Then
            Call ClsB_Base.Global.Messaggio("Non si posseggono i permessi in scrittura")
            ' A refused save still returns True after the message.
            Return True
        End If

        ' Uppercasing makes the name match case-insensitive, and either spelling starts the check.
        If InStr(UCase(ClsB_Base.Global.COMPANY_NAME), "NORDTRANS") > 0 Or InStr(UCase(ClsB_Base.Global.COMPANY_NAME), "NORD'TRANS") > 0 Then
            '*** gli ordini non possono essere modificati dopo 5 giorni se non dagli amministratori
            If ClsB_Base.Global.GBLUSER_ADMIN = False Then
                ' A document dated the 1st stays editable through the 6th and is refused from the
                ' 7th.
                If Now.Date > ClsB_Base.Global.Conv(UC_NumDoc.DateDataDoc.DateValue.AddDays(5), VariantType.Date, "") Then
                    Call ClsB_Base.Global.Messaggio("Non si posseggono i permessi in scrittura" & vbNewLine & "Dopo 5 giorni gli ordini possono essere modificati solo dagli amministratori")
                    Return True
                End If
            End If
        End If

        ' Restores the previous state rather than forcing the window enabled.
        Dim oldenable As Boolean = IsEnabled
        IsEnabled = False
        AssociaControlliKey(ClsB_Base.Global.GlobalIOMode.OUTPUT)

        Dim res As Boolean = AssociaControlli(ClsB_Base.Global.GlobalIOMode.OUTPUT, ChiediConferma, False)
        IsEnabled = oldenable

        Return res

    End Function

    Public Sub AssociaControlliKey(ByVal Direction As ClsB_Base.Global.GlobalIOMode)
        ' On input the key always goes to TxtCod, but on output TxtCod reaches KeyID only when
        ' inserting.
        If (Direction = ClsB_Base.Global.GlobalIOMode.INPUT) Or IsInsert Then
            ClsB_Base.Global.BindControl(Direction, KeyID, TxtCod)
        End If

    End Sub

End Class
