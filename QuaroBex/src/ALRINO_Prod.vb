' Computes requirements into two work tables and turns shortages into supplier orders.
' UCWPF_SLV_CalcolaFabbisogno clears FC_DISPONIBILITA and FC_COMMESSE. It loads stock and open
' supplier-order residuals as availability, and open customer-order residuals as requirements.
' Then, over up to ten bill-of-materials levels, it lets UCWPF_SLV_CalcolaFabbisogno_TogliQTA
' allocate availability, marks what stays uncovered and optionally explodes it into components. A
' module-level counter numbers OC_PROGRRIGA across both methods. The list-view and purchase-order
' methods read FC_COMMESSE as the last calculation left it.
Imports ClsB_Base
Imports ClsB_BaseUC
Imports LormeTo

Module ALRINO_Prod

#Region "Calcola Fabbisogno"

    ''' <summary>
    ''' Shared OC_PROGRRIGA counter: the main method resets it before loading customer orders, and
    ''' both it and TogliQTA increment it before every FC_COMMESSE insert, so numbers are unique
    ''' within a run because the table is emptied first. Calling TogliQTA on its own continues from
    ''' whatever value is left.
    ''' </summary>
    Private UCWPF_SLV_CalcolaFabbisogno_ProgrRiga_Commesse As Long = 0

    ''' <summary>
    ''' Runs in fixed phases, each in its own Try: clear tables, load stock, load supplier orders,
    ''' load customer orders, allocate and explode level by level, delete marked rows. A failing
    ''' phase is logged through Errore.ManagedInternalError and the next phase still runs on
    ''' whatever was loaded. ProgressBar is set to 1, 25, 50, 75 and 99, then reset with 0. DataEstr
    ''' is the stock reference date, DaDataCons and ADataCons bound planned delivery dates, and
    ''' OrdineCliente above zero limits requirements to one customer order by TO_NUMERO_ES.
    ''' </summary>
    Public Sub UCWPF_SLV_CalcolaFabbisogno(ByVal DataEstr As Date, ByVal DaDataCons As Date, ByVal ADataCons As Date, ByVal Magaz As String, ByVal DistBase As Boolean, Optional ByVal OrdineCliente As Long = 0, Optional ByVal ProgressBar As Object = Nothing)
        Dim Mx As LormeTo.MovimentoMagazzino
        Dim Rsx As DBReader
        Dim RigaInseriteCommesse As Integer
        Dim Sql As String
        Dim Sqlx As String
        Dim ProgrRiga As Integer

        Call ProgressBar_SetValue(ProgressBar, 1)

        ' Dropping the time part keeps stock rows and clamped order dates on whole days, so the
        ' DC_DATADISP <= OC_DATADISP test in TogliQTA compares days only.
        DataEstr = DataEstr.Date

        Try

            Sqlx = ""

            ' Both work tables are rebuilt from scratch on every run; the row numbering of both
            ' tables below assumes they start empty.
            Sqlx = "DELETE FROM FC_COMMESSE"
            ExecuteSQL(Sqlx, Nothing, "", Nothing, False, False, 0)

            Sqlx = "DELETE FROM FC_DISPONIBILITA"
            ExecuteSQL(Sqlx, Nothing, "", Nothing, False, False, 0)

        Catch ex As Exception
            Dim GestErrore As New Errore

            Call GestErrore.ManagedInternalError("", "UCWPF_SLV_CalcolaFabbisogno", 99, "Calcolo Fabbisogno fallito : Tabelle non eliminate. ")

        End Try

        ' DC_PROGRRIGA numbering is shared by stock and supplier-order rows: stock takes 1..n and
        ' supplier rows continue from n+1.
        ProgrRiga = 0

        Try

            Mx = New LormeTo.MovimentoMagazzino
            ' The query text comes from Giacenze_GeneraSelect for the span from a fixed start date
            ' up to DataEstr in warehouse Magaz; each row read supplies MM_CODART, MM_VAR and
            ' GIAC.
            Sql = Mx.Giacenze_GeneraSelect(Conv("01/01/2000", VariantType.Date), DataEstr, Magaz)
            Rsx = New DBReader
            Call Rsx.Open("", Nothing, Sql)

            Do While Rsx.Read()

                ' Only positive stock becomes availability; rows with zero or negative GIAC get no
                ' FC_DISPONIBILITA row, so TogliQTA has no stock row to allocate from for them.
                If Conv(Rsx.FieldValue("GIAC"), VariantType.Single) > 0 Then
                    Dim CodArt As String = Conv(Rsx.FieldValue("MM_CODART"), VariantType.String)
                    Dim MagaGiac As New LormeTo.Maga(CodArt, False)
                    ' The grid quantity string is the first element returned by GetGiacenza_TC for
                    ' the span starting the day after GetGBL_DATACH_MAGAZ and ending at DataEstr;
                    ' it fills DC_QTA_TC while DC_QTA takes GIAC.
                    Dim giac As String = MagaGiac.GetGiacenza_TC(GetGBL_DATACH_MAGAZ().Date.AddDays(1), DataEstr, Conv(Rsx.FieldValue("MM_VAR"), VariantType.String), Magaz)(0)
                    ProgrRiga = ProgrRiga + 1

                    '-----------------------------------------------
                    'RIGA ASSORTEddA NEL CONTENITORE DISPONIBILITA'
                    '-----------------------------------------------
                    Sql = "INSERT INTO FC_DISPONIBILITA (DC_PROGRRIGA, DC_DATADISP,DC_NUMERO,DC_ART,DC_VAR,DC_QTA,DC_QTA_TC,DC_QTAINIZ,DC_QTAINIZ_TC,DC_NOTE) VALUES ("
                    Sql = Sql & CSQL(ProgrRiga, ConvSQL.Lungo) & ", "
                    ' Stock rows are dated DataEstr with DC_NUMERO 0, and that zero is what labels an
                    ' allocation "Disponibile a magazzino". DC_QTAINIZ keeps the starting amount
                    ' while DC_QTA is consumed.
                    Sql = Sql & CSQL(DataEstr, ConvSQL.Data) & ", "
                    Sql = Sql & "0, "
                    Sql = Sql & CSQL(Rsx.FieldValue("MM_CODART"), ConvSQL.Stringa) & ", "
                    Sql = Sql & CSQL(Rsx.FieldValue("MM_VAR"), ConvSQL.Stringa) & ", "
                    Sql = Sql & CSQL(Rsx.FieldValue("GIAC"), ConvSQL.Numero) & ", "
                    Sql = Sql & CSQL(giac, ConvSQL.Stringa) & ", "
                    Sql = Sql & CSQL(Rsx.FieldValue("GIAC"), ConvSQL.Numero) & ", "
                    Sql = Sql & CSQL(giac, ConvSQL.Stringa) & ", "
                    Sql = Sql & CSQL("' '", ConvSQL.Stringa) & ") "

                    Call ExecuteSQL(Sql)

                End If

            Loop

            Call Rsx.Close()
            Rsx = Nothing

            Call ProgressBar_SetValue(ProgressBar, 25)

        Catch ex As Exception
            Dim GestErrore As New Errore

            Call GestErrore.ManagedInternalError("", "UCWPF_SLV_CalcolaFabbisogno", 99, "Calcolo Fabbisogno fallito : Giacenze non Caricate. ")

        End Try

        Try

            ' Second phase: supplier orders (TO_TIPO from GetGBL_TIPOORDINE_ORDFOR) not in the
            ' evaded state and with DO_QTA above DO_QTACONS become future availability, earliest
            ' planned delivery first.
            Sql = "SELECT * FROM OR_DETTAGLIO"
            Sql = Sql & " INNER JOIN OR_TESTATA ON OR_TESTATA.TO_NUMERO = OR_DETTAGLIO.DO_NUMERO "

            Sql = Sql & " WHERE DO_QTA > DO_QTACONS "
            Sql = Sql & " AND (TO_STATO <> " & CSQL(GBL_STATOORDINE_EVASO, ConvSQL.Stringa) & ") "
            Sql = Sql & " AND TO_TIPO = " & CSQL(GetGBL_TIPOORDINE_ORDFOR(), ConvSQL.Stringa)

            ' The delivery window applies only when both bounds look real: a DaDataCons in 2001 or
            ' earlier, or an ADataCons in 2100 or later, turns the filter off, so e.g. passing
            ' Date.MinValue as DaDataCons loads every open line regardless of date.
            If DaDataCons.Year > 2001 And ADataCons.Year < 2100 Then
                Sql = Sql & " AND (DO_DATAPCONS BETWEEN " & CSQL(Conv(DaDataCons, VariantType.Date), ConvSQL.Data)
                Sql = Sql & " AND " & CSQL(Conv(ADataCons, VariantType.Date), ConvSQL.Data)
                Sql = Sql & ")"
            End If

            Sql = Sql & " ORDER BY DO_DATAPCONS"

            Rsx = New DBReader
            Call Rsx.Open("", Nothing, Sql)

            Do While Rsx.Read()

                ' DoEvents keeps the desktop UI responsive during the long loop; web builds skip
                ' it.
                If IsWebProject() = False Then
                    Call System.Windows.Forms.Application.DoEvents()
                End If

                Dim Data_PC As Date = Conv(Rsx.FieldValue("DO_DATAPCONS"), VariantType.Date)
                ' Deliveries already overdue are treated as arriving on DataEstr, the same date as
                ' the stock rows; TogliQTA's ordering by DC_NUMERO then puts the stock row,
                ' numbered 0, before them.
                If Data_PC < DataEstr Then Data_PC = DataEstr
                Data_PC = Data_PC.Date

                Dim QtaArt As New LormeTo.GEA_Quantita
                QtaArt.Qta = Conv(Rsx.FieldValue("DO_QTA"), VariantType.Single)

                Dim QtaArt_Cons As New LormeTo.GEA_Quantita
                QtaArt_Cons.Qta = Conv(Rsx.FieldValue("DO_QTACONS"), VariantType.Single)

                QtaArt.Qta_TC = Conv(Rsx.FieldValue("DO_QTA_TC"), VariantType.String)
                QtaArt_Cons.Qta_TC = Conv(Rsx.FieldValue("DO_QTACONS_TC"), VariantType.String)

                ' The residual still to arrive is ordered minus received, subtracted by
                ' GEAQTA_Sottrae on both the plain and the grid quantity; e.g. DO_QTA 100 and
                ' DO_QTACONS 40 give 60 available.
                QtaArt = GEAQTA_Sottrae(QtaArt, QtaArt_Cons)
                Dim QtaDispo As Single = QtaArt.Qta
                Dim QtaDispoTC As String = QtaArt.Qta_TC

                ' DC_QTA and DC_QTAINIZ both receive this residual; only DC_QTA is later reduced
                ' by TogliQTA, so DC_QTAINIZ keeps the starting amount.
                Dim QtaEvaderePrima As Single = QtaDispo
                Dim QtaEvaderePrimaTC As String = QtaDispoTC
                ProgrRiga = ProgrRiga + 1
                Sql = "INSERT INTO FC_DISPONIBILITA (DC_PROGRRIGA, DC_DATADISP,DC_NUMERO,DC_ART,DC_VAR,DC_QTA,DC_QTA_TC,DC_QTAINIZ,DC_QTAINIZ_TC,DC_NOTE) VALUES ("
                Sql = Sql & CSQL(ProgrRiga, ConvSQL.Lungo) & ", "
                Sql = Sql & CSQL(Data_PC, ConvSQL.Data) & ", "
                ' DC_NUMERO holds the supplier order number; TogliQTA labels any non-zero value as
                ' "In ordine forn. n." followed by that number.
                Sql = Sql & CSQL(Rsx.FieldValue("DO_NUMERO"), ConvSQL.Lungo) & ", "
                Sql = Sql & CSQL(Rsx.FieldValue("DO_ART"), ConvSQL.Stringa) & ", "
                Sql = Sql & CSQL(Rsx.FieldValue("DO_VAR"), ConvSQL.Stringa) & ", "
                Sql = Sql & CSQL(QtaEvaderePrima, ConvSQL.Numero) & ", "
                Sql = Sql & CSQL(QtaEvaderePrimaTC, ConvSQL.Stringa) & ", "
                Sql = Sql & CSQL(QtaEvaderePrima, ConvSQL.Numero) & ", "
                Sql = Sql & CSQL(QtaEvaderePrimaTC, ConvSQL.Stringa) & ", "
                Sql = Sql & CSQL("' '", ConvSQL.Stringa) & ") "

                Call ExecuteSQL(Sql)

            Loop

            Call Rsx.Close()
            Rsx = Nothing

        Catch ex As Exception
            Dim GestErrore As New Errore

            Call GestErrore.ManagedInternalError("", "UCWPF_SLV_CalcolaFabbisogno", 99, "Calcolo Fabbisogno fallito : Ordini Fornitori non Caricati. ")

        End Try

        Call ProgressBar_SetValue(ProgressBar, 50)

        ' Reset here rather than only at declaration, so repeated runs in the same process restart
        ' FC_COMMESSE numbering at 1.
        UCWPF_SLV_CalcolaFabbisogno_ProgrRiga_Commesse = 0

        Try

            ' Third phase: open customer orders (TO_TIPO from GetGBL_TIPOORDINE_ORDINE) become the
            ' level-1 requirements, with the same residual computation and date clamping as
            ' supplier orders.
            Sql = "SELECT * FROM OR_DETTAGLIO"
            Sql = Sql & " INNER JOIN OR_TESTATA ON OR_TESTATA.TO_NUMERO = OR_DETTAGLIO.DO_NUMERO "

            Sql = Sql & " WHERE DO_QTA > DO_QTACONS "
            Sql = Sql & " AND (TO_STATO <> " & CSQL(GBL_STATOORDINE_EVASO, ConvSQL.Stringa) & ") "
            Sql = Sql & " AND TO_TIPO = " & CSQL(GetGBL_TIPOORDINE_ORDINE(), ConvSQL.Stringa)

            ' Only the requirements are narrowed to one customer order; stock and supplier
            ' availability stay unfiltered, so that order still draws on all of it.
            If OrdineCliente > 0 Then Sql = Sql & " AND TO_NUMERO_ES = " & CSQL(OrdineCliente, ConvSQL.Lungo)

            If DaDataCons.Year > 2001 And ADataCons.Year < 2100 Then
                Sql = Sql & " AND (DO_DATAPCONS BETWEEN " & CSQL(Conv(DaDataCons, VariantType.Date), ConvSQL.Data)
                Sql = Sql & " AND " & CSQL(Conv(ADataCons, VariantType.Date), ConvSQL.Data)
                Sql = Sql & ")"
            End If

            Sql = Sql & " ORDER BY DO_DATAPCONS"

            Rsx = New DBReader
            Call Rsx.Open("", Nothing, Sql)

            Do While Rsx.Read()

                If IsWebProject() = False Then
                    Call System.Windows.Forms.Application.DoEvents()
                End If

                Dim Data_PC As Date = Conv(Rsx.FieldValue("DO_DATAPCONS"), VariantType.Date)
                If Data_PC < DataEstr Then Data_PC = DataEstr
                Data_PC = Data_PC.Date

                Dim QtaArt As New LormeTo.GEA_Quantita
                QtaArt.Qta = Conv(Rsx.FieldValue("DO_QTA"), VariantType.Single)

                Dim QtaArt_Cons As New LormeTo.GEA_Quantita
                QtaArt_Cons.Qta = Conv(Rsx.FieldValue("DO_QTACONS"), VariantType.Single)

                QtaArt.Qta_TC = Conv(Rsx.FieldValue("DO_QTA_TC"), VariantType.String)
                QtaArt_Cons.Qta_TC = Conv(Rsx.FieldValue("DO_QTACONS_TC"), VariantType.String)

                QtaArt = GEAQTA_Sottrae(QtaArt, QtaArt_Cons)
                Dim QtaDispo As Single = QtaArt.Qta
                Dim QtaDispoTC As String = QtaArt.Qta_TC

                UCWPF_SLV_CalcolaFabbisogno_ProgrRiga_Commesse += 1
                '-----------------------------------------
                'RIGA ASSORTEddA NEL CONTENITORE FABB. COMMESSE
                '-----------------------------------------
                Sql = "INSERT INTO FC_COMMESSE (OC_PROGRRIGA,OC_NUMERO,OC_ART,OC_VAR,OC_QTA,OC_QTA_TC,OC_DATADISP,OC_RIFER,OC_NOTE) VALUES ("
                Sql = Sql & CSQL(UCWPF_SLV_CalcolaFabbisogno_ProgrRiga_Commesse, ConvSQL.Lungo) & ", "
                Sql = Sql & CSQL(Rsx.FieldValue("DO_NUMERO"), ConvSQL.Lungo) & ", "
                Sql = Sql & CSQL(Rsx.FieldValue("DO_ART"), ConvSQL.Stringa) & ", "
                Sql = Sql & CSQL(Rsx.FieldValue("DO_VAR"), ConvSQL.Stringa) & ", "
                Sql = Sql & CSQL(QtaDispo, ConvSQL.Numero) & ", "
                Sql = Sql & CSQL(QtaDispoTC, ConvSQL.Stringa) & ", "
                Sql = Sql & CSQL(Data_PC, ConvSQL.Data) & ", "
                ' OC_RIFER and OC_NOTE start as a single space; the level passes later overwrite
                ' OC_RIFER with either a shortage note or the deletion mark.
                Sql = Sql & CSQL(" ", ConvSQL.Stringa) & ", "
                Sql = Sql & CSQL(" ", ConvSQL.Stringa) & ") "

                Call ExecuteSQL(Sql)

            Loop

            Call Rsx.Close()
            Rsx = Nothing

        Catch ex As Exception
            Dim GestErrore As New Errore

            Call GestErrore.ManagedInternalError("", "UCWPF_SLV_CalcolaFabbisogno", 99, "Calcolo Fabbisogno fallito : Ordini Clienti non Caricati. ")

        End Try

        Call ProgressBar_SetValue(ProgressBar, 75)

        Try

            ' Explosion depth is capped at ten passes; components created in pass 10 get the
            ' level-10 tag, but no later pass reads them.
            Dim NumLivelli As Integer = 10

            For Liv As Integer = 1 To NumLivelli

                Sql = "SELECT * FROM FC_COMMESSE "
                ' Pass 1 takes every FC_COMMESSE row, which at that point are the customer-order
                ' rows. Each later pass takes only the rows inserted by the previous pass, whose
                ' OC_RIFER is the "Appr.Componenti Liv." tag with Liv-1 appended; e.g. pass 3
                ' reads rows tagged with 2. Ordering by OC_DATADISP then OC_NUMERO lets earlier
                ' requirements consume availability first.
                If Liv > 1 Then Sql = Sql & " WHERE OC_RIFER = " & CSQL(Traduci("Appr.Componenti Liv.") & CStr(Liv - 1), ConvSQL.Stringa) & " "
                Sql = Sql & " ORDER BY OC_DATADISP, OC_NUMERO"

                RigaInseriteCommesse = 0

                Dim RsCom As New DBMaster
                Call RsCom.Open("", Nothing, Sql)

                Call RsCom.MoveFirstRow()

                ' An empty result leaves the loop body unexecuted; the pass then only updates and
                ' closes the empty set.
                Do While RsCom.EOF = False And RsCom.BOF = False

                    If IsWebProject() = False Then
                        Call System.Windows.Forms.Application.DoEvents()
                    End If

                    Dim CompLiv As String = ""
                    ' CompLiv suffixes the notes of component rows, e.g. " (C.Liv.2)" in pass 3;
                    ' level-1 notes get no suffix.
                    If Liv > 1 Then CompLiv = " (C.Liv." & CStr(Liv - 1) & ")"

                    RigaInseriteCommesse = RigaInseriteCommesse + 1

                    Dim QtaDispo As Single = RsCom.FieldValue("OC_QTA")
                    Dim QtaDispoTC As String = RsCom.FieldValue("OC_QTA_TC")

                    ' TogliQTA inserts one allocation row per availability row it draws from, and
                    ' returns through QtaDispo and QtaDispoTC what is still uncovered; e.g. a need
                    ' of 10 with 4 in stock and 8 on a supplier order comes back as 0.
                    Call UCWPF_SLV_CalcolaFabbisogno_TogliQTA(RsCom, QtaDispo, QtaDispoTC, CompLiv)

                    ' A positive remainder stays on this row, relabelled as a shortage with the
                    ' uncovered quantity. A zero remainder means the allocation rows fully replace
                    ' it, so the Else branch marks it for deletion.
                    If QtaDispo > 0 Then

                        Dim Note As String = Traduci("Non presente a magazzino") & CompLiv

                        If Conv(RsCom.FieldValue("OC_NOTE"), VariantType.String) <> "" Then
                            Note = Note + " (" + Conv(RsCom.FieldValue("OC_NOTE"), VariantType.String) + ")"
                        End If
                        ' The note goes through ConvSSFixedLength with 50, the same limit TogliQTA
                        ' applies to its allocation notes.
                        Note = ConvSSFixedLength(Note, 50)

                        RsCom.SetFieldValue("OC_RIFER", Note)
                        RsCom.SetFieldValue("OC_QTA", QtaDispo)
                        RsCom.SetFieldValue("OC_QTA_TC", QtaDispoTC)
                        ' Without DistBase the shortage row is kept as is. With it, an article
                        ' whose HasDistintaBase_TC is true is exploded cell by cell. Otherwise one
                        ' with HasDistintaBase is exploded on the plain quantity, and an article
                        ' with neither keeps its shortage row.
                        If DistBase = True Then
                            Dim CodArt As String = Conv(RsCom.FieldValue("OC_ART"), VariantType.String)
                            Dim MagaArt As New Maga(CodArt, True)
                            If MagaArt.HasDistintaBase_TC() = True Then


                                Dim PrimaVolta As Boolean = True
                                Dim ComponDettRiga As New LormeTo.MovimentiMagazzino_Riga

                                Dim tcTaglia As New LormeTo.TaglieColori("T", MagaArt.TC_Taglie, True)
                                Dim tcColore As New LormeTo.TaglieColori("C", MagaArt.TC_Colori, True)

                                ' The grid is walked with RawT over the TC_Colori rows and ColC
                                ' over the TC_Taglie rows; the same row/column pair is used to
                                ' read QtaDispoTC and to build Distinta_TC.
                                Dim QtaColori As Integer = tcColore.TaglieColori_Righe.Count
                                Dim QtaTaglia As Integer = tcTaglia.TaglieColori_Righe.Count
                                Dim RawT As Integer = 0
                                Dim ColC As Integer = 0

                                For RawT = 1 To QtaColori
                                    For ColC = 1 To QtaTaglia

                                        ' QtaPr is the uncovered quantity in one cell of
                                        ' QtaDispoTC, read with vbTab as separator; cells holding
                                        ' zero produce no component rows.
                                        Dim QtaPr As Single = CSng(CampoMemoRigaColonna(QtaDispoTC, RawT, ColC, vbTab))
                                        If QtaPr <> 0 Then

                                            ' The component date restarts from the parent's
                                            ' OC_DATADISP for every cell, so all cells of one
                                            ' parent get the same date.
                                            Dim DataAppo1 As Date = Conv(RsCom.FieldValue("OC_DATADISP"), VariantType.Date)

                                            ' Steps back GG_PRODUZIONE counted days; the GoTo
                                            ' repeats the step without advancing gg whenever the
                                            ' day is a Saturday or IsFestivo is true for it. E.g.
                                            ' a Sunday requirement with GG_PRODUZIONE 1 skips
                                            ' Saturday and lands on Friday, if IsFestivo is false
                                            ' for Friday. With GG_PRODUZIONE 0 the date is
                                            ' unchanged.
                                            For gg As Integer = 1 To Conv(MagaArt.GG_PRODUZIONE, VariantType.Integer)
