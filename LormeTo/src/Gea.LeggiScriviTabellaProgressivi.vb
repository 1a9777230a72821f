Imports System.Data.SqlClient
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports System.Data.OleDb
Imports System.Web

Partial Public Module Gea

    ''' <summary>
    ''' Returns the next free code of series Codice kept in table Tabella. It saves the code only
    ''' when Scrivi is True. Anno is used only by year-prefixed series, and a
    ''' ProgressivoDaVerificare above zero asks whether that number can be taken.
    ''' </summary>
    Public Function LeggiScriviTabellaProgressivi(ByVal Tabella As String, ByVal Codice As String, Optional ByVal Scrivi As Boolean = True, Optional ByVal Anno As Long = 0, Optional ByVal ProgressivoDaVerificare As Long = 0) As String
        Dim mDescri As String = ""
        Dim mOnlyPrimaryKey As Boolean = False
        Dim mBased As Integer = 10
        Dim CtRest As Integer = 0
        Dim Tab As String = ""
        Dim Field As String = ""
        Dim TypeField As ConvSQL = ConvSQL.Number
        Dim mStringa As String
        Dim mAllineaAZero As Boolean = False

        ' Checking a number turns saving off here. The test after GetNewNum turns it back on when
        ' the number is at or above the next free one.
        If ProgressivoDaVerificare > 0 Then
            Scrivi = False
        End If

        If Tabella = "TA_PRGEST" Then
            Select Case Codice
                Case "AA"
                    mDescri = "Progr.N.Accettazione"
                    Tab = "AU_ACCETTAZIONE"
                    Field = "AU_NUMERO"
                    TypeField = ConvSQL.Number

                Case "AC"
                    mDescri = "Progr. Anagrafiche Candidati"
                    Tab = "CV_ANAGCAND"
                    Field = "CV_Codice"
                    TypeField = ConvSQL.Str

                Case "AE"
                    mDescri = "Progr. Cespiti"
                    CtRest = 5
                    Tab = "CE_CESPITI"
                    Field = "CE_COD"
                    TypeField = ConvSQL.Str

                Case "AF"
                    mDescri = "Progr. Ratei/Risconti"
                    CtRest = 5
                    Tab = "MC_RATEI_RISCONTI"
                    Field = "MC_COD"
                    TypeField = ConvSQL.Str

                Case "AH"
                    mDescri = "Progr. Oggetti Noleggio"
                    CtRest = 4
                    Tab = "NO_RENTOBJ"
                    Field = "RENTOBJ"
                    TypeField = ConvSQL.Str

                Case "AN"
                    mDescri = "Progr. Anagrafiche Cl./For."
                    CtRest = 5
                    Tab = "AN_ANAG"
                    Field = "AN_COD"
                    TypeField = ConvSQL.Str

                Case "AR"
                    mDescri = "Progr.N.Ripristino Usato"
                    Tab = "AU_USATO_RIPRISTINOSTATO"
                    Field = "AU_NUMERO"
                    TypeField = ConvSQL.Number

                Case "AU"
                    mDescri = "Progr.N.Presa Carico Usato"
                    Tab = "AU_USATO_CARICO"
                    Field = "AU_NUMERO"
                    TypeField = ConvSQL.Number

                Case "AW"
                    mDescri = "Progr. Anagrafiche Web"
                    mBased = 36
                    Tab = "WWW_CLIENTI"
                    Field = "AN_COD"
                    TypeField = ConvSQL.Str

                Case "BO"
                    mDescri = "Progr.Interno DDT "
                    Tab = "BO_TESTATA"
                    Field = "TB_NUMERO"
                    TypeField = ConvSQL.Number

                Case "BS"
                    mDescri = "Progr.Stampa DDT "
                    mOnlyPrimaryKey = True

                Case "DI"
                    mDescri = "Progr. Anagrafiche Collaboratori"
                    ' The same series is counted in base 36 in web projects and with fixed width
                    ' CtRest elsewhere.
                    If IsWebProject() Then
                        mBased = 36
                    Else
                        CtRest = 5
                    End If
                    Tab = "CA_ANAG"
                    Field = "AN_COD"
                    TypeField = ConvSQL.Str

                Case "FA"
                    mDescri = "Progr.Interno Fatture "
                    Tab = "FA_TFAT"
                    Field = "TF_NUMERO"
                    TypeField = ConvSQL.Number

                Case "FF"
                    mDescri = "Protocollo Fatture Fornitore "
                    mOnlyPrimaryKey = True

                Case "FG"
                    mDescri = "Progr.Interno Fatture Forn. "
                    Tab = "FF_TFAT"
                    Field = "TF_NUMERO"
                    TypeField = ConvSQL.Number

                Case "FP"
                    mDescri = "Progr.Interno Provvigioni "
                    Tab = "FA_TPROVV"
                    Field = "TF_NUMERO"
                    TypeField = ConvSQL.Number

                Case "FS"
                    mDescri = "Progr.Stampa Fatture "
                    mOnlyPrimaryKey = True

                Case "M1", "M2", "M3", "M4", "M5", "M6", "M7", "M8", "M9", "M0"
                    mDescri = "Progr.Codice MAV anno 202" & Mid(Codice, 2, 1)
                    mOnlyPrimaryKey = True

                Case "IM"
                    mDescri = "Progr.Imballi SSCC"
                    TypeField = ConvSQL.Number
                Case "LT"
                    mDescri = "Progr.Lotti di Produzione"
                    mOnlyPrimaryKey = True
                Case "MA"
                    mDescri = "Progr. Codice Prodotti"
                    CtRest = 8
                    Tab = "MA_ANAG"
                    Field = "MA_COD"
                    TypeField = ConvSQL.Str

                Case "MM"
                    mDescri = "Progr.Movimenti Magazzino"
                    Tab = "MM_TMOV"
                    Field = "TM_NUMERO"
                    TypeField = ConvSQL.Number

                Case "MC"
                    mDescri = "Progr.Movimenti Contabili "
                    Tab = "MC_TMOV"
                    Field = "TM_NUMERO"
                    TypeField = ConvSQL.Number

                Case "MW"
                    mDescri = "Progr.File Lista Mag.Verticale"
                    TypeField = ConvSQL.Number

                Case "NC"
                    mDescri = "Progr. Difetti di Produzione"
                    CtRest = 7
                    Tab = "CRM_DIFETTI"
                    Field = "CA_CODICE"
                    TypeField = ConvSQL.Str

                Case "OE"
                    mDescri = "Progr.Ordini On Line "
                    Tab = "WWW_TECOMM"
                    Field = "TO_NUMERO"
                    TypeField = ConvSQL.Number

                Case "OR"
                    mDescri = "Progr.Ordini "
                    Tab = "OR_TESTATA"
                    Field = "TO_NUMERO"
                    TypeField = ConvSQL.Number
                Case "PP"
                    mDescri = "Progr.Piano Produzione"
                    Tab = "MM_PPROD_T"
                    Field = "TM_NUMERO"
                    TypeField = ConvSQL.Number
                Case "RN"
                    mDescri = "Progr.Interno Noleggi "
                    Tab = "NO_PRENOTAZIONI"
                    Field = "RN_NUMERO"
                    TypeField = ConvSQL.Number

                Case "TK"
                    mDescri = "Ultimo Ticket Assistenza Tel."
                    mOnlyPrimaryKey = True

                Case "ZC"
                    mDescri = "Progr.Prot.Corrispettivi "
                    mOnlyPrimaryKey = True

                Case Else
                    mDescri = "Progr.Prot. " & Codice
                    ' Z series are year-prefixed only when a year after 2000 is passed.
                    If Mid(Codice, 1, 1) = "Z" Then
                        If Anno > 2000 Then
                            mOnlyPrimaryKey = True
                        End If
                    End If

            End Select

            ' This runs after the first Select, so these first-letter series replace the
            ' description and flags set there, including those from Case Else.
            Select Case Mid(Codice, 1, 1)
                Case "G"
                    mDescri = "Progr.Stampa Fatture (Serie " & Mid(Codice, 2, 1) & ")"
                    mOnlyPrimaryKey = True

                Case "H"
                    mDescri = "Progr.Prot.Fatt.Acq. (Serie " & Mid(Codice, 2, 1) & ")"
                    mOnlyPrimaryKey = True

                Case "C"
                    mDescri = "Progr.Stampa DDT (Serie " & Mid(Codice, 2, 1) & ")"
                    mOnlyPrimaryKey = True

                Case "Q"
                    mDescri = "Progr.Stampa Ordine (Serie " & Mid(Codice, 2, 1) & ")"
                    mOnlyPrimaryKey = True

            End Select

        ElseIf Tabella = "TA_PRCONT" Then

            Select Case Mid(Codice, 1, 1)
                Case "W"
                    mDescri = "Progr.Pag.Reg.IVA Vend.Sez." & Mid(Codice, 2, 1)
                    mOnlyPrimaryKey = True

                Case "X"
                    mDescri = "Progr.Pag.Reg.IVA Acq.Sez." & Mid(Codice, 2, 1)
                    mOnlyPrimaryKey = True

            End Select
        End If

        Dim MyCnAux As Object = ApriConnection("")
        If DBFunct.WS_IsWebService Then MyCnAux = Nothing

        Dim mNum As Long = 0
        Dim RdAUX As New ClsB_Base.DBReader(Nothing, MyCnAux, "SELECT * FROM " & Tabella & " WHERE TA_COD = " & ConvertSQL(Codice, "System.String", False), False, Nothing, True)
        If RdAUX.Read Then
            ' TA_VALORE holds a plain number, a "year-number" string for year-prefixed series, or
            ' a string in base mBased.
            If mBased = 10 Then
                If mOnlyPrimaryKey Then
                    'Pij la stringa
                    mStringa = ClsB_Base.Global.Conv(RdAUX.FieldValue("TA_VALORE"), Microsoft.VisualBasic.VariantType.String, "")

                    ' Compares the stored year with Anno. If the stored year is older, the series
                    ' restarts and the first new number is 1. If it is the same, counting
                    ' continues, so "2023-41" with Anno 2023 gives 42.
                    If Mid(mStringa, 5, 1) = "-" Then
                        If (ClsB_Base.Global.Conv(Mid(mStringa, 1, 4), Microsoft.VisualBasic.VariantType.Long, "") < Anno) Then
                            mNum = 0
                        ElseIf (ClsB_Base.Global.Conv(Mid(mStringa, 1, 4), Microsoft.VisualBasic.VariantType.Long, "") > Anno) Then
                            'L'anno è più vecchio...
                            If ProgressivoDaVerificare > 0 Then
                                ' When checking a number against a newer stored year, the check is
                                ' dropped. mNum stays 0, so code 1 comes back and is not saved.
                                ProgressivoDaVerificare = 0
                            Else
                                mNum = 0
                                mStringa = Traduci("Attenzione !!", 98, True, True, False) & vbCrLf
                                mStringa = mStringa & "Il numero "
                                If Codice = "FF" Then
                                    mStringa = mStringa & "di protocollo contabile"
                                Else
                                    mStringa = mStringa & "progressivo"
                                End If
                                mStringa = mStringa & " non può essere assegnato automaticamente perche l'anno del documento è troppo vecchio." & vbCrLf
                                Messaggio(mStringa, "", True, False, False)
                                ' The stored year is newer than the document year, so nothing is
                                ' saved.
                                Scrivi = False
                            End If
                        Else
                            mNum = ClsB_Base.Global.Conv(Mid(mStringa, 6), Microsoft.VisualBasic.VariantType.Long, "")
                        End If
                    Else
                        ' A value without a dash in the fifth character is read as a plain number
                        ' even for year-prefixed series.
                        mNum = ClsB_Base.Global.Conv(RdAUX.FieldValue("TA_VALORE"), Microsoft.VisualBasic.VariantType.Long, "")
                    End If
                Else
                    mNum = ClsB_Base.Global.Conv(RdAUX.FieldValue("TA_VALORE"), Microsoft.VisualBasic.VariantType.Long, "")
                End If
            Else
                ' Other bases ignore the year prefix completely.
                mNum = ClsB_Base.Global.ConvBasedNum(ClsB_Base.Global.Conv(RdAUX.FieldValue("TA_VALORE"), Microsoft.VisualBasic.VariantType.String, ""), mBased)
            End If
        Else
            ' With no row for Codice, counting starts from zero and the row is inserted later
            ' instead of updated. AW starts from "E0000" in base 36, so its first code follows
            ' that value.
            mNum = 0
            If Codice = "AW" Then
                'se è web e legge il progressivo clienti atrtibuisce al primo numero disponibile sul web 
                mNum = ClsB_Base.Global.ConvBasedNum("E0000", mBased)
            End If
            mAllineaAZero = True
        End If
        RdAUX.Close()
        RdAUX = Nothing

' Each pass takes the next number. The existence check below jumps back here until a code not yet
' used in Tab is found.
GetNewNum:
        mNum = mNum + 1

        ' A check number lower than the next free one is ignored. If the check number is already
        ' used in Tab, the next pass moves past it and Scrivi stays True.
        If ProgressivoDaVerificare > 0 And ProgressivoDaVerificare >= mNum Then
            mNum = ProgressivoDaVerificare
            Scrivi = True
        End If

        Dim mCodice As String

        If mBased = 10 Then
            mCodice = ClsB_Base.Global.Conv(mNum, Microsoft.VisualBasic.VariantType.String, "")
            ' Series with CtRest build the code with ConvNSConZero using that width instead of the
            ' plain number.
            If CtRest > 0 Then
                mCodice = ClsB_Base.Global.ConvNSConZero(mNum, CtRest)
            End If
            If mOnlyPrimaryKey Then
                ' The year is fitted to four characters so the dash lands in the fifth character
                ' that the read above looks for. Anno 2024 and number 7 are stored as "2024-7".
                mStringa = ClsB_Base.Global.ConvSSFixedLength(ClsB_Base.Global.Conv(Anno, Microsoft.VisualBasic.VariantType.String, ""), 4, False) & "-" & mCodice
            Else
                mStringa = mCodice
            End If
        Else
            ' Base-36 series store and return the same string.
            mCodice = ClsB_Base.Global.ConvNumBased(mNum, mBased)
            mStringa = mCodice
        End If


        ' Series without a target table skip the uniqueness check.
        If Tab <> "" Then
            Dim mEsiste As Boolean = False
            ' TypeField makes the comparison match numeric or string key fields.
            RdAUX = New ClsB_Base.DBReader(Nothing, MyCnAux, "SELECT * FROM " & Tab & " WHERE " & Field & " = " & CSQL(mCodice, TypeField, False), False, Nothing, True)
            If RdAUX.Read Then
                mEsiste = True
            End If
            RdAUX.Close()
            RdAUX = Nothing
            If mEsiste = True Then GoTo GetNewNum
        End If

        If Scrivi Then
            Dim mSQL As String
            ' Insert only when no row was found on reading. Otherwise update the existing row.
            If mAllineaAZero = True Then
                mSQL = "INSERT INTO " & Tabella & " (TA_COD, TA_DESCRI, TA_VALORE) VALUES ("
                mSQL = mSQL & ConvertSQL(Codice, "System.String", False) & ", "
                mSQL = mSQL & ConvertSQL(mDescri, "System.String", False) & ", "
                mSQL = mSQL & ConvertSQL(mStringa, "System.String", False) & ") "
                ClsB_Base.DBFunct.ExecuteSQL(mSQL, Nothing, "", MyCnAux, False, False, 0, -1, False, Nothing, "", True, False)
            Else
                mSQL = "UPDATE " & Tabella & " SET TA_VALORE = " & CSQL(mStringa, ConvSQL.Str, False) & " WHERE TA_COD = " & CSQL(Codice, ConvSQL.Str, False)
                ClsB_Base.DBFunct.ExecuteSQL(mSQL, Nothing, "", MyCnAux, False, False, 0, -1, False, Nothing, "", True, False)
            End If
        End If


        If Not MyCnAux Is Nothing Then
            MyCnAux.Dispose()
            MyCnAux.Close()
        End If

        ' The stored value may carry the year prefix, but the returned code never does.
        Return mCodice
    End Function


End Module
