' Loads, computes, prints, displays and exports one month of attendance totals for one worker
' code, held as a ST_GIORNATE row keyed by code, year and month through the DBClass base. The
' constructor reads the Dipendente record, the ferie total and the stored row. CalcolaCartellino
' then runs RoutCC_CartRepeTL, which recomputes and saves each day's cartellino and tempi rows and
' caches the day objects in SalvaPresenzeGiornata. RoutCC_Stor follows: it sums those cached days
' into the public counters, chains balances from the previous month's stored row and saves.
' StampaCartellino can trigger that calculation before printing, the two Visua methods read the
' day tables directly, and EsportaSWPaghe writes a fixed-width file from all stored rows of a
' given month.
Imports ClsB_Base
Imports LormeTo

''' <summary>
''' Each instance stands for one ST_GIORNATE row. The key fields _Codice, Anno and Mese reach the
''' base class through TrattaListaChiavi, and the persisted public fields reach it through
''' TrattaListaCampi, so a new persisted field needs its own TrattaCampi call there.
''' </summary>
Public Class PresenzeMese
    Inherits DBClass

#Region "Proprietà Oggetto"
    ''' <summary>
    ''' Set by the constructor. Salva replaces it only when given a non-empty CodInput, while
    ''' Elimina replaces it with whatever CodInput it receives.
    ''' </summary>
    Private _Codice As String
    Public ReadOnly Property Codice() As String
        Get
            Return _Codice
        End Get
    End Property

    'CHIAVE PRIMARIA
    Private Anno As Integer
    ''' <summary>
    ''' Anno and Mese are assigned only in the constructor, so an instance keeps addressing the same
    ''' month for its whole life. LoadGGFerie, RoutCC_Stor, the Visua methods and the printout all
    ''' build their dates and queries from them.
    ''' </summary>
    Private Mese As Integer
    '-----------------------------------

    Public UltimoGiornoCalcolato As Integer 'Ultimo giorno che viene calcolato se la giornata è già memorizzata
    ''' <summary>
    ''' Lavorati and the indennità counters below are zeroed and rebuilt by RoutCC_Stor from the
    ''' cached days. The Ind* fields are minutes, while the GG_* fields count days and can hold
    ''' halves, because GG_IndFes can grow by 0.5.
    ''' </summary>
    Public Lavorati As Integer 'numero di giorni lavorati
    Public IndNot As Integer 'Indennità Notturna minuti
    Public IndFes As Integer 'Indennità Festive minuti
    Public IndNotFes As Integer 'Indennità Not+Fest minuti
    Public GG_Fest_NG As Single 'GG Festivi Non Goduti
    Public GG_IndNot As Single 'GG Indennità Notturne
    Public GG_IndFes As Single 'GG Indennità Festive
    Public GG_Turni_Rep As Single 'GG Turni Reperibilità
    Public GG_Rischio As Single 'GG Rischio

    ''' <summary>
    ''' RoutCC_Stor copies both from the previous month's row. Ferie_AA falls back to
    ''' ClsDipe.GGFERIE and then to Gea.GBL_GGFERIE while it is zero, and Ferie_AP is recomputed as
    ''' a carry-over only when the previous month is December.
    ''' </summary>
    Public Ferie_AP As Single 'GG Ferie Anno Precedente
    Public Ferie_AA As Single 'GG Ferie Anno Corrente

    ''' <summary>
    ''' Computed by LoadGGFerie and not listed in TrattaListaCampi, so it is never stored and is
    ''' recomputed from the day tables every time an instance is built.
    ''' </summary>
    Public GGFerieFatteNellAnno As Single 'GG_Ferie Fatti nell'anno

    ''' <summary>
    ''' All MIN_* values are minutes. RoutCC_Stor derives MIN_Saldo_Tot as MIN_Saldo_MP + MIN_Fatti
    ''' + MIN_Compens + MIN_Reper minus (MIN_DaFare + MIN_Straor_pag + MIN_Reper_pag). The next
    ''' month then reads that value back as its own MIN_Saldo_MP.
    ''' </summary>
    Public MIN_Res_AP As Integer 'Residuo Anno Prec in minuti
    Public MIN_Saldo_MP As Integer 'Saldo mese prec fine mese prec
    Public MIN_DaFare As Integer 'Min Da Fare nel mese
    Public MIN_Fatti As Integer 'Minuti fatti nel mese
    Public MIN_Compens As Integer 'Minuti Compensazione
    Public MIN_Reper As Integer 'Minuti Reper nel mese
    Public MIN_Straor_pag As Integer ' Straordinario Pagato
    Public MIN_Reper_pag As Integer ' Reperibilità Pagata 
    Public MIN_Saldo_Tot As Integer 'Saldo totale

    ''' <summary>
    ''' Each ASS_* field holds minutes for one absence code, matched against the corresponding
    ''' Gea.GBL_ASS_* constant. Absence codes that match none of these constants are kept in
    ''' ALTRE_ASSENZE instead.
    ''' </summary>
    Public ASS_FERIE As Integer 'Minuti Ferie nel mese
    Public ASS_PERMESSI As Integer
    Public ASS_SCIOPERI As Integer
    Public ASS_MALATTIA As Integer
    Public ASS_MALATTIAPROF As Integer
    Public ASS_INFORTUNIO As Integer
    Public ASS_ASPETTATIVA100 As Integer
    Public ASS_ASPETTATIVA30 As Integer
    Public ASS_RECUPFERIE_AP As Integer ' Recupero Ferie AP

    ''' <summary>
    ''' Holds one 'code;minutes;' line per code, with the code padded to four characters by
    ''' ConvSSFixedLength and lines separated by vbCrLf. StampaCartellino parses it back column by
    ''' column with CampoMemoRigaColonna.
    ''' </summary>
    Public ALTRE_ASSENZE As String 'Le altre Assenze con formato campomemo

    ''' <summary>
    ''' Built by LoadDatiDipendente from RagSoc and RagSoc2 joined by a space, and printed in the
    ''' cartellino header next to the code.
    ''' </summary>
    Public CognomeDipe As String

    ''' <summary>
    ''' Starts True in the constructor. It becomes False when the Dipendente has an empty RagSoc, or
    ''' when DataAss or DataDim falls outside the month. StampaCartellino and CalcolaCartellino
    ''' return early when it is False.
    ''' </summary>
    Public InServizio As Boolean

    ''' <summary>
    ''' Kept as text and converted with CDate or Conv at every comparison, so each date check in
    ''' this class relies on these strings converting to a date.
    ''' </summary>
    Public DataAss As String
    Public DataDim As String
    ''' <summary>
    ''' Held in hours. LoadDatiDipendente divides the minutes in ClsDipe.MAXORESETT by 60, so 2280
    ''' becomes 38.
    ''' </summary>
    Public MaxOreSett As Single 'E' impostato a = Dipe.MaxOreSett oppure Gea.GBL_MAXORESETT
    ''' <summary>
    ''' Copied from ClsDipe.Tur. RoutCC_CartRepeTL scans it from index 1 up to UBound to pick a turn
    ''' for rows without TurnoForz.
    ''' </summary>
    Public Turni As String() 'Turni

