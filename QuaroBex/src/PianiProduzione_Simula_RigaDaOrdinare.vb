' Value structure grouping one row's supplier code, item, description and variant with a
' next-delivery date and GEA_Quantita amounts; it holds no logic.
Option Explicit On

Imports LormeTo
Public Structure PianiProduzione_Simula_RigaDaOrdinare
    Dim CodForn As String
    Dim Art As String
    Dim DescArt As String
    Dim Var As String
    Dim QtaNecessaria As GEA_Quantita
    Dim QtaGiac As GEA_Quantita
    Dim QtaImpegn As GEA_Quantita
    Dim DataProxConsegna As Date
    Dim QtaInOrd As GEA_Quantita
    Dim QtaDaAcq As GEA_Quantita
End Structure
