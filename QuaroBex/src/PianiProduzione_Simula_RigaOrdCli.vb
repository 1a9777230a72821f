' Value structure holding one row's item, variant, Long order reference, lot text, two dates, an
' Integer day count and GEA_Quantita amounts.
Option Explicit On

Imports LormeTo
Public Structure PianiProduzione_Simula_RigaOrdCli
    Dim Art As String
    Dim Var As String
    Dim QtaDaProdurre As GEA_Quantita
    Dim RifOrd As Long
    Dim QtaGiaInLav As GEA_Quantita
    Dim LottoOrdine As String
    Dim DataConsegnaOrdine As Date
    Dim ComponentiAccessori As String
    Dim DataScad As Date
    Dim GGProd As Integer
End Structure
