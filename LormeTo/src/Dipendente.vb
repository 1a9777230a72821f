' Maps one row of the CA_ANAG table, keyed by AN_COD, onto the public fields of a collaborator
' record through the ClsB_Base.DBClass base. The constructor sets the table and grid settings and
' reads the row when a code is given. The two Tratta overrides pair each column with a field, a
' default, a length and a label for whichever read or write mode the base passes in. Salva and
' Elimina wrap the base's Start/Stop pairs. The overridden hooks validate the data, allocate a new
' code from the progressive table when the key is empty or "*INS*", and stamp the modification
' time. MinutiDaFare derives the minutes expected on a day from the global hours, the part-time
' fractions and the contract minutes, and two lookups return a code from a Windows user name or a
' surname.
Imports ClsB_Base.Global

Public Class Dipendente
    Inherits ClsB_Base.DBClass
    '
    'ATTENZIONE QUI C'è ANCHE DIPENDENTI METTERE SIA COLLAB CHE DIP/OPER (non fare uscire sul bottone/menu ma solo nel dbfilter)
    '
    Private _Codice As String
    '
    Public UtenteWindows As String
    Public Sesso As String
    ''' <summary>
    ''' Name, address, phone and email group, spread over the AN_COGNOME through AN_EMAIL columns in
    ''' TrattaListaCampi.
    ''' </summary>
    Public DatiAnag As ClsB_Base.Global.Global_DatiAnag
    '
    Public Foto As String
    Public CodFiscale As String
    Public TitProf As String
    Public Badge As String
    Public DataNasc As Date
    Public LuogoNasc As String
    Public Istat As Double
    Public CDG As String
    Public DALRIVIK As String
    Public DALRIVIK_DESC As String
    Public RespDALRIVIK As Boolean   'Responsabile del Centro di Costo
    Public Stipendiato As Boolean   'True=Stipendiato, False=Bustarella
    ''' <summary>
    ''' Not a column of its own: the bank name and IBAN travel inside AN_BLOB under the keys
    ''' Banca_Stipendio and IBAN_Stipendio.
    ''' </summary>
    Public BANCAAPP As Global_ContiCorrente 'Banca da cui verranno effettuati i prelievi e/o accrediti
    Public DataAss As Date
    Public TipoAss As String
    Public DataDim As Date
    Public TipoDim As String
    Public Qual As String
    Public Qual_Desc As String
    Public Ruolo As String
    Public POSFUNZ As String
    Public PROFILOPROF As String
    Public CODFUNZ As String
    Public Orologio As String
    Public Orologio_Desc As String
    'SCADENZE GENERICHE
    Public DataScad_VisitaMedica As Date
    Public DataScad_DispositiviProtezIndividuale As Date
    Public DataScad_Patentino As Date
    '
    Public Note As String
    '
    'ROTAZIONE GIORNALIERA
    Public Tur(9) As String
    'ROTAZIONE SETTIMANALE
    Public COD_SEQSET As String
    'ROTAZIONE PERIODICA
    Public COD_PRGTURNI As String
    'TIPOLOGIE DI COLLABORAZIONI:
    '  TEMPO PAGATO INDETERMINATA.....PLUSORARIO<>0 PARTTIME=0
    '  TEMPO PARZIALE INDETERMINATO...PLUSORARIO<>0 PARTTIME=E.G. 0,5
    Public PlusOrario As Integer   'Da applicare all'orario base ORELAV quando - definita - la rotazione giornaliera
    ''' <summary>
    ''' A fraction of the daily minutes used by MinutiDaFare; a value of 0 means it is not applied.
    ''' It defaults to 1 when the column gives no value.
    ''' </summary>
    Public PartTime As Single
    '  TEMPO PARZIALE TEMPORANEO *NON COMPATIBILE CON ROTAZIONI*: ORELAV VIENE RIDEFINITO SULLA BASE DEL PART TIME DAL AL (PERIODICO)
    '
    Public PartTime1 As Single   'sovrascrive parttime valido per Tur
    Public PartTime1_Dal As Date   'solo per report data entrata limitata
    Public PartTime1_Al As Date     'solo per report data entrata limitata
    ''' <summary>
    ''' Checked after PartTime1, so on a day covered by both ranges this fraction is the one that
    ''' counts.
    ''' </summary>
    Public PartTime2 As Single  'SOVRASCRIVE PARTTIME1 PER PERIODO SPECIFICO
    Public PartTime2_Dal As Date
    Public PartTime2_Al As Date
    '
    Public TURNNOT As Boolean   'Turnista Notturno: Se tie_scr è vuoto alle 0 lo mettiamo uguale a tie_usc
    Public PAG_FESTNG As Boolean       'Per le Festività non godute viene messa in pagamento *questo codice di tipo XPAG="PAG", XPAR="FER", XLINEA=capitolo FESTNGOD, XLGR=-1 (conteggio a sottrazione)
    Public PAG_STRAORD As Boolean  'Per il tempo straordinario viene messo in pagamento *questo codice di tipo XPAG="ORS", XLINEA=capitolo STRAORD, XLGR=-1 (conteggio a sottrazione)
    Public PAG_REPER As Boolean     'La reperibilità maturata viene messo in pagamento con un codice di tipo XPAG="REP", XPAR="MAT" (reperibilità maturata *FISSA*), XLINEA=capitolo STRAORD, XLGR=1   (maturata in ORE non in numero di servizi o gruppi)
    '
    'I valori Prima..VALL definiti su file trs vengono ridefiniti in base a tali parametri
    '  SOSTITUISCE: dal contratto di assunzione (moltiplicato mensilmente per 12/52)
    '  SI RIFERISCE: *ALLA SETTIMANA, PER RIDEFINIRE I VALORI SU FILE TRS (ALLA RIGA VALUNIT CHE RIPORTA ORE PER GIORNO *FISSO, NON RIDEFINITO) (*OPPURE ALLA SETTIMANA VARIABILE, SOLO X ANNO 2022 PER PASSAGGIO AD ORARIO SU 5 GIORNI *FISSO)
    '  VALIDO DAL - AL
    '  ESCLUSIONE PER DATA/TIPO DI COLLABORAZIONE
    Public MAXORESETT As Integer
    Public GGFERIE As Integer
    ''' <summary>
    ''' MinutiDaFare clamps this to 5..6. At 0 it falls back to Gea.GBL_GGLAV.
    ''' </summary>
    Public GGLAV As Integer
    ''' <summary>
    ''' Weekly minutes. Salva_ValidaClasse rejects any value from 1 to 59, and MinutiDaFare divides
    ''' it by the working days.
    ''' </summary>
    Public MINLAV As Integer      'Se MINLAV>0 il valore viene diviso per 7 (giorni della settimana) e il numero di minuti giornalieri viene ridefinito se rimanga confermata la preminenza su ORELAV
    Public MINMAXSTRANNO As Integer
    Public MINARROTPAGSTR As Integer
    '
    '
    Public ORDINE_AGEN31 As Integer
    '
    Public Sub New(Optional ByVal CodInput As String = "", Optional ByVal LoadDetails As Boolean = False)
        'SET DEFAULT
        SetPropertiesDefault()
        'Da Modificare
        WindowGestione_DLL = "ObsaTor.DLL"
        WindowGestione_Nome = "PRES01_WPF"
        WindowGestione_SoloCampiInGriglia = {"AN_COD", "AN_COGNOME"}
        WindowGestione_OrderByGriglia = "AN_COGNOME"
        '
        Table = "CA_ANAG"
        ' The key is stored before ReadTable, so TrattaListaChiavi has the code to look up when
        ' the base reads the row.
        _Codice = CodInput
        DescrizioneOggettoDBClass = "Anagrafica Collaboratore Codice " & _Codice
        ' With an empty code nothing is read, and the fields keep the values set by
        ' SetPropertiesDefault.
        If _Codice <> "" Then
            ReadTable()
        End If
        '
        If LoadDetails Then
        End If
    End Sub
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        ' Single key column AN_COD, 7 characters wide. The same code is copied to
        ' WindowGestione_PKey on every call, whatever the mode.
        TrattaCampi(TIPO, ListPrimaryKeys, "AN_COD", _Codice, "", 7, "Codice")
        WindowGestione_PKey = _Codice
    End Sub
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListFields, "AN_UTENTEWINDOWS", UtenteWindows, "", 50, "Nome Utente Windows" & vbCrLf & "Nome dell'utente con cui è identificato dal Sistema Operativo Windows")
        TrattaCampi(TIPO, ListFields, "AN_COGNOME", DatiAnag.RagSoc, "", 30, "Cognome e Nome" & vbCrLf & "Nome e cognome o descrizione identificativa")
        TrattaCampi(TIPO, ListFields, "AN_NOME", DatiAnag.RagSoc2, "", 30, "Nome (2)" & vbCrLf & "Nome e cognome o descrizione identificativa")
        TrattaCampi(TIPO, ListFields, "AN_INDI", DatiAnag.Indi, "", 30, "Indirizzo" & vbCrLf & "Indirizzo")
        TrattaCampi(TIPO, ListFields, "AN_INDI2", DatiAnag.Indi2, "", 30, "Indirizzo (2)" & vbCrLf & "Indirizzo (Località)")
        TrattaCampi(TIPO, ListFields, "AN_ZIP", DatiAnag.Zip, "", 10, "CAP" & vbCrLf & "Indirizzo (CAP)")
        TrattaCampi(TIPO, ListFields, "AN_COM", DatiAnag.Com, "", 30, "Comune" & vbCrLf & "Indirizzo (Comune)")
        TrattaCampi(TIPO, ListFields, "AN_PROV", DatiAnag.Prov, "", 2, "Provincia" & vbCrLf & "Indirizzo (Provincia)")
        TrattaCampi(TIPO, ListFields, "AN_NAZ", DatiAnag.Naz, "", 30, "Nazione" & vbCrLf & "Indirizzo (Nazione)")
        TrattaCampi(TIPO, ListFields, "AN_TELEFONO", DatiAnag.Telefono, "", 30, "Telefono" & vbCrLf & "Riferimento Telefonico")
        TrattaCampi(TIPO, ListFields, "AN_EMAIL", DatiAnag.EMail, "", 90, "EMail" & vbCrLf & "Riferimento Email")
        TrattaCampi(TIPO, ListFields, "AN_FOTO", Foto, "", 90, "Foto" & vbCrLf & "Foto del collaboratore")
        TrattaCampi(TIPO, ListFields, "AN_CFIS", CodFiscale, "", 16, "Codice Fiscale" & vbCrLf & "Codice Fiscale")
        TrattaCampi(TIPO, ListFields, "AN_SESSO", Sesso, "M", 1, "Sesso" & vbCrLf & "Sesso (indicare M/F)")
        TrattaCampi(TIPO, ListFields, "AN_TITPROF", TitProf, "", 10, "Titolo Professionale" & vbCrLf & "Titolo Professionale")
        ' A new badge defaults to the record's own code.
        TrattaCampi(TIPO, ListFields, "AN_BADGE", Badge, _Codice, 7, "Badge" & vbCrLf & "Numero del Badge")
        TrattaCampi(TIPO, ListFields, "AN_DATANASC", DataNasc, Conv("01/01/1980", VariantType.Empty, ""), 10, "Data di Nascita" & vbCrLf & "Data di Nascita")
        TrattaCampi(TIPO, ListFields, "AN_LUOGONASC", LuogoNasc, "", 7, "Luogo di Nascita" & vbCrLf & "Luogo di Nascita")
        TrattaCampi(TIPO, ListFields, "AN_ISTAT", Istat)
        TrattaCampi(TIPO, ListFields, "AN_CDG", CDG)
        ' The cost-centre code defaults to Gea.GBL_CDCBASE.
        TrattaCampi(TIPO, ListFields, "AN_DALRIVIK", DALRIVIK, Gea.GBL_CDCBASE, 5, "DALRIVIK" & vbCrLf & "Centro di costo di Appartenenza")
        ' The description comes from the table aliased AN_DALRIVIK, which ComponiFromJoin links;
        ' the extra arguments name that link table. The same pattern is used for TA_QUAL and
        ' TA_OROLOGIO below.
        TrattaCampi(TIPO, ListFields, "AN_DESCRI", DALRIVIK_DESC, "", 30, "Cantro di costo", "AN_DALRIVIK", , True)
        TrattaCampi(TIPO, ListFields, "AN_RESPCDC", RespDALRIVIK, False, 10, "Responsabile DALRIVIK" & vbCrLf & "Il Collaboratore è Responsabile del Centro di Costo")
        TrattaCampi(TIPO, ListFields, "AN_STIPENDIATO", Stipendiato, False, 10, "Stipendiato" & vbCrLf & "Il Collaboratore riceve uno stipendio mensile (dipendente)")
        ' In write mode the blob is rebuilt from empty before AN_BLOB is handled, so only the two
        ' bank keys are stored and anything else the blob held is not carried over.
        If TIPO = TipoTrattaCampi.Scrive_Campi_nel_Blob Then
            Blob = ""
            CopiaInBlob("Banca_Stipendio", BANCAAPP.Banca)
            CopiaInBlob("IBAN_Stipendio", BANCAAPP.IBAN)
        End If
        TrattaCampi(TIPO, ListFields, "AN_BLOB", Blob, "", 32000, "Varie")
        ' In read mode the bank keys can only be pulled out after the AN_BLOB call has loaded
        ' Blob, which is why this step follows it.
        If TIPO = TipoTrattaCampi.Legge_Campi_dal_Blob Then
            BANCAAPP.Banca = Conv(CopiaDaBlob("Banca_Stipendio"), VariantType.String, "")
            BANCAAPP.IBAN = Conv(CopiaDaBlob("IBAN_Stipendio"), VariantType.String, "")
        End If
        '
        Dim Etichetta As String = "Tipo e Data di Assunzione/Dimissione"
        TrattaCampi(TIPO, ListFields, "AN_DATAASS", DataAss, Conv("01/01/2000", VariantType.Empty, ""), 10, "Data di Assunzione" & vbCrLf & Etichetta)
        TrattaCampi(TIPO, ListFields, "AN_TIPOASS", TipoAss, "", 30, "Tipo di Assunzione" & vbCrLf & Etichetta)
        TrattaCampi(TIPO, ListFields, "AN_DATADIM", DataDim, Conv("01/01/2100", VariantType.Empty, ""), 10, "Data di Dimissione" & vbCrLf & Etichetta)
        TrattaCampi(TIPO, ListFields, "AN_TIPODIM", TipoDim, "", 30, "Tipo di Dimissione" & vbCrLf & Etichetta)
        '
        TrattaCampi(TIPO, ListFields, "AN_QUAL", Qual, "", 4, "Cod.Qualifica" & vbCrLf & "Tipo di Qualifica con cui è stata attivata la collaborazione")
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Qual_Desc, "", 30, "Qualifica", "TA_QUAL", , True)
        TrattaCampi(TIPO, ListFields, "AN_RUOLO", Ruolo, "", 30, "Ruolo" & vbCrLf & "Ruolo all'interno dell'organizzazione")
        TrattaCampi(TIPO, ListFields, "AN_POSFUNZ", POSFUNZ)
        TrattaCampi(TIPO, ListFields, "AN_PROFILOPROF", PROFILOPROF)
        TrattaCampi(TIPO, ListFields, "AN_CODFUNZ", CODFUNZ)
        TrattaCampi(TIPO, ListFields, "AN_OROLOGIO", Orologio, "", 2, "Cod.Orologio" & vbCrLf & "Orologio presso il quale deve essere registrata la marcatura di ingresso/uscita")
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", Orologio_Desc, "", 30, "Orologio", "TA_OROLOGIO", , True)
        'SCADENZE GENERICHE
        TrattaCampi(TIPO, ListFields, "AN_SCADENZA_1", DataScad_VisitaMedica, Conv("01/01/2000", VariantType.Empty, ""), 10, "Visita Medica" & vbCrLf & "Data entro la quale effettuare la visita medica per rinnovo idoneità")
        TrattaCampi(TIPO, ListFields, "AN_SCADENZA_2", DataScad_DispositiviProtezIndividuale, Conv("01/01/2000", VariantType.Empty, ""), 10, "Consegna DPI" & vbCrLf & "Data in cui sono stati consegnti i dispositivi di protezione individuale")
        TrattaCampi(TIPO, ListFields, "AN_SCADENZA_3", DataScad_Patentino, Conv("01/01/2000", VariantType.Empty, ""), 10, "Patentino" & vbCrLf & "Data entro la quale effettuare il rinnovo del patentino")
        '
        TrattaCampi(TIPO, ListFields, "AN_NOTE", Note, "", 32000, "Note" & vbCrLf & "Altre note relativa al tipo di collaborazione")
        ' Each line of Note is examined. A line starting "D1:" or "D2:" is parsed as the date for
        ' the medical visit or the PPE deadline, and only when the date already read differs from
        ' the fixed literal. Every other line is kept with vbCrLf appended, so the last line also
        ' ends with a break. For example, "D1:xx" CRLF "Hello" becomes "Hello" CRLF, and the D1
        ' line is removed from Note.
        If TIPO = ClsB_Base.DBClass.TipoTrattaCampi.Legge_Campi_dal_Blob Then
            'Compatibilità con Data di scadenza scritti su Note secondo il formato D1:dd/mm/yyyy..D2:...
            Dim NewNote As String = ""
            Dim NRR As Integer = NRigheCampoMemo(Note)
            For NR As Integer = 1 To NRR
                Dim TXT As String = RigaCampoMemo(Note, NR)
                ' Lines shorter than three characters yield a shorter prefix and fall through to
                ' the kept branch.
                Dim PChar As String = Mid(TXT, 1, 3)
                If PChar = "D1:" Then
                    If DataScad_VisitaMedica <> #1/1/2010# Then
                        DataScad_VisitaMedica = Conv(Mid(TXT, 4), VariantType.Date, "")
                    End If
                ElseIf PChar = "D2:" Then
                    If DataScad_DispositiviProtezIndividuale <> #1/1/2010# Then
                        DataScad_DispositiviProtezIndividuale = Conv(Mid(TXT, 4), VariantType.Date, "")
                    End If
                Else
                    NewNote &= TXT & vbCrLf
                End If
            Next
            Note = NewNote
        End If
        '
        Etichetta = "Turni che possono essere svolti dal collaboratore"
        ' Only elements 1 to 9 of Tur are bound, to AN_TUR1..AN_TUR9; element 0 is never read or
        ' written here.
        TrattaCampi(TIPO, ListFields, "AN_TUR1", Tur(1), "", 3, "Turno 1" & vbCrLf & Etichetta)
        TrattaCampi(TIPO, ListFields, "AN_TUR2", Tur(2), "", 3, "Turno 2" & vbCrLf & Etichetta)
        TrattaCampi(TIPO, ListFields, "AN_TUR3", Tur(3), "", 3, "Turno 3" & vbCrLf & Etichetta)
        TrattaCampi(TIPO, ListFields, "AN_TUR4", Tur(4), "", 3, "Turno 4" & vbCrLf & Etichetta)
        TrattaCampi(TIPO, ListFields, "AN_TUR5", Tur(5), "", 3, "Turno 5" & vbCrLf & Etichetta)
        TrattaCampi(TIPO, ListFields, "AN_TUR6", Tur(6), "", 3, "Turno 6" & vbCrLf & Etichetta)
        TrattaCampi(TIPO, ListFields, "AN_TUR7", Tur(7), "", 3, "Turno 7" & vbCrLf & Etichetta)
        TrattaCampi(TIPO, ListFields, "AN_TUR8", Tur(8), "", 3, "Turno 8" & vbCrLf & Etichetta)
        TrattaCampi(TIPO, ListFields, "AN_TUR9", Tur(9), "", 3, "Turno 9" & vbCrLf & Etichetta)
        ' The weekly and periodic rotation codes are bound with a length of 32000, the same as the
        ' free-text columns.
        TrattaCampi(TIPO, ListFields, "AN_SEQSET", COD_SEQSET, "", 32000, "Sequanza Settimanale" & vbCrLf & "Sequenza di turni definiti attraverso una programmazione settimanale")    'Sobrascrive la durata giornaliera minuto non lavorativo in turni settimanali
        TrattaCampi(TIPO, ListFields, "AN_PRGTURNI", COD_PRGTURNI, "", 32000, "Progr.Turni" & vbCrLf & "Sequenza di rotazione turni definiti su un numero di gironi variabili")       'Sobrascrive la durata giornaliera minuto non lavorativo in turni periodici
        '
        Dim Etich2 As String = "Collaborazione PartTime indeterminata o per un periodo predefinito"
        ' Bound with only a default of 0, so no length or label is passed for this column.
        TrattaCampi(TIPO, ListFields, "AN_PLUSORARIO", PlusOrario, 0)
        ' PartTime defaults to 1, so a fresh record has the full daily minutes. PartTime1 and
        ' PartTime2 default to 0, so they stay inactive until they are set.
        TrattaCampi(TIPO, ListFields, "AN_PARTTIME", PartTime, 1, 5, "PartTime" & vbCrLf & Etich2)
        TrattaCampi(TIPO, ListFields, "AN_PARTTIME1", PartTime1, 0, 5, "PartTime 1" & vbCrLf & Etich2)
        TrattaCampi(TIPO, ListFields, "AN_PARTTIME1_DAL", PartTime1_Dal, Conv("01/01/2000", VariantType.Empty, ""), 10, "Inizio PartTime 1" & vbCrLf & Etich2)
        TrattaCampi(TIPO, ListFields, "AN_PARTTIME1_AL", PartTime1_Al, Conv("01/01/2000", VariantType.Empty, ""), 10, "Fine PartTime 1" & vbCrLf & Etich2)
        TrattaCampi(TIPO, ListFields, "AN_PARTTIME2", PartTime2, 0, 5, "PartTime 2" & vbCrLf & Etich2)
        TrattaCampi(TIPO, ListFields, "AN_PARTTIME2_DAL", PartTime2_Dal, Conv("01/01/2000", VariantType.Empty, ""), 10, "Inizio PartTime 2" & vbCrLf & Etich2)
        TrattaCampi(TIPO, ListFields, "AN_PARTTIME2_AL", PartTime2_Al, Conv("01/01/2000", VariantType.Empty, ""), 10, "Fine PartTime 2" & vbCrLf & Etich2)
        '
        TrattaCampi(TIPO, ListFields, "AN_PAG_FESTNG", PAG_FESTNG, False, 10, "Festivita non Godute in Pagamento" & vbCrLf & "Comunica al software Paghe i giorni di festività non goduti")
        ' Overtime payment defaults to True, while holiday and on-call payment default to False.
        TrattaCampi(TIPO, ListFields, "AN_PAG_STRAORD", PAG_STRAORD, True, 10, "Straordinario in Pagamento" & vbCrLf & "Le ore eccedenti il turno stabilito vengono messe in pagamento come straordinario")
        TrattaCampi(TIPO, ListFields, "AN_PAG_REPER", PAG_REPER, False, 10, "Reperibilità in Pagamento" & vbCrLf & "La reperibilità maturata viene messa in pagamento con una causale particolare")
        '
        TrattaCampi(TIPO, ListFields, "AN_TURNNOT", TURNNOT, False, 10, "Turnista Notturno" & vbCrLf & "Il collaboratore può eseguire turni notturni" & vbCrLf & "La mancata timbratura di uscita entro le 24.00 è da considerarsi turno notturno.")
        'I valori Prima..VALL definiti su file trs vengono ridefiniti in base a tali parametri
        '  SOSTITUISCE: dal contratto di assunzione (moltiplicato mensilmente per 12/52)
        '  SI RIFERISCE: *ALLA SETTIMANA, PER RIDEFINIRE I VALORI SU FILE TRS (ALLA RIGA VALUNIT CHE RIPORTA ORE PER GIORNO *FISSO, NON RIDEFINITO) (*OPPURE ALLA SETTIMANA VARIABILE, SOLO X ANNO 2022 PER PASSAGGIO AD ORARIO SU 5 GIORNI *FISSO)
        '  VALIDO DAL - AL
        '  ESCLUSIONE PER DATA/TIPO DI COLLABORAZIONE
        TrattaCampi(TIPO, ListFields, "AN_GGFERIE", GGFERIE, 0, 5, "GG Ferie/Anno" & vbCrLf & "Giorni di ferie annuali previste dal contratto di collaborazione")
        ' The label allows 5 or 6. MinutiDaFare enforces that range by clamping rather than by
        ' validation.
        TrattaCampi(TIPO, ListFields, "AN_GGLAV", GGLAV, 0, 5, "Giorni lavorativi settimanali" & vbCrLf & "Può assumere i valori 5 o 6 (anche se il turno ruota su 7 giorni)" & vbCrLf & "Se uguale a 5 considera di riposo sia i giorni festivi che i sabati" & vbCrLf & "Se uguale a 6 considera di riposo solo i giorni festivi")
        TrattaCampi(TIPO, ListFields, "AN_MINLAV", MINLAV, 0, 5, "Minuti Lavorati/Settimana" & vbCrLf & "Numero di minuti settimanali previsti dal contratto di collaborazione")
        TrattaCampi(TIPO, ListFields, "AN_MAXORESETT", MAXORESETT, 0, 5, "Massimo Minuti Settimanali" & vbCrLf & "Limite massimo di minuti settimanali lavorabili consentiti dal contratto di collaborazione")
        TrattaCampi(TIPO, ListFields, "AN_MINMAXSTRANNO", MINMAXSTRANNO, 0, 5, "Massimo Minuti di Straord. Pagati/Anno" & vbCrLf & "Tetto Massimo di minuti di lavoro straordinario pagati nell'arco dell'anno")
        TrattaCampi(TIPO, ListFields, "AN_MINARROTPAGSTR", MINARROTPAGSTR, 0, 5, "Minimo Minuti Straord. Pagati" & vbCrLf & "Tetto minimo di minuti eccedenti il turno previsto affinchè possano essere considerati minuti di lavoro straordinario")
        '
        TrattaCampi(TIPO, ListFields, "AN_ORDINE_AGEN31", ORDINE_AGEN31)
        '
        TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")
    End Sub
    ''' <summary>
    ''' Starts from the bare table name and passes the growing clause through the base helper once
    ''' per lookup alias, with its join condition: cost centre, qualification and clock. It then
    ''' prefixes "FROM", so the result always begins "FROM CA_ANAG".
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim OK As String = Table
        OK = ComponiFromJoin_TestLinkTable_Master(OK, "AN_DALRIVIK", Table & ".AN_DALRIVIK = AN_DALRIVIK.AN_COD")
        OK = ComponiFromJoin_TestLinkTable_Master(OK, "TA_QUAL", Table & ".AN_QUAL = TA_QUAL.TA_COD")
        OK = ComponiFromJoin_TestLinkTable_Master(OK, "TA_OROLOGIO", Table & ".AN_OROLOGIO = TA_OROLOGIO.TA_COD")
        '
        OK = "FROM " & OK
        Return OK
    End Function
    ''' <summary>
    ''' A non-empty CodInput replaces the current key before saving. Otherwise the existing key is
    ''' kept, and an empty or "*INS*" key gets a new progressive in Salva_SettaProprietaClasse. The
    ''' return value is what Salva_Stop gives for DBCLASS_ULTERR.
    ''' </summary>
    Public Function Salva( _
                            Optional ByVal NoVerify As Boolean = True, _
                            Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, _
                            Optional ByVal LabelValidate As Object = Nothing, _
                            Optional ByVal CodInput As String = "" _
                            ) As Integer
        If CodInput <> "" Then
            _Codice = CodInput
        End If
        '
        Salva_Start(NoVerify, DBM, LabelValidate)
        Return Salva_Stop(DBCLASS_ULTERR)
    End Function
    ''' <summary>
    ''' Elimina_Start runs before the key is set from CodInput, and the deletion result comes from
    ''' Elimina_Stop with DBCLASS_ULTERR.
    ''' </summary>
    Public Function Elimina(ByVal CodInput As String, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing) As Integer
        Elimina_Start(LabelValidate)
        _Codice = CodInput
        '
        If DeleteDetails Then
        End If
        '
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function
    ''' <summary>
    ''' The error flag and text are reset first, so a previous save's errors do not leak into this
    ''' one. Each failed rule adds its message through ErroreValidazione, and the flag is tested at
    ''' the end.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        If DatiAnag.RagSoc = "" Then
            ErroreValidazione("Ragione Sociale mancante")
        End If
        If DALRIVIK = "" Then
            ErroreValidazione("Centro di Costo mancante")
        End If
        ' The fiscal code is checked only when present. The email check runs even on an empty
        ' address.
        If CodFiscale <> "" Then
            If Not ControllaCFis(CodFiscale) Then
                ErroreValidazione("Codice Fiscale non corretto")
            End If
        End If
        If Not ControllaEmail(DatiAnag.EMail) Then
            ErroreValidazione("Indirizzo EMail non corretto (non deve contenere spazi)")
        End If
        ' Catches values entered as hours. For example, 36 is rejected, while 2160 (36 hours times
        ' 60) and 0 both pass.
        If MINLAV > 0 And MINLAV < 60 Then
            ErroreValidazione("Minuti lavorativi settimanali non corretti (il valore deve essere espresso in minuti, non in ore)")
        End If
        ' Characters 2–3 equal to ":\" mark a drive-letter path: "C:\img\a.jpg" matches, while
        ' "./foto/a.jpg" gives "/f" and passes.
        If Mid(Foto, 2, 2) = ":\" Then
            ErroreValidazione("Il nome del file Foto non può essere un Indirizzo assoluto. Impostare './[nomecartella]/[nomefile]'")
        End If
        ' The existence check is skipped for an empty file name.
        If Foto <> "" And Not ClsB_Base.IO.IOExist(Foto) Then
            ErroreValidazione("Il file Foto non esiste")
        End If
        If ValidateOnError Then
            Salva_ValidaClasse = ClsB_Base.DBClass.RitornoFunzioni.ERRORE_CONTROLLO_DATI
        Else
        End If
    End Function
    ''' <summary>
    ''' Reads the next progressive for "DI" from TA_PRGEST through Gea, stores it as the key and
    ''' returns it.
    ''' </summary>
    Public Function AssegnaProgr() As String
        _Codice = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "DI", True, 0, 0)
        AssegnaProgr = _Codice
    End Function
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        ' An empty key or the "*INS*" placeholder triggers allocation. If allocation still leaves
        ' it empty or "*INS*", the method returns the missing-key error and nothing else is
        ' touched.
        If _Codice = "" Or _Codice = "*INS*" Then
            _Codice = AssegnaProgr()
        End If
        If _Codice = "" Or _Codice = "*INS*" Then
            Salva_SettaProprietaClasse = ClsB_Base.DBClass.RitornoFunzioni.ERRORE_CAMPI_CHIAVE_MANCANTI
        Else
            ' A drive-letter photo path is turned into a path relative to APPLICATION_PATH before
            ' saving.
            If Mid(Foto, 2, 2) = ":\" Then
                Foto = ClsB_Base.IO.IOFileAbs2Rel(Foto, ClsB_Base.Global.APPLICATION_PATH)
            End If
            DataUltMod = Now
        End If
    End Function
    ''' <summary>
    ''' Read-only. The key changes only through the constructor, Salva's CodInput, Elimina or
    ''' AssegnaProgr.
    ''' </summary>
    ReadOnly Property Codice() As String
        Get
            Codice = _Codice
        End Get
    End Property
    '
    Protected Overrides Sub Print_LoadModuleCollection_DefaultValue(ByVal CM As ClsB_Base.DbClass_Module, ByVal NameOfPrint As String)
        ' Default print layout: a constant title in Arial 16, then the code and photo columns at
        ' fixed positions. The base helper at the end adds the rest of the module.
        SetPrintFieldValue("CONST.Stampa Scheda Anagrafica Collaboratore", 1, 1, 15, 2, 0, 1, 0, "Intestazione Stampa", 0, False, "Arial", 16)
        'Visualizza su Ogni page
        'Serie di Righe
        SetPrintFieldValue(Table & ".AN_COD", 1, 2, 5, 2.8, 0, 1, 0, "Cod.", 0, True, , 0, True, True)
        SetPrintFieldValue(Table & ".AN_FOTO", 18.2, 1, 20, 2.8, 0, 1, 0, "Foto", 1, True, , 0, True, True)
        '
        Print_LoadModuleCollection_DefaultValue_DBClass(CM, NameOfPrint)
    End Sub
    ''' <summary>
    ''' Returns 0 on a holiday, as judged by IsFestivo, and also when any exception is raised.
    ''' Otherwise it starts from Gea.GBL_ORELAV times 60, for example 8 hours giving 480. Each
    ''' active part-time fraction recomputes from that full base rather than from the previous
    ''' result, and Int truncates: 480 × 0.5 = 240, and 480 × 0.333 = 159.84 gives 159. Sunday gets
    ''' no case of its own here beyond what IsFestivo returns.
    ''' </summary>
    Public Function MinutiDaFare(ByVal DataPr As Date) As Integer
        MinutiDaFare = 0
        Try
            Dim FESTIVO = IsFestivo(DataPr)
            Dim OreDaFare As Integer = 0
            If Not FESTIVO Then
                OreDaFare = Gea.GBL_ORELAV * 60
                If PartTime <> 0 Then
                    OreDaFare = Gea.GBL_ORELAV * 60
                    OreDaFare = Int(OreDaFare * PartTime)
                End If
                If PartTime1 <> 0 And PartTime1_Dal <= DataPr And PartTime1_Al >= DataPr Then
                    OreDaFare = Gea.GBL_ORELAV * 60
                    OreDaFare = Int(OreDaFare * PartTime1)
                End If
                If PartTime2 <> 0 And PartTime2_Dal <= DataPr And PartTime2_Al >= DataPr Then
                    OreDaFare = Gea.GBL_ORELAV * 60
                    OreDaFare = Int(OreDaFare * PartTime2)
                End If
                '
                Dim GG As Integer = Gea.GBL_GGLAV
                ' GG takes the record's GGLAV when set and otherwise the global value, then is
                ' forced into 5..6. For example, 7 becomes 6 and 4 becomes 5.
                If GGLAV > 0 Then GG = GGLAV
                If GG < 5 Then GG = 5
                If GG > 6 Then GG = 6
                ' Contract minutes override every part-time result. For example, 2400 / 5 = 480,
                ' and 2000 / 6 = 333.33 is stored in the Integer as 333.
                If MINLAV > 0 Then OreDaFare = Conv(MINLAV / GG, VariantType.Single, "")
                ' With a 5-day week every Saturday yields 0, even when MINLAV is set.
                If GG = 5 And DataPr.DayOfWeek = DayOfWeek.Saturday Then OreDaFare = 0
                MinutiDaFare = OreDaFare
            End If
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Returns the AN_COD of the first row whose AN_UTENTEWINDOWS equals the given name, after
    ''' passing the value through CSQL. It returns "" when no row matches or any error occurs, and
    ''' with duplicates it returns only the first row read.
    ''' </summary>
    Public Function GetIDFromWindowsUser(ByVal WINUSER As String) As String
        GetIDFromWindowsUser = ""
        Try
            Dim DBRPR As New ClsB_Base.DBReader(Nothing, Nothing, "SELECT AN_COD FROM " & Table & " WHERE AN_UTENTEWINDOWS = " & ClsB_Base.DBFunct.CSQL(WINUSER))
            If DBRPR.Read Then
                GetIDFromWindowsUser = Conv(DBRPR.FieldValue("AN_COD"), VariantType.String, "")
            End If
            DBRPR.Close()
            DBRPR = Nothing
        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Same lookup on AN_COGNOME, which holds the full "Cognome e Nome" text. The match is on the
    ''' whole value, so a surname alone does not find a row stored with the first name too.
    ''' </summary>
    Public Function GetIDFromNome(ByVal WNome As String) As String
        GetIDFromNome = ""
        Try
            Dim DBRPR As New ClsB_Base.DBReader(Nothing, Nothing, "SELECT AN_COD FROM " & Table & " WHERE AN_COGNOME = " & ClsB_Base.DBFunct.CSQL(WNome))
            If DBRPR.Read Then
                GetIDFromNome = Conv(DBRPR.FieldValue("AN_COD"), VariantType.String, "")
            End If
            DBRPR.Close()
            DBRPR = Nothing
        Catch ex As Exception
        End Try
    End Function
End Class
