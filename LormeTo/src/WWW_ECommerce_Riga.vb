''' <summary>
''' Wraps one Documenti_Riga; SetDefault resets it by calling that field's own SetDefault.
''' </summary>
Public Structure WWW_ECommerce_Riga
    Public Prodotto As Documenti_Riga

    Sub SetDefault()
        Prodotto.SetDefault()
    End Sub

End Structure
