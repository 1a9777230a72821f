' Holds an alternate address record: operating site code, nested personal data, contact, closing
' day and opening hours, all cleared together by SetDefault.
Imports ClsB_Base

Public Structure Anag_IndAlt

    Dim CodSedeOp As String

    Dim DatiAnag As ClsB_Base.[Global].Global_DatiAnag

    Dim Referente As String
    Dim Cellulare As String

    Dim GG_Chiusura As String

    Dim Orario_Dalle As String
    Dim Orario_Alle As String

    Sub SetDefault()

        CodSedeOp = ""

        ' The nested personal data is reset by its own SetDefault.
        DatiAnag.SetDefault()

        Referente = ""
        Cellulare = ""

        GG_Chiusura = ""

        Orario_Dalle = ""
        Orario_Alle = ""

    End Sub

End Structure