denonew:
                                                DataAppo1 = DataAppo1.AddDays(-1)

                                                If IsFestivo(DataAppo1) = True Then GoTo denonew
                                                If DataAppo1.DayOfWeek = DayOfWeek.Saturday Then GoTo denonew
                                            Next gg

                                            ' The bill of materials is loaded per cell with that
                                            ' cell's column and row, so the component list can
                                            ' differ across the grid.
                                            Dim DistintaBaseTC As New LormeTo.Distinta_TC(CodArt, "", ColC, RawT)


                                            For Each RigaBase As LormeTo.Distinta_TC_DistintaBase In DistintaBaseTC.DistintaBases

                                                ' Only components for which ScaricareComponente is
                                                ' true generate requirements.
                                                If RigaBase.ScaricareComponente() Then

                                                    Dim Qta As New GEA_Quantita
                                                    ' Component need is the bill quantity times the cell
                                                    ' quantity, on both the plain and the grid value;
                                                    ' e.g. RigaBase.Qta 2 and QtaPr 3 give 6.
                                                    ' ComponDettRiga.QtaScar is only the first argument
                                                    ' handed to GEAQTA_SetQta.
                                                    Qta = GEAQTA_SetQta(ComponDettRiga.QtaScar, RigaBase.Qta * QtaPr, GEAQTA_Moltiplica(RigaBase.Qta_TC, QtaPr))

                                                    UCWPF_SLV_CalcolaFabbisogno_ProgrRiga_Commesse += 1
                                                    '-----------------------------------------
                                                    'RIGA ASSORTEddA NEL CONTENITORE FABB. COMMESSE
                                                    '-----------------------------------------

                                                    Sql = "INSERT INTO FC_COMMESSE (OC_PROGRRIGA,OC_NUMERO,OC_ART,OC_VAR,OC_QTA,OC_QTA_TC,OC_DATADISP,OC_RIFER,OC_NOTE) VALUES ("
                                                    Sql = Sql & CSQL(UCWPF_SLV_CalcolaFabbisogno_ProgrRiga_Commesse, ConvSQL.Lungo) & ", "
                                                    ' Component rows keep the parent's OC_NUMERO, so the
                                                    ' list view's TO_NUMERO_ES filter still reaches them
                                                    ' through OR_TESTATA.
                                                    Sql = Sql & CSQL(RsCom.FieldValue("OC_NUMERO"), ConvSQL.Lungo) & ", "
                                                    Sql = Sql & CSQL(RigaBase.CodFiglio, ConvSQL.Stringa) & ", "
                                                    Sql = Sql & CSQL(RigaBase.VarFiglio, ConvSQL.Stringa) & ", "
                                                    Sql = Sql & CSQL(Qta.Qta, ConvSQL.Numero) & ", "
                                                    Sql = Sql & CSQL(Qta.Qta_TC, ConvSQL.Stringa) & ", "
                                                    Sql = Sql & CSQL(DataAppo1, ConvSQL.Data, True) & ", "
                                                    ' This tag is exactly what the next pass selects on,
                                                    ' which chains the levels together.
                                                    Sql = Sql & CSQL(Traduci("Appr.Componenti Liv.") & CStr(Liv), ConvSQL.Stringa) & ", "
                                                    ' Pass-1 components get an empty OC_NOTE; later
                                                    ' passes store the parent article code there, which
                                                    ' TogliQTA and the shortage note then append in
                                                    ' parentheses.
                                                    If Liv = 1 Then
                                                        Sql = Sql & CSQL("", ConvSQL.Stringa) & ") "
                                                    Else
                                                        Sql = Sql & CSQL(CodArt, ConvSQL.Stringa) & ") "
                                                    End If

                                                    Call ExecuteSQL(Sql)

                                                End If

                                            Next

                                        End If

                                    Next
                                Next

                                ' The exploded parent is marked for the final DELETE, since its
                                ' uncovered need is now carried by the component rows just
                                ' inserted.
                                RsCom.SetFieldValue("OC_RIFER", ("* CANCELLATO *"))

                            Else

                                ' Plain bills carry no grid: OC_VAR is empty and each quantity is
                                ' the whole uncovered remainder times the bill quantity, e.g.
                                ' QtaDispo 5 and Qta 0.5 give 2.5, also written as text in
                                ' OC_QTA_TC.
                                If MagaArt.HasDistintaBase = True Then

                                    Dim PrimaVolta As Boolean = True

                                    For Each DistintaBaseMA As LormeTo.Maga_DistintaBase In MagaArt.DistintaBases

                                        If DistintaBaseMA.ScaricareComponente() Then

                                            Dim DataAppo1 As Date = Conv(RsCom.FieldValue("OC_DATADISP"), VariantType.Date)

                                            ' Same backward count of working days as in the grid
                                            ' branch, here repeated for each component.
                                            For gg As Integer = 1 To Conv(MagaArt.GG_PRODUZIONE, VariantType.Integer)
