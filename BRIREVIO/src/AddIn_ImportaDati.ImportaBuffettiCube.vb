' Imports customers, suppliers and articles from an external SQL Server database into the local
' records, in that fixed order. The user edits a prefilled connection string, and if a connection
' opens, each pass reads its query row by row, maps the row onto a new Anag or Maga object and
' saves it. After each row the progress label is updated and pending UI events are processed. Each
' pass gets a fresh connection from the same string. If the first connection fails, only an error
' message is shown.
Imports System.Data.SqlClient
Imports ClsB_Base
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC

Partial Public Module AddIn_ImportaDati

    Public Sub ImportaDB_BuffettiCube(Optional ByVal LabelCounter As Object = Nothing)
        Dim [CSTR] As String = "Provider=SQLOleDb.1;Persist Security Info=True;User ID=sa;Password=;Initial Catalog=NOMEDATABASE;Data Source=localhost;Current Language=Italian;"
        Dim Testo As String = ""
        Testo = Testo & ClsB_Base.Global.Traduci("Verranno Importati Clienti,Fornitori e Articoli da database Cube.", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) & ControlChars.NewLine
        Testo = Testo & ClsB_Base.Global.Traduci("Inserire la Connection string del database da importare.", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False)
        ' The prefilled template is only the InputBox default; whatever the user confirms becomes
        ' the connection string for all three passes.
        [CSTR] = InputBox(Testo, "Importa DB Cube", [CSTR], -1, -1)

        Dim OK As Boolean = True

        Dim REC As ClsB_Base.DBReader
        Dim Contatore As Integer

        ' A Nothing result decides the whole outcome: no pass runs and the Else branch shows the
        ' invalid-database message instead.
        Dim CNCube As SqlClient.SqlConnection = ClsB_Base.DBFunct.ApriConnection_NotGNDB([CSTR])
        If CNCube IsNot Nothing Then
            Contatore = 0
            REC = New DBReader(Nothing, CNCube, "", False, Nothing, True)
            REC.Open("", CNCube, "SELECT * FROM ANAA0000", False, Nothing)
            'Mette Tutti i Clienti dalla ANAA0000 to Anag
            While REC.Read
                ' Called on every row before the record is built and saved, so the constructor and
                ' Salva below both run after this reset; moving it after them changes the setting
                ' they run under.
                DBFunct.SetTIPODB(DBFunct.FindBasicConnectionString)

                ' The local code is "0" followed by the result of ConvNSConZero with width 4; for
                ' example, if that call turns 12 into 0012, the code becomes 00012. Customers and
                ' suppliers use the same rule, so equal source codes map to the same local code.
                Dim CodAnagrafico As String = "0" & ClsB_Base.Global.ConvNSConZero(ClsB_Base.Global.Conv(REC.FieldValue("CodAnagrafico"), VariantType.String, ""), 4)
                Dim Anagrafica As LormeTo.Anag = New LormeTo.Anag(CodAnagrafico, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                Anagrafica.Cliente = True
                Anagrafica.Fornitore = False

                Anagrafica.DatiAnag.RagSoc = ClsB_Base.Global.Conv(REC.FieldValue("RagSocCognome"), VariantType.String, "")
                Anagrafica.DatiAnag.RagSoc2 = ClsB_Base.Global.Conv(REC.FieldValue("RagSocNome"), VariantType.String, "")
                ' Street and house number are joined with a single space, so "Via Roma" and "5"
                ' give "Via Roma 5"; an empty number still leaves the trailing space.
                Anagrafica.DatiAnag.Indi = ClsB_Base.Global.Conv(REC.FieldValue("IndirizzoFiscale"), VariantType.String, "") + " " + ClsB_Base.Global.Conv(REC.FieldValue("NumCivicoFiscale"), VariantType.String, "")
                Anagrafica.DatiAnag.Indi2 = ClsB_Base.Global.Conv(REC.FieldValue("FrazioneFiscale"), VariantType.String, "")
                Anagrafica.DatiAnag.Zip = ClsB_Base.Global.Conv(REC.FieldValue("CAPFiscale"), VariantType.String, "")
                Anagrafica.DatiAnag.Com = ClsB_Base.Global.Conv(REC.FieldValue("ComuneFiscale"), VariantType.String, "")
                Anagrafica.DatiAnag.Prov = ClsB_Base.Global.Conv(REC.FieldValue("ProvinciaFiscale"), VariantType.String, "")
                Anagrafica.PartitaIva = ClsB_Base.Global.Conv(REC.FieldValue("PartitaIVA"), VariantType.String, "")
                Anagrafica.CodFiscale = ClsB_Base.Global.Conv(REC.FieldValue("CodiceFiscale"), VariantType.String, "")
                ' When the source has no fiscal code, the VAT number is used in its place, so a
                ' record with only PartitaIVA gets the same value in both fields.
                If Anagrafica.CodFiscale = "" Then
                    Anagrafica.CodFiscale = Anagrafica.PartitaIva
                End If
                ' Area prefix and number are joined with a space; the fax number two lines below
                ' follows the same pattern.
                Anagrafica.DatiAnag.Telefono = ClsB_Base.Global.Conv(REC.FieldValue("Prefisso"), VariantType.String, "") + " " + ClsB_Base.Global.Conv(REC.FieldValue("Telefono"), VariantType.String, "")
                Anagrafica.DatiAnag.Fax = ClsB_Base.Global.Conv(REC.FieldValue("PrefissoFax"), VariantType.String, "") + " " + ClsB_Base.Global.Conv(REC.FieldValue("Fax"), VariantType.String, "")
                Anagrafica.DatiAnag.EMail = ClsB_Base.Global.Conv(REC.FieldValue("EMail"), VariantType.String, "")

                Contatore = Contatore + 1
                ' The counter is per pass and the suffix names the pass, so the label shows how
                ' many rows of the current table have been read so far.
                ClsB_Base.Global.LabelEstr_SetText(LabelCounter, ClsB_Base.Global.Traduci("Registrazioni importate", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) & " (clienti) : " & Contatore, True)
                Debug.Print(CodAnagrafico)
                ' Lets the label repaint and the window respond while the loop runs on the UI
                ' thread.
                ClsB_Base.Form.DoEvents()

                Anagrafica.Salva(True, Nothing, Nothing, "", False)
            End While
            REC.Close()
            REC = Nothing

            'Mette Tutti i Fornitori dalla ANST0000 to Anag
            Contatore = 0
            ' The supplier pass starts again from the connection string, just as the customer pass
            ' did.
            CNCube = DBFunct.ApriConnection_NotGNDB([CSTR])
            REC = New DBReader(Nothing, CNCube, "", False, Nothing, True)
            REC.Open("", CNCube, "SELECT * FROM ANST0000", False, Nothing)
            While REC.Read
                DBFunct.SetTIPODB(DBFunct.FindBasicConnectionString)

                Dim CodAnagrafico As String = "0" & ClsB_Base.Global.ConvNSConZero(ClsB_Base.Global.Conv(REC.FieldValue("CodAnagrafico"), VariantType.String, ""), 4)
                Dim Anagrafica As LormeTo.Anag = New LormeTo.Anag(CodAnagrafico, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                ' Only the code and the supplier flag are set from this row before saving; no
                ' other source column is read in this pass.
                Anagrafica.Fornitore = True


                Contatore = Contatore + 1
                ClsB_Base.Global.LabelEstr_SetText(LabelCounter, ClsB_Base.Global.Traduci("Registrazioni importate", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) & " (Fornitori) : " & Contatore, True)

                Anagrafica.Salva(True, Nothing, Nothing, "", False)
            End While
            REC.Close()
            REC = Nothing

            'Inserisce gli articoli
            Contatore = 0
            Dim CodiceMerceologico As String = ""
            Dim Merceologico As LormeTo.Anag = New LormeTo.Anag("", False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
            CNCube = DBFunct.ApriConnection_NotGNDB([CSTR])
            REC = New DBReader(Nothing, CNCube, "", False, Nothing, True)
            ' ARTF0000 is joined twice: rows with TipoMastro 'C' supply the sales price and
            ' discounts, and rows with 'F' supply the purchase ones. Left joins keep articles that
            ' have no such row, and the result is ordered by article code.
            REC.Open("", CNCube, "SELECT ARTA0000.*, ARTF0000.UltimoPrezzoCF as VenPrezzoCF, ARTF0000.UltimoSconto1CF as VenSconto1CF, ARTF0000.UltimoSconto2CF as VenSconto2CF, ARTF0000.UltimoSconto3CF as VenSconto3CF, pf.UltimoPrezzoCF as AcqPrezzoCF, pf.UltimoSconto1CF as AcqSconto1CF, pf.UltimoSconto2CF as AcqSconto2CF, pf.UltimoSconto3CF as AcqSconto3CF FROM ARTA0000 left join ARTF0000 on ARTA0000.articolo = ARTF0000.articolo and ARTF0000.TipoMastro = 'C' left join ARTF0000 as pf on ARTA0000.articolo = pf.articolo and pf.TipoMastro = 'F' order by ARTA0000.Articolo", False, Nothing)
            '~ Mette Tutti gli Articoli
            While REC.Read
                Dim CodArt As String = ClsB_Base.Global.Conv(REC.FieldValue("Articolo"), VariantType.String, "")
                DBFunct.SetTIPODB(DBFunct.FindBasicConnectionString)
                Dim CatMerc As String = ClsB_Base.Global.Conv(REC.FieldValue("CatMerceologica"), VariantType.String, "")

                ' Only the remembered category code changes here; because rows are ordered by
                ' article rather than category, a change can happen on any row.
                If CodiceMerceologico <> CatMerc Then
                    CodiceMerceologico = CatMerc

                End If

                Dim MagArt As LormeTo.Maga = New LormeTo.Maga(CodArt, False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                MagArt.Descri = ClsB_Base.Global.Conv(REC.FieldValue("Descrizione"), VariantType.String, "")
                ' The category code from the source goes straight into TipoArt, unchanged.
                MagArt.TipoArt = CatMerc
                MagArt.UnMis1 = ClsB_Base.Global.Conv(REC.FieldValue("UmMagazzino"), VariantType.String, "")

                ' Aliased names pick the price from the correct join, since both joins return
                ' the same column names.
                MagArt.PrezzoVendita.Prezzo = ClsB_Base.Global.Conv(REC.FieldValue("VenPrezzoCF"), VariantType.Double, "")
                MagArt.PrezzoAcquisto.Prezzo = ClsB_Base.Global.Conv(REC.FieldValue("AcqPrezzoCF"), VariantType.Double, "")

                ' Source discounts are negated before storing, so a source discount of 10 is saved
                ' as -10; the same applies to all six discount fields.
                MagArt.PrezzoVendita.Sc1 = ClsB_Base.Global.Conv(REC.FieldValue("VenSconto1CF"), VariantType.Single, "") * -1
                MagArt.PrezzoVendita.Sc2 = ClsB_Base.Global.Conv(REC.FieldValue("VenSconto2CF"), VariantType.Single, "") * -1
                MagArt.PrezzoVendita.Sc3 = ClsB_Base.Global.Conv(REC.FieldValue("VenSconto3CF"), VariantType.Single, "") * -1

                MagArt.PrezzoAcquisto.Sc1 = ClsB_Base.Global.Conv(REC.FieldValue("AcqSconto1CF"), VariantType.Single, "") * -1
                MagArt.PrezzoAcquisto.Sc2 = ClsB_Base.Global.Conv(REC.FieldValue("AcqSconto2CF"), VariantType.Single, "") * -1
                MagArt.PrezzoAcquisto.Sc3 = ClsB_Base.Global.Conv(REC.FieldValue("AcqSconto3CF"), VariantType.Single, "") * -1

                ' A supplier is assigned only when the purchase price is non-zero, using the value
                ' from Gea.GetGBL_MAGAZ().
                If MagArt.PrezzoAcquisto.Prezzo <> 0 Then
                    MagArt.Forn = Gea.GetGBL_MAGAZ()
                End If

                ' Cost is copied from the purchase price after that price has been set above, so
                ' the two always match for imported articles.
                MagArt.Costo = MagArt.PrezzoAcquisto.Prezzo

                Contatore = Contatore + 1
                ClsB_Base.Global.LabelEstr_SetText(LabelCounter, ClsB_Base.Global.Traduci("Registrazioni importate", ClsB_Base.Global.GlobalLanguage.Corrente, True, True, False) & " (Articoli) : " & Contatore, True)
                Debug.Print(CStr(Contatore))
                ClsB_Base.Form.DoEvents()

                MagArt.Salva(True, Nothing, Nothing, "", False, True)
            End While
            REC.Close()
            REC = Nothing
            ' Merceologico is closed once, after the article loop ends.
            Merceologico.Close()
            ClsB_Base.Global.Messaggio("Importazione terminata", "", True, False, False)
        Else
            ' Reached only when the first connection attempt returns Nothing.
            Dim Msg As String = ""
            Msg = Msg & "Database non valido o non riconosciuto." & vbNewLine
            Msg = Msg & vbNewLine
            ClsB_Base.Global.Messaggio(Msg, "", True, False, False)
        End If
        ' Only CNCube is closed here, and only when it is not Nothing.
        If CNCube IsNot Nothing Then
            CNCube.Close()
        End If

    End Sub

End Module
