' Converts a free-text payment description into a short payment code during import. The text is
' first reduced to a canonical phrase by filling a three-slot template: payment kind, instalment
' terms and end-of-month flag. Each slot is chosen by its own chain of substring searches. The
' phrase is then looked up in a fixed table of codes, and any phrase the table does not list
' yields the value of GetGBL_PAGAM_RIMDIR.
Option Strict Off
Option Explicit On


Imports ClsB_Base.Global
Imports LormeTo
Imports LormeTo.Gea
Imports GarroNor

Imports ClsB_Base.Folder
Imports ClsB_Base.Stringhe
Imports Microsoft.Win32

Partial Public Module AddIn_ImportaDati


   ''' <summary>
   ''' The three If chains run in order: kind, then terms, then end of month. Each one replaces a
   ''' single placeholder, and each ends in an Else that fills it, so no placeholder survives the
   ''' third chain. InStr finds nothing in empty or Nothing input, so such input takes every Else
   ''' branch.
   ''' </summary>
   Public Function ImportaDB_TipoPagamentoEsteso(ByVal TipoPagIn As String) As String
      ' CONVERSIONE NATURA PAGAMENTO IN CODICE ESPANSIONE
      Dim TipoPagOut As String = "XXX YYY ZZZ"
      '>>> RICEVUTA BANCARIA
      If InStr(UCase(TipoPagIn), "RB") > 0 Then
         ' The first matching test wins, and each test looks for the substring anywhere in the
         ' text. An input holding both "RB" and "BB" therefore counts as a bank receipt.
         TipoPagOut = TipoPagOut.Replace("XXX", "Ric. Banc.")
      ElseIf InStr(UCase(TipoPagIn), "R.B.") > 0 Then
         TipoPagOut = TipoPagOut.Replace("XXX", "Ric. Banc.")
      ElseIf InStr(UCase(TipoPagIn), "RICEVUTA") > 0 Then
         TipoPagOut = TipoPagOut.Replace("XXX", "Ric. Banc.")
      ElseIf InStr(UCase(TipoPagIn), "RIC.") > 0 Then
         TipoPagOut = TipoPagOut.Replace("XXX", "Ric. Banc.")
         '>>> BONIFICO
      ElseIf InStr(UCase(TipoPagIn), "BB") > 0 Then
         TipoPagOut = TipoPagOut.Replace("XXX", "Bon. Banc.")
      ElseIf InStr(UCase(TipoPagIn), "B.B.") > 0 Then
         TipoPagOut = TipoPagOut.Replace("XXX", "Bon. Banc.")
      ElseIf InStr(UCase(TipoPagIn), "BONIFICO") > 0 Then
         TipoPagOut = TipoPagOut.Replace("XXX", "Bon. Banc.")
      ElseIf InStr(UCase(TipoPagIn), "BON.") > 0 Then
         TipoPagOut = TipoPagOut.Replace("XXX", "Bon. Banc.")
         '>>> RIMESSA DIRETTA
      Else
         ' Anything not recognised as a receipt or a transfer, including text that names no kind
         ' at all, is treated as Rimessa diretta.
         TipoPagOut = TipoPagOut.Replace("XXX", "Rimessa diretta")
      End If

      '>>> DILAZIONE FISSA DI PAGAMENTO
      If InStr(TipoPagIn, "30/60/90/120/150") > 0 Then
         TipoPagOut = TipoPagOut.Replace("YYY", "30/60/90/120/150 gg")
      ElseIf InStr(TipoPagIn, "30/60/90/120") > 0 Then
         TipoPagOut = TipoPagOut.Replace("YYY", "30/60/90/120 gg")
      ElseIf InStr(TipoPagIn, "30/60/90") > 0 Then
         TipoPagOut = TipoPagOut.Replace("YYY", "30/60/90 gg")
      ElseIf InStr(TipoPagIn, "30/60") > 0 Then
         TipoPagOut = TipoPagOut.Replace("YYY", "30/60 gg")
      ElseIf InStr(TipoPagIn, "60/90") > 0 Then
         TipoPagOut = TipoPagOut.Replace("YYY", "60/90 gg")
      ElseIf InStr(TipoPagIn, "30") > 0 Then
         TipoPagOut = TipoPagOut.Replace("YYY", "30 gg")
      ElseIf InStr(TipoPagIn, "60") > 0 Then
         TipoPagOut = TipoPagOut.Replace("YYY", "60 gg")
      ElseIf InStr(TipoPagIn, "90") > 0 Then
         TipoPagOut = TipoPagOut.Replace("YYY", "90 gg")
      ElseIf InStr(TipoPagIn, "120") > 0 Then
         TipoPagOut = TipoPagOut.Replace("YYY", "120 gg")
      ElseIf InStr(TipoPagIn, "150") > 0 Then
         TipoPagOut = TipoPagOut.Replace("YYY", "150 gg")
      Else
         ' When no terms are recognised, this slot becomes empty and leaves two adjacent spaces.
         ' That is why the end-of-month transfer label is written "Bon. Banc.  f.m.".
         TipoPagOut = TipoPagOut.Replace("YYY", "")
      End If

      '>>> FINE MESE
      If InStr(UCase(TipoPagIn), "F.M.") > 0 Then
         TipoPagOut = TipoPagOut.Replace("ZZZ", "f.m.")
      ElseIf InStr(UCase(TipoPagIn), "FM") > 0 Then
         TipoPagOut = TipoPagOut.Replace("ZZZ", "f.m.")
      ElseIf InStr(UCase(TipoPagIn), "FINE MESE") > 0 Then
         TipoPagOut = TipoPagOut.Replace("ZZZ", "f.m.")
      Else
         TipoPagOut = TipoPagOut.Replace("ZZZ", "")
      End If

      ' Worked example: input "RB 30/60 FM" builds "Ric. Banc. 30/60 gg f.m.", which maps to "26".
      ' Input "bon. 30 f.m." builds "Bon. Banc. 30 gg f.m.", which maps to "52". Codes are not
      ' unique: "55" serves both "Ric. Banc. 30/60 gg" and "Bon. Banc. 30/60 gg".
      Select Case CStr(Conv(TipoPagOut, VariantType.String, ""))

         '>>> Ric. Banc.
         Case "Ric. Banc. 30 gg" : Return "2F"
         Case "Ric. Banc. 60 gg" : Return "2G"
         Case "Ric. Banc. 90 gg" : Return "29"
         Case "Ric. Banc. 30/60 gg" : Return "55"
         Case "Ric. Banc. 60/90 gg" : Return "2A"
         Case "Ric. Banc. 30/60/90 gg" : Return "2B"
         Case "Ric. Banc. 30/60/90/120 gg" : Return "2N"
         Case "Ric. Banc. 30/60/90/120/150 gg" : Return "2P"

         '>>> Ric. Banc.  f.m.
         Case "Ric. Banc. 30 gg f.m." : Return "20"
         ' From 60/90 upward, the end-of-month receipt entries return the same codes as the plain
         ' ones (2A, 2B, 2N, 2P).
         Case "Ric. Banc. 60 gg f.m." : Return "24"
         Case "Ric. Banc. 90 gg f.m." : Return "27"
         Case "Ric. Banc. 30/60 gg f.m." : Return "26"
         Case "Ric. Banc. 60/90 gg f.m." : Return "2A"
         Case "Ric. Banc. 30/60/90 gg f.m." : Return "2B"
         Case "Ric. Banc. 30/60/90/120 gg f.m." : Return "2N"
         ' Phrases absent from the table, such as a transfer at 150 days or a receipt with no
         ' terms, match no Case and reach the default return.
         Case "Ric. Banc. 30/60/90/120/150 gg f.m." : Return "2P"

         '>>> Bon. Banc.
         Case "Bon. Banc." : Return "50"
         '>>> Bon. Banc.  f.m.
         Case "Bon. Banc.  f.m." : Return "50"

         '>>> Bon. Banc.
         Case "Bon. Banc. 30 gg" : Return "51"
         '>>> Bon. Banc.  f.m.
         Case "Bon. Banc. 30 gg f.m." : Return "52"

         '>>> Bon. Banc.
         Case "Bon. Banc. 60 gg" : Return "53"
         '>>> Bon. Banc.  f.m.
         Case "Bon. Banc. 60 gg f.m." : Return "54"


         '>>> Bon. Banc.
         Case "Bon. Banc. 30/60 gg" : Return "55"
         '>>> Bon. Banc.  f.m.
         Case "Bon. Banc. 30/60 gg f.m." : Return "56"

         '>>> Bon. Banc.
         Case "Bon. Banc. 90 gg" : Return "57"
         '>>> Bon. Banc.  f.m.
         Case "Bon. Banc. 90 gg f.m." : Return "57"

         '>>> Bon. Banc.
         Case "Bon. Banc. 120 gg" : Return "59"

         '>>> Rimessa diretta
         Case "Rimessa diretta" : Return "10"

         '>>> Rimessa diretta
         Case "Rimessa diretta 30 gg" : Return "11"
         '>>> Rimessa diretta  f.m.
         Case "Rimessa diretta 30 gg f.m." : Return "12"

         '>>> Rimessa diretta
         Case "Rimessa diretta 60 gg" : Return "13"
         '>>> Rimessa diretta  f.m.
         Case "Rimessa diretta 60 gg f.m." : Return "14"


         '>>> Rimessa diretta
         Case "Rimessa diretta 30/60 gg" : Return "15"
         '>>> Rimessa diretta  f.m.
         Case "Rimessa diretta 30/60 gg f.m." : Return "1A"

         '>>> Rimessa diretta
         Case "Rimessa diretta 90 gg" : Return "16"
         '>>> Rimessa diretta
         Case "Rimessa diretta 120 gg" : Return "16"

      End Select

      ' valore di default
      Return GetGBL_PAGAM_RIMDIR()

   End Function

End Module