#End Region

    ''' <summary>
    ''' Created once in the constructor for the code it receives. It supplies personal data,
    ''' scheduled minutes per day through MinutiDaFare, and the payment and night flags used by
    ''' RoutCC_Stor. It is not rebuilt when _Codice later changes.
    ''' </summary>
    Dim ClsDipe As Dipendente


    ''' <summary>
    ''' Builds the object for one code, year and month and loads it in this order:
    ''' LoadDatiDipendente, then LoadGGFerie, then ReadTable. Exist is tested only after ReadTable
    ''' has run. When the Dipendente has no RagSoc, nothing is loaded and the object is out of
    ''' service.
    ''' </summary>
    Public Sub New(Optional ByVal CodInput As String = "", Optional ByVal AnnoPr As Integer = 0, Optional ByVal MesePr As Integer = 0, Optional ByVal LoadDetails As Boolean = True, Optional ByVal DG_Assenze As Object = Nothing, Optional ByVal DG_Minuti As Object = Nothing, Optional ByVal ListViewWpf_PresM_Assenze As Object = Nothing, Optional ByVal ListViewWpf_PresM_Minuti As Object = Nothing)
        MyBase.New()
        SetPropertiesDefault()

        'TABELLA PRINCIPALE >>INSERIRE IL NOME DEL FILE SENZA ESTENSIONE! (es: TABELLA.DBF -> Table = "TABELLA")
        Table = "ST_GIORNATE"

        'CHIAVI PRIMARIE
        _Codice = CodInput
        Anno = AnnoPr
        Mese = MesePr

        ' Label used for this record, built from the code, year and month as passed to the
        ' constructor.
        DescrizioneOggettoDBClass = "Giornata Presenze Codice " & _Codice & " Del " & Conv(AnnoPr) & "/" & Conv(MesePr)

        InServizio = True

        ClsDipe = New Dipendente(_Codice)

        ' An empty RagSoc counts as an unknown code. No data is loaded, and every later method
        ' that checks InServizio stops early.
        If ClsDipe.DatiAnag.RagSoc <> "" Then

            LoadDatiDipendente()
            LoadGGFerie()
            ReadTable()

            If Exist Then
                ' When the stored month row exists but has no scheduled minutes, the minute totals
                ' come from the ST_MINUTI row with progressive 1. The absence breakdown then comes
                ' from ST_GIOASS instead of the row's own columns.
                If MIN_DaFare = 0 Then

                    Dim TmpSQL As String

                    TmpSQL = "SELECT * FROM ST_MINUTI"
                    TmpSQL = TmpSQL & " WHERE MI_CODDIP = " & CSQL(Me.Codice, ConvSQL.SQLText)
                    TmpSQL = TmpSQL & " AND MI_ANNO = " & CSQL(Me.Anno)
                    TmpSQL = TmpSQL & " AND MI_MESE = " & CSQL(Me.Mese)
                    TmpSQL = TmpSQL & " AND MI_PROGR = " & CSQL(1)

                    Dim RRead As New DBReader(Nothing, Nothing, TmpSQL)
                    ' Only the first matching ST_MINUTI row is used. If there is none, the MIN_*
                    ' fields keep their current values.
                    If RRead.Read Then

                        MIN_Res_AP = CInt(Conv(RRead.FieldValue("MI_RES_AP"), VariantType.Integer))
                        MIN_Saldo_MP = CInt(Conv(RRead.FieldValue("MI_SALDO_MP"), VariantType.Integer))
                        MIN_DaFare = CInt(Conv(RRead.FieldValue("MI_MIN_DAFARE"), VariantType.Integer))
                        MIN_Fatti = CInt(Conv(RRead.FieldValue("MI_MIN_FATTI"), VariantType.Integer))
                        MIN_Compens = CInt(Conv(RRead.FieldValue("MI_COMPENS"), VariantType.Integer))
                        MIN_Reper = CInt(Conv(RRead.FieldValue("MI_REPER"), VariantType.Integer))
                        MIN_Straor_pag = CInt(Conv(RRead.FieldValue("MI_STRAOR_PAG"), VariantType.Integer))
                        MIN_Reper_pag = CInt(Conv(RRead.FieldValue("MI_REPER_PAG"), VariantType.Integer))
                        MIN_Saldo_Tot = CInt(Conv(RRead.FieldValue("MI_SALDO_TOT"), VariantType.Integer))
                    End If

                    RRead.Close()
                    RRead = Nothing

                    'SE NON ESISTE IL RECORD DI GIORNATA E VUOL DIRE CHE NON E' MEMORIZZATO NEMMENO NELLA TABELLA DELLE ASSENZE
                    'VADO NEL DETTAGLIO E ALLORA VADO A CERCARE DEI DATI NELLA ST_GIOASS
                    TmpSQL = "SELECT * FROM ST_GIOASS"
                    TmpSQL = TmpSQL & " WHERE GI_CODDIP = " & CSQL(Me.Codice, ConvSQL.SQLText)
                    TmpSQL = TmpSQL & " AND GI_ANNO = " & CSQL(Me.Anno)
                    TmpSQL = TmpSQL & " AND GI_MESE = " & CSQL(Me.Mese)

                    RRead = New DBReader(Nothing, Nothing, TmpSQL)
                    ' Each ST_GIOASS row assigns, rather than adds, its minutes to the matching
                    ' ASS_* field, so a later row with the same code replaces the earlier one.
                    ' Codes outside the fixed set are appended to ALTRE_ASSENZE as they arrive.
                    While RRead.Read
                        Dim GI_ASSENZA As String = CStr(Conv(RRead.FieldValue("GI_ASSENZA"), VariantType.String))
                        Dim GI_MMASS As Integer = CInt(Conv(RRead.FieldValue("GI_MMASS"), VariantType.Integer))

                        Select Case GI_ASSENZA
                            Case Gea.GBL_ASS_FERIE : ASS_FERIE = CInt(Conv(GI_MMASS, VariantType.Integer))
                            Case Gea.GBL_ASS_PERMESSI : ASS_PERMESSI = CInt(Conv(GI_MMASS, VariantType.Integer))
                            Case Gea.GBL_ASS_SCIOPERI : ASS_SCIOPERI = CInt(Conv(GI_MMASS, VariantType.Integer))
                            Case Gea.GBL_ASS_MALATTIA : ASS_MALATTIA = CInt(Conv(GI_MMASS, VariantType.Integer))
                            Case Gea.GBL_ASS_MALATTIAPROF : ASS_MALATTIAPROF = CInt(Conv(GI_MMASS, VariantType.Integer))
                            Case Gea.GBL_ASS_INFORTUNIO : ASS_INFORTUNIO = CInt(Conv(GI_MMASS, VariantType.Integer))
                            Case Gea.GBL_ASS_ASPETTATIVA100 : ASS_ASPETTATIVA100 = CInt(Conv(GI_MMASS, VariantType.Integer))
                            Case Gea.GBL_ASS_ASPETTATIVA30 : ASS_ASPETTATIVA30 = CInt(Conv(GI_MMASS, VariantType.Integer))
                            Case Gea.GBL_ASS_RECUPFERIE_AP : ASS_RECUPFERIE_AP = CInt(Conv(GI_MMASS, VariantType.Integer))
                            Case Else
                                ' A failure while formatting one unknown code is swallowed, so the
                                ' remaining ST_GIOASS rows are still read.
                                Try
                                    Dim Tmp As String = ""
                                    ' Other codes are appended as "code;minutes;" lines, one
                                    ' entry per line.
                                    Tmp = ConvSSFixedLength(GI_ASSENZA, 4) & ";" & Conv(GI_MMASS, VariantType.String) & ";"
                                    ALTRE_ASSENZE += Tmp & vbCrLf
                                Catch ex As Exception
                                    Dim xxx As String = ""
                                End Try

                        End Select
                    End While

                    RRead.Close()
                    RRead = Nothing


                End If
            End If
        Else
            InServizio = False
        End If


    End Sub

    ''' <summary>
    ''' Copies name, dates, weekly hours and turns from ClsDipe, and decides whether the month falls
    ''' inside the working period. Ferie_AA is filled only while it is still zero: first from
    ''' ClsDipe.GGFERIE, then from Gea.GBL_GGFERIE.
    ''' </summary>
    Public Sub LoadDatiDipendente()

        Me.CognomeDipe = ClsDipe.DatiAnag.RagSoc & " " & ClsDipe.DatiAnag.RagSoc2
        DataAss = ClsDipe.DataAss
        DataDim = ClsDipe.DataDim


        If Ferie_AA = 0 Then
            Ferie_AA = Me.ClsDipe.GGFERIE
            If Ferie_AA = 0 Then
                Ferie_AA = Gea.GBL_GGFERIE
            End If
        End If

        Me.MaxOreSett = CSng(Conv(ClsDipe.MAXORESETT / 60, VariantType.Single))
        ' A Dipendente with zero weekly minutes falls back to the global Gea.GBL_MAXORESETT, which
        ' is used as it stands, without dividing by 60.
        If Me.MaxOreSett = 0 Then Me.MaxOreSett = Gea.GBL_MAXORESETT

        ' The object is out of service when hiring is after the month's last day or dismissal is
        ' before its day 1. A DataDim that falls inside the month keeps it in service, and the
        ' per-day loops stop after that day instead.
        If CDate(Me.DataAss) > UltimoDelMese(Me.Mese, Me.Anno) Then InServizio = False
        If CDate(Me.DataDim) < New Date(Me.Anno, Me.Mese, 1) Then InServizio = False

        Me.Turni = ClsDipe.Tur

    End Sub

    ''' <summary>
    ''' Computes GGFerieFatteNellAnno as the ferie minutes used from the start of Anno through Mese,
    ''' divided by the minutes of one scheduled day. The first pass sums GI_ASS_FERIE from the month
    ''' rows. The second pass sums GI_MMASS from the ST_GIOASS rows carrying the ferie code. Both
    ''' totals are added together.
    ''' </summary>
    Public Sub LoadGGFerie()

        'Calcolo GG Ferie Fatti nell'anno
        Dim TotFerie As Long = 0


        For RecordLetti As Integer = 1 To 2
            Dim TmpSql As String = ""
            Select Case RecordLetti
                Case 1 : TmpSql = "SELECT SUM(GI_ASS_FERIE) AS TOTASS FROM " & Table & " WHERE GI_CODDIP = " & CSQL(_Codice, ConvSQL.SQLText) & " AND GI_ANNO = " & CSQL(Anno, ConvSQL.Numero) & " AND GI_MESE <= " & CSQL(Mese, ConvSQL.Numero)
                Case 2 : TmpSql = "SELECT SUM(GI_MMASS) AS TOTASS FROM ST_GIOASS WHERE GI_ASSENZA = " & CSQL(Gea.GBL_ASS_FERIE, ConvSQL.SQLText) & " AND GI_CODDIP = " & CSQL(_Codice, ConvSQL.SQLText) & " AND GI_ANNO = " & CSQL(Anno, ConvSQL.Numero) & " AND GI_MESE <= " & CSQL(Mese, ConvSQL.Numero)
            End Select

            Dim RRead As New DBReader(DBC_Command, DBC_CN, TmpSql)

            If RRead.Read Then
                ' Each pass adds its SUM, converted to a Long and given to Arrotonda with 0.01, to
                ' the running total.
                TotFerie += Arrotonda(CDbl(Conv(RRead.FieldValue("TOTASS"), VariantType.Long)), 0.01)
            End If

            RRead.Close()
            RRead = Nothing

        Next

        ' With no ferie minutes the result is zero, and the schedule is not looked up.
        If TotFerie > 0 Then
            Dim OreMaxLav As Integer = 0

            'CALCOLARE IL PRIMO GIORNO LAVORATIVO
            '------------------------------------------------------------------------------
            For i As Integer = 1 To 7
                ' The minutes-per-day divisor comes from the first day with scheduled minutes in
                ' the first seven days of the month being computed.
                OreMaxLav = ClsDipe.MinutiDaFare(New Date(Anno, Mese, 1).AddDays(i - 1))
                If OreMaxLav > 0 Then
                    Exit For
                End If
            Next
            '------------------------------------------------------------------------------

            If OreMaxLav = 0 Then OreMaxLav = 8 * 60
            ' For example, 2400 ferie minutes with a first scheduled day of 480 minutes gives 5
            ' days. When none of the month's first seven days has scheduled minutes, the divisor
            ' is 8*60 = 480.
            Me.GGFerieFatteNellAnno = Arrotonda(Conv(TotFerie, VariantType.Single) / OreMaxLav, 0.01)
        Else
            Me.GGFerieFatteNellAnno = 0
        End If


    End Sub

    ''' <summary>
    ''' Prints one month on a page: a header, one line per day with up to three time pairs, and with
    ''' bStampaTotali a summary built from the stored counters. With bCartLavorazioni it prints
    ''' TempiLav rows instead of cartellino rows. It returns a message only when the month is
    ''' outside the working period; otherwise it returns an empty string, even after print errors,
    ''' which are reported through Errore.
    ''' </summary>
    Public Function StampaCartellino(Optional ByVal bStampaTotali As Boolean = False, Optional ByVal bCartLavorazioni As Boolean = False, Optional ByVal PDF As Boolean = False, Optional ByVal bRicalcoloAutomatico As Boolean = False) As String
        'CONTATORE TOTALI PER FARE I DELTA (differenze) TRA REALE E TEORICO

        If Not InServizio Then
            Return Traduci("Il collaboratore non risulta assunto nel periodo", CType(98, GlobalLanguage))
        End If


        'SE NON HO UNA Printer Office effettuo la scelta della stampante
        'altrimenti stampo su quella giù selezionata alla prima lettura.
        Dim NomeStampa As String = Traduci("Stampa Cartellino Presenze", CType(98, GlobalLanguage))
        ' bCartLavorazioni takes precedence over bStampaTotali when choosing the title.
        If bCartLavorazioni Then NomeStampa = Traduci("Stampa Cartellino Lavorazioni", CType(98, GlobalLanguage)) Else If bStampaTotali Then NomeStampa = Traduci("Stampa Prospetto Individuale", CType(98, GlobalLanguage))

        ' The recalculation refreshes the counters, stores them and recomputes
        ' GGFerieFatteNellAnno before anything is printed. It also leaves the per-day objects in
        ' SalvaPresenzeGiornata for the day loop below to reuse.
        If bRicalcoloAutomatico Then
            CalcolaCartellino()
            Salva()
            LoadGGFerie()
        End If

        Dim Stampante As Object = Nothing
        Try
            ' With PrinterOffice_StampaMultipla the shared PrinterOffice is reused, and the page
            ' is only closed at the end instead of printed. Otherwise a printer is requested with
            ' 'ASK', and a Nothing result ends the method with an empty string.
            If Me.PrinterOffice_StampaMultipla Then
                Stampante = PrinterOffice
            Else
                Stampante = Stampa_DbClassSetPrinter(ClsB_Base.Printer.TypePrint.Graphic, PDF, , , "ASK")

                If Stampante Is Nothing Then Return ""
            End If
            'Inserisco il titolo di Stampa
            Stampante.PDoc.DocumentName = NomeStampa
        Catch ex As Exception
            Dim Errore As New Errore
            Errore.ManagedInternalError("", Me.GetType.ToString, 99, "Stampa Cartellino Non inizializzata")
        End Try

        Dim Riga As String = ""

        Dim TotMinLav As Integer = 0 'TOT MINUTI DA LAVORO SENZA LE ASSENZE/COMPENS
        Dim TotMinLavAss As Integer = 0 'TOT MINUTI DELLE ASSENZE/COMPENS

        Try
            'INSERISCO LA RIGA DEL TITOLO
            With Stampante
                .AddText(NomeStampa, 1, 1)
            End With

            Stampante.AddText(Traduci(GetDescrizioneMese(Mese), CType(98, GlobalLanguage)) & " " & Conv(Me.Anno), 1, 1.5, , , "Arial", 12)

            Stampante.AddText(Me.CognomeDipe & " (" & _Codice & ")", 4.5, 1.5, , , "Arial", 12, True)

            ' The header repeats the slot labels three times, matching the three time pairs each
            ' day line can show.
            Riga = ConvSSFixedLength(Traduci("GG", CType(98, GlobalLanguage)), 5) & " - "

            'CICLO SULLE RIGHE DA INSERIRE
            For i As Integer = 1 To 3
                If Not bCartLavorazioni Then
                    Riga += ConvSSFixedLength(Traduci("Entr.", CType(98, GlobalLanguage)), 6)
                    Riga += ConvSSFixedLength(Traduci("Usc.", CType(98, GlobalLanguage)), 6)
                    Riga += ConvSSFixedLength(Traduci("(Ore L)", CType(98, GlobalLanguage)), 8)
                Else
                    Riga += ConvSSFixedLength(Traduci("Iniz.", CType(98, GlobalLanguage)), 6)
                    Riga += ConvSSFixedLength(Traduci("Fine", CType(98, GlobalLanguage)), 6)
                    Riga += ConvSSFixedLength(Traduci("Descr.Att.", CType(98, GlobalLanguage)), 12)
                End If

            Next
            Riga += "Tot.Lav- "
            If Not bCartLavorazioni Then
                Riga += ConvSSFixedLength(Traduci("Assenza o Compensazione", CType(98, GlobalLanguage)), 25)
                Riga += ConvSSFixedLength(Traduci("Tot.As.", CType(98, GlobalLanguage)), 7)
            End If

            Stampante.AddText(Riga, 1, 2.5, , , , 8)
            Stampante.AddLine(1, 3, 20, 3)

            ' YY is the vertical position and grows by 0.5 before each day, starting from 3. Day 1
            ' prints at 3.5 and day 31 at 18.5, just above the totals line drawn at 19.
            Dim YY As Single = 3

            For kk As Integer = 1 To Day(UltimoDelMese(Me.Mese, Me.Anno))
                Riga = ""
                YY += 0.5
                Riga = CStr(kk).PadLeft(2, "0"c)

                Dim MinLav As Integer = 0 'MINUTI DA LAVORI 
                Dim MinAss As Integer = 0 'MINUTI DELL'ASSENZA--- COMPENS
                Dim DataIn As New Date(Me.Anno, Me.Mese, kk)

                Riga += " " & Mid(GetDescrizioneGiorno(DataIn.DayOfWeek), 1, 2) & " - "

                Dim IndexRiga As Integer = 0

                Dim PresenzeGiorno As PresenzeGiornata
                ' After a recalculation the cached day object is reused. A slot that was never
                ' filled, such as a day before hiring, is Nothing and is replaced by a fresh load
                ' from the database.
                If bRicalcoloAutomatico Then
                    PresenzeGiorno = SalvaPresenzeGiornata(kk)
                    If PresenzeGiorno Is Nothing Then PresenzeGiorno = New PresenzeGiornata(_Codice, DataIn)
                Else
                    PresenzeGiorno = New PresenzeGiornata(_Codice, DataIn)
                End If

                ' Cartellino rows come first, then Reper rows, and both share the same three print
                ' slots because IndexRiga counts them together. Rows beyond the third are not
                ' printed, but their MinCalc still adds to the day's MinLav.
                If Not bCartLavorazioni Then

                    'SCORRO LE RIGHE cartellino
                    For Each DCart As PresenzeGiornata_Cartellino In PresenzeGiorno.Cartellino_Righe

                        IndexRiga += 1

                        If IndexRiga <= 3 Then Riga += ConvOS(DCart.Ent) & " " & ConvOS(DCart.Usc)

                        If IndexRiga <= 3 Then
                            If bStampaTotali Then
                                Riga += " (" & ConvOS(ConvMinutiO(DCart.MinCalc)) & ") "
                            Else
                                ' Without totals the minutes part is replaced by 9 spaces, so the
                                ' next pair starts in the same column as when totals are shown.
                                Riga += "".PadRight(9)
                            End If
                        End If

                        MinLav += DCart.MinCalc
                    Next
                    For Each DCart As PresenzeGiornata_Reper In PresenzeGiorno.Reper_Righe

                        IndexRiga += 1

                        If IndexRiga <= 3 Then Riga += ConvOS(DCart.Ent) & " " & ConvOS(DCart.Usc)

                        If IndexRiga <= 3 Then
                            If bStampaTotali Then
                                Riga += " (" & ConvOS(ConvMinutiO(DCart.MinCalc)) & ") "
                            Else
                                Riga += "".PadRight(9)
                            End If
                        End If

                        MinLav += DCart.MinCalc
                    Next

                    ' Pads every unused slot with 20 spaces so the total column stays aligned. For
                    ' example, a day with one printed pair gets two blank slots, and a day with
                    ' three or more gets none.
                    Do
                        IndexRiga += 1
                        If IndexRiga > 3 Then Exit Do
                        Riga += "".PadRight(20)
                    Loop

                    '(TOTALE LAVORO nel caso di stampa di Totali)
                    If bStampaTotali And MinLav > 0 Then
                        Riga += ConvOS(ConvMinutiO(MinLav))
                    Else
                        Riga += "".PadRight(5)
                    End If
                    Riga += "    "


                    'INSERISCO LE ASSENZE PRESENTI PER LA DATA CONSIDERATA

                    Dim StringAss As String = ""

                    ' Each absence code is described through LormeTo.Gea.GetAssenze. Compensation
                    ' rows show their Note, or the fixed 'Compensazione ' text when the Note is
                    ' empty. Both kinds add their minutes to MinAss.
                    For Each DAss As PresenzeGiornata_Assenze In PresenzeGiorno.Assenze_Righe
                        Dim ClsAss As LormeTo.Assenze = LormeTo.Gea.GetAssenze(DAss.Assenza)
                        Dim Assdescri As String = ClsAss.Descri
                        StringAss += Conv(DAss.Assenza) & " (" & Conv(Assdescri) & ") "
                        MinAss += DAss.Minuti
                    Next

                    For Each DAss As PresenzeGiornata_Compens In PresenzeGiorno.Compens_Righe
                        If Conv(DAss.Note) <> "" Then
                            StringAss += Conv(DAss.Note)
                        Else
                            StringAss += "Compensazione "
                        End If
                        MinAss += DAss.Minuti
                    Next

                    ' The absence text is cut or padded to exactly 24 characters so the Tot.As.
                    ' column that follows stays aligned.
                    Riga += Mid(StringAss, 1, 24).PadRight(24) & " "

                    If bStampaTotali And MinAss > 0 Then
                        Riga += ConvOS(ConvMinutiO(MinAss))
                    Else
                        Riga += "".PadRight(5)
                    End If
                Else 'STAMPO IL cartellino delle Lavorazioni
                    ' In lavorazioni mode each TempiLav row shows its times and an 11-character
                    ' DescrAtt, and blank slots take 24 spaces. The day total is printed whenever
                    ' it is positive, whether or not bStampaTotali is set.
                    For Each DLav As PresenzeGiornata_TempiLav In PresenzeGiorno.TempiLav_Righe
                        IndexRiga += 1
                        If IndexRiga <= 3 Then
                            Riga += ConvOS(DLav.Ent) & " " & ConvOS(DLav.Usc)
                            Riga += " " & ConvSSFixedLength(Conv(DLav.DescrAtt), 11) & " "
                        End If
                        MinLav += DLav.MinCalc
                    Next
                    Do
                        IndexRiga += 1
                        If IndexRiga > 3 Then Exit Do
                        Riga += "".PadRight(24)
                    Loop

                    If MinLav > 0 Then
                        Riga += ConvOS(ConvMinutiO(MinLav))
                    Else
                        Riga += "".PadRight(5)
                    End If
                    Riga += "    "
                End If


                Stampante.AddText(Riga, 1, YY, , , , 8)

                ' Month totals collect the worked and absence minutes as computed for the printed
                ' lines, including rows that did not fit in the three slots.
                TotMinLav += MinLav
                TotMinLavAss += MinAss
            Next

        Catch ex As Exception
            Dim Errore As New Errore
            Errore.ManagedInternalError("", Me.GetType.ToString, 99, "Stampa Cartellino Incompleta (" & _Codice & " " & Me.Mese & "/" & Me.Anno & ")")
        End Try

        Try
            'VISUALIZZO TOTALI MESE
            Stampante.AddLine(1, 19, 20, 19)


            ' Without bStampaTotali, only lavorazioni mode prints its worked total on the line at
            ' 19. With bStampaTotali, both the worked total and the absence total are printed
            ' there.
            If Not bStampaTotali Then
                If bCartLavorazioni Then
                    Riga = Space(78)
                    Riga += ConvMinutiS(TotMinLav)
                    Stampante.AddText(Riga, 1, 19, , , , 8)

                End If

            Else
                Riga = Space(66)
                Riga += ConvMinutiS(TotMinLav)
                Riga += Space(27)
                Riga += ConvMinutiS(TotMinLavAss)
                Stampante.AddText(Riga, 1, 19, , , , 8)


                ' Until RoutCC_Stor has run through the month's last day the stored counters are
                ' partial, so a notice is printed in place of the summary.
                If Me.UltimoGiornoCalcolato < Day(UltimoDelMese(Me.Mese, Me.Anno)) Then
                    Riga = Traduci("IL MESE NON E' ANCORA STATO CALCOLATO DEFINITIVAMENTE", CType(98, GlobalLanguage))
                    Stampante.AddText(Riga, 1, 20)
                Else


                    'VISUALIZZO I RISULTATI FINALI basandomi sui rimasti
                    Dim Rimasti(9) As Single

                    Rimasti(1) += MIN_Res_AP
                    Rimasti(2) += MIN_Saldo_MP
                    Rimasti(3) += MIN_DaFare
                    Rimasti(4) += MIN_Fatti
                    Rimasti(5) += MIN_Compens
                    Rimasti(6) += MIN_Reper
                    Rimasti(7) += MIN_Straor_pag
                    Rimasti(8) += MIN_Reper_pag
                    Rimasti(9) += MIN_Saldo_Tot


                    Riga = "Residuo Anni Prec. : " & ConvMinutiS(CInt(Rimasti(1)))
                    Stampante.AddText(Riga, 1, 20, , , , 8)

                    Riga = "Saldo Mese Prec. . : " & ConvMinutiS(CInt(Rimasti(2)))
                    Stampante.AddText(Riga, 1, 20.5, , , , 8)

                    Riga = "Ore Da Fare ...... : " & ConvMinutiS(CInt(Rimasti(3)))
                    Stampante.AddText(Riga, 1, 21, , , , 8)

                    Riga = "Ore Fatte ........ : " & ConvMinutiS(CInt(Rimasti(4)))
                    Stampante.AddText(Riga, 1, 21.5, , , , 8)

                    Riga = "- da Lavoro ...... : " & ConvMinutiS(TotMinLav)
                    ' When any indennità minutes exist, the label changes and the three values are
                    ' appended as N/F/NF, with spaces removed from the formatted text.
                    If IndNot > 0 Or IndFes > 0 Or IndNotFes > 0 Then
                        Riga = "- da Lav. (N/F/NF) : " & ConvMinutiS(TotMinLav)

                        Dim StrInd As String = ConvMinutiS(IndNot) & "/" & ConvMinutiS(IndFes) & "/" & ConvMinutiS(IndNotFes)
                        StrInd = StrInd.Replace(" ", "")

                        Riga += " (" & StrInd & ")"
                    End If

                    Stampante.AddText(Riga, 1, 22, , , , 8)

                    ' Absence and recovery minutes exclude compensation. For example, 960 minutes
                    ' of absences plus compensations with MIN_Compens at 120 prints 840.
                    Riga = "- da Assenze/Recup.: " & ConvMinutiS(CInt(TotMinLavAss - Rimasti(5)))
                    Stampante.AddText(Riga, 1, 22.5, , , , 8)

                    Riga = "Compensazioni .... : " & ConvMinutiS(CInt(Rimasti(5)))
                    Stampante.AddText(Riga, 1, 23, , , , 8)

                    Riga = "Reperibilità ..... : " & ConvMinutiS(CInt(Rimasti(6)))
                    Stampante.AddText(Riga, 1, 23.5, , , , 8)

                    Riga = "Straordinario Pag. : " & ConvMinutiS(CInt(Rimasti(7)))
                    Stampante.AddText(Riga, 1, 24, , , , 8)

                    Riga = "Reperibilità Pag. .: " & ConvMinutiS(CInt(Rimasti(8)))
                    Stampante.AddText(Riga, 1, 24.5, , , , 8)

                    Riga = "Saldo Fine Mese .. : " & ConvMinutiS(CInt(Rimasti(9)))
                    Stampante.AddText(Riga, 1, 25, , , , 8)

                    'RIGA DELLE FERIE
                    '---------------------------------------------------------------------------
                    Riga = "GG Ferie Da Fare nell'anno : " & Conv(Ferie_AA + Ferie_AP)
                    ' The ferie line splits the total into year plus previous year only when
                    ' Ferie_AP is non-zero.
                    If Ferie_AP <> 0 Then
                        Riga = "GG Ferie Da Fare (Anno+AP) : " & Conv(Ferie_AA + Ferie_AP)
                        Riga += " (" & Conv(Ferie_AA) & "+" & Conv(Ferie_AP) & ")"
                    End If
                    Stampante.AddText(Riga, 11, 20, , , , 8)
                    '---------------------------------------------------------------------------

                    Riga = "GG Ferie Fatte nell'anno.. : " & Conv(Me.GGFerieFatteNellAnno)
                    Stampante.AddText(Riga, 11, 20.5, , , , 8)

                    ' Remaining ferie days are Ferie_AA + Ferie_AP minus GGFerieFatteNellAnno, so
                    ' 26 + 3 - 5 gives 24.
                    Riga = "GG Ferie Rimanenti ....... : " & Conv(Ferie_AA + Ferie_AP - Me.GGFerieFatteNellAnno)
                    Stampante.AddText(Riga, 11, 21, , , , 8)

                    'GG Lavorati Festivi / Turni Reper / Indennità Notturne
                    Riga = "GG Lavorati .............. : " & Conv(Lavorati)
                    ' The breakdown of festive, reperibilità and night days is appended only when
                    ' at least one of the three is non-zero.
                    If Me.GG_Fest_NG <> 0 Or Me.GG_Turni_Rep <> 0 Or Me.GG_IndNot <> 0 Then
                        Riga = "GG Lavor.(Fest./Rep./Not.) : " & Conv(Lavorati)
                        Riga += " (" & Conv(GG_Fest_NG) & "/" & Conv(GG_Turni_Rep) & "/" & Conv(GG_IndNot) & ")"
                    End If
                    Stampante.AddText(Riga, 11, 22, , , , 8)

                    ' Rebuilds the same 'code;minutes;' memo format used by ALTRE_ASSENZE for the
                    ' nine fixed codes, then appends ALTRE_ASSENZE. A single parsing loop can then
                    ' print both kinds.
                    Dim AssMemo As String = ""
                    AssMemo += ConvSSFixedLength(Gea.GBL_ASS_FERIE, 4) & ";" & Conv(ASS_FERIE) & ";" & vbCrLf
                    AssMemo += ConvSSFixedLength(Gea.GBL_ASS_PERMESSI, 4) & ";" & Conv(ASS_PERMESSI) & ";" & vbCrLf
                    AssMemo += ConvSSFixedLength(Gea.GBL_ASS_SCIOPERI, 4) & ";" & Conv(ASS_SCIOPERI) & ";" & vbCrLf
                    AssMemo += ConvSSFixedLength(Gea.GBL_ASS_MALATTIA, 4) & ";" & Conv(ASS_MALATTIA) & ";" & vbCrLf
                    AssMemo += ConvSSFixedLength(Gea.GBL_ASS_MALATTIAPROF, 4) & ";" & Conv(ASS_MALATTIAPROF) & ";" & vbCrLf
                    AssMemo += ConvSSFixedLength(Gea.GBL_ASS_INFORTUNIO, 4) & ";" & Conv(ASS_INFORTUNIO) & ";" & vbCrLf
                    AssMemo += ConvSSFixedLength(Gea.GBL_ASS_ASPETTATIVA100, 4) & ";" & Conv(ASS_ASPETTATIVA100) & ";" & vbCrLf
                    AssMemo += ConvSSFixedLength(Gea.GBL_ASS_ASPETTATIVA30, 4) & ";" & Conv(ASS_ASPETTATIVA30) & ";" & vbCrLf
                    AssMemo += ConvSSFixedLength(Gea.GBL_ASS_RECUPFERIE_AP, 4) & ";" & Conv(ASS_RECUPFERIE_AP) & ";" & vbCrLf

                    AssMemo += Conv(ALTRE_ASSENZE)

                    Dim Yas As Single = 0

                    ' Entries start in the right-hand column at 22.5 and move down 0.5 per printed
                    ' entry. The heading is printed once, before the first entry with positive
                    ' minutes, and entries with zero minutes are skipped.
                    Yas = 22.5
                    Dim bIntestazioneAss As Boolean = False
                    Dim NR As Integer = NRigheCampoMemo(AssMemo)
                    For KkAss As Integer = 1 To NR

                        Dim Assenza As String = Conv(CampoMemoRigaColonna(AssMemo, KkAss, 1, ";"))
                        Dim AssMin As Integer = Conv(CampoMemoRigaColonna(AssMemo, KkAss, 2, ";"), VariantType.Integer)

                        If AssMin > 0 Then
                            Dim ClsAss As LormeTo.Assenze = LormeTo.Gea.GetAssenze(Assenza)
                            Dim Assdescri As String = ClsAss.Descri

                            If Not bIntestazioneAss Then
                                Riga = "Ore assenze nel mese"
                                Stampante.AddText(Riga, 11, Yas, , , , 8)
                                bIntestazioneAss = True
                            End If
                            Yas += 0.5
                            Riga = ConvSSFixedLength(Assenza & " " & Assdescri, 23) & " : " & ConvMinutiS(AssMin)
                            Stampante.AddText(Riga, 11.5, Yas, , , , 8)
                        End If
                    Next

                End If
            End If

        Catch ex As Exception
            Dim Xxx As String = ""
        End Try

        'TENTATIVO DI STAMPA AUTOMATICA
        Try
            ' In multiple printing only AddAfterPage closes the page. Otherwise the document is
            ' printed immediately. An info log entry is written in both cases.
            If Me.PrinterOffice_StampaMultipla Then
                Stampante.AddAfterPage()
            Else
                Me.Stampa_DbClassEseguiStampa(Stampante)
            End If

            Dim LogX As New Log(".. Stampa Eseguita. Oggetto " & Me.GetType.ToString, Log.LogType.Info)

        Catch ex As Exception
            Dim EE As New Errore
            EE.ManagedInternalError("", Me.GetType.ToString, 99, "Stampa Cartellino Non terminata")
        End Try

        Return ""

    End Function

    ''' <summary>
    ''' Saves through the base Salva_Start and Salva_Stop pair and returns Salva_Stop's result. A
    ''' non-empty CodInput first replaces _Codice, which changes the key the row is written under.
    ''' </summary>
    Public Overloads Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "", Optional ByVal SaveDetails As Boolean = False) As Integer

        If CodInput <> "" Then _Codice = CodInput

        Salva_Start(NoVerify, DBM, LabelValidate)
        Return Salva_Stop(DBCLASS_ULTERR)

    End Function

    ''' <summary>
    ''' Maps the three key fields to their ST_GIORNATE columns. The lengths passed are 7 for the
    ''' code, 4 for the year and 2 for the month.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As DBClass.TipoTrattaCampi)
        With Me
            TrattaCampi(TIPO, .ListPrimaryKeys, "GI_CODDIP", ._Codice, "", 7, "Codice")
            TrattaCampi(TIPO, .ListPrimaryKeys, "GI_ANNO", .Anno, "", 4, "Anno")
            TrattaCampi(TIPO, .ListPrimaryKeys, "GI_MESE", .Mese, "", 2, "Mese")
        End With
    End Sub

    ''' <summary>
    ''' Lists every persisted field with its column and label. The TIPO value passed through decides
    ''' the direction of the transfer, as the CopyToDB check below shows. Fields absent here, such
    ''' as GGFerieFatteNellAnno or CognomeDipe, are recomputed on each load instead of being stored.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As DBClass.TipoTrattaCampi)
        With Me
            TrattaCampi(TIPO, .ListFields, "GI_GIORNO", .UltimoGiornoCalcolato, 0, , "Ultimo Giorno Calcolato")

            TrattaCampi(TIPO, .ListFields, "GI_LAVORATI", .Lavorati, 0, , "GG Lavorati")
            TrattaCampi(TIPO, .ListFields, "GI_INDNOT", .IndNot, 0, , "Indennità Notturne")
            TrattaCampi(TIPO, .ListFields, "GI_INDFES", .IndFes, 0, , "Indennità Festive")
            ' IndNotFes is stored in the GI_PLUSOR column.
            TrattaCampi(TIPO, .ListFields, "GI_PLUSOR", .IndNotFes, 0, , "Indennità Not+Fest")

            TrattaCampi(TIPO, .ListFields, "GI_FEST_NG", .GG_Fest_NG, 0, , "Festività non godute")
            TrattaCampi(TIPO, .ListFields, "GI_GG_INDNOT", .GG_IndNot, 0, , "Indennità Notturne")
            TrattaCampi(TIPO, .ListFields, "GI_GG_INDFES", .GG_IndFes, 0, , "Indennità Festive")
            TrattaCampi(TIPO, .ListFields, "GI_TURNI_REP", .GG_Turni_Rep, 0, , "Turni Reperibilità")
            TrattaCampi(TIPO, .ListFields, "GI_RISCHIO", .GG_Rischio, 0, , "GG Rischio")

            TrattaCampi(TIPO, .ListFields, "GI_FERIE_AP", .Ferie_AP, 0, , "Ferie Anno Prec.")
            TrattaCampi(TIPO, .ListFields, "GI_FERIE_AA", .Ferie_AA, 0, , "Ferie Anno In Corso")

            TrattaCampi(TIPO, .ListFields, "GI_MIN_RES_AP", .MIN_Res_AP, 0, , "Residuo Anni Precedenti")
            TrattaCampi(TIPO, .ListFields, "GI_MIN_SALDO_MP", .MIN_Saldo_MP, 0, , "Saldo Mese Precedente")
            TrattaCampi(TIPO, .ListFields, "GI_MIN_DAFARE", .MIN_DaFare, 0, , "Minuti Da Fare")
            TrattaCampi(TIPO, .ListFields, "GI_MIN_FATTI", .MIN_Fatti, 0, , "Minuti Fatti")
            TrattaCampi(TIPO, .ListFields, "GI_MIN_COMPENS", .MIN_Compens, 0, , "Compensazione")
            TrattaCampi(TIPO, .ListFields, "GI_MIN_REPER", .MIN_Reper, 0, , "Reperibilità")
            TrattaCampi(TIPO, .ListFields, "GI_MIN_STRAOR_PAG", .MIN_Straor_pag, 0, , "Straordinari Pagati")
            TrattaCampi(TIPO, .ListFields, "GI_MIN_REPER_PAG", .MIN_Reper_pag, 0, , "Reperibilità Pagata")
            TrattaCampi(TIPO, .ListFields, "GI_MIN_SALDO_TOT", .MIN_Saldo_Tot, 0, , "Saldo Finale")

            Dim DescriAss As String = "Minuti di Assenza fatti nel mese"
            TrattaCampi(TIPO, .ListFields, "GI_ASS_FERIE", .ASS_FERIE, 0, , "Ferie" & vbCrLf & DescriAss)
            TrattaCampi(TIPO, .ListFields, "GI_ASS_PERMESSI", .ASS_PERMESSI, 0, , "Permesso" & vbCrLf & DescriAss)
            TrattaCampi(TIPO, .ListFields, "GI_ASS_SCIOPERI", .ASS_SCIOPERI, 0, , "Sciopero" & vbCrLf & DescriAss)
            TrattaCampi(TIPO, .ListFields, "GI_ASS_MALATTIA", .ASS_MALATTIA, 0, , "Malattia Professionale" & vbCrLf & DescriAss)
            TrattaCampi(TIPO, .ListFields, "GI_ASS_MALATTIAPROF", .ASS_MALATTIAPROF, 0, , "Malattia" & vbCrLf & DescriAss)
            TrattaCampi(TIPO, .ListFields, "GI_ASS_INFORTUNIO", .ASS_INFORTUNIO, 0, , "Infortunio" & vbCrLf & DescriAss)
            TrattaCampi(TIPO, .ListFields, "GI_ASS_ASPETTATIVA100", .ASS_ASPETTATIVA100, 0, , "Aspettativa" & vbCrLf & DescriAss)
            TrattaCampi(TIPO, .ListFields, "GI_ASS_ASPETTATIVA30", .ASS_ASPETTATIVA30, 0, , "Aspettativa 30%" & vbCrLf & DescriAss)
            TrattaCampi(TIPO, .ListFields, "GI_ASS_RECUPFERIE_AP", .ASS_RECUPFERIE_AP, 0, , "Recupero ferie Anno Precedente" & vbCrLf & DescriAss)


            ' ALTRE_ASSENZE is passed with 32000 as its size, and its label describes the
            ' code;minutes; line format.
            TrattaCampi(TIPO, .ListFields, "GI_ALTRE_ASSENZE", .ALTRE_ASSENZE, "", 32000, "Altre Assenze nel mese" & vbCrLf & "Per ogni riga indicare [COD.ASSENZA];[MINUTI_NEL_MESE];")

            ' Whenever TIPO is CopyToDB, Blob is emptied first, so GI_BLOB receives an empty
            ' string on every copy to the database.
            If TIPO = TipoTrattaCampi.CopyToDB Then .Blob = ""
            TrattaCampi(TIPO, .ListFields, "GI_BLOB", .Blob, "", 32000)

        End With
    End Sub

    ''' <summary>
    ''' Clears the validation flag and message, then returns 0, so the record is accepted.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer

        ValidateOnError = False

        ValidateError = ""

        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Refuses the save with ErrInt.DbCommandFailed when the code is empty, because _Codice is part
    ''' of the key.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        If _Codice = "" Then
            Return ErrInt.DbCommandFailed
        End If
        Return 0

    End Function

    ''' <summary>
    ''' Recomputes the month up to ADATA in two passes. An ADATA outside this object's month,
    ''' including the default, becomes the last day of the month. RoutCC_CartRepeTL must run first,
    ''' because RoutCC_Stor reads the day objects it caches. The method returns False when out of
    ''' service, when an incompatibility record was written, or when an exception is logged.
    ''' </summary>
    Public Function CalcolaCartellino(Optional ByVal ADATA As Date = #1/1/2000#, Optional ByVal MaxOreLav As Boolean = False) As Boolean

        Try

            ' For example, with the default ADATA and a month of 30 days, both passes run from the
            ' first day through day 30.
            If DateAndTime.Month(ADATA) <> Me.Mese Or DateAndTime.Year(ADATA) <> Me.Anno Then ADATA = UltimoDelMese(Me.Mese, Me.Anno)

            If Not InServizio Then Return False

            Dim DICHIARA As Boolean = True

            'Routine Cartellino di presenza e reperibilità

            'Travasato da FrmPresRoutine
            DICHIARA = RoutCC_CartRepeTL(ADATA, CInt(MaxOreLav))
            ' Totals are rebuilt and saved even when the first pass reported incompatibilities;
            ' only the return value carries that outcome.
            RoutCC_Stor(ADATA)

            Return DICHIARA

        Catch ex As Exception
            Dim Errore As New Errore
            Errore.ManagedInternalError("", Me.GetType.ToString, 99, "Calcolo Cartellino Fallito (" & _Codice & " " & Me.Mese & "/" & Me.Anno & ")")
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Works day by day from the hiring day (when hiring falls in this month) or day 1, up to
    ''' ADATA, and stops after DataDim. For each day it recomputes every cartellino row (turn, cuts,
    ''' rounding, MinCalc), recomputes TempiLav minutes, saves both, checks absences against stamped
    ''' days, and caches the day. It returns False once any incompatibility record has been written.
    ''' </summary>
    Private Function RoutCC_CartRepeTL(ByVal ADATA As Date, ByVal bMaxOreLav As Integer) As Boolean

        Dim DICHIARA As Boolean = True
        Dim strSQL As String
        Dim bStatoDefinitivo As Boolean

        Try
            'Nell'esempio lavorerò su tutto il mese compreso il giorno scelto detto ADATA
            '------------------------------------------------------------------- GESTIONE RISULTATI ERRORE
            'Svuota gli errori non inseriti definitivamente. Li eliminio e poi li recupero dagli errori utente mnaualmente inseriti.
            strSQL = "DELETE FROM CA_ERRORI WHERE ER_CODDIP = " & CSQL(_Codice, ConvSQL.SQLText)

            ' Error records from the 1st of ADATA's month up to ADATA are deleted, so the checks
            ' below can recreate them.
            strSQL = strSQL & " And ER_DATA BETWEEN " & CSQL(New Date(Year(ADATA), Month(ADATA), 1), ConvSQL.Data)
            strSQL = strSQL & " And " & CSQL(ADATA, ConvSQL.Data)

            ' The delete runs before the loop, so error records for days the loop never reaches,
            ' such as those after DataDim, are removed and not recreated.
            ExecuteSQL(strSQL, Nothing, "", DBC_CN, False, False, 0, -1, False, Nothing, "", True, False)
            '-------------------------------------------------------------------

            Dim GG As Integer = 0

            ' Days before hiring are skipped only when hiring is in this same month and year. A
            ' DataAss on day 12 of this month starts the loop at 12, while an earlier hiring
            ' starts it at 1.
            Dim IDA As Integer = 1
            If DateAndTime.Month(CDate(Me.DataAss)) = Me.Mese And DateAndTime.Year(CDate(Me.DataAss)) = Me.Anno Then
                IDA = DateAndTime.Day(CDate(Me.DataAss))
            End If


            Dim A As Integer
            Dim b As Integer

            A = IDA
            b = DateAndTime.Day(ADATA)

            'Nel caso in cui la data di dimissioni è minore della data passata non processo nulla..

            For GG = A To b


                ' The day's date is built as day/month/year text from ADATA and converted by Conv.
                Dim DIN As Date = Conv(GG & "/" & DateAndTime.Month(ADATA) & "/" & DateAndTime.Year(ADATA), VariantType.Date)

                bStatoDefinitivo = False

                Try
                    ' A day after DataDim ends the loop, so neither that day nor any later one is
                    ' recomputed or cached.
                    If Conv(Me.DataDim, VariantType.Date) < DIN Then Exit For


                    Dim PresenzeGiorno As New PresenzeGiornata(_Codice, DIN)

                    Dim rec_cartellino As PresenzeGiornata_Cartellino
                    Dim rec_TempiLav As PresenzeGiornata_TempiLav

                    ' Recomputed rows are gathered in a new collection that replaces
                    ' Cartellino_Righe before SaveCartellino, so exactly the rows read for the day
                    ' are written back.
                    Dim LCarta As New Microsoft.VisualBasic.Collection

                    'SCORRO LE RIGHE DEL CARTELLINO
                    For Each DCart As PresenzeGiornata_Cartellino In PresenzeGiorno.Cartellino_Righe

                        Dim Ent As Date
                        Dim Usc As Date

                        rec_cartellino = DCart

                        ' Marks that the day has at least one cartellino row. The absence check
                        ' further down runs only in that case.
                        bStatoDefinitivo = True

                        'Creo il record allarme per lo stato di Incompatibilità
                        If ConvOMinuti(rec_cartellino.Ent) > ConvOMinuti(rec_cartellino.Usc) Then

                            ' An Ent later than Usc writes an error record at the Usc time with
                            ' Senso 'U' and makes the pass return False. The row itself is still
                            ' processed and saved.
                            Dim R As PresenzeErrori = New PresenzeErrori(_Codice, DIN, rec_cartellino.Usc)

                            R.Senso = "U"
                            R.Orol = ""
                            R.Descri = "Timbrature Entrata/Uscita incompatibili"
                            R.Salva()
                            DICHIARA = False
                        End If
                        '-----------------------------------------

                        If Conv(rec_cartellino.TurnoForz) <> "" Then
                            ' A forced turn always wins over the turn search below.
                            rec_cartellino.Turno = rec_cartellino.TurnoForz
                        Else

                            Dim Turni() As String = Me.Turni

                            rec_cartellino.Turno = ""

                            ' For each turn, iCont counts how many of Ent and Usc fall inside that
                            ' turn's tolerance windows. A turn matching one of the two is taken
                            ' only if nothing was chosen yet, while a turn matching both replaces
                            ' any earlier choice. So with turn A matching only Ent and turn B
                            ' matching both, B wins; with no match at all, Turno stays empty.
                            For iTurni As Integer = 1 To UBound(Turni)
                                Dim iCont As Integer = 0
                                If Conv(Turni(iTurni)) <> "" Then

                                    Dim CTurnoCfr As LormeTo.Turni = LormeTo.Gea.GetTurno(Turni(iTurni))

                                    'ANALISI DI compatibilita sull'ENTRATA e sulla USCITA
                                    If CTurnoCfr.Ent_TollDa <= rec_cartellino.Ent And CTurnoCfr.Ent_TollA >= rec_cartellino.Ent Then
                                        iCont += 1
                                    End If
                                    If CTurnoCfr.Usc_TollDa <= rec_cartellino.Usc And CTurnoCfr.Usc_TollA >= rec_cartellino.Usc Then
                                        iCont += 1
                                    End If

                                    If iCont = 1 And rec_cartellino.Turno = "" Then
                                        rec_cartellino.Turno = Turni(iTurni)
                                    End If

                                    If iCont = 2 Then
                                        rec_cartellino.Turno = Turni(iTurni)
                                    End If

                                End If
                            Next
                        End If

                        Ent = rec_cartellino.Ent
                        Usc = rec_cartellino.Usc

                        Dim TurnoCompatibile As Boolean = False


                        Dim CTurno As LormeTo.Turni = LormeTo.Gea.GetTurno(rec_cartellino.Turno)

                        ' All turn-based cuts, rounding and caps below apply only when the chosen
                        ' turn reports Exist.
                        If CTurno.Exist Then
                            TurnoCompatibile = True
                        End If

                        ' A forced Ent cut, when set, only moves Ent later, and in that case the
                        ' turn's own cut and tolerance are not applied.
                        If ConvOMinuti(rec_cartellino.TaglioEnt_Forz) > 0 Then
                            If ConvOMinuti(rec_cartellino.TaglioEnt_Forz) > ConvOMinuti(Ent) Then
                                Ent = rec_cartellino.TaglioEnt_Forz
                            End If
                        Else
                            If TurnoCompatibile Then
                                If ConvOMinuti(CTurno.Ent_Taglio) > 0 Then
                                    If ConvOMinuti(CTurno.Ent_Taglio) > ConvOMinuti(Ent) Then Ent = CTurno.Ent_Taglio
                                End If

                                ' Tolerance moves a slightly late Ent back to the turn's start.
                                ' With a turn starting at 08:00 and GBL_MINTOLLENT 10, an Ent of
                                ' 08:07 becomes 08:00, while 08:11 is kept.
                                If Gea.GBL_MINTOLLENT > 0 Then
                                    If ConvOMinuti(Ent) > ConvOMinuti(CTurno.Ent) And ConvOMinuti(Ent) <= ConvOMinuti(CTurno.Ent) + Gea.GBL_MINTOLLENT Then
                                        Ent = CTurno.Ent
                                    End If
                                End If
                            End If
                        End If


                        ' The Usc cut mirrors the Ent cut: a forced cut or the turn's cut only
                        ' moves Usc earlier.
                        If ConvOMinuti(rec_cartellino.TaglioUsc_Forz) > 0 Then
                            If ConvOMinuti(rec_cartellino.TaglioUsc_Forz) < ConvOMinuti(Usc) Then
                                Usc = rec_cartellino.TaglioUsc_Forz
                            End If
                        Else
                            If TurnoCompatibile Then
                                If ConvOMinuti(CTurno.Usc_Taglio) > 0 Then
                                    If ConvOMinuti(CTurno.Usc_Taglio) < ConvOMinuti(Usc) Then Usc = CTurno.Usc_Taglio
                                End If
                            End If
                        End If

                        'ARROTONDAMENTO ENTRATA
                        If TurnoCompatibile Then
                            ' Ent is rounded up to the next multiple of ArrotInf minutes unless
                            ' the turn sets Compens_Ent_Usc. For example, 08:07 is 487 minutes;
                            ' with ArrotInf 15, Int(486/15)+1 = 33, giving 495, which is 08:15. An
                            ' Ent already at 495 stays 495.
                            If CTurno.ArrotInf > 0 And Not CTurno.Compens_Ent_Usc Then
                                Dim Mi As Integer = Int((ConvOMinuti(Ent) - 1) / CTurno.ArrotInf) + 1
                                Ent = ConvMinutiO(CTurno.ArrotInf * Mi)
                            End If
                        End If

                        'FISSO IMPORTO PAGATO PER LA GIORNATA
                        rec_cartellino.MinCalc = ConvOMinuti(Usc) - ConvOMinuti(Ent)

                        'MODIFICA DEL 26/04/2013
                        If TurnoCompatibile Then
                            ' MinCalc is the minutes between the adjusted Ent and Usc, capped at
                            ' TettoMax when the turn sets one.
                            If CTurno.TettoMax > 0 And rec_cartellino.MinCalc > CTurno.TettoMax Then rec_cartellino.MinCalc = CTurno.TettoMax
                        End If

                        'ARROTONDAMENTO USCITA
                        If TurnoCompatibile Then
                            ' The worked minutes are then rounded down to a multiple of ArrotInf,
                            ' so 487 with ArrotInf 15 becomes 480. This also happens when
                            ' Compens_Ent_Usc skipped the Ent rounding.
                            If CTurno.ArrotInf > 0 Then
                                Dim Mi As Integer = Int(rec_cartellino.MinCalc / CTurno.ArrotInf)
                                rec_cartellino.MinCalc = CTurno.ArrotInf * Mi
                            End If
                        End If


                        Dim MinLav As Integer = rec_cartellino.MinCalc

                        Dim bFestivo As Boolean = IsFestivo(DIN)


                        'FISSO IMPORTO PAGATO PER LA GIORNATA
                        rec_cartellino.MinCalc_P(1) = 0
                        ' MinCalc_P(1) receives only positive worked minutes. RoutCC_Stor sums
                        ' MinCalc_P(1) through MinCalc_P(4), and slots 2 to 4 are not assigned by
                        ' this pass.
                        If MinLav > 0 Then rec_cartellino.MinCalc_P(1) += MinLav

                        '----------------------------------------------------------------------
                        LCarta.Add(rec_cartellino)
                    Next

                    ' Writing the rebuilt collection back and calling SaveCartellino persists the
                    ' recalculated rows for this day.
                    PresenzeGiorno.Cartellino_Righe = LCarta
                    PresenzeGiorno.SaveCartellino()
                    '----------------------------------------------------------------------

                    Dim LTemp As Microsoft.VisualBasic.Collection = New Microsoft.VisualBasic.Collection

                    For Each DTemp As PresenzeGiornata_TempiLav In PresenzeGiorno.TempiLav_Righe
                        rec_TempiLav = DTemp
                        ' Each TempiLav row gets Usc minus Ent in minutes, floored at 0, with no
                        ' turn rules applied.
                        rec_TempiLav.MinCalc = ConvOMinuti(rec_TempiLav.Usc) - ConvOMinuti(rec_TempiLav.Ent)
                        If rec_TempiLav.MinCalc < 0 Then rec_TempiLav.MinCalc = 0
                        LTemp.Add(rec_TempiLav)
                    Next

                    '--------------------------------------------------------------------------------------------------------
                    PresenzeGiorno.TempiLav_Righe = LTemp
                    PresenzeGiorno.SaveTempiLav()

                    ' On days with stamps, any absence of at least GBL_ORELAV hours (compared as
                    ' GBL_ORELAV*60 minutes) writes an 'E' error at the last row's Usc and makes
                    ' the pass return False.
                    If bStatoDefinitivo = True Then

                        For Each DAssenze As PresenzeGiornata_Assenze In PresenzeGiorno.Assenze_Righe

                            'VERIFICO LA DIFFERENZA IN TERMINI DI MINUTI
                            If DAssenze.Minuti >= Gea.GBL_ORELAV * 60 Then

                                Dim R As PresenzeErrori = New PresenzeErrori(_Codice, DIN, rec_cartellino.Usc)

                                R.Senso = "E"
                                R.Orol = ""
                                R.Descri = "Incompatibilità Timbrature/Assenze"
                                R.Salva()
                                DICHIARA = False

                            End If
                        Next

                    End If
                    '------------------------------------------------------------------------------------------------
                    SalvaPresenzeGiornata(GG) = PresenzeGiorno
                    '------------------------------------------------------------------------------------------------


                Catch ex As Exception
                    ' A failure on one day is logged with that date and the loop moves on to the
                    ' next day. That day's cache slot is not updated in this case.
                    Dim Errore As New Errore
                    Errore.ManagedInternalError("", Me.GetType.ToString, 99, "Calcolo Cartellino Fallito (" & _Codice & " " & Conv(DIN) & ")")

                End Try
            Next

        Catch ex As Exception
            Dim Errore As New Errore
            Errore.ManagedInternalError("", Me.GetType.ToString, 99, "Controllo Cartellino Fallito (" & _Codice & " " & Me.Mese & "/" & Me.Anno & ")")

        End Try


        Return DICHIARA

    End Function


    ''' <summary>
    ''' Per-day cache indexed by day of month from 1 to 31, with slot 0 unused. RoutCC_CartRepeTL
    ''' fills it, and RoutCC_Stor reads it; after a recalculation StampaCartellino reads it too.
    ''' </summary>
    Private SalvaPresenzeGiornata(31) As PresenzeGiornata

    ''' <summary>
    ''' Rebuilds the monthly counters from the cached days up to ADATA. It then chains balances and
    ''' ferie from the previous month's stored row, computes paid overtime and paid reperibilità,
    ''' and saves. Counters are zeroed first, so values left by an earlier run never add up twice.
    ''' </summary>
    Private Sub RoutCC_Stor(ByVal ADATA As Date)

        Try

            Dim CodDipe As String = _Codice

            ' Finds the previous month by counting months. For March of year Y, MCorrente = 12*Y +
            ' 2, giving AnnoPrec Y and MesePrec 2. For January, MCorrente = 12*Y gives MesePrec 0,
            ' which is then corrected to month 12 of year Y-1.
            Dim MCorrente As Integer = (DateAndTime.Year(ADATA) * 12) + DateAndTime.Month(ADATA) - 1
            Dim AnnoPrec As Integer = Int(MCorrente / 12)
            Dim MesePrec As Integer = MCorrente - (AnnoPrec * 12)
            If MesePrec = 0 Then
                AnnoPrec -= 1
                MesePrec = 12
            End If

            'SALVO IL GIORNO DEL MESE CALCOLATO PER UTILIZZARLO NELLE ROUTINE CHE DEVONO ASPETTARE IL CALCOLO E SALTARE IN CASO
            'CONTRARIO PER VISUALIZZARE CHE IL DATO E' DEFINITIVO

            UltimoGiornoCalcolato = DateAndTime.Day(ADATA)


            Lavorati = 0
            IndNot = 0
            IndFes = 0
            IndNotFes = 0

            GG_Fest_NG = 0
            GG_IndNot = 0
            GG_IndFes = 0

            GG_Turni_Rep = 0

            GG_Rischio = 0

            Ferie_AP = 0
            Ferie_AA = 0

            ASS_FERIE = 0
            ASS_PERMESSI = 0
            ASS_SCIOPERI = 0
            ASS_MALATTIA = 0
            ASS_MALATTIAPROF = 0
            ASS_INFORTUNIO = 0
            ASS_ASPETTATIVA100 = 0
            ASS_ASPETTATIVA30 = 0
            ASS_RECUPFERIE_AP = 0
            ALTRE_ASSENZE = ""

            'ANCHE NEL CASO DI CARTELLINO CROCE UTILIZZARE LA COLLECTION PERCHE' SONO TUTTE CHIAVI CHE DEVONO ESSERE UNIVOCHE
            Dim CollAss As New Microsoft.VisualBasic.Collection
            ClearCollection(CollAss)


            Dim TmpSQL As String

            TmpSQL = "DELETE FROM ST_GIOASS WHERE GI_CODDIP = " & CSQL(CodDipe, ConvSQL.SQLText)
            TmpSQL = TmpSQL & " And GI_ANNO = " & CSQL(Anno, ConvSQL.Numero)
            TmpSQL = TmpSQL & " And GI_MESE = " & CSQL(Mese, ConvSQL.Numero)

            ' Removes every ST_GIOASS row for this code and month before the totals are rebuilt.
            ExecuteSQL(TmpSQL, Nothing, "", DBC_CN, False, False, 0, -1, False, Nothing, "", True, False)


            ' MIN_Res_AP, MIN_Saldo_MP and MIN_Saldo_Tot are not reset here, because they are
            ' reassigned from the previous month further down.
            MIN_DaFare = 0
            MIN_Fatti = 0
            MIN_Compens = 0
            MIN_Reper = 0
            MIN_Straor_pag = 0
            MIN_Reper_pag = 0


            'SE LA DATA DI ASSUNZIONE E' ANTERIORE AL PRIMO DEL MESE POSSO SOMMARE TUTTI I MINUTI DA FARE ANCHE 
            'DAI GIORNI PRECEDENTI FERMANDOMI AL GIORNO DEL MESE IN QUESTIONE
            Dim IDA As Integer = 1
            If DateAndTime.Month(CDate(Me.DataAss)) = Me.Mese And DateAndTime.Year(CDate(Me.DataAss)) = Me.Anno Then
                IDA = DateAndTime.Day(CDate(Me.DataAss))
            End If


            Dim A As Integer
            Dim b As Integer

            A = IDA
            b = DateAndTime.Day(ADATA)

            For GG As Integer = A To b

                Dim DIN As Date = Conv(GG & "/" & DateAndTime.Month(ADATA) & "/" & DateAndTime.Year(ADATA), VariantType.Date)

                'Nel caso in cui la data di dimissioni è minore della data passata non processo nulla..
                If Conv(Me.DataDim, VariantType.Date) < DIN Then Exit For

                ' Sums the scheduled minutes of each day from the hiring day (or day 1) to ADATA,
                ' stopping after DataDim. For example, 20 days of 450 minutes give 9000.
                MIN_DaFare += Me.ClsDipe.MinutiDaFare(DIN)
            Next

            '---------------------------------------------------------------------------------------

            If DateAndTime.Month(CDate(Me.DataAss)) = Me.Mese And DateAndTime.Year(CDate(Me.DataAss)) = Me.Anno Then
                IDA = DateAndTime.Day(CDate(Me.DataAss))
            End If

            A = IDA
            b = DateAndTime.Day(ADATA)

            For GG As Integer = A To b
                Dim DIN As Date = Conv(GG & "/" & DateAndTime.Month(ADATA) & "/" & DateAndTime.Year(ADATA), VariantType.Date)

                'ANALISI ASSENZE DEL MESE/GIORNO
                'Nel caso in cui la data di dimissioni è minore della data passata non processo nulla..
                If Conv(Me.DataDim, VariantType.Date) < DIN Then Exit For

                ' Here the flag means IsFestivo for the day, and it decides whether that day's
                ' worked minutes count as festive indennità.
                Dim bStatoDefinitivo As Boolean = IsFestivo(DIN)

                Dim rec_cartellino As PresenzeGiornata_Cartellino

                Dim TotMinuti As Integer = 0
                Dim MinNotturniGG As Integer = 0

                Dim CHK_PERIREP As Boolean = False
                Dim CHK_PERIFE As Boolean = False

                ' Reads the day object cached by RoutCC_CartRepeTL, which covers the same range of
                ' days this loop walks.
                Dim PresenzeGiorno As PresenzeGiornata = SalvaPresenzeGiornata(GG)


                'SCORRO LE RIGHE PER I CONTEGGI
                For Each DCart As PresenzeGiornata_Cartellino In PresenzeGiorno.Cartellino_Righe

                    rec_cartellino = DCart

                    ' All four MinCalc_P slots count as worked minutes. Rows flagged IsReper also
                    ' add to MIN_Reper and mark the day as a reperibilità day.
                    For FF As Integer = 1 To 4
                        MIN_Fatti += rec_cartellino.MinCalc_P(FF)

                        TotMinuti += rec_cartellino.MinCalc_P(FF)

                        'Accumulo se è reperibilità
                        If rec_cartellino.IsReper Then
                            MIN_Reper += rec_cartellino.MinCalc_P(FF)
                            CHK_PERIREP = True
                        End If


                    Next

                    ' Night minutes are those before 06:00 and after 22:00. A row from 04:30 to
                    ' 08:00 gives 360 - 270 = 90. A row from 21:00 to 23:30 gives 1410 - 1320 + 1
                    ' = 91, because the late part adds one extra minute.
                    If ClsDipe.TURNNOT Then

                        Dim MinNotturni As Integer
                        Dim TmpMin As Integer

                        MinNotturni = 6 * 60

                        If ConvOMinuti(rec_cartellino.Ent) < MinNotturni Then
                            If ConvOMinuti(rec_cartellino.Usc) < MinNotturni Then
                                MinNotturni = ConvOMinuti(rec_cartellino.Usc)
                            End If
                            TmpMin = MinNotturni - ConvOMinuti(rec_cartellino.Ent)
                            MinNotturniGG += TmpMin
                        End If

                        MinNotturni = 22 * 60

                        If ConvOMinuti(rec_cartellino.Usc) > MinNotturni Then
                            If ConvOMinuti(rec_cartellino.Ent) > MinNotturni Then
                                MinNotturni = ConvOMinuti(rec_cartellino.Ent)
                            End If
                            TmpMin = ConvOMinuti(rec_cartellino.Usc) - MinNotturni
                            TmpMin += 1
                            MinNotturniGG += TmpMin
                        End If

                        ' A row starting at minute 0 or 1 marks the day for GG_IndNot.
                        If ConvOMinuti(rec_cartellino.Ent) <= 1 Then
                            CHK_PERIFE = True
                        End If
                    End If

                Next

                ' Only days with worked minutes count; each such day adds one to Lavorati and,
                ' when flagged, to the reperibilità and night day counters.
                If TotMinuti > 0 Then
                    Lavorati += 1
                    If CHK_PERIREP = True Then GG_Turni_Rep += 1
                    If CHK_PERIFE = True Then GG_IndNot += 1

                    ' On a festivo, night minutes go to IndNotFes and the rest to IndFes, so 480
                    ' worked with 91 night minutes gives 91 and 389. On other days the night
                    ' minutes go to IndNot.
                    If bStatoDefinitivo Then

                        IndNotFes += MinNotturniGG

                        If TotMinuti > MinNotturniGG Then IndFes += TotMinuti - MinNotturniGG

                        ' Whether a festive day counts as half or whole depends on the last
                        ' cartellino row of the day. Starting after 12:00 or ending before 12:00
                        ' counts 0.5; otherwise it counts 1.
                        If rec_cartellino.Ent > ConvSO("12:00") Or rec_cartellino.Usc < ConvSO("12:00") Then
                            GG_IndFes = GG_IndFes + 0.5
                        Else
                            GG_IndFes += 1
                        End If

                        ' Every festivo with worked minutes also adds one day to GG_Fest_NG.
                        GG_Fest_NG += 1
                    Else
                        IndNot += MinNotturniGG
                    End If
                End If

                Try
                    For Each DAss As PresenzeGiornata_Assenze In PresenzeGiorno.Assenze_Righe
                        ' Every absence adds to MIN_Fatti as well as to its own counter, so
                        ' MIN_Fatti covers both stamped and absence minutes.
                        MIN_Fatti += DAss.Minuti

                        Dim AssCod As String = Conv(DAss.Assenza, VariantType.String)
                        Dim AssMin As Integer = Conv(DAss.Minuti, VariantType.Integer)

                        Select Case AssCod
                            Case Gea.GBL_ASS_FERIE : ASS_FERIE += Conv(AssMin, VariantType.Integer)
                            Case Gea.GBL_ASS_PERMESSI : ASS_PERMESSI += Conv(AssMin, VariantType.Integer)
                            Case Gea.GBL_ASS_SCIOPERI : ASS_SCIOPERI += Conv(AssMin, VariantType.Integer)
                            Case Gea.GBL_ASS_MALATTIA : ASS_MALATTIA += Conv(AssMin, VariantType.Integer)
                            Case Gea.GBL_ASS_MALATTIAPROF : ASS_MALATTIAPROF += Conv(AssMin, VariantType.Integer)
                            Case Gea.GBL_ASS_INFORTUNIO : ASS_INFORTUNIO += Conv(AssMin, VariantType.Integer)
                            Case Gea.GBL_ASS_ASPETTATIVA100 : ASS_ASPETTATIVA100 += Conv(AssMin, VariantType.Integer)
                            Case Gea.GBL_ASS_ASPETTATIVA30 : ASS_ASPETTATIVA30 += Conv(AssMin, VariantType.Integer)
                            Case Gea.GBL_ASS_RECUPFERIE_AP : ASS_RECUPFERIE_AP += Conv(AssMin, VariantType.Integer)
                            Case Else

                                Try
                                    Dim Tmp As String = ""
                                    ' Merges repeated unknown codes. A stored 'XY  ;120;' read
                                    ' with 60 new minutes drops the first four characters and the
                                    ' semicolons, adds 120 to get 180, and is re-added as 'XY
                                    ' ;180;'.
                                    If CollAss.Contains(AssCod) Then
                                        Tmp = CollAss(AssCod)

                                        'Leggo la quota residua
                                        Tmp = Mid(Tmp, 5)
                                        Tmp = Tmp.Replace(";", "")
                                        Dim MinSosti As Integer = Conv(Tmp, VariantType.Integer)
                                        AssMin += MinSosti

                                        'Toglie il record dalla collection, per reinserirlo aggiornato 
                                        CollAss.Remove(AssCod)
                                    End If

                                    ' The code is padded to four characters before the ';', which
                                    ' is why Mid(Tmp, 5) above starts at the separator.
                                    Tmp = ConvSSFixedLength(AssCod, 4) & ";" & Conv(AssMin, VariantType.String) & ";"
                                    CollAss.Add(Tmp, AssCod)
                                Catch ex As Exception
                                    Dim Xxx As String = ""
                                End Try

                        End Select
                    Next
                Catch ex As Exception
                    Dim Xxx As String = ""
                End Try

                For Each DAss As PresenzeGiornata_Compens In PresenzeGiorno.Compens_Righe
                    MIN_Compens += DAss.Minuti
                Next

            Next

            Dim Descria As String = ""
            ' Each code appears once in the collection. A code that was updated moves to the end,
            ' because it is removed and re-added.
            For Each Descria In CollAss
                ALTRE_ASSENZE = ALTRE_ASSENZE & Descria & vbCrLf
            Next

            ' The previous month is loaded through the constructor, so it reflects whatever was
            ' last saved for it; it is not recalculated here.
            Dim PresU As PresenzeMese = New PresenzeMese(_Codice, AnnoPrec, MesePrec)


            'Routine Cartellino Straordinario Pagato
            '------------------------------------------------------------------------------------------------
            If ClsDipe.PAG_STRAORD Then

                Dim MS As Integer = 0

                Dim MSS As Integer

                ' With a yearly cap, MS collects the MIN_Straor_pag already stored for months 1 to
                ' Month(ADATA)-1 of this year, reading each month by constructing it.
                If ClsDipe.MINMAXSTRANNO > 0 Then
                    Dim iCC As Integer
                    Dim mM As Integer
                    For mM = 1 To Month(ADATA) - 1
                        For iCC = 1 To 1
                            Dim PRESENZE_Mese As PresenzeMese = New PresenzeMese(_Codice, Me.Anno, mM)
                            MS += PRESENZE_Mese.MIN_Straor_pag
                        Next
                    Next
                End If


                ' MSS is the balance available for payment: previous total - MIN_DaFare +
                ' MIN_Fatti + MIN_Compens, floored at 0. For example, 120 - 9000 + 9300 + 0 = 420.
                MSS = PresU.MIN_Saldo_Tot
                MSS = MSS - MIN_DaFare
                MSS = MSS + (MIN_Fatti + MIN_Compens)
                If MSS < 0 Then MSS = 0

                ' Paid overtime is the excess worked plus compensation, and only when MIN_Fatti
                ' exceeds MIN_DaFare; otherwise it stays at the 0 set above. It is then capped at
                ' MSS, so 9300 - 9000 + 0 = 300 stays under 420 and is kept.
                If MIN_Fatti > MIN_DaFare Then
                    MIN_Straor_pag = MIN_Fatti - MIN_DaFare + MIN_Compens
                End If

                If MIN_Straor_pag > MSS Then MIN_Straor_pag = MSS

                ' Rounded down to a multiple of MINARROTPAGSTR, so with 60 a value of 300 stays
                ' 300 and 290 becomes 240.
                If ClsDipe.MINARROTPAGSTR > 0 Then
                    Dim NGG As Integer = Int(MIN_Straor_pag / ClsDipe.MINARROTPAGSTR)
                    MIN_Straor_pag = ClsDipe.MINARROTPAGSTR * NGG
                End If


                ' The yearly cap limits the month's share to what is left. With 800 already paid
                ' this year and a cap of 1000, a computed 300 becomes 200.
                If ClsDipe.MINMAXSTRANNO > 0 Then
                    If MS + MIN_Straor_pag > ClsDipe.MINMAXSTRANNO Then MIN_Straor_pag = ClsDipe.MINMAXSTRANNO - MS
                    MS += MIN_Straor_pag
                End If

                MSS -= MIN_Straor_pag
            End If

            'Routine Cartellino Reperibilità Pagata
            '------------------------------------------------------------------------------------------------
            If ClsDipe.PAG_REPER Then
                ' When reperibilità is paid, all of this month's reperibilità minutes are paid,
                ' and they are subtracted again in the balance below.
                MIN_Reper_pag = MIN_Reper
            End If

            '2 --------------------------------------------------------------------------------
            Ferie_AP = PresU.Ferie_AP
            ' Ferie allowances carry over from the previous month, and the allowance for the
            ' current year falls back to the Dipendente's value or the global one when zero.
            Ferie_AA = PresU.Ferie_AA

            If Ferie_AA = 0 Then
                Ferie_AA = ClsDipe.GGFERIE
                If Ferie_AA = 0 Then
                    Ferie_AA = Gea.GBL_GGFERIE
                End If
            End If


            ' When the month being computed is January, the previous year's unused days become
            ' Ferie_AP. For example, 3 + 26 - 20 gives 9.
            If MesePrec = 12 Then
                Ferie_AP = PresU.Ferie_AP + PresU.Ferie_AA - PresU.GGFerieFatteNellAnno
            End If

            MIN_Res_AP = PresU.MIN_Res_AP
            MIN_Saldo_MP = PresU.MIN_Saldo_Tot

            ' In January, with GBL_GESTRES_AP set, the previous balance moves into the residue:
            ' MIN_Res_AP 300 and MIN_Saldo_MP 120 become 420 and 0.
            If DateAndTime.Month(ADATA) = 1 And Gea.GBL_GESTRES_AP Then
                MIN_Res_AP += MIN_Saldo_MP
                MIN_Saldo_MP = 0
            End If

            ' Final balance, for example: 120 + 9300 + 0 + 0 - (9000 + 300 + 0) = 120. That value
            ' becomes next month's MIN_Saldo_MP.
            Dim DaTot As Integer = MIN_Saldo_MP + MIN_Fatti + MIN_Compens + MIN_Reper
            Dim AGiTot As Integer = MIN_DaFare + MIN_Straor_pag + MIN_Reper_pag

            Dim SDTot As Integer = DaTot - AGiTot
            MIN_Saldo_Tot = SDTot

            ' Saves with the default arguments, so the key stays as constructed.
            Salva()

        Catch ex As Exception
            Dim Errore As New Errore
            Errore.ManagedInternalError("", Me.GetType.ToString, 99, "Calcolo Totali Cartellino Fallito (" & _Codice & " " & Me.Mese & "/" & Me.Anno & ")")

        End Try
    End Sub


#Region "ESPORTA XML"

    ''' <summary>
    ''' No XML relation is set up; the method only shows a message.
    ''' </summary>
    Protected Overrides Sub EsportaXML_SetRelation(ByVal DS As System.Data.DataSet)

        Messaggio("Esportazione Presenze non gestito")

    End Sub

#End Region

    ''' <summary>
    ''' Deletes through the base Elimina_Start and Elimina_Stop pair. _Codice is replaced by
    ''' CodInput between the two calls, while Anno and Mese stay as constructed.
    ''' </summary>
    Public Overloads Function Elimina(ByVal CodInput As String, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer

        Elimina_Start(LabelValidate)
        Me._Codice = CodInput

        Return Elimina_Stop(DBCLASS_ULTERR)

    End Function

    ''' <summary>
    ''' Fills a WinForms ListView with one row per day of the month. Each of up to MAXEU slots shows
    ''' Ent, Usc, minutes and turn from CA_CARTEL, or from CA_TEMPILAV when VisuaTempi is set. Rows
    ''' may also show one absence from ST_ASSENZE and one compensation from CA_COMPENS. Data is
    ''' first loaded into arrays by day and progressive, then written row by row with colours.
    ''' </summary>
    Public Sub VisuaCartellino(ByVal ListView1 As System.Windows.Forms.ListView, Optional ByVal MAXEU As Integer = 4, Optional ByVal VisuaCartel As Boolean = True, Optional ByVal VisuaAssenze As Boolean = True, Optional ByVal VisuaCompensazioni As Boolean = True, Optional ByVal VisuaTempi As Boolean = False)

        ' Tempi and cartellino share the same arrays and columns here, so asking for tempi
        ' switches every other section off.
        If VisuaTempi Then
            VisuaCartel = False
            VisuaAssenze = False
            VisuaCompensazioni = False
        End If

        Dim DataFrom As New Date(Me.Anno, Me.Mese, 1)
        Dim DataTo As Date = UltimoDelMese(Me.Mese, Me.Anno)

        Dim I As Integer

        'DIMENSIONO LE VARIABILI CHE SERVONO PER CARICARE LA LISTVIEW
        'PER IL NUMERO DI GIORNI DEL MESE CORRENTE.
        Dim NGFromTo As Integer = DataTo.Day


        '---------------------------------------------------------------------------------
        Dim ARR_ENT(NGFromTo, MAXEU) As String
        ' Arrays are indexed directly by day of month and by progressive, so no mapping is needed
        ' when reading records.
        Dim ARR_USC(NGFromTo, MAXEU) As String
        Dim ARR_ENTMODMAN(NGFromTo, MAXEU) As Boolean
        Dim ARR_USCMODMAN(NGFromTo, MAXEU) As Boolean
        Dim ARR_MINLAV(NGFromTo, MAXEU) As String
        Dim ARR_TURNO(NGFromTo, MAXEU) As String

        '---------------------------------------------------------------------------------
        Dim ASS_COD(NGFromTo) As String
        Dim ASS_MIN(NGFromTo) As String

        Dim COM_MIN(NGFromTo) As String


        'Caricamento Cartellino
        If VisuaCartel Then
            Try
                Dim StrSQL As String

                StrSQL = ""
                StrSQL = StrSQL & "SELECT * FROM CA_CARTEL "
                StrSQL = StrSQL & "WHERE CA_CODDIP = " & CSQL(Me._Codice, ConvSQL.SQLText)
                StrSQL = StrSQL & " AND CA_DATA BETWEEN " & CSQL(Conv(DataFrom, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " AND " & CSQL(Conv(DataTo, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " ORDER BY CA_DATA "

                Dim RRead As New DBReader(Nothing, Nothing, "")
                RRead.Open("", Nothing, StrSQL)

                Dim Data As Date
                Dim GiornoRec As Integer = 0

                While RRead.Read
                    Data = CDate(Conv(RRead.FieldValue("CA_DATA"), VariantType.Date))
                    GiornoRec = Data.Day

                    Dim ProgrRec As Integer = 0
                    ProgrRec = Conv(RRead.FieldValue("CA_PROGR"), VariantType.Integer)


                    ' Progressives above MAXEU are dropped. A repeated day and progressive
                    ' overwrites the earlier value, and a failing field conversion leaves that
                    ' slot partly filled.
                    If ProgrRec > MAXEU Then Continue While

                    Try

                        ARR_ENT(GiornoRec, ProgrRec) = ConvOS(RRead.FieldValue("CA_ENT"))
                        ARR_USC(GiornoRec, ProgrRec) = ConvOS(RRead.FieldValue("CA_USC"))

                        ARR_ENTMODMAN(GiornoRec, ProgrRec) = Conv(RRead.FieldValue("CA_ENT_MODMAN"), VariantType.Boolean)
                        ARR_USCMODMAN(GiornoRec, ProgrRec) = Conv(RRead.FieldValue("CA_USC_MODMAN"), VariantType.Boolean)

                        ARR_MINLAV(GiornoRec, ProgrRec) = ConvOS(ConvMinutiO(CInt(RRead.FieldValue("CA_MINCALC"))))

                        ARR_TURNO(GiornoRec, ProgrRec) = Conv(RRead.FieldValue("CA_TURNO"), VariantType.String)


                    Catch

                    End Try


                End While

                RRead.Close()
                RRead = Nothing

            Catch

            End Try
        End If

        If VisuaAssenze Then
            Try
                Dim StrSQL As String

                StrSQL = ""
                StrSQL = StrSQL & "SELECT * FROM ST_ASSENZE "
                StrSQL = StrSQL & "WHERE AS_CODDIP = " & CSQL(Me._Codice, ConvSQL.SQLText)
                StrSQL = StrSQL & " AND AS_DATA BETWEEN " & CSQL(Conv(DataFrom, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " AND " & CSQL(Conv(DataTo, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " ORDER BY AS_DATA "

                Dim RRead As New DBReader(Nothing, Nothing, "")
                RRead.Open("", Nothing, StrSQL)

                Dim Data As Date
                Dim GiornoRec As Integer = 0

                While RRead.Read
                    Data = CDate(Conv(RRead.FieldValue("AS_DATA"), VariantType.Date))
                    GiornoRec = Data.Day

                    Dim ProgrRec As Integer = 0
                    ProgrRec = Conv(RRead.FieldValue("AS_PROGR"), VariantType.Integer)


                    ' Only progressives up to 1 are kept, so at most one absence per day is shown.
                    If ProgrRec > 1 Then
                        Continue While
                    End If


                    Try
                        'assenze
                        ASS_COD(GiornoRec) = Conv(RRead.FieldValue("AS_ASSENZA"), VariantType.String)
                        Dim Minuti As Integer = 0
                        Minuti = CInt(RRead.FieldValue("AS_MINUTI"))

                        ASS_MIN(GiornoRec) = ConvOS(ConvMinutiO(Minuti))


                    Catch

                    End Try

                End While

                RRead.Close()
                RRead = Nothing
            Catch

            End Try
        End If

        If VisuaCompensazioni Then
            Try
                Dim StrSQL As String

                StrSQL = ""
                StrSQL = StrSQL & "SELECT * FROM CA_COMPENS "
                StrSQL = StrSQL & "WHERE CO_CODDIP = " & CSQL(Me._Codice, ConvSQL.SQLText)
                StrSQL = StrSQL & " AND CO_DATA BETWEEN " & CSQL(Conv(DataFrom, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " AND " & CSQL(Conv(DataTo, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " ORDER BY CO_DATA "

                Dim RRead As New DBReader(Nothing, Nothing, "")
                RRead.Open("", Nothing, StrSQL)

                Dim Data As Date
                Dim GiornoRec As Integer = 0

                While RRead.Read
                    Data = CDate(Conv(RRead.FieldValue("CO_DATA"), VariantType.Date))
                    GiornoRec = Data.Day


                    Dim ProgrRec As Integer = 0
                    ProgrRec = Conv(RRead.FieldValue("CO_PROGR"), VariantType.Integer)


                    ' As with absences, only one compensation per day is shown.
                    If ProgrRec > 1 Then
                        Continue While
                    End If


                    Try

                        'compensazioni
                        Dim Tmp As Integer = 0
                        Tmp = CInt(RRead.FieldValue("CO_MINUTI"))
                        COM_MIN(GiornoRec) = ConvOS(ConvMinutiO(Tmp))

                    Catch

                    End Try

                End While

                RRead.Close()

                RRead = Nothing
            Catch

            End Try
        End If

        If VisuaTempi Then

            Try
                Dim StrSQL As String
                StrSQL = ""
                StrSQL = StrSQL & "SELECT * FROM CA_TEMPILAV "
                StrSQL = StrSQL & "WHERE TL_CODDIP = " & CSQL(Me._Codice, ConvSQL.SQLText)
                StrSQL = StrSQL & " AND TL_DATA BETWEEN " & CSQL(Conv(DataFrom, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " AND " & CSQL(Conv(DataTo, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " ORDER BY TL_DATA "

                Dim RRead As New DBReader(Nothing, Nothing, "")
                RRead.Open("", Nothing, StrSQL)

                Dim Data As Date
                Dim GiornoRec As Integer = 0
                While RRead.Read
                    Data = CDate(Conv(RRead.FieldValue("TL_DATA"), VariantType.Date))
                    GiornoRec = Data.Day


                    Dim ProgrRec As Integer = 0
                    ProgrRec = Conv(RRead.FieldValue("TL_PROGR"), VariantType.Integer)


                    ' Tempi rows fill the same slot arrays as cartellino rows, with TL_DESCRATT
                    ' shown in the turn column.
                    If ProgrRec > MAXEU Then Continue While

                    Try

                        ARR_ENT(GiornoRec, ProgrRec) = ConvOS(RRead.FieldValue("TL_ENT"))
                        ARR_USC(GiornoRec, ProgrRec) = ConvOS(RRead.FieldValue("TL_USC"))

                        ARR_ENTMODMAN(GiornoRec, ProgrRec) = Conv(RRead.FieldValue("TL_ENT_MODMAN"), VariantType.Boolean)
                        ARR_USCMODMAN(GiornoRec, ProgrRec) = Conv(RRead.FieldValue("TL_USC_MODMAN"), VariantType.Boolean)

                        ARR_MINLAV(GiornoRec, ProgrRec) = ConvOS(ConvMinutiO(CInt(RRead.FieldValue("TL_MINCALC"))))
                        ARR_TURNO(GiornoRec, ProgrRec) = Conv(RRead.FieldValue("TL_DESCRATT"), VariantType.String)


                    Catch

                    End Try

                End While

                RRead.Close()
                RRead = Nothing

            Catch

            End Try

        End If


        Try
            Dim ParentLV As Object = ListView1.Parent
            ' The parent is called late-bound through SetListView. If that call fails, the grid is
            ' left untouched and the method returns before filling it.
            ParentLV.SetListView("", , , , , , False)
        Catch Exc As Exception
            Exit Sub
        End Try


        'caricamento tabella cartellino
        Try
            ListView1.Columns.Clear()
            ListView1.Columns.Add("GG", 30, System.Windows.Forms.HorizontalAlignment.Left)
            ListView1.Columns.Add("Giorno", 70, System.Windows.Forms.HorizontalAlignment.Left)

            ' Each slot adds four columns. The last one is the turn column for cartellino, or a
            ' wider 'Attività' column for tempi.
            If VisuaCartel Or VisuaTempi Then
                For I = 1 To MAXEU
                    ListView1.Columns.Add("Ent." & I, 50, System.Windows.Forms.HorizontalAlignment.Left)
                    ListView1.Columns.Add("Usc." & I, 50, System.Windows.Forms.HorizontalAlignment.Left)
                    ListView1.Columns.Add("TC." & I, 50, System.Windows.Forms.HorizontalAlignment.Left)
                    If VisuaCartel Then
                        ListView1.Columns.Add("T" & I, 30, System.Windows.Forms.HorizontalAlignment.Left)
                    Else
                        ListView1.Columns.Add("Attività " & I, 70, System.Windows.Forms.HorizontalAlignment.Left)
                    End If

                Next
            End If
            If VisuaAssenze Then
                ListView1.Columns.Add("Codice Assenza", 50, System.Windows.Forms.HorizontalAlignment.Left)
                ListView1.Columns.Add("Assenza", 50, System.Windows.Forms.HorizontalAlignment.Left)
            End If
            If VisuaCompensazioni Then
                ListView1.Columns.Add("Compensazioni", 50, System.Windows.Forms.HorizontalAlignment.Left)
            End If
            ListView1.Items.Clear()

            Dim RighePresenzeMese As Integer = 0
            Dim RigaLV As System.Windows.Forms.ListViewItem
            For II As Integer = 1 To NGFromTo
                RighePresenzeMese += 1
                RigaLV = New System.Windows.Forms.ListViewItem(ConvNSConZero(II, 2), 0)
                RigaLV.ForeColor = System.Drawing.Color.Black
                RigaLV.BackColor = System.Drawing.Color.White
                RigaLV.UseItemStyleForSubItems = False

                RigaLV.Checked = False

                Dim ano As Date = Conv(II & "/" & Me.Mese & "/" & Me.Anno, VariantType.Empty)

                Dim b1 As System.Drawing.Color = System.Drawing.Color.White
                Dim b2 As System.Drawing.Color = System.Drawing.Color.Black
                ' Festivo days are drawn with red text, and this check is repeated before each
                ' group of cells.
                If IsFestivo(ano) Then
                    b2 = System.Drawing.Color.Red
                End If

                RigaLV.SubItems.Add(Conv(GetDescrizioneGiorno(ano.DayOfWeek)), b2, b1, ListView1.Font)

                'CARTELLINO

                If VisuaCartel Or VisuaTempi Then
                    Try
                        b1 = System.Drawing.Color.White
                        b2 = System.Drawing.Color.Black

                        If IsFestivo(ano) Then
                            b2 = System.Drawing.Color.Red
                        End If


                        For I = 1 To MAXEU

                            b1 = System.Drawing.Color.White
                            b2 = System.Drawing.Color.Black

                            If IsFestivo(ano) Then
                                b2 = System.Drawing.Color.Red
                            End If

                            ' Cells whose time was changed by hand (the MODMAN flags) are drawn in
                            ' blue, and minutes are drawn in dark red.
                            If ARR_ENTMODMAN(II, I) Then
                                b2 = System.Drawing.Color.Blue
                            End If

                            RigaLV.SubItems.Add(Conv(ARR_ENT(II, I)), b2, b1, ListView1.Font)


                            If ARR_USCMODMAN(II, I) Then
                                b2 = System.Drawing.Color.Blue
                            End If

                            RigaLV.SubItems.Add(Conv(ARR_USC(II, I)), b2, b1, ListView1.Font)


                            b2 = System.Drawing.Color.DarkRed

                            RigaLV.SubItems.Add(Conv(ARR_MINLAV(II, I)), b2, b1, ListView1.Font)

                            b2 = System.Drawing.Color.Black
                            If IsFestivo(ano) Then
                                b2 = System.Drawing.Color.Red
                            End If
                            RigaLV.SubItems.Add(Conv(ARR_TURNO(II, I)), b2, b1, ListView1.Font)
                        Next

                    Catch

                    End Try
                End If

                ' Absence cells use a light grey background, and compensation cells a light blue
                ' one.
                If VisuaAssenze Then
                    Try
                        b1 = System.Drawing.Color.LightGray
                        b2 = System.Drawing.Color.Black

                        If IsFestivo(ano) Then
                            b2 = System.Drawing.Color.Red
                        End If

                        RigaLV.SubItems.Add(Conv(ASS_COD(II)), b2, b1, ListView1.Font)
                        b2 = System.Drawing.Color.DarkRed
                        RigaLV.SubItems.Add(Conv(ASS_MIN(II)), b2, b1, ListView1.Font)
                    Catch

                    End Try
                End If

                If VisuaCompensazioni Then

                    Try
                        b1 = System.Drawing.Color.LightBlue
                        b2 = System.Drawing.Color.DarkRed

                        RigaLV.SubItems.Add(Conv(COM_MIN(II)), b2, b1, ListView1.Font)
                    Catch

                    End Try
                End If
                ListView1.Items.AddRange(New System.Windows.Forms.ListViewItem() {RigaLV})
            Next

        Catch

        End Try


        Dim LogX As New Log("Caricata ListView Cartellino. Oggetto " & Me.GetType.ToString, Log.LogType.Info)

    End Sub

    ''' <summary>
    ''' Fills a WPF UCWPF_SuperListView with one DataTable row per day. Cartellino pairs, up to four
    ''' absences, up to four compensations and TempiLav pairs are each joined into one text column.
    ''' Unlike VisuaCartellino, cartellino and tempi have separate arrays and can be shown together,
    ''' and VisuaTempi defaults to True.
    ''' </summary>
    <CLSCompliant(False)> Public Sub VisuaCartellino_Wpf(ByVal UC_ListWiew As ClsB_BaseUC.UCWPF_SuperListView, Optional ByVal MAXEU As Integer = 4, Optional ByVal VisuaCartel As Boolean = True, Optional ByVal VisuaAssenze As Boolean = True, Optional ByVal VisuaCompensazioni As Boolean = True, Optional ByVal VisuaTempi As Boolean = True)

        Dim DataFrom As New Date(Me.Anno, Me.Mese, 1)
        Dim DataTo As Date = UltimoDelMese(Me.Mese, Me.Anno)

        Dim I As Integer

        'DIMENSIONO LE VARIABILI CHE SERVONO PER CARICARE LA LISTVIEW
        'PER IL NUMERO DI GIORNI DEL MESE CORRENTE.
        Dim NGFromTo As Integer = DataTo.Day


        '---------------------------------------------------------------------------------
        Dim ARR_ENT(NGFromTo, MAXEU) As String
        Dim ARR_USC(NGFromTo, MAXEU) As String
        Dim ARR_ENTMODMAN(NGFromTo, MAXEU) As Boolean
        Dim ARR_USCMODMAN(NGFromTo, MAXEU) As Boolean
        Dim ARR_MINLAV(NGFromTo, MAXEU) As String
        Dim ARR_TURNO(NGFromTo, MAXEU) As String

        '--------------------------------------------------------------------------------

        Dim ARR_ENTATT(NGFromTo, MAXEU) As String
        ' Separate arrays for TempiLav let this view show tempi next to cartellino pairs in their
        ' own column.
        Dim ARR_USCATT(NGFromTo, MAXEU) As String
        Dim ARR_ENTMODMANATT(NGFromTo, MAXEU) As Boolean
        Dim ARR_USCMODMANATT(NGFromTo, MAXEU) As Boolean
        Dim ARR_MINLAVATT(NGFromTo, MAXEU) As String
        Dim ARR_TURNOATT(NGFromTo, MAXEU) As String

        '---------------------------------------------------------------------------------
        Dim ASS_COD_ARR(NGFromTo, 4) As String
        Dim ASS_MIN_ARR(NGFromTo, 4) As String

        Dim COM_MIN(NGFromTo, 4) As String


        'Caricamento Cartellino
        If VisuaCartel Then
            Try
                Dim StrSQL As String

                StrSQL = ""
                StrSQL = StrSQL & "SELECT * FROM CA_CARTEL "
                StrSQL = StrSQL & "WHERE CA_CODDIP = " & CSQL(Me._Codice, ConvSQL.SQLText)
                StrSQL = StrSQL & " AND CA_DATA BETWEEN " & CSQL(Conv(DataFrom, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " AND " & CSQL(Conv(DataTo, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " ORDER BY CA_DATA "

                Dim RRead As New DBReader(Nothing, Nothing, "")
                RRead.Open("", Nothing, StrSQL)

                Dim Data As Date
                Dim GiornoRec As Integer = 0

                While RRead.Read
                    'SCORRO LE PRESE DI CARTELLINO
                    Data = CDate(Conv(RRead.FieldValue("CA_DATA"), VariantType.Date))
                    GiornoRec = Data.Day

                    Dim ProgrRec As Integer = 0
                    ProgrRec = Conv(RRead.FieldValue("CA_PROGR"), VariantType.Integer)


                    If ProgrRec > MAXEU Then Continue While

                    Try

                        ARR_ENT(GiornoRec, ProgrRec) = ConvOS(RRead.FieldValue("CA_ENT"))
                        ARR_USC(GiornoRec, ProgrRec) = ConvOS(RRead.FieldValue("CA_USC"))

                        ARR_ENTMODMAN(GiornoRec, ProgrRec) = Conv(RRead.FieldValue("CA_ENT_MODMAN"), VariantType.Boolean)
                        ARR_USCMODMAN(GiornoRec, ProgrRec) = Conv(RRead.FieldValue("CA_USC_MODMAN"), VariantType.Boolean)

                        ARR_MINLAV(GiornoRec, ProgrRec) = ConvOS(ConvMinutiO(CInt(RRead.FieldValue("CA_MINCALC"))))

                        ' Minutes are marked with a trailing 'r' when CA_MINCALC_P5 converts to
                        ' True.
                        If Conv(RRead.FieldValue("CA_MINCALC_P5"), VariantType.Boolean) Then
                            ARR_MINLAV(GiornoRec, ProgrRec) &= "r"
                        End If

                        ARR_TURNO(GiornoRec, ProgrRec) = Conv(RRead.FieldValue("CA_TURNO"), VariantType.String)


                    Catch

                    End Try


                End While

                RRead.Close()
                RRead = Nothing

            Catch

            End Try
        End If

        If VisuaAssenze Then
            Try
                Dim StrSQL As String

                StrSQL = ""
                StrSQL = StrSQL & "SELECT * FROM ST_ASSENZE "
                StrSQL = StrSQL & "WHERE AS_CODDIP = " & CSQL(Me._Codice, ConvSQL.SQLText)
                StrSQL = StrSQL & " AND AS_DATA BETWEEN " & CSQL(Conv(DataFrom, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " AND " & CSQL(Conv(DataTo, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " ORDER BY AS_DATA "

                Dim RRead As New DBReader(Nothing, Nothing, "")
                RRead.Open("", Nothing, StrSQL)


                Dim Data As Date
                Dim GiornoRec As Integer = 0
                While RRead.Read
                    Data = CDate(Conv(RRead.FieldValue("AS_DATA"), VariantType.Date))
                    GiornoRec = Data.Day

                    Dim ProgrRec As Integer = 0
                    ProgrRec = Conv(RRead.FieldValue("AS_PROGR"), VariantType.Integer)


                    ' Up to four absences per day are kept here, indexed by their progressive.
                    If ProgrRec > 4 Then
                        Continue While
                    End If


                    Try
                        'assenze
                        ASS_COD_ARR(GiornoRec, ProgrRec) = Conv(RRead.FieldValue("AS_ASSENZA"), VariantType.String)
                        Dim Minuti As Integer = 0
                        Minuti = CInt(RRead.FieldValue("AS_MINUTI"))

                        ASS_MIN_ARR(GiornoRec, ProgrRec) = ConvOS(ConvMinutiO(Minuti))

                    Catch

                    End Try

                End While

                RRead.Close()
                RRead = Nothing
            Catch

            End Try
        End If

        If VisuaCompensazioni Then
            Try
                Dim StrSQL As String

                StrSQL = ""
                StrSQL = StrSQL & "SELECT * FROM CA_COMPENS "
                StrSQL = StrSQL & "WHERE CO_CODDIP = " & CSQL(Me._Codice, ConvSQL.SQLText)
                StrSQL = StrSQL & " AND CO_DATA BETWEEN " & CSQL(Conv(DataFrom, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " AND " & CSQL(Conv(DataTo, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " ORDER BY CO_DATA "

                Dim RRead As New DBReader(Nothing, Nothing, "")
                RRead.Open("", Nothing, StrSQL)

                Dim Data As Date
                Dim GiornoRec As Integer = 0

                While RRead.Read
                    Data = CDate(Conv(RRead.FieldValue("CO_DATA"), VariantType.Date))
                    GiornoRec = Data.Day


                    Dim ProgrRec As Integer = 0
                    ProgrRec = Conv(RRead.FieldValue("CO_PROGR"), VariantType.Integer)


                    If ProgrRec > 4 Then
                        Continue While
                    End If


                    Try

                        'compensazioni
                        Dim Tmp As Integer = 0
                        Tmp = CInt(RRead.FieldValue("CO_MINUTI"))

                        COM_MIN(GiornoRec, ProgrRec) = ConvOS(ConvMinutiO(Tmp))


                    Catch

                    End Try

                End While

                RRead.Close()

                RRead = Nothing
            Catch

            End Try
        End If

        If VisuaTempi Then

            Try
                Dim StrSQL As String
                StrSQL = ""
                StrSQL = StrSQL & "SELECT * FROM CA_TEMPILAV "
                StrSQL = StrSQL & "WHERE TL_CODDIP = " & CSQL(Me._Codice, ConvSQL.SQLText)
                StrSQL = StrSQL & " AND TL_DATA BETWEEN " & CSQL(Conv(DataFrom, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " AND " & CSQL(Conv(DataTo, VariantType.Date), ConvSQL.Data)
                StrSQL = StrSQL & " ORDER BY TL_DATA "

                Dim RRead As New DBReader(Nothing, Nothing, "")
                RRead.Open("", Nothing, StrSQL)

                Dim Data As Date
                Dim GiornoRec As Integer = 0
                While RRead.Read
                    Data = CDate(Conv(RRead.FieldValue("TL_DATA"), VariantType.Date))
                    GiornoRec = Data.Day


                    Dim ProgrRec As Integer = 0
                    ProgrRec = Conv(RRead.FieldValue("TL_PROGR"), VariantType.Integer)


                    If ProgrRec > MAXEU Then Continue While

                    Try

                        ARR_ENTATT(GiornoRec, ProgrRec) = ConvOS(RRead.FieldValue("TL_ENT"))
                        ARR_USCATT(GiornoRec, ProgrRec) = ConvOS(RRead.FieldValue("TL_USC"))

                        ARR_ENTMODMANATT(GiornoRec, ProgrRec) = Conv(RRead.FieldValue("TL_ENT_MODMAN"), VariantType.Boolean)
                        ARR_USCMODMANATT(GiornoRec, ProgrRec) = Conv(RRead.FieldValue("TL_USC_MODMAN"), VariantType.Boolean)

                        ARR_MINLAVATT(GiornoRec, ProgrRec) = ConvOS(ConvMinutiO(CInt(RRead.FieldValue("TL_MINCALC"))))
                        ARR_TURNOATT(GiornoRec, ProgrRec) = Conv(RRead.FieldValue("TL_DESCRATT"), VariantType.String)


                    Catch

                    End Try

                End While

                RRead.Close()
                RRead = Nothing

            Catch

            End Try

        End If

        'caricamento tabella cartellino

        Try
            UC_ListWiew.SetControl()
            UC_ListWiew.AddColumn("GG", 30, "GG", Nothing)
            UC_ListWiew.AddColumn("Giorno", 90, "Giorno", Nothing)
            ' The Festivo column has width 0. It holds '1' for festivo days so the row trigger
            ' below can colour them without showing the value.
            UC_ListWiew.AddColumn("Festivo", 0, "Festivo", Nothing)
            UC_ListWiew.AddColumn("Presenze", 300, "Presenze", Nothing)
            UC_ListWiew.AddColumn("Assenze", 150, "Assenze", Nothing)
            UC_ListWiew.AddColumn("Compensazioni", 100, "Compensazioni", Nothing)
            UC_ListWiew.AddColumn("TempiLav", 240, "Tempi Lavorazione", Nothing)

            Dim SWC As New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.Red)
            ' Rows whose Festivo field equals '1' get a light coral background and red text.
            UC_ListWiew.AddRowDataTrigger(New ClsB_BaseUC.WPF_ListView_Trigger With {.FieldName = "Festivo", .Value = "1", .BackColor = New System.Windows.Media.SolidColorBrush(System.Windows.Media.Colors.LightCoral), .ForeColor = SWC})

            Dim RighePresenzeMese As Integer = 0

            For II As Integer = 1 To NGFromTo

                RighePresenzeMese += 1

                Dim ano As Date = Conv(II & "/" & Me.Mese & "/" & Me.Anno, VariantType.Empty)
                Dim Giorno As String = Conv(GetDescrizioneGiorno(ano.DayOfWeek))
                Dim Festivo As String = ""


                If IsFestivo(ano) Then
                    Festivo = "1"
                End If

                Dim Presenze As String = ""
                Dim Assenze As String = ""
                Dim Compensazioni As String = ""
                Dim TempiLav As String = ""

                If VisuaCartel Then
                    For I = 1 To MAXEU
                        Try
                            ' Each pair becomes 'Ent - Usc (minutes) turn', with '*' after a time
                            ' changed by hand. Pairs are joined with ' / ', and a slot with
                            ' neither time is skipped.
                            If ARR_ENT(II, I) <> Nothing Or ARR_USC(II, I) <> Nothing Then

                                Dim StrPresenze As String = ""
                                StrPresenze &= Conv(ARR_ENT(II, I))
                                If ARR_ENTMODMAN(II, I) Then StrPresenze &= "*"


                                StrPresenze &= " - "
                                StrPresenze &= Conv(ARR_USC(II, I))
                                If ARR_USCMODMAN(II, I) Then StrPresenze &= "*"

                                StrPresenze &= " (" & Conv(ARR_MINLAV(II, I)) & ") "
                                StrPresenze &= Conv(ARR_TURNO(II, I))

                                If Presenze <> "" Then Presenze &= " / "

                                Presenze &= StrPresenze


                            End If
                        Catch ex As Exception

                        End Try
                    Next
                End If

                If VisuaAssenze Then
                    Try

                        I = 1
                        Do While I <= 4
                            ' Absences read as 'minutes (code)' and are joined with ' / '; empty
                            ' slots are skipped.
                            If ASS_MIN_ARR(II, I) <> Nothing Then
                                If Assenze <> "" Then Assenze &= " / "
                                Assenze &= Conv(ASS_MIN_ARR(II, I))
                                Assenze &= " ("
                                Assenze &= Conv(ASS_COD_ARR(II, I))
                                Assenze &= ")"
                            End If
                            I += 1
                        Loop
                    Catch

                    End Try
                End If


                If VisuaCompensazioni Then

                    I = 1
                    Do While I <= 4
                        If COM_MIN(II, I) <> Nothing Then
                            If Compensazioni <> "" Then Compensazioni &= " / "
                            Compensazioni &= Conv(COM_MIN(II, I))
                        End If
                        I += 1
                    Loop
                End If


                If VisuaTempi Then

                    For I = 1 To MAXEU
                        Try
                            If ARR_ENTATT(II, I) <> Nothing Or ARR_USCATT(II, I) <> Nothing Then

                                Dim StrPresenze As String = ""
                                StrPresenze &= Conv(ARR_ENTATT(II, I))
                                If ARR_ENTMODMANATT(II, I) Then StrPresenze &= "*"


                                StrPresenze &= " - "
                                StrPresenze &= Conv(ARR_USCATT(II, I))
                                If ARR_USCMODMANATT(II, I) Then StrPresenze &= "*"

                                StrPresenze &= " (" & Conv(ARR_MINLAVATT(II, I)) & ") "
                                StrPresenze &= Conv(ARR_TURNOATT(II, I))

                                If TempiLav <> "" Then TempiLav &= " / "

                                TempiLav &= StrPresenze


                            End If
                        Catch ex As Exception

                        End Try
                    Next
                End If

                ' The row is added to the control's table, and its column names must match those
                ' registered with AddColumn above.
                Dim NR As System.Data.DataRow
                NR = UC_ListWiew.table.NewRow

                NR("GG") = Conv(II)
                NR("Giorno") = Conv(Giorno)
                NR("Festivo") = Conv(Festivo)
                NR("Presenze") = Conv(Presenze)
                NR("Assenze") = Conv(Assenze)
                NR("Compensazioni") = Conv(Compensazioni)
                NR("TempiLav") = Conv(TempiLav)

                UC_ListWiew.table.Rows.Add(NR)

            Next

        Catch

        End Try

        Dim LogX As New Log("Caricata ListView Cartellino. Oggetto " & Me.GetType.ToString, Log.LogType.Info)

    End Sub

    ''' <summary>
    ''' Writes one fixed-width line per stored month row for the given year and month, joined with
    ''' CA_ANAG and ordered by code, then saves the lines to FileName. The Anno and Mese parameters
    ''' shadow the fields, so the export does not depend on this object's key. It returns an empty
    ''' string on success, or a message describing the failure.
    ''' </summary>
    Public Function EsportaSWPaghe(ByVal FileName As String, ByVal FileType As String, ByVal Anno As Integer, ByVal Mese As Integer, Optional ByVal ProgressBar1 As Object = Nothing) As String


        '*** STD/AUSL
        'AGGIUNTA VERSIONE AUSL 14/03/2013

        Try

            ' A month outside 1 to 12 is rejected before anything is opened.
            If Mese < 1 Or Mese > 12 Then
                Return "Mese non valido"

            End If

            ProgressBar_SetValue(ProgressBar1, 0)

            Dim MaxRecord As Integer = 0


            Dim ColToRTF As New ArrayList

            ColToRTF.Clear()


            Dim DBR As New ClsB_Base.DBReader(Nothing, Nothing, "")
            Dim TmpSQL As String = ""

            TmpSQL &= "SELECT * FROM ST_GIORNATE "
            TmpSQL &= "INNER JOIN CA_ANAG ON ST_GIORNATE.GI_CODDIP = CA_ANAG.AN_COD "
            TmpSQL = TmpSQL & " WHERE GI_ANNO = " & CSQL(Anno)
            TmpSQL = TmpSQL & " AND GI_MESE = " & CSQL(Mese)
            TmpSQL = TmpSQL & " ORDER BY ST_GIORNATE.GI_CODDIP"


            DBR.Open("", Nothing, TmpSQL)

            While DBR.Read

                ' The progress value grows by one per record but stops at 90.
                If MaxRecord < 90 Then MaxRecord += 1
                Dim GI_MIN_STRAOR_PAG As Integer = Conv(DBR.FieldValue("GI_MIN_STRAOR_PAG"), VariantType.Integer)
                ' Paid minutes are split into hours and minutes, so 135 gives 2 and 15.
                Dim GI_MIN_STRAOR_PAG_ORE As Integer = Int(GI_MIN_STRAOR_PAG / 60)
                Dim GI_MIN_STRAOR_PAG_MIN As Integer = GI_MIN_STRAOR_PAG - (GI_MIN_STRAOR_PAG_ORE * 60)

                Dim GI_MIN_REPER_PAG As Integer = Conv(DBR.FieldValue("GI_MIN_REPER_PAG"), VariantType.Integer)
                Dim GI_MIN_REPER_PAG_ORE As Integer = Int(GI_MIN_REPER_PAG / 60)
                Dim GI_MIN_REPER_PAG_MIN As Integer = GI_MIN_REPER_PAG - (GI_MIN_REPER_PAG_ORE * 60)


                'STD_30

                Select Case FileType
                    Case "STD", "AUSL"

                        Dim StringSTD_30 As String = ""
                        ' Each line starts with 'XX', then the 7-character code, the 4-digit year,
                        ' the 2-digit month and the 2-digit last day of the month, followed by
                        ' three 4-character fields from CA_ANAG.
                        StringSTD_30 &= "XX"
                        StringSTD_30 &= ConvSSFixedLength(Conv(DBR.FieldValue("AN_COD"), VariantType.String), 7)
                        StringSTD_30 &= ConvNSConZero(Anno, 4)
                        StringSTD_30 &= ConvNSConZero(Mese, 2)
                        StringSTD_30 &= ConvNSConZero(UltimoDelMese(Mese, Anno).Day, 2)

                        StringSTD_30 &= ConvSSFixedLength(Conv(DBR.FieldValue("AN_DALRIVIK"), VariantType.String), 4)
                        StringSTD_30 &= ConvSSFixedLength(Conv(DBR.FieldValue("AN_CDG"), VariantType.String), 4)
                        StringSTD_30 &= ConvSSFixedLength(Conv(DBR.FieldValue("AN_QUAL"), VariantType.String), 4)

                        StringSTD_30 &= "30" '5-6 VOCE
                        StringSTD_30 &= "00" '7-8 SCONTO 1
                        StringSTD_30 &= "00" '9-10 SCONTO 2
                        StringSTD_30 &= "00" '10-11 MPU
                        StringSTD_30 &= "00" '12-13 BUONMEDICO
                        StringSTD_30 &= "00" '14-15 ACCONTO
                        StringSTD_30 &= "00" '16-17 TRATTENUTEEX
                        StringSTD_30 &= "  " 'n.22-23 BLOCCO_DIP
                        StringSTD_30 &= "00" '24-25 IRALT_D 7
                        StringSTD_30 &= "  " '26-27 BLOCCO_DIP
                        StringSTD_30 &= "00" '28-29 IRALT_D 10

                        StringSTD_30 &= ConvNSConZero(Conv(DBR.FieldValue("GI_GG_INDNOT"), VariantType.Integer), 2) '30-31 NO_INDENNITÀ DI TURNO
                        StringSTD_30 &= ConvNSConZero(Int(GI_MIN_STRAOR_PAG_ORE), 3) '32-34 ORE STRA
                        StringSTD_30 &= ConvNSConZero(Int(GI_MIN_STRAOR_PAG_MIN), 2) '35-36 MINUTI STRA
                        StringSTD_30 &= ConvNSConZero(0, 3) '37-39 ORE NOTT
                        StringSTD_30 &= ConvNSConZero(0, 2) '40-41 MINUTI DI NOTT
                        StringSTD_30 &= ConvNSConZero(0, 3) '42-44 ORE FAS.DISAG.
                        StringSTD_30 &= ConvNSConZero(0, 2) '45-46 MINUTI FAS.DISAG.
                        StringSTD_30 &= ConvNSFormat(Conv(DBR.FieldValue("GI_GG_INDFES"), VariantType.Single), 1, 4, True, True, True, False) '47-50 GG_FESTIVI
                        StringSTD_30 &= "00" '51-52 MMFESTIVI
                        StringSTD_30 &= ConvNSConZero(Conv(DBR.FieldValue("GI_TURNI_REP"), VariantType.Integer), 2) '53-54 NUM_REPERIB
                        StringSTD_30 &= ConvNSConZero(Int(GI_MIN_REPER_PAG_ORE), 2) '55-56 ORE REPERIBILITA
                        StringSTD_30 &= ConvNSConZero(Int(GI_MIN_REPER_PAG_MIN), 2) '57-58 MINUTI DI REPERIBILI
                        StringSTD_30 &= ConvNSConZero(Conv(DBR.FieldValue("GI_FEST_NG"), VariantType.Integer), 2) '59-60 FESTIVITA' NON GODUTE
                        StringSTD_30 &= "00" '61-62 GG_F_SUPP_
                        StringSTD_30 &= "00" '63-64 MM_F_SUPP_
                        StringSTD_30 &= "00" '65-66 AUTOPRESTAZIONE
                        StringSTD_30 &= "00" '67-68 SFM
                        StringSTD_30 &= "0000" '69-72 Cassa_edile)
                        StringSTD_30 &= "         " ' LIBERO

                        ColToRTF.Add(StringSTD_30)

                    ' An unsupported FileType ends the export at the first record, without writing
                    ' the file. With no records at all, the loop never reaches this check and an
                    ' empty file is written.
                    Case Else
                        Dim tmp = "Tipo Flusso non gestito"
                        DBR.Close()
                        Return tmp

                End Select

                ProgressBar_SetValue(ProgressBar1, MaxRecord)

            End While


            DBR.Close()
            DBR = Nothing

            ' A non-zero result from IOWriteTextFile is reported as a write error for FileName.
            If ClsB_Base.IO.IOWriteTextFile(FileName, ColToRTF, False, False) <> 0 Then Return "Errore nella scrittura del file " & FileName

            ProgressBar_SetValue(ProgressBar1, 0, False)

        Catch ex As Exception
            ' Any exception is returned as its message instead of being raised to the caller.
            Return ex.Message

        End Try


        Return ""

    End Function

End Class
