' Two value structures hold an item's component row (child code, description, notes, quantity,
' position) and its work-cycle row (variant, work centre, calculation type, time, cost, days).
' Each has SetDefault to blank its fields before reuse, and the component row can also decide
' whether it should be unloaded from stock.
Imports ClsB_Base
Imports ClsB_Base.[Global]

Public Structure Maga_DistintaBase
    Public CodFiglio As String       'Boxxato
    Public Descri As String 'boxato
    Public Note As String 'boxato
    Public Qta As Single              'Boxxato
    Public PosDis As String             'Boxxato
    Public NoMovMagComp As Boolean

    ''' <summary>
    ''' Leaves NoMovMag untouched, so it keeps its previous value.
    ''' </summary>
    Public Sub SetDefault()
        CodFiglio = ""
        Descri = ""
        Note = ""
        Qta = 0
        PosDis = ""
    End Sub

    ''' <summary>
    ''' Returns True unless the upper-cased company name contains a fixed value; then the item read
    ''' by CodFiglio decides, giving False when its NoMovMag is set. The structure's own NoMovMag
    ''' field is not consulted.
    ''' </summary>
    Public Function ScaricareComponente() As Boolean

        If InStr(UCase(COMPANY_NAME), "CALBEVIK") > 0 Then
            Dim Riferimento As New MagaRead(CodFiglio, "*", GlobalLanguage.Italian)

            If Riferimento.NoMovMag Then
                ScaricareComponente = False
            Else
                ScaricareComponente = True
            End If

        Else

            ScaricareComponente = True

        End If

    End Function

End Structure


Public Structure Maga_CicliLavorazione

    Public Variante As String       'Boxxato

    Public Variante_Desc As String

    Public CDL As String             'Boxxato

    Public CDL_Desc As String

    Public TipoCalc As Integer    'Boxxato

    Public TLav As Single      'Boxxato

    Public Costo As Double

    Public PPROD_Terzista As String

    Public ggProdCiclo As Integer

    ''' <summary>
    ''' Unlike the component row, this resets every field.
    ''' </summary>
    Public Sub SetDefault()
        Variante = ""
        Variante_Desc = ""
        CDL = ""
        CDL_Desc = ""
        TipoCalc = 0
        TLav = 0
        Costo = 0
        PPROD_Terzista = ""
        ggProdCiclo = 0
    End Sub

End Structure
