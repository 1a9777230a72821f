''' <summary>
''' One test per ObsaTor job, through the classes its windows call, on the MariaDB test database.
''' </summary>
<Collection("db")>
Public Class JobTests

    ''' <summary>
    ''' Runs the attendance jobs that the ObsaTor windows run, with each test first rebuilding
    ''' erp_obsator through NewDatabase and adding employees with AddEmployee. Clock files are built
    ''' with Timbratura and FileTimbrature and imported through PresenzeGiornata. Results are read
    ''' back through Cartellino, which reads progressive 1 of a day card, and Errori, which counts
    ''' error rows by their exact description. Giorno falls in the current year because a clock
    ''' record carries only the last digit of the year.
    ''' </summary>
    Private Shared ReadOnly Giorno As New Date(Now.Year, 3, 2)

    ''' <summary>A 21-character record of the "STD" clock file: clock, date, time, direction (0 = in), badge.</summary>
    Private Shared Function Timbratura(ByVal D As Date, ByVal Ora As String, ByVal Entrata As Boolean, ByVal Badge As String, Optional ByVal Orologio As String = "01") As String
        ' Field widths are clock 2, fixed 000 3, year digit 1, MMdd 4, time 4, seconds 00 2,
        ' direction 1 and badge 4, which gives the 21 characters when the badge has four digits.
        Return Orologio & "000" & Right(CStr(D.Year), 1) & D.ToString("MMdd") & Ora & "00" & If(Entrata, "0", "1") & Badge
    End Function

    Private Shared Function FileTimbrature(ByVal ParamArray Righe() As String) As String
        Dim F As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "timb_" & Guid.NewGuid.ToString("N") & ".txt")
        ' Each record ends with CRLF, the last one included, and the unique file name keeps tests
        ' from sharing a file.
        System.IO.File.WriteAllText(F, String.Join(vbCrLf, Righe) & vbCrLf)
        Return F
    End Function

    Private Shared Function Cartellino(ByVal Cod As String, ByVal D As Date, ByVal Campo As String) As Object
        Return Exec("SELECT " & Campo & " FROM CA_CARTEL WHERE CA_CODDIP = @p0 AND CA_DATA = @p1 AND CA_PROGR = 1", Cod, D)
    End Function

    Private Shared Function Errori(ByVal Cod As String, ByVal Descri As String) As Long
        Return CLng(Exec("SELECT COUNT(*) FROM CA_ERRORI WHERE ER_CODDIP = @p0 AND ER_DESCRI = @p1", Cod, Descri))
    End Function

    <Fact>
    Public Sub Punches_ImportedIntoDayCards_AndAMissingExitIsAnError()
        NewDatabase()
        AddEmployee("A1", "0001234")
        AddEmployee("B2", "0005678")
        ' A1 clocks in and out, B2 only clocks in, and A1 clocks in again the next day, so the
        ' import reaches a new day while B2's card is still open.
        Dim F As String = FileTimbrature(Timbratura(Giorno, "0800", True, "1234"),
                                         Timbratura(Giorno, "0805", True, "5678"),
                                         Timbratura(Giorno, "1200", False, "1234"),
                                         Timbratura(Giorno.AddDays(1), "0800", True, "1234"))

        Dim P As New PresenzeGiornata()
        P.AcquisizioneTimbrature(F, "STD")

        Assert.Equal("08.00", Cartellino("A1", Giorno, "CA_ENT_STRING"))
        Assert.Equal("12.00", Cartellino("A1", Giorno, "CA_USC_STRING"))
        Assert.Equal("08.05", Cartellino("B2", Giorno, "CA_ENT_STRING"))
        ' B2 never clocked out: when the punches move to the next day the open card is reported.
        Assert.Equal(1L, Errori("B2", "Posizione Giornaliera Aperta"))
        Assert.Equal(0L, Errori("A1", "Posizione Giornaliera Aperta"))
        Assert.Equal("08.00", Cartellino("A1", Giorno.AddDays(1), "CA_ENT_STRING"))
    End Sub

    <Fact>
    Public Sub Punches_OfACanteenClockAreNotCards()
        NewDatabase()
        AddEmployee("A1", "0001234")
        Dim Mensa As New Orologi()
        Mensa.Descri = "Mensa"
        Mensa.IsMensa = True
        ' Clock 02 is saved as a canteen clock before the import, so its punch creates no day
        ' card.
        Mensa.Salva(False, , , "02")
        Dim F As String = FileTimbrature(Timbratura(Giorno, "1230", True, "1234", "02"))

        Dim P As New PresenzeGiornata()
        P.AcquisizioneTimbrature(F, "STD")

        Assert.True(New Orologi("02").IsMensa)
        Assert.Equal(0L, CLng(Exec("SELECT COUNT(*) FROM CA_CARTEL")))
    End Sub

    <Fact>
    Public Sub Month_CardGivesWorkedMinutes_AndEntryAfterExitIsAnError()
        NewDatabase()
        AddEmployee("A1", "0001234")
        Dim F As String = FileTimbrature(Timbratura(Giorno, "0800", True, "1234"),
                                         Timbratura(Giorno, "1200", False, "1234"))
        Call New PresenzeGiornata().AcquisizioneTimbrature(F, "STD")
        ' The next day is written directly with entry 14.00 after exit 09.00, and both times are
        ' stored on the 1899-12-30 base date.
        Exec("INSERT INTO CA_CARTEL (CA_CODDIP, CA_DATA, CA_PROGR, CA_ENT, CA_ENT_STRING, CA_USC, CA_USC_STRING) VALUES ('A1', @p0, 1, '1899-12-30 14:00', '14.00', '1899-12-30 09:00', '09.00')", Giorno.AddDays(1))

        Dim M As New PresenzeMese("A1", Giorno.Year, Giorno.Month)
        M.CalcolaCartellino(Giorno.AddDays(1))

        ' The imported 08.00 to 12.00 gives 240 worked minutes.
        Assert.Equal(240, CInt(Cartellino("A1", Giorno, "CA_MINCALC")))
        Assert.Equal(1L, Errori("A1", "Timbrature Entrata/Uscita incompatibili"))
    End Sub

    <Fact>
    Public Sub Timecards_AbsenceInsertedForEachDayOfTheRange()
        NewDatabase()
        AddEmployee("A1", "0001234")
        Exec("INSERT INTO TA_ASSENZE (TA_COD, TA_DESCRI) VALUES ('FE', 'Ferie')")

        ' The range is inclusive: Giorno up to two days later gives 3 rows of 480 minutes each.
        Cartellini.OperazioniMultipleSuCartellini("WHERE AN_COD = 'A1'", Giorno, "IA", Nothing, Giorno.AddDays(2), "FE", 480)

        Assert.Equal(3L, CLng(Exec("SELECT COUNT(*) FROM ST_ASSENZE WHERE AS_CODDIP = 'A1' AND AS_ASSENZA = 'FE' AND AS_MINUTI = 480")))
    End Sub

    <Fact>
    Public Sub DailyRegister_MoreThan46EmployeesGoOnASecondPage()
        NewDatabase()
        For N As Integer = 1 To 47
            AddEmployee("D" & N.ToString("00"), N.ToString("0000000"))
        Next
        ' The previous output is deleted so that a stale file cannot satisfy the page count.
        System.IO.File.Delete("OFFICE.pdf")

        Cartellini.OperazioniMultipleSuCartellini("", Giorno, "SR")

        Assert.Equal(2, New iTextSharp.text.pdf.PdfReader("OFFICE.pdf").NumberOfPages)
    End Sub

    <Fact>
    Public Sub ShiftSequence_DaysReadBackInOrder_WithGapsEmpty()
        NewDatabase()
        ' Days 1 and 3 are saved and day 2 never is, so the rotation is 3 days long with an empty
        ' middle day.
        For Each G As Integer In {1, 3}
            Dim S As New TurniSequenza("S1", G)
            S.Descri = "Rotazione"
            S.Orario1 = "M" & G
            S.Salva()
        Next

        Dim Seq As New TurniSequenza("S1")

        Assert.Equal(3, Seq.GGRotazione)
        Assert.Equal("M1          ", Seq.cSEQUENZA("1"))
        Assert.Equal("", Seq.cSEQUENZA("2"))
        Assert.Equal("M3          ", Seq.cSEQUENZA("3"))
    End Sub

    <Fact>
    Public Sub Curriculum_SavedWithTheNextProgressive_AndABadEmailIsRefused()
        NewDatabase()
        Dim C As New Curricula()
        C.Nome = "Mario Rossi"
        C.EMail = "mario@example.com"
        Assert.Equal(0, C.Salva(False))
        Dim Cod As String = CStr(Exec("SELECT CV_Codice FROM CV_ANAGCAND"))
        Assert.NotEqual("", Cod)
        Assert.Equal("Mario Rossi", New Curricula(Cod).Nome)

        Dim D As New Curricula()
        D.Nome = "Anna Bianchi"
        ' The space inside the address makes Salva return nonzero and write nothing, so only the
        ' first candidate is in CV_ANAGCAND.
        D.EMail = "anna @example.com"
        Assert.NotEqual(0, D.Salva(False))
        Assert.Equal(1L, CLng(Exec("SELECT COUNT(*) FROM CV_ANAGCAND")))
    End Sub

End Class