denonew2:
                                                DataAppo1 = DataAppo1.AddDays(-1)

                                                If IsFestivo(DataAppo1) = True Then GoTo denonew2
                                                If DataAppo1.DayOfWeek = DayOfWeek.Saturday Then GoTo denonew2
                                            Next gg


                                            UCWPF_SLV_CalcolaFabbisogno_ProgrRiga_Commesse += 1
                                            '-----------------------------------------
                                            'RIGA ASSORTEddA NEL CONTENITORE FABB. COMMESSE
                                            '-----------------------------------------

                                            Sql = "INSERT INTO FC_COMMESSE (OC_PROGRRIGA,OC_NUMERO,OC_ART,OC_VAR,OC_QTA,OC_QTA_TC,OC_DATADISP,OC_RIFER,OC_NOTE) VALUES ("
                                            Sql = Sql & CSQL(UCWPF_SLV_CalcolaFabbisogno_ProgrRiga_Commesse, ConvSQL.Lungo) & ", "
                                            Sql = Sql & CSQL(RsCom.FieldValue("OC_NUMERO"), ConvSQL.Lungo) & ", "
                                            Sql = Sql & CSQL(DistintaBaseMA.CodFiglio, ConvSQL.Stringa) & ", "
                                            Sql = Sql & CSQL("", ConvSQL.Stringa) & ", "
                                            Sql = Sql & CSQL(Conv(QtaDispo, VariantType.Single) * DistintaBaseMA.Qta, ConvSQL.Numero) & ", "
                                            Sql = Sql & CSQL(Conv(Conv(QtaDispo, VariantType.Single) * DistintaBaseMA.Qta, VariantType.String), ConvSQL.Stringa) & ", "
                                            Sql = Sql & CSQL(DataAppo1, ConvSQL.Data, True) & ", "
                                            Sql = Sql & CSQL(Traduci("Appr.Componenti Liv.") & CStr(Liv), ConvSQL.Stringa) & ", "
                                            If Liv = 1 Then
                                                Sql = Sql & CSQL("", ConvSQL.Stringa) & ") "
                                            Else
                                                Sql = Sql & CSQL(CodArt, ConvSQL.Stringa) & ") "
                                            End If

                                            Call ExecuteSQL(Sql)

                                        End If

                                    Next

                                    RsCom.SetFieldValue("OC_RIFER", ("* CANCELLATO *"))

                                End If

                            End If
                        End If
                    Else

                        ' The requirement is fully covered by allocation rows, so the row itself
                        ' is marked for deletion.
                        RsCom.SetFieldValue("OC_RIFER", ("* CANCELLATO *"))

                    End If

                    Call RsCom.MoveNextRow()

                Loop

                ' Edits made with SetFieldValue during the pass are pushed with UpdateDataset
                ' before Close; the final DELETE depends on the marks set there.
                Call RsCom.UpdateDataset()
                Call RsCom.Close()
                RsCom = Nothing

            Next

            Call ProgressBar_SetValue(ProgressBar, 99)

        Catch ex As Exception
            Dim GestErrore As New Errore

            Call GestErrore.ManagedInternalError("", "UCWPF_SLV_CalcolaFabbisogno", 99, "Calcolo Fabbisogno fallito : Unione fabbisogno / disponibilita'. ")

        End Try

        Try

            ' Removes every row marked during the passes. This leaves allocation rows, shortage
            ' rows that were not exploded, and component rows.
            Sqlx = "DELETE FROM FC_COMMESSE WHERE OC_RIFER = '* CANCELLATO *'"
            ExecuteSQL(Sqlx, Nothing, "", Nothing, False, False, 0)

        Catch ex As Exception
            Dim GestErrore As New Errore

            Call GestErrore.ManagedInternalError("", "UCWPF_SLV_CalcolaFabbisogno", 99, "Calcolo Fabbisogno fallito : Eliminazione record cancellati. ")

        End Try

        ' Resets the bar with the extra False argument once all phases are done, including any
        ' that failed.
        Call ProgressBar_SetValue(ProgressBar, 0, False)

    End Sub


    ''' <summary>
    ''' Allocates availability to the requirement row currently in DBM. It walks FC_DISPONIBILITA
    ''' rows of the same article and variant dated no later than the requirement. For each row it
    ''' draws from, it inserts an FC_COMMESSE allocation row, lowers DC_QTA and appends to DC_NOTE.
    ''' The uncovered rest comes back through QTA and QTA_TC, while DBM itself is only read.
    ''' </summary>
    Public Sub UCWPF_SLV_CalcolaFabbisogno_TogliQTA(ByVal DBM As DBMaster, ByRef QTA As Single, ByRef QTA_TC As String, ByVal CompLiv As String)
        Dim Sql As String
        Dim RsDisp As DBMaster
        Dim Qta_TC_Grilla As Single
        Dim Qta_TC_Riga_TC As String

        Try

            ' A grid string holding no quantity is replaced by QTA written as text, e.g. QTA 12
            ' gives "12".
            If GEAQTA_GetQtaFromTC(QTA_TC) = 0 Then
                QTA_TC = CStr(QTA)
            End If

            Sql = "SELECT * FROM FC_DISPONIBILITA " &
                    " WHERE 0 = 0"
            Sql = Sql & " AND DC_ART = " & CSQL(DBM.FieldValue("OC_ART"), ConvSQL.Stringa) & " "
            Sql = Sql & " AND DC_VAR = " & CSQL(DBM.FieldValue("OC_VAR"), ConvSQL.Stringa) & " "
            ' Availability dated after the requirement cannot serve it, so later supplier
            ' deliveries are ignored for this row.
            Sql = Sql & " AND DC_DATADISP <= " & CSQL(DBM.FieldValue("OC_DATADISP"), ConvSQL.Data) & " "

            ' Exhausted rows are skipped by this plain-quantity filter; in grid mode a row can
            ' still pass here and then be skipped below if its grid string yields no quantity.
            Sql = Sql & " AND DC_QTA > 0 "

            ' Earliest availability is consumed first, and on the same date the stock row with
            ' DC_NUMERO 0 sorts before higher order numbers.
            Sql = Sql & " ORDER BY DC_DATADISP,DC_NUMERO"

            RsDisp = New DBMaster
            Call RsDisp.Open("", Nothing, Sql)

            Call RsDisp.MoveFirstRow()

            Do While ((RsDisp.EOF = False) And (RsDisp.BOF = False))

                ' Stops as soon as the requirement is covered; the remaining availability rows are
                ' left untouched.
                If QTA <= 0 Then Exit Do

                If IsWebProject() = False Then
                    Call System.Windows.Forms.Application.DoEvents()
                End If

                Qta_TC_Grilla = QTA
                Qta_TC_Riga_TC = QTA_TC

                ' Availability comes from the plain columns unless GetGBL_TAGLIECOLORI is on. In
                ' that case it is the quantity GEAQTA_GetQtaFromTC reads from DC_QTA_TC.
                If GetGBL_TAGLIECOLORI() = False Then

                    Qta_TC_Grilla = Conv(RsDisp.FieldValue("DC_QTA"), VariantType.Single)
                    Qta_TC_Riga_TC = Conv(RsDisp.FieldValue("DC_QTA_TC"), VariantType.String)

                Else

                    Dim QtaArt As New LormeTo.GEA_Quantita
                    QtaArt.Qta = Conv(RsDisp.FieldValue("DC_QTA"), VariantType.Single)

                    QtaArt.Qta_TC = Conv(RsDisp.FieldValue("DC_QTA_TC"), VariantType.String)
                    Qta_TC_Riga_TC = QtaArt.Qta_TC
                    Qta_TC_Grilla = GEAQTA_GetQtaFromTC(Qta_TC_Riga_TC)

                End If

                If Qta_TC_Grilla > 0 Then

                    Dim QtaDispo As Single = QTA
                    Dim QtaDispoTC As String = QTA_TC

                    ' Takes the smaller of need and availability, with the matching grid string: a
                    ' need of 10 against 4 available allocates 4, a need of 3 against 4 allocates
                    ' 3.
                    If Qta_TC_Grilla < QtaDispo Then
                        QtaDispo = Qta_TC_Grilla
                        QtaDispoTC = Qta_TC_Riga_TC
                    End If

                    '-----------------------------------------
                    'RIGA ASSORTEddA NEL CONTENITORE FABB. COMMESSE
                    '-----------------------------------------
                    UCWPF_SLV_CalcolaFabbisogno_ProgrRiga_Commesse += 1

                    Sql = "INSERT INTO FC_COMMESSE (OC_PROGRRIGA,OC_NUMERO,OC_ART,OC_VAR,OC_QTA,OC_QTA_TC,OC_DATADISP,OC_RIFER,OC_NOTE) VALUES ("
                    Sql = Sql & CSQL(UCWPF_SLV_CalcolaFabbisogno_ProgrRiga_Commesse, ConvSQL.Lungo) & ", "
                    Sql = Sql & CSQL(DBM.FieldValue("OC_NUMERO"), ConvSQL.Lungo) & ", "
                    Sql = Sql & CSQL(DBM.FieldValue("OC_ART"), ConvSQL.Stringa) & ", "
                    Sql = Sql & CSQL(DBM.FieldValue("OC_VAR"), ConvSQL.Stringa) & ", "
                    Sql = Sql & CSQL(QtaDispo, ConvSQL.Numero) & ", "
                    Sql = Sql & CSQL(QtaDispoTC, ConvSQL.Stringa) & ", "
                    Sql = Sql & CSQL(DBM.FieldValue("OC_DATADISP"), ConvSQL.Data) & ", "

                    Dim Note As String = ""
                    ' DC_NUMERO 0 marks a stock row, labelled "Disponibile a magazzino"; any other
                    ' number is labelled as that supplier order. CompLiv and the requirement's
                    ' OC_NOTE in parentheses follow, then ConvSSFixedLength with 50 is applied.
                    If Conv(RsDisp.FieldValue("DC_NUMERO"), VariantType.Long) = 0 Then
                        Note = Note + Conv(Traduci("Disponibile a magazzino") & CompLiv, VariantType.String)
                    Else
                        Note = Note + Conv(Traduci("In ordine forn. n. ") & CStr(Conv(RsDisp.FieldValue("DC_NUMERO"), VariantType.Long)) & CompLiv, VariantType.String)
                    End If

                    If Conv(DBM.FieldValue("OC_NOTE"), VariantType.String) <> "" Then
                        Note = Note + " (" + Conv(DBM.FieldValue("OC_NOTE"), VariantType.String) + ")"
                    End If
                    Note = ConvSSFixedLength(Note, 50)

                    Sql = Sql & CSQL(Note, ConvSQL.Stringa) & ", "
                    Sql = Sql & CSQL(" ", ConvSQL.Stringa) & ") "

                    Call ExecuteSQL(Sql)

                    Dim Qta_New As New LormeTo.GEA_Quantita
                    Dim Qta_New_Rif As New LormeTo.GEA_Quantita

                    ' The availability row is reduced by the allocated amount, e.g. 4 minus 4
                    ' leaves 0 and 8 minus 6 leaves 2; in grid mode a negative result is reset to
                    ' zero with an empty grid.
                    If GetGBL_TAGLIECOLORI() Then

                        Qta_New.Qta = Conv(RsDisp.FieldValue("DC_QTA"), VariantType.Single)
                        Qta_New_Rif.Qta = QtaDispo

                        Qta_New.Qta_TC = Conv(RsDisp.FieldValue("DC_QTA_TC"), VariantType.String)
                        Qta_New_Rif.Qta_TC = QtaDispoTC

                        Qta_New = GEAQTA_Sottrae(Qta_New, Qta_New_Rif)
                        If Qta_New.Qta < 0 Then Qta_New = GEAQTA_SetQta(Qta_New, 0, "")

                    Else

                        Qta_New.Qta = (Conv(RsDisp.FieldValue("DC_QTA"), VariantType.Single) - QtaDispo)
                        Qta_New.Qta_TC = CStr(Qta_New.Qta)

                    End If

                    Call RsDisp.SetFieldValue("DC_QTA", Qta_New.Qta)
                    Call RsDisp.SetFieldValue("DC_QTA_TC", Qta_New.Qta_TC)

                    Dim DC_NOTE As String = Conv(RsDisp.FieldValue("DC_NOTE"), VariantType.String)
                    If DC_NOTE <> "" Then DC_NOTE = DC_NOTE & vbNewLine
                    ' Each allocation appends one line to DC_NOTE, naming OC_NUMERO and
                    ' Qta_TC_Grilla, the quantity the row had available before this allocation.
                    DC_NOTE = DC_NOTE & Traduci("Rif.Ordine") & " " & Conv(DBM.FieldValue("OC_NUMERO"), VariantType.String) & " per " & Conv(Qta_TC_Grilla, VariantType.String) & " qta"
                    Call RsDisp.SetFieldValue("DC_NOTE", DC_NOTE)

                    ' The requirement shrinks by the same allocated amount, so both the loop test
                    ' and the caller see the rest; e.g. 10 minus 4 leaves 6 for the next
                    ' availability row.
                    If GetGBL_TAGLIECOLORI() = True Then

                        Qta_New.Qta = QTA
                        Qta_New_Rif.Qta = QtaDispo

                        Qta_New.Qta_TC = QTA_TC
                        Qta_New_Rif.Qta_TC = QtaDispoTC

                        Qta_New = GEAQTA_Sottrae(Qta_New, Qta_New_Rif)

                        If Qta_New.Qta < 0 Then Qta_New = GEAQTA_SetQta(Qta_New, 0, "")

                        QTA = Qta_New.Qta
                        QTA_TC = Qta_New.Qta_TC

                    Else

                        QTA = (QTA - QtaDispo)
                        QTA_TC = CStr(QTA)

                    End If

                End If

                Call RsDisp.MoveNextRow()

            Loop

            ' Reached only when the loop ends normally; the reduced DC_QTA values are pushed here,
            ' so the next requirement, processed after this call returns, sees the lower
            ' availability.
            Call RsDisp.UpdateDataset()
            Call RsDisp.Close()
            RsDisp = Nothing

        Catch ex As Exception

            ' On failure the logged message names the requirement's order and article. QTA and
            ' QTA_TC keep whatever reduction was already made, and UpdateDataset and Close are
            ' skipped.
            Dim GestErrore As New Errore
            Call GestErrore.ManagedInternalError("", "UCWPF_SLV_CalcolaFabbisogno", 99, "Calcolo Fabbisogno Errore : Quantità non gestita su ordine n." +
                                             CStr(Conv(DBM.FieldValue("OC_NUMERO"), VariantType.Long)) +
                                             "( Articolo " +
                                             Conv(DBM.FieldValue("OC_ART"), VariantType.String) +
                                             ". "
                                             )
        End Try

    End Sub

    ''' <summary>
    ''' Shows FC_COMMESSE in the given list view, optionally only for the customer order whose
    ''' TO_NUMERO_ES equals SoloOrdine. The control is hidden while the data source and columns are
    ''' set up, and is shown again at the end.
    ''' </summary>
    <CLSCompliant(False)>
    Public Sub UCWPF_SLV_CalcolaFabbisogno2ListView(ByVal UC_ListWiew As UCWPF_SuperListView, ByVal SoloOrdine As Long)
        Dim Sql As String
        Dim SqlJ As String

        UC_ListWiew.Visibility = Windows.Visibility.Hidden

        Sql = ""
        SqlJ = ""
        SqlJ = SqlJ & " WHERE 0 = 0"
        If Conv(SoloOrdine, VariantType.Long) > 0 Then SqlJ = SqlJ & " AND OR_TESTATA.TO_NUMERO_ES = " & CSQL(Conv(SoloOrdine, VariantType.Long), ConvSQL.Lungo)
        SqlJ = SqlJ & " ORDER BY OC_NUMERO, OC_ART"

        ' LEFT JOINs keep FC_COMMESSE rows without a matching order or article, but the SoloOrdine
        ' filter on TO_NUMERO_ES drops them, since a null never equals the number.
        Sql = "SELECT FC_COMMESSE.*, OR_TESTATA.TO_NUMERO_ES, MA_ANAG.MA_DESCRI" &
              " FROM (FC_COMMESSE LEFT JOIN OR_TESTATA ON FC_COMMESSE.OC_NUMERO = OR_TESTATA.TO_NUMERO)" &
              " LEFT JOIN MA_ANAG ON FC_COMMESSE.OC_ART = MA_ANAG.MA_COD " & SqlJ

        Dim RS As DBMaster = New DBMaster
        Call RS.Open("", Nothing, Sql)

        UC_ListWiew.SetControl(RS.DS)
        Call RS.Close()
        RS = Nothing

        UC_ListWiew.AddColumn("TO_NUMERO_ES", 60, "N.Ordine", GetType(Long))
        UC_ListWiew.AddColumn("OC_ART", 180, "Codice Articolo", GetType(String))
        ' The variant column appears only when GetGBL_VARIANTI is on.
        If GetGBL_VARIANTI() = True Then UC_ListWiew.AddColumn("OC_VAR", 40, "Variante", GetType(String))
        UC_ListWiew.AddColumn("MA_DESCRI", 230, "Articolo", GetType(String))
        UC_ListWiew.AddColumn("OC_QTA", 90, "Quantità", GetType(Single))
        ' OC_QTA_TC is added with width 0 and then passed to AddQty_TC together with OC_ART and
        ' OC_QTA.
        UC_ListWiew.AddColumn("OC_QTA_TC", 0, "Quantità TC", GetType(String))
        UC_ListWiew.AddColumn("OC_DATADISP", 100, "Data Disponibilità", GetType(Date))
        UC_ListWiew.AddColumn("OC_RIFER", 270, "Disponibilità", GetType(String))

        UC_ListWiew.AddQty_TC("OC_ART", "OC_QTA", "OC_QTA_TC", True)

        UC_ListWiew.Visibility = Windows.Visibility.Visible

    End Sub

    ''' <summary>
    ''' Turns FC_COMMESSE shortage rows into supplier orders: one OrdineClienti of the
    ''' supplier-order type per supplier found in MA_FORN, dated today. SoloOrdine above zero limits
    ''' the rows to one customer order by TO_NUMERO_ES.
    ''' </summary>
    Public Sub CalcolaFabbisogno_GeneraOrdiniAcquisto(ByVal SoloOrdine As Long)
        Dim Sql As String
        Dim SqlJ As String

        Sql = ""
        SqlJ = ""
        SqlJ = SqlJ & " WHERE 0 = 0"
        If Conv(SoloOrdine, VariantType.Long) > 0 Then SqlJ = SqlJ & " AND OR_TESTATA.TO_NUMERO_ES = " & CSQL(Conv(SoloOrdine, VariantType.Long), ConvSQL.Lungo)
        ' Shortage rows are picked by comparing OC_RIFER, with LIKE, against the same text the
        ' calculation writes for uncovered requirements; allocation notes and level tags use other
        ' texts.
        SqlJ = SqlJ & " AND OC_RIFER LIKE " & CSQL(Traduci("Non presente a magazzino"), ConvSQL.Stringa, True)
        ' Articles without a supplier are excluded, which also keeps CvClieFor from ever being
        ' empty; the empty-string sentinel in CvClieForAttuale relies on that.
        SqlJ = SqlJ & " AND MA_ANAG.MA_FORN <> " & CSQL("", ConvSQL.Stringa)
        ' Ordering by MA_FORN first makes each supplier's rows consecutive, so the change test
        ' below starts exactly one order per supplier.
        SqlJ = SqlJ & " ORDER BY MA_ANAG.MA_FORN, OC_NUMERO, OC_ART"

        Sql = "SELECT FC_COMMESSE.*, OR_TESTATA.TO_NUMERO_ES, MA_ANAG.MA_DESCRI, MA_ANAG.MA_FORN" &
              " FROM (FC_COMMESSE LEFT JOIN OR_TESTATA ON FC_COMMESSE.OC_NUMERO = OR_TESTATA.TO_NUMERO)" &
              " LEFT JOIN MA_ANAG ON FC_COMMESSE.OC_ART = MA_ANAG.MA_COD " & SqlJ

        Dim RS As DBReader
        Dim CvClieFor As String
        Dim pOrdini As OrdineClienti
        Dim CvClieForAttuale As String

        pOrdini = New OrdineClienti
        CvClieForAttuale = ""

        RS = New DBReader

        Call RS.Open("", Nothing, Sql)

        Do While RS.Read()

            CvClieFor = Conv(RS.FieldValue("MA_ANAG.MA_FORN"), VariantType.String)

            Dim CodArt As String = Conv(RS.FieldValue("OC_ART"), VariantType.String)
            Dim Var As String = Conv(RS.FieldValue("OC_VAR"), VariantType.String)
            Dim Qta As New GEA_Quantita With {
                .Qta = Conv(RS.FieldValue("OC_QTA"), VariantType.String),
                .Qta_TC = Conv(RS.FieldValue("OC_QTA_TC"), VariantType.String),
                .UnMis = ""
            }

            ' A supplier change saves the previous order with Salva and starts a new one. The
            ' first row skips Salva because CvClieForAttuale is still empty, and the pOrdini
            ' created before the loop is replaced without being saved.
            If CvClieFor <> CvClieForAttuale Then

                If CvClieForAttuale <> "" Then

                    'CONSOLIDA ULTIMO ORDINE
                    Call pOrdini.Salva(True, , , , True)

                End If

                ' Both the invoicing and the destination party are set to the supplier, through
                ' the properties and the Cambio methods, and the document and delivery dates are
                ' today.
                pOrdini = New OrdineClienti()
                pOrdini.TipoDocumento = GetGBL_TIPOORDINE_ORDFOR()
                pOrdini.Num_Es.Data = Now.Date
                pOrdini.CliForFat = CvClieFor
                pOrdini.CliForDest = CvClieFor
                pOrdini.CambioCliForFat(CvClieFor)
                pOrdini.CambioCliForDest(CvClieFor)
                pOrdini.DataCons = Now.Date
                CvClieForAttuale = CvClieFor

            End If

            ' Each shortage row becomes one order line with its article, variant and quantity.
            Call pOrdini.AggiungiRigaOrdine(CodArt, Var, Qta)

        Loop

        ' The last supplier's order is saved after the loop; with no matching rows, nothing is
        ' saved.
        If CvClieForAttuale <> "" Then

            'CONSOLIDA ULTIMO ORDINE
            Call pOrdini.Salva(True, , , , True)

        End If

        Call RS.Close()
        RS = Nothing

    End Sub

#End Region

End Module
