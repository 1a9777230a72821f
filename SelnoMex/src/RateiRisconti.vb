' Reads, saves and deletes one row of MC_RATEI_RISCONTI through the DBClass base. The constructor
' names the table and loads the row when given a code. The two TrattaLista overrides map each
' public member to a column, and the base's Salva/Elimina Start–Stop sequence calls the validation
' and code-assignment hooks. Importo, spread over DataComp_In..DataComp_Fin, is split by year
' through Gea.CalcolaImportoCompetenza. That split is returned as text, added as a ListView
' column, or posted at year close as a movement and its next-day reversal.
Imports ClsB_Base
Imports LormeTo
Imports System.Windows.Forms
Imports System.Data.SqlClient

Public Class RateiRisconti
    Inherits ClsB_Base.DBClass
    ''' <summary>
    ''' The key. Outside code cannot set it directly; only the constructor, Elimina, Salva's
    ''' CodInput or AssegnaProgr change it.
    ''' </summary>
    Private _Codice As String
    Public ReadOnly Property Codice() As String
        Get
            Return _Codice
        End Get
    End Property
    Public Descrizione As String    'Size:40
    Public PagAntPost As Int32      '1=Posticipato  2=Anticipato
    Public CostoRicavo As Int32     '1=Ricavo  2=Costo
    Public CliFor As String
    Public CliFor_Desc As String
    ''' <summary>
    ''' Its Serie, Numero, Ext and Data members are mapped to four separate columns in
    ''' TrattaListaCampi.
    ''' </summary>
    Public Fatt_Acq As GEA_Numero_Esterno   'Size:5
    Public Conto As String
    Public Conto_Desc As String
    Public Importo As Double
    Public DataComp_In As Date
    Public DataComp_Fin As Date
    Public Note As String
    Public RIFMOVCONT_ACQ As String


    ''' <summary>
    ''' _Codice is set after Elimina_Start, so the delete uses the code passed in. The result is
    ''' whatever Elimina_Stop returns for DBCLASS_ULTERR.
    ''' </summary>
    Public Function Elimina(CodInput As String, Optional NOT_USED As Boolean = True, Optional LabelValidate As Object = Nothing, Optional NoVerify As Boolean = True) As Int32
        Call Elimina_Start(LabelValidate)
        _Codice = CodInput
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function
    ''' <summary>
    ''' SetPropertiesDefault runs before Table is assigned. An empty code leaves a new, unread
    ''' object. The description text is fixed here, so a code assigned later by AssegnaProgr does
    ''' not appear in it.
    ''' </summary>
    Public Sub New(Optional CodInput As String = "")
        MyBase.SetPropertiesDefault()
        Table = "MC_RATEI_RISCONTI"
        _Codice = CodInput
        DescrizioneOggettoDBClass = "Rateo/Risconto Codice " & _Codice
        If _Codice <> "" Then Call ReadTable()
    End Sub
    Protected Overrides Sub TrattaListaChiavi(TIPO As TipoTrattaCampi)
        Call TrattaCampi(TIPO, ListPrimaryKeys, "MC_COD", _Codice, "", 5, "Codice")
    End Sub
    Protected Overrides Sub TrattaListaCampi(TIPO As TipoTrattaCampi)
        Call TrattaCampi(TIPO, ListFields, "MC_DESCRI", Descrizione, "", 40, "Descrizione")
        Call TrattaCampi(TIPO, ListFields, "MC_PAG_ANT_POST", PagAntPost, 0, 10, "Pag.Ant./Post.")
        Call TrattaCampi(TIPO, ListFields, "MC_COSTO_RICAVO", CostoRicavo, 0, 10, "Costo/Ricavo")
        'campi diretti
        Call TrattaCampi(TIPO, ListFields, "MC_CLIFOR", CliFor, "", 5, "Cod.Fornitore")
        'campi in join (+dovrebbero esserci i campi diretti collegati ad andi padre che usati. il join viene aggiunto in automatico se serve per dare il nome... che pero e' su tabb padre)
        Call TrattaCampi(TIPO, ListFields, "AN_RAGSOC", CliFor_Desc, "", 25, "Fornitore", "AN_ANAG", "", True)
        Call TrattaCampi(TIPO, ListFields, "MC_TIPODOC", Fatt_Acq.Serie, "", 1, "Serie Fatt.Acq.")
        Call TrattaCampi(TIPO, ListFields, "MC_NUMDOC", Fatt_Acq.Numero, 0, 10, "Numero Fatt.Acq.")
        Call TrattaCampi(TIPO, ListFields, "MC_TIPOEXT", Fatt_Acq.Ext, "", 50, "Estensione Fatt.Acq.")
        Call TrattaCampi(TIPO, ListFields, "MC_DATADOC", Fatt_Acq.Data, Now, 10, "Data Fatt.Acq.")
        Call TrattaCampi(TIPO, ListFields, "MC_CONTO", Conto, "", 9, "Conto")
        ' PC_DESCR comes from PC_PIANOCONTI, which ComponiFromJoin links through MC_CONTO.
        Call TrattaCampi(TIPO, ListFields, "PC_DESCR", Conto_Desc, "", 25, "Descrizione Conto", "PC_PIANOCONTI", "", True)
        Call TrattaCampi(TIPO, ListFields, "MC_IMPORTO", Importo, 0, 10, "Importo Acquisto")
        Call TrattaCampi(TIPO, ListFields, "MC_DATACOMP_INIZ", DataComp_In, Now, 10, "Da Data Comp.")
        Call TrattaCampi(TIPO, ListFields, "MC_DATACOMP_FIN", DataComp_Fin, Now, 10, "A Data Comp.")
        Call TrattaCampi(TIPO, ListFields, "MC_NOTE", Note, "", 32000, "Note")
        Call TrattaCampi(TIPO, ListFields, "MC_RIFMOVCONT_ACQ", RIFMOVCONT_ACQ, 0, 32000, "")
    End Sub
    ''' <summary>
    ''' Both checks always run. An empty Conto or an Importo of exactly 0 fails, and a negative
    ''' Importo passes. The method returns 3 if ValidateOnError ends up set and 0 otherwise.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Int32
        ValidateOnError = False : ValidateError = ""
        'Controlli

        If Conto = "" Then Call ErroreValidazione("Conto mancante", "")
        If Importo = 0 Then Call ErroreValidazione("Inserire l'importo", "")

        If ValidateOnError Then Return 3 Else Return 0
    End Function
    Public Function AssegnaProgr() As String
        ' Takes the next progressive from TA_PRGEST under key "AF" and overwrites any existing
        ' code.
        _Codice = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "AF", True, 0, 0)
        Return _Codice
    End Function
    Protected Overrides Function Salva_SettaProprietaClasse() As Int32
        ' "*INS*" is treated like an empty code. If no code can be obtained, DbCommandFailed is
        ' returned so the save does not proceed.
        If _Codice = "" Or _Codice = "*INS*" Then _Codice = AssegnaProgr()
        If _Codice = "" Then Return ErrInt.DbCommandFailed

        Return 0
    End Function

    Public Function Salva(Optional NoVerify As Boolean = True, Optional DBM As DBMaster = Nothing, Optional LabelValidate As Object = Nothing, Optional CodInput As String = "") As Integer
        ' CodInput must be applied before Salva_Start so that the save uses that key.
        If CodInput <> "" Then _Codice = CodInput
        Call Salva_Start(NoVerify, DBM, LabelValidate)
        DBCLASS_ULTERR = Salva_Stop(DBCLASS_ULTERR)
        If DBCLASS_ULTERR = 0 Then
            If RIFMOVCONT_ACQ <> 0 Then
            End If
        End If
        Return DBCLASS_ULTERR
    End Function


    ''' <summary>
    ''' Builds one line per calendar year from DataComp_In's year to DataComp_Fin's year, each
    ''' formatted as "date;;amount" followed by CRLF. If the end year is before the start year, the
    ''' loop never runs and the result is "".
    ''' </summary>
    Public Function CONT02DT_TestoRipartizione() As String
        Dim ret As String = ""
        Dim TotAss As Double = 0
        Dim annoin As Long
        Dim annofi As Long
        Dim Impo As Double

        annoin = DataComp_In.Year
        annofi = DataComp_Fin.Year

        For anno As Long = annoin To annofi
            Dim dtin As Date
            Dim dtfi As Date
            ' The first slice starts at DataComp_In and every other slice at 01/01 of its year.
            ' The text is parsed by Conv, so the day/month order depends on Conv.
            If anno = DataComp_In.Year Then
                dtin = Conv(DataComp_In, VariantType.Date, "")
            Else
                dtin = Conv("01/01/" & anno, VariantType.Date, "")
            End If
            If anno = DataComp_Fin.Year Then
                dtfi = Conv(DataComp_Fin, VariantType.Date, "")
            Else
                dtfi = Conv("31/12/" & anno, VariantType.Date, "")
            End If

            ' The share is always computed over the whole interval for the year dtfi.Year, which
            ' equals anno. dtin plays no part in the amount.
            Impo = Gea.CalcolaImportoCompetenza(Conv(Importo, VariantType.Double, ""), Conv(DataComp_In, VariantType.Date, ""), Conv(DataComp_Fin, VariantType.Date, ""), Conv(dtfi.Year, VariantType.Long, ""))


            ' The last year receives Importo minus what earlier years took, so the lines sum
            ' exactly to Importo despite rounding. For example, earlier shares of 300 and 600 on
            ' Importo 1200 leave 300 for the final line.
            If anno = DataComp_Fin.Year Then
                'Ultimo giro ci metto il resto, il resto compreso nell'ultimo impo
                Impo = Importo - TotAss
            Else
                'totassegnato
                TotAss += Impo
            End If

            ' The final line is dated at the interval end, and every other line at its slice
            ' start.
            If anno = DataComp_Fin.Year Then
                ret += Conv(dtfi, VariantType.String, "")
            Else
                ret += Conv(dtin, VariantType.String, "")
            End If
            ret += ";"
            ' This empty causale field keeps three fields per line.
            ret += Conv("", VariantType.String, "") 'causale
            ret += ";"
            ret += Conv(Impo, VariantType.String, "")
            ret += vbCrLf 'righe
        Next anno

        Return ret
    End Function

    ''' <summary>
    ''' Starts from the bare table name and adds links to AN_ANAG on MC_CLIFOR and to PC_PIANOCONTI
    ''' on MC_CONTO. This supplies the join columns AN_RAGSOC and PC_DESCR.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim ret As String = Table
        ret = ComponiFromJoin_TestLinkTable_Master(ret, "AN_ANAG", Table & ".MC_CLIFOR = AN_ANAG.AN_COD")
        ret = ComponiFromJoin_TestLinkTable_Master(ret, "PC_PIANOCONTI", Table & ".MC_CONTO = PC_PIANOCONTI.PC_COD")
        ret = "FROM " & ret
        Return ret
    End Function
    ''' <summary>
    ''' Treats each item's Text as a code and loads a fresh RateiRisconti per row, which means one
    ''' read per item. If an exception occurs, its message is shown, and the added column and any
    ''' subitems already filled remain.
    ''' </summary>
    Public Sub ListView_AggiungiColonne(ListView1 As ListView, DataChiusura As Date)
        Try
            ListView1.Columns.Add("Val.Annuale", 80, HorizontalAlignment.Right)
            For Each lvi As ListViewItem In ListView1.Items
                Dim Cod As String = ""
                Cod = lvi.Text
                Dim RR As New RateiRisconti(Cod)
                lvi.SubItems.Add(String.Format(GetGBL_FORMAT_DOUBLE_S(), RR.ImportoAnno(DataChiusura)))
            Next
            Dim l As New Log("Caricata ListView Ratei/Risconti. Oggetto " & Me.GetType.ToString, Log.LogType.LTInfo, "", #1/1/1900#, "")
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the share of Importo that falls in DataChiusura's calendar year.
    ''' </summary>
    Public Function ImportoAnno(DataChiusura As Date) As Double
        Return Gea.CalcolaImportoCompetenza(Conv(Importo, VariantType.Double, ""), Conv(DataComp_In, VariantType.Date, ""), Conv(DataComp_Fin, VariantType.Date, ""), Conv(DataChiusura.Year, VariantType.Long, ""))
    End Function
    ''' <summary>
    ''' Only a positive rounded remainder posts anything. For example, Importo 1000 with a year
    ''' share of 400 leaves 600. That 600 is posted dated DataChiusura, and then again the day after
    ''' with Dare and Avere accounts swapped.
    ''' </summary>
    Public Sub InsertMovContChiusuraAnno(DataChiusura As Date)
        Dim ImponibileAnno As Double = Gea.CalcolaImportoCompetenza(Conv(Importo, VariantType.Double, ""), Conv(DataComp_In, VariantType.Date, ""), Conv(DataComp_Fin, VariantType.Date, ""), Conv(DataChiusura.Year, VariantType.Long, ""))
        Dim RestoImponibile As Double = Arrotonda(Importo - ImponibileAnno, Gea.GBL_ARROTONDAMENTO_EURO, False)
        If RestoImponibile > 0 Then
            'solo attivi e passivi, se capitasse entrate e uscite vanno sempre con movimenti di prima nota.
            'Altra idea era di usare sco_pag come e sco_pre per altre aziende
            Dim CausaleContab As String = Gea.GBL_CAUSCONT_RATEI_PASSIVI
            ' CostoRicavo 1 selects the attivi causale, and any other value selects passivi.
            If CostoRicavo = 1 Then
                CausaleContab = Gea.GBL_CAUSCONT_RATEI_ATTIVI
            End If

            Dim DescriMC As String = "Risconto"
            If PagAntPost = 1 Then
                DescriMC = "Rateo"
            End If

            ' Both sides start at Conto. When CostoRicavo is 1, only the Avere side becomes a
            ' passive ratei/risconti account. Otherwise only the Dare side becomes an active one.
            ' PagAntPost 1 picks the ratei account and any other value picks risconti.
            Dim ContoDareMov As String = Conto
            Dim ContoAvereMov As String = Conto
            Select Case CostoRicavo
                Case 1
                    If PagAntPost = 1 Then
                        ContoAvereMov = Gea.GBL_CONTORATEI_PASSIVI
                    Else
                        ContoAvereMov = Gea.GBL_CONTORISCONTI_PASSIVI
                    End If
                Case Else
                    If PagAntPost = 1 Then
                        ContoDareMov = Gea.GBL_CONTORATEI_ATTIVI
                    Else
                        ContoDareMov = Gea.GBL_CONTORISCONTI_ATTIVI
                    End If
            End Select
            'Movimento Anno
            Dim Riga As New MovimentiContabilita_Riga
            ' Each movement draws its own progressive from TA_PRGEST under key "MC".
            Dim MCID As Integer = CInt(Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True, 0, 0))
            Dim MC As New MovimentoContabilita(MCID, True, Nothing, Me, False, Nothing, Nothing)
            MC.Causale = CausaleContab
            MC.Descri = DescriMC & " " & Descrizione
            MC.DataComp = DataChiusura
            MC.DataReg = DataChiusura
            ' Removes any rows the constructor left, so each movement has exactly the two rows
            ' added below.
            Call ClearCollection(MC.MovimentiContabilita_Righe)
            Riga.SetDefault() : Riga.CodPC = ContoDareMov : Riga.ImpDare = RestoImponibile : MC.MovimentiContabilita_Righe.Add(Riga)
            Riga.SetDefault() : Riga.CodPC = ContoAvereMov : Riga.ImpAvere = RestoImponibile : MC.MovimentiContabilita_Righe.Add(Riga)
            ' A failed first save stops here, so the reversal is never posted without the first
            ' movement.
            If MC.Salva(True, Nothing, Nothing, 0, True) <> 0 Then Exit Sub
            'Movimento Anno Prossimo
            MCID = CInt(Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True, 0, 0))
            MC = New MovimentoContabilita(MCID, True, Nothing, Me, False, Nothing, Nothing)
            MC.Causale = CausaleContab
            MC.Descri = DescriMC & " " & Descrizione
            MC.DataComp = DataChiusura.AddDays(1)
            MC.DataReg = DataChiusura.AddDays(1)
            Call ClearCollection(MC.MovimentiContabilita_Righe)
            ' Same amount with the accounts swapped, which reverses the first movement's effect on
            ' the two accounts.
            Riga.SetDefault() : Riga.CodPC = ContoAvereMov : Riga.ImpDare = RestoImponibile : MC.MovimentiContabilita_Righe.Add(Riga)
            Riga.SetDefault() : Riga.CodPC = ContoDareMov : Riga.ImpAvere = RestoImponibile : MC.MovimentiContabilita_Righe.Add(Riga)
            ' The result of this second save is not checked.
            MC.Salva(True, Nothing, Nothing, 0, True)
        End If
    End Sub
End Class
