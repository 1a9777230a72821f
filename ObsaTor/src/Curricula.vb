' Manages candidate CV records in the CV_ANAGCAND table, and the interview rows in CV_COLLOQUI
' that link a candidate to a company. It also prints a PDF cover letter with the candidate's
' profile. Column mapping, validation and key assignment are overrides called by the DBClass save
' and delete cycle. The interview helpers run SQL directly against the current Codice. "*INS*" is
' a special code: saving replaces it with a new progressive, and the interview methods refuse to
' store rows under it.
Imports ClsB_Base
Imports LormeTo

Public Class Curricula : Inherits DBClass
    Private _Codice As String
    Public Nome As String
    Public Sesso As String
    Public Indirizzo As String
    Public LuogoNasc As String
    Public DataNasc As Date
    Public Telefono As String
    Public EMail As String
    Public FileCV As String
    Public ConsensoTrattamento As Boolean
    Public Competenze As String
    Public AttCorr As String
    Public Ditta As String
    Public Note As String
    Public Inglese As String
    Public Francese As String
    Public Spagnolo As String
    Public Tedesco As String
    Public Altre As String
    Public Diploma As String
    Public VotoDiploma As String
    Public Laurea As String
    Public VotoLaurea As String
    Public Corsi As String
    Public Blocco As Integer
    Public DataBlocco As Date

    Public CollDa As String
    Public CollNote As String
    Public CollIl As Date

    Public Structure Curricula_Colloquio
        Public Azienda As String
        Public DataOraColloquio As Date
        Public Posizione As String
        Public Esito As String
    End Structure

    ''' <summary>
    ''' Loads the record at once only when a code is given. With the default empty code the object
    ''' starts blank, and a new code is assigned when it is saved.
    ''' </summary>
    Public Sub New(Optional ByVal CodInput As String = "", Optional ByVal LoadDetails As Boolean = False, Optional ByVal DG_IndAlt As Object = Nothing, Optional ByVal DG_Marketing As Object = Nothing)
        MyBase.SetPropertiesDefault()
        Table = "CV_ANAGCAND"

        _Codice = CodInput

        Me.DescrizioneOggettoDBClass = "Anagrafica Candidati Codice " & _Codice

        If _Codice <> "" Then Call ReadTable()
    End Sub

    ''' <summary>
    ''' The key is CV_Codice, taken from _Codice, with a maximum length of 5.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        MyBase.TrattaCampi(TIPO, ListPrimaryKeys, "CV_Codice", _Codice, "", 5, "Codice")
    End Sub
    ''' <summary>
    ''' Maps each public field to its column with a default value, a maximum length and a label. The
    ''' base TrattaCampi decides from TIPO what is done with each pair. DataUltMod, stamped by
    ''' Salva_SettaProprietaClasse, goes to CV_Datainserimento. Free text columns use
    ''' MAX_LENGTH_SEND of 32000.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        MyBase.TrattaCampi(TIPO, ListFields, "CV_NomeeCognome", Nome, "", 50, "Nome e Cognome")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Sesso", Sesso, "", 1, "Sesso")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Indirizzo", Indirizzo, "", 255, "Indirizzo")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Luogodinascita", LuogoNasc, "", 50, "Luogo di Nascita")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Datadinascita", DataNasc, Now, 10, "Data di Nascita")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Tel", Telefono, "", DBBase.MAX_LENGTH_SEND, "Telefono")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_EMail", EMail, "", DBBase.MAX_LENGTH_SEND, "EMail")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_FileCV", FileCV, "", DBBase.MAX_LENGTH_SEND, "Nome File")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Consenso", ConsensoTrattamento, False, DBBase.MAX_LENGTH_SEND, "Consenso Trattamento dei Dati")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Competenze", Competenze, "", 255, "Competenze")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_AttivitaCorrente", AttCorr, "", DBBase.MAX_LENGTH_SEND, "Attività Corrente")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Nomeditta", Ditta, "", 50, "Nome ditta")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Note", Note, "", DBBase.MAX_LENGTH_SEND, "Note")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Inglese", Inglese, "", 50, "Inglese")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Francese", Francese, "", 50, "Francese")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Spagnolo", Spagnolo, "", 50, "Spagnolo")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Tedesco", Tedesco, "", 50, "Tedesco")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Altre", Altre, "", 50, "Altre Lingue")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Diploma", Diploma, "", 50, "Diploma")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Votodiploma", VotoDiploma, "", 50, "Voto Diploma")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Laurea", Laurea, "", 50, "Laurea")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Votolaurea", VotoLaurea, "", 50, "Voto Laurea")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Corsiostages", Corsi, "", 255, "Corsi o stages")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Blocco", Blocco, 0)
        MyBase.TrattaCampi(TIPO, ListFields, "CV_DataBlocco", DataBlocco, Now)
        MyBase.TrattaCampi(TIPO, ListFields, "CV_Datainserimento", DataUltMod, Now, 10, "Data Ultima Modifica")
        MyBase.TrattaCampi(TIPO, ListFields, "CV_CollDa", CollDa, "", 50)
        MyBase.TrattaCampi(TIPO, ListFields, "CV_CollIl", CollIl, Now)
        MyBase.TrattaCampi(TIPO, ListFields, "CV_CollNote", CollNote, "")
    End Sub

    ''' <summary>
    ''' Reads come from the single table with no joins, so the result is "FROM CV_ANAGCAND".
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim RTN As String = Table
        RTN = "FROM " & RTN
        Return RTN
    End Function
    ''' <summary>
    ''' Joins the skills into one string, each prefixed with " - ". Element 0 is skipped, which
    ''' matches GetCompetenze putting the first skill at index 1. Example: {x, "A", "", "B"} becomes
    ''' " - A - B". When every entry is empty it stores a single space rather than "".
    ''' </summary>
    Public Sub SetCompetenze(ByVal COMP1 As String())
        Dim I As Integer
        Competenze = ""
        For I = 1 To UBound(COMP1)
            If Conv(COMP1(I), VariantType.String, "") <> "" Then
                Competenze = Competenze & " - " & COMP1(I)
            End If
        Next
        If Competenze = "" Then
            Competenze = " "
        End If
    End Sub
    ''' <summary>
    ''' Parses the " - " separated string built by SetCompetenze. Each skill runs from 3 characters
    ''' after one separator to the next separator, or to the end of the string.
    ''' </summary>
    Public Function GetCompetenze() As String()
        ' Skills start at index 1 and the array grows past 10 when more are stored. RTN(0) is
        ' left Nothing.
        Dim RTN(10) As String
        Dim I As Integer = 0
        Dim A As Integer
        Dim B As Integer
        For I = 1 To UBound(RTN)
            RTN(I) = ""
        Next
        I = 0
        A = 0
        B = 0
        Do
            ' Traced on " - A - B". On the first pass A=1 and B=5, so Mid(4, 1) gives "A". On the
            ' second pass A=5, and B=0 becomes Len+1=9, so Mid(8, 1) gives "B". On the third pass
            ' A=0 and the loop exits.
            A = InStr(A + 1, Competenze, " - ")
            B = InStr(A + 1, Competenze, " - ")
            ' The last skill has no separator after it, so the string end plus one serves as its
            ' boundary.
            If B = 0 Then B = Len(Competenze) + 1
            If A = 0 Then Exit Do
            I += 1
            ' Grows the array one slot at a time once an eleventh skill is found.
            If I > UBound(RTN) Then ReDim Preserve RTN(I)
            RTN(I) = Conv(Mid(Competenze, A + 3, B - (A + 3)), VariantType.String, "")
        Loop

        Return RTN
    End Function

    ''' <summary>
    ''' A non-empty CodInput replaces the current code before the base save sequence runs. The
    ''' result is whatever Salva_Stop returns from DBCLASS_ULTERR.
    ''' </summary>
    Public Function Salva(ByVal Optional NoVerify As Boolean = True, ByVal Optional DBM As DBMaster = Nothing, ByVal Optional LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then
            _Codice = CodInput
        End If
        Call Salva_Start(NoVerify, DBM, LabelValidate)
        Return Salva_Stop(DBCLASS_ULTERR)
    End Function
    ''' <summary>
    ''' The code to delete is set after Elimina_Start has run and before Elimina_Stop produces the
    ''' result.
    ''' </summary>
    Public Function Elimina(ByVal CodInput As String, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing) As Integer
        Call Elimina_Start(LabelValidate)

        _Codice = CodInput

        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' Collects every failing check through ErroreValidazione before deciding. The result is
    ''' NoValidate if any check set ValidateOnError.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""

        ' An empty name is rejected. The email is checked by ControllaEmail regardless of whether
        ' it is empty.
        If Nome = "" Then ErroreValidazione("Ragione Sociale mancante")

        If Not ClsB_Base.Global.ControllaEmail(EMail) Then ErroreValidazione("Indirizzo EMail non corretto (non deve contenere spazi)")

        '--------ERRORE VALIDATE ?-----------------
        If Me.ValidateOnError Then
            Return ErrInt.NoValidate
        Else
            Return ErrInt.NoErr
        End If
    End Function

    ''' <summary>
    ''' Takes the next "AC" progressive from TA_PRGEST through Gea and also stores it in _Codice.
    ''' </summary>
    Public Function AssegnaProgr() As String
        _Codice = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "AC", True)
        Return _Codice
    End Function

    ''' <summary>
    ''' Replaces an empty or "*INS*" code with a progressive. If the code is still empty or "*INS*"
    ''' afterwards, the save fails with DbCommandFailed. Otherwise DataUltMod is stamped with the
    ''' current time.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        If _Codice = "" Or _Codice = "*INS*" Then
            _Codice = AssegnaProgr()
        End If
        If _Codice = "" Or _Codice = "*INS*" Then
            Return ErrInt.DbCommandFailed
        Else
            DataUltMod = Now
        End If

        Return ErrInt.NoErr
    End Function

    Public ReadOnly Property Codice() As String
        Get
            Return _Codice
        End Get
    End Property
    ''' <summary>
    ''' Reads the interview for this candidate and the given company. When no row exists, the date
    ''' is Now, the position is empty and Esito stays Nothing. StampaCurriculum relies on that Now
    ''' default not being in the future.
    ''' </summary>
    Public Function GetColloquio(ByVal CodAzienda As String) As Curricula_Colloquio
        Dim RTN As Curricula_Colloquio
        Dim REC As DBReader
        RTN.Azienda = CodAzienda
        RTN.DataOraColloquio = Now
        RTN.Posizione = ""
        REC = New DBReader(Nothing, Nothing, "SELECT * FROM CV_COLLOQUI WHERE CODCLI = " & CSQL(CodAzienda) & " AND CODCAND = " & CSQL(Codice), False, Nothing, True)
        If REC.Read Then
            RTN.DataOraColloquio = REC.FieldValue("DATACOLL").ToString
            RTN.Posizione = REC.FieldValue("POSIZIONE").ToString
            RTN.Esito = REC.FieldValue("ESITO").ToString
        End If
        REC.Close()
        REC = Nothing
        Return RTN
    End Function
    ''' <summary>
    ''' Returns company codes starting at index 1, with index 0 left Nothing. For a candidate still
    ''' coded "*INS*", the first row found triggers deletion of all "*INS*" interview rows. The
    ''' array is then returned empty.
    ''' </summary>
    Public Function GetListaColloquio() As String()
        Dim RTN As String()
        Dim REC As DBReader
        Dim L As Integer
        ReDim RTN(0)
        REC = New DBReader(Nothing, Nothing, "SELECT * FROM CV_COLLOQUI WHERE CODCAND = " & CSQL(Codice), False, Nothing, True)
        Do While REC.Read
            If _Codice = "*INS*" Then
                REC.Close()
                ExecuteSQL("DELETE FROM CV_COLLOQUI WHERE CODCAND = '*INS*'")
                Return RTN
            End If
            L = UBound(RTN) + 1
            ReDim Preserve RTN(L)
            RTN(L) = REC.FieldValue("CODCLI").ToString
        Loop
        REC.Close()
        REC = Nothing
        Return RTN
    End Function
    ''' <summary>
    ''' Deletes any existing row for this company and candidate before inserting, so each pair keeps
    ''' at most one row. For "*INS*" the delete still runs, a message is shown and True is returned
    ''' with nothing inserted. On an exception the message is shown and the function ends without a
    ''' Return, so it yields False.
    ''' </summary>
    Public Function SetColloquio(ByVal CC As Curricula_Colloquio) As Boolean
        Dim SQL As String
        Try
            ExecuteSQL("DELETE FROM CV_COLLOQUI WHERE CODCLI = " & CSQL(CC.Azienda) & " AND CODCAND = " & CSQL(Codice))
            If _Codice = "*INS*" Then
                Messaggio("Non e' possibile inserire il colloquio se prima non è stata confermata la scheda")
                Return True
            End If
            SQL = "INSERT INTO CV_COLLOQUI (CODCLI, CODCAND, DATACOLL, POSIZIONE, ESITO) VALUES ("
            SQL = SQL & CSQL(CC.Azienda) & ", "
            SQL = SQL & CSQL(Codice) & ", "
            SQL = SQL & CSQL(CC.DataOraColloquio, ConvSQL.Data) & ", "
            SQL = SQL & CSQL(CC.Posizione) & ", "
            SQL = SQL & CSQL(CC.Esito) & ") "
            ExecuteSQL(SQL)
            Return True
        Catch ex As Exception
            Messaggio(ex.Message)

        End Try
    End Function

    ''' <summary>
    ''' Returns True once the delete statement has run. On an exception it shows the message and
    ''' returns the Boolean default of False.
    ''' </summary>
    Public Function DeleteColloquio(ByVal CC As Curricula_Colloquio) As Boolean
        Try
            ExecuteSQL("DELETE FROM CV_COLLOQUI WHERE CODCLI = " & CSQL(CC.Azienda) & " AND CODCAND = " & CSQL(Codice))
            Return True
        Catch ex As Exception
            Messaggio(ex.Message)

        End Try
    End Function


    ''' <summary>
    ''' Builds the letter on a PDF printer and does nothing if none is obtained. Vertical positions
    ''' are absolute coordinates. Sections after the studies block advance fRow, starting a new page
    ''' and resetting to 2 once it passes 23.
    ''' </summary>
    Public Sub StampaCurriculum(Optional ByVal Azienda As String = "", Optional ByVal ContattoAzienda As String = "")
        Dim Stampante As Object
        Stampante = Me.Stampa_DbClassSetPrinter(Printer.TypePrint.Pdf)
        If Stampante Is Nothing Then Exit Sub
        Stampante.PDoc.DocumentName = "Stampa curricula " & Codice
        Dim Red As String = ""
        ' Underscore placeholders stay in the letter when no company is given or the interview
        ' data is missing.
        Dim AziendaRagSoc As String = "______________________________"
        Dim AziendaRef As String = "______________________________"
        Dim AziendaEMail As String = ""
        Dim DataColloquio As String = "____________________"
        Dim OraColloquio As String = "___________________"
        Dim Posizione As String = "________________________________________"
        If Azienda <> "" Then
            Dim DA As Anag
            DA = Gea.GetAnag(Azienda)
            AziendaRagSoc = DA.DatiAnag.RagSoc
            AziendaRef = DA.Referente
            AziendaEMail = DA.DatiAnag.EMail
            Dim COL As Curricula_Colloquio
            COL = GetColloquio(Azienda)
            ' Only a future interview fills in the date and time. A past interview, or the Now
            ' default from GetColloquio, leaves the blanks for manual filling.
            If COL.DataOraColloquio > Now Then
                DataColloquio = ClsB_Base.Global.Conv(COL.DataOraColloquio.Date, VariantType.String, "")
                OraColloquio = ClsB_Base.Global.Conv(COL.DataOraColloquio.ToShortTimeString, VariantType.String, "")
            End If
            If COL.Posizione <> "" Then
                Posizione = ClsB_Base.Global.Conv(COL.Posizione, VariantType.String, "")
            End If
        End If
        Dim Font As String = "Arial"
        Dim SizeFont As Single = 0
        Stampante.AddText("Alla c.a.", 11, 3.2, , , Font, SizeFont)
        ' The company name is cut to 30 characters so it fits the address block starting at x=11.
        Stampante.AddText(Left(AziendaRagSoc, 30), 11, 3.8, , , Font, SizeFont)
        Stampante.AddText(AziendaRef, 11, 4.4, , , Font, SizeFont)
        Stampante.AddText("In allegato inviamo Curriculum Vitae di ns. candidato che riteniamo adatto a ricoprire", 1.6, 5.6, , , Font, SizeFont)
        Stampante.AddText("la posizione di " + ClsB_Base.Global.Conv(Posizione, VariantType.String, "") + " ricercata.", 1.6, 6.2, , , Font, SizeFont)
        Stampante.AddText("L'appuntamento è confermato per il giorno " + ClsB_Base.Global.Conv(DataColloquio, VariantType.String, "") + " alle ore " + ClsB_Base.Global.Conv(OraColloquio, VariantType.String, ""), 1.6, 6.8, , , Font, SizeFont)

        Stampante.AddText("Nome e Cognome : " + ClsB_Base.Global.Conv(Nome, VariantType.String, ""), 2, 7.4, , , Font, SizeFont)
        Stampante.AddText("Indirizzo : " + ClsB_Base.Global.Conv(Indirizzo.Replace(vbCrLf, " "), VariantType.String, ""), 2, 7.8, , , Font, SizeFont)
        Stampante.AddText("Data di Nascita : " + ClsB_Base.Global.Conv(DataNasc, VariantType.String, ""), 2, 8.2, , , Font, SizeFont)
        Stampante.AddText("Luogo di Nascita : " + ClsB_Base.Global.Conv(LuogoNasc, VariantType.String, ""), 2, 8.6, , , Font, SizeFont)

        Stampante.AddText("Studi, stages e Corsi effettuati", 7, 9.6, , , Font, 14, True)

        Stampante.AddText("Diploma Conseguito : " + ClsB_Base.Global.Conv(Diploma, VariantType.String, ""), 2, 10.6, , , Font, SizeFont)
        Stampante.AddText("Laurea Conseguito : " + ClsB_Base.Global.Conv(Laurea, VariantType.String, ""), 2, 11, , , Font, SizeFont)

        Stampante.AddText("Altri :", 2, 11.4, , , Font, SizeFont)

        Dim fRow As Single = 11.8
        ' Corsi is passed through CampoMemoTronca with 80. Each line from RigaCampoMemo is then
        ' printed 0.4 below the previous one, with the page check made before each line.
        Red = ClsB_Base.Global.CampoMemoTronca(Corsi, 80)
        For I As Integer = 1 To ClsB_Base.Global.NRigheCampoMemo(Red)
            If fRow > 23 Then
                Stampante.AddAfterPage()
                fRow = 2
            End If
            fRow += 0.4
            Stampante.AddText(ClsB_Base.Global.Conv(ClsB_Base.Global.RigaCampoMemo(Red, I), VariantType.String, ""), 2, fRow, , , Font, SizeFont)
        Next

        ' Each language line is printed only when its field is non-empty. These lines have no page
        ' check of their own; the check after them catches an overflow before the next heading.
        If Inglese <> "" Then
            fRow += 0.4
            Stampante.AddText("Conoscenze lingua Inglese : " & Inglese, 2, fRow, , , Font, SizeFont)
        End If
        If Francese <> "" Then
            fRow += 0.4
            Stampante.AddText("Conoscenze lingua Francese : " & Francese, 2, fRow, , , Font, SizeFont)
        End If
        If Spagnolo <> "" Then
            fRow += 0.4
            Stampante.AddText("Conoscenze lingua Spagnolo : " & Spagnolo, 2, fRow, , , Font, SizeFont)
        End If
        If Tedesco <> "" Then
            fRow += 0.4
            Stampante.AddText("Conoscenze lingua Tedesco : " & Tedesco, 2, fRow, , , Font, SizeFont)
        End If
        If Altre <> "" Then
            fRow += 0.4
            Stampante.AddText("Conoscenze altre lingue : " & Altre, 2, fRow, , , Font, SizeFont)
        End If
        If fRow > 23 Then
            Stampante.AddAfterPage()
            fRow = 2
        End If
        fRow += 0.9
        Stampante.AddText("Esperienze Professionali", 8, fRow, , , Font, 14, True)
        fRow += 0.9
        Stampante.AddText("Ditta attuale :" + ClsB_Base.Global.Conv(Ditta, VariantType.String, ""), 2, fRow, , , Font, SizeFont)
        ' AttCorr is printed with the same line handling as Corsi, continuing below the "Ditta
        ' attuale" line.
        Red = ClsB_Base.Global.CampoMemoTronca(AttCorr, 80)

        For I As Integer = 1 To ClsB_Base.Global.NRigheCampoMemo(Red)
            If fRow > 23 Then
                Stampante.AddAfterPage()
                fRow = 2
            End If
            fRow += 0.4
            Stampante.AddText(ClsB_Base.Global.Conv(ClsB_Base.Global.RigaCampoMemo(Red, I), VariantType.String, ""), 2, fRow, , , Font, SizeFont)
        Next

        ' The footer is placed at the fixed position 25, on whatever page is current. The date
        ' keeps only the first 10 characters of the converted Now string.
        Stampante.AddText(GetCOMPANY_CITY() & ": " & Mid(ClsB_Base.Global.Conv(Now, VariantType.String, ""), 1, 10), 1.6, 25, , , Font, SizeFont)
        Stampante.AddText(GetCOMPANY_NAME, 12, 25, , , Font, SizeFont)

        Me.Stampa_DbClassEseguiStampa(Stampante)
    End Sub

End Class

Friend Module DBBase
    ' Massima lunghezza dei campi di testo libero (stesso valore predefinito di TrattaCampi)
    Public Const MAX_LENGTH_SEND As Integer = 32000
End Module
