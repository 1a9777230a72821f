' Manages one customer record in the WWW_CLIENTI table, keyed by a code of at most five
' characters, and can copy it into a new Anag master record. The constructor reads the row, looks
' up the Anag record with the same code for the payment terms, and falls back to Anag's personal
' data when no WWW_CLIENTI row was loaded. TrattaListaChiavi and TrattaListaCampi map every member
' to its column, default value and maximum length, and the base DBClass operations use them. Salva
' and Elimina wrap base-class start/stop calls, while the overridden Salva_ValidaClasse and
' Salva_SettaProprietaClasse supply validation, key assignment and the modification date.
Imports ClsB_Base
Imports ClsB_Base.[Global]

Public Class WWW_Clienti
    Inherits DBClass
    ''' <summary>
    ''' Primary key written to AN_COD; the constructor truncates it to five characters, and Salva,
    ''' Elimina and AssegnaProgr can replace it.
    ''' </summary>
    Private _Codice As String

    ''' <summary>
    ''' Main address block, mapped to AN_RAGSOC through AN_WEB; DatiAnagSL below holds the legal
    ''' seat, of which only address, zip, town, province and nation are mapped.
    ''' </summary>
    Public DatiAnag As Global_DatiAnag
    Public Cellulare As String
    Public CodFiscale As String
    Public PartitaIva As String
    Public BANCAAPP As Global_ContiCorrente
    Public DatiAnagSL As Global_DatiAnag

    ''' <summary>
    ''' Payment code and its description are not mapped to any WWW_CLIENTI column; they are only
    ''' filled in the constructor from the Anag record.
    ''' </summary>
    Public Pagam As String
    Public Pagam_Desc As String


    ''' <summary>
    ''' Returns 0 when a new Anag is saved, -1 when an Anag with this code already exists (nothing
    ''' is written), and -2 when Anag.Salva returns a non-zero code; the new record is flagged as
    ''' customer and not supplier, and Pagam is not copied.
    ''' </summary>
    Public Function ConfermaAnagrafica() As Integer
        Dim AnagOld As Anag

        ConfermaAnagrafica = 0

        AnagOld = New Anag(_Codice)

        If AnagOld.Exist = True Then
            ConfermaAnagrafica = -1
            Exit Function
        End If

        AnagOld.Cliente = True
        AnagOld.Fornitore = False
        AnagOld.DatiAnag = DatiAnag
        AnagOld.Cellulare = Cellulare
        AnagOld.CodFiscale = CodFiscale
        AnagOld.PartitaIva = PartitaIva
        AnagOld.BANCAAPP = BANCAAPP
        AnagOld.DatiAnagSL = DatiAnagSL

        If AnagOld.Salva(True) <> 0 Then
            ConfermaAnagrafica = -2
            Exit Function
        End If

    End Function

    ''' <summary>
    ''' Codes longer than five characters are cut, so "ABC1234" becomes "ABC12", matching the length
    ''' 5 declared for AN_COD; ReadTable runs only for a non-empty code.
    ''' </summary>
    Public Sub New(Optional CodInput As String = "", Optional ByVal WListaCampiSelect As String = "")
        Dim Anagr As Anag

        If WListaCampiSelect <> "" Then
            ListaCampiSelect = WListaCampiSelect
        End If

        If Len(CodInput) > 5 Then
            CodInput = Mid(CodInput, 1, 5)
        End If
        SetPropertiesDefault()
        Table = "WWW_CLIENTI"
        _Codice = CodInput
        DescrizioneOggettoDBClass = "Anagrafica Ditte Codice " & _Codice
        If _Codice <> "" Then
            ReadTable()
        End If

        'Devo leggere il pagamento
        Anagr = New Anag(Codice)
        ' The Anag lookup uses the truncated code and happens even when the code is empty or the
        ' WWW_CLIENTI row was not found.
        If Anagr.Exist = True Then
            Pagam = Anagr.Pagam
            Dim PagamTab As Pagamento
            PagamTab = GetPagam(Pagam)
            Pagam_Desc = PagamTab.Descrizione

            ' When no WWW_CLIENTI row was loaded, the identity, tax and bank data are taken from
            ' Anag, so a later Salva would write Anag's values into WWW_CLIENTI.
            If Exist = False Then
                DatiAnag = Anagr.DatiAnag
                PartitaIva = Anagr.PartitaIva
                CodFiscale = Anagr.CodFiscale
                Cellulare = Anagr.Cellulare
                BANCAAPP = Anagr.BANCAAPP
                DatiAnagSL = Anagr.DatiAnagSL
            End If
        End If
    End Sub
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        ' The key is a text column of length 5 labelled "Codice"; it must be set before any read,
        ' save or delete.
        TrattaCampi(TIPO, ListPrimaryKeys, "AN_COD", _Codice, "", 5, "Codice")
    End Sub
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)

        ' Each call links a column name, the member passed to it, the default value, the maximum
        ' length and an optional label used in messages; the same list serves every TIPO, so
        ' adding a column means adding one line here.
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", DatiAnag.RagSoc, "", 30, "Ragione sociale")
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC2", DatiAnag.RagSoc2, "", 30)

        TrattaCampi(TIPO, ListFields, "AN_INDI", DatiAnag.Indi, "", 30, "Indirizzo")
        TrattaCampi(TIPO, ListFields, "AN_INDI2", DatiAnag.Indi2, "", 30)
        TrattaCampi(TIPO, ListFields, "AN_ZIP", DatiAnag.Zip, "", 10, "Zip Code")
        TrattaCampi(TIPO, ListFields, "AN_COM", DatiAnag.Com, "", 30, "Comune")
        TrattaCampi(TIPO, ListFields, "AN_PROV", DatiAnag.Prov, "", 2, "Provincia")
        TrattaCampi(TIPO, ListFields, "AN_NAZ", DatiAnag.Naz, "", 30, "Nazione")
        TrattaCampi(TIPO, ListFields, "AN_TELEFONO", DatiAnag.Telefono, "", 30, "Telefono")
        TrattaCampi(TIPO, ListFields, "AN_CELLULARE", Cellulare, "", 30, "Cellulare")
        TrattaCampi(TIPO, ListFields, "AN_FAX", DatiAnag.Fax, "", 15, "Fax")
        TrattaCampi(TIPO, ListFields, "AN_EMAIL", DatiAnag.EMail, "", 90, "EMail")
        TrattaCampi(TIPO, ListFields, "AN_WEB", DatiAnag.Web, "", 90, "Sito Web")
        TrattaCampi(TIPO, ListFields, "AN_PIVA", PartitaIva, "", 15, "Partita IVA")
        TrattaCampi(TIPO, ListFields, "AN_CFIS", CodFiscale, "", 16, "Codice Fiscale")
        TrattaCampi(TIPO, ListFields, "AN_BANCAAPP", BANCAAPP.Banca, "", 70, "Banca d'appoggio")
        TrattaCampi(TIPO, ListFields, "AN_ABI", BANCAAPP.Abi, "", 5, "ABI")
        TrattaCampi(TIPO, ListFields, "AN_CAB", BANCAAPP.Cab, "", 5, "CAB")
        TrattaCampi(TIPO, ListFields, "AN_NUMCC", BANCAAPP.NumCC, "", 15, "Conto Corrente")
        TrattaCampi(TIPO, ListFields, "AN_IBAN", BANCAAPP.IBAN, "", 50, "Codice IBAN")
        TrattaCampi(TIPO, ListFields, "AN_INDISL", DatiAnagSL.Indi, "", 30, "Indirizzo Sede Legale")
        TrattaCampi(TIPO, ListFields, "AN_INDISL2", DatiAnagSL.Indi2, "", 30, "Indirizzo Sede Legale (2)")
        TrattaCampi(TIPO, ListFields, "AN_ZIPSL", DatiAnagSL.Zip, "", 10, "Zip Code Sede Legale")
        TrattaCampi(TIPO, ListFields, "AN_COMSL", DatiAnagSL.Com, "", 30, "Comune Sede Legale")
        TrattaCampi(TIPO, ListFields, "AN_PROVSL", DatiAnagSL.Prov, "", 2, "Provincia Sede Legale")
        TrattaCampi(TIPO, ListFields, "AN_NAZSL", DatiAnagSL.Naz, "", 30, "Nazione Sede Legale")
        ' DATAULTMOD defaults to Now and is restamped by Salva_SettaProprietaClasse before each
        ' save.
        TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")

        'Questo messo qui viene usato sia da CloneDBRecord (TIPO = campi chiave) quando non usa legami
        'quindi solo questi campi sono letti e puliti.
        'quando si duplica un record con legami, viene ridefinita la proprieta IgnoreTableMaster subito dopo il Dup()
        'Vedi come esempio cBankTransacLink.Dup
        Select Case TIPO
            ' For clone and duplicate operations the master-table link is switched on temporarily
            ' so that an empty business name is read from AN_ANAG; the previous
            ' IgnoreLinkTableMaster value is restored afterwards.
            Case TipoTrattaCampi.Clone, TipoTrattaCampi.Dup, TipoTrattaCampi.DupPK
                'Avevo la tabella in master detail
                Dim OldIgnParentJoin As Boolean
                OldIgnParentJoin = IgnoreLinkTableMaster
                IgnoreLinkTableMaster = False

                If DatiAnag.RagSoc = "" Then
                    TrattaCampi(TIPO, ListFields, "AN_RAGSOC", DatiAnag.RagSoc, "", 30, "Ragione sociale", "AN_ANAG", "", True)
                End If

                IgnoreLinkTableMaster = OldIgnParentJoin
            Case TipoTrattaCampi.Update
                'Qui derivazione campi di unione tabella AN_ANAG
            Case Else
                'Normalmente qui non ci entro mai
        End Select


    End Sub
    ''' <summary>
    ''' The FROM clause names only WWW_CLIENTI, with no joins, so queries built on it see only this
    ''' table's columns.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        ComponiFromJoin = Table
        ComponiFromJoin = "FROM " & ComponiFromJoin
    End Function
    ''' <summary>
    ''' A non-empty CodInput replaces the current key before saving; with an empty key or "*INS*" a
    ''' progressive code is assigned during the save.
    ''' </summary>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional CodInput As String = "", _
                          Optional ByVal SaveDetails As Boolean = False) As Integer
        If CodInput <> "" Then
            _Codice = CodInput
        End If
        Salva_Start(NoVerify, DBM, LabelValidate)

        Return Salva_Stop(DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' The key is set after Elimina_Start and before Elimina_Stop, so the record deleted is the one
    ''' named by CodInput, whatever was loaded before.
    ''' </summary>
    Public Function Elimina(ByVal CodInput As String, Optional NOT_USED As Object = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
        'L'output e' la procedura con cui si intende Eliminare il record
        Elimina_Start(LabelValidate)

        'Settare OBBLIGATORIAMENTE tutte le chiavi primarie
        _Codice = CodInput

        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' Runs the same validation as a save without writing anything, returning 0 or
    ''' ErrInt.NoValidate.
    ''' </summary>
    Public Function Valida() As Integer
        Return Salva_ValidaClasse()
    End Function

    ''' <summary>
    ''' Every failed check calls ErroreValidazione, so several messages can accumulate; the function
    ''' returns ErrInt.NoValidate when ValidateOnError ends up True, otherwise the default 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        'Se va tutto bene esci con 0
        ValidateOnError = False
        ValidateError = ""

        DescrizioneOggettoDBClass = "Anagrafica Ditte Codice " & _Codice

        If DatiAnag.RagSoc = "" Then
            ' Italian messages are chosen when the culture name begins with "IT" in any case, e.g.
            ' "it-IT" gives "IT"; any other culture gets English.
            If Mid(UCase([Global].GBLPERS_CULTURE), 1, 2) = "IT" Then
                ErroreValidazione("Ragione Sociale mancante")
            Else
                ErroreValidazione("Insert Name")
            End If
        End If
        If DatiAnag.Indi = "" Then
            If Mid(UCase([Global].GBLPERS_CULTURE), 1, 2) = "IT" Then
                ErroreValidazione("Indirizzo mancante")
            Else
                ErroreValidazione("Insert Address")
            End If
        End If
        If DatiAnag.Com = "" Then
            If Mid(UCase([Global].GBLPERS_CULTURE), 1, 2) = "IT" Then
                ErroreValidazione("Comune mancante")
            Else
                ErroreValidazione("Insert City")
            End If
        End If

        If DatiAnag.EMail = "" Then
            If Mid(UCase([Global].GBLPERS_CULTURE), 1, 2) = "IT" Then
                ErroreValidazione("Email mancante")
            Else
                ErroreValidazione("Insert Email")
            End If
        End If


        If ControllaEmail(DatiAnag.EMail) = False Then
            If Mid(UCase([Global].GBLPERS_CULTURE), 1, 2) = "IT" Then
                ErroreValidazione("Email non corretta")
            Else
                ErroreValidazione("Email is not correct")
            End If
        End If


        ' The duplicate search runs only with an email and looks for another code sharing the
        ' email, VAT number or fiscal code; any exception is swallowed, so a database failure
        ' simply skips the check.
        Try
            Dim Email2 As Boolean = False
            If DatiAnag.EMail <> "" Then
                Dim mySQLL2 As String
                mySQLL2 = "SELECT * FROM " & Table
                Dim WFilter As String
                WFilter = ""
                WFilter = WFilter & " WHERE (AN_EMAIL = " & CSQL(DatiAnag.EMail, ConvSQL.Text)
                If Conv(PartitaIva, VariantType.String, "") <> "" Then
                    WFilter = WFilter & " OR AN_PIVA = " & CSQL(PartitaIva, ConvSQL.Text)
                End If
                If Conv(CodFiscale, VariantType.String, "") <> "" Then
                    WFilter = WFilter & " OR AN_CFIS = " & CSQL(CodFiscale, ConvSQL.Text)
                End If

                WFilter = WFilter & ") AND AN_COD <> " & CSQL(_Codice, ConvSQL.Text)
                mySQLL2 = mySQLL2 & " " & WFilter

                Dim RDInserted As New DBReader(Nothing, Nothing, mySQLL2, False)
                ' Only the first matching row is reported; Email2 records that a WWW_CLIENTI
                ' duplicate was found so the AN_ANAG search below is skipped.
                While RDInserted.Read()
                    Dim Cliente As String
                    Cliente = Conv(RDInserted.FieldValue("AN_COD"), VariantType.String, "")
                    If Mid(UCase([Global].GBLPERS_CULTURE), 1, 2) = "IT" Then
                        ErroreValidazione("Cliente già presente con codice " & Cliente)
                    Else
                        ErroreValidazione("Customer already insert. Code " & Cliente)
                    End If
                    Email2 = True
                    Exit While
                End While
                RDInserted.Close()
                RDInserted = Nothing

            End If
            ' The same filter is applied to AN_ANAG, so a customer already present in the master
            ' data is also rejected.
            If DatiAnag.EMail <> "" And Email2 = False Then
                Dim mySQLL2 As String
                mySQLL2 = "SELECT * FROM AN_ANAG"
                Dim WFilter As String
                WFilter = ""
                WFilter = WFilter & " WHERE (AN_EMAIL = " & CSQL(DatiAnag.EMail, ConvSQL.Text)
                If Conv(PartitaIva, VariantType.String, "") <> "" Then
                    WFilter = WFilter & " OR AN_PIVA = " & CSQL(PartitaIva, ConvSQL.Text)
                End If
                If Conv(CodFiscale, VariantType.String, "") <> "" Then
                    WFilter = WFilter & " OR AN_CFIS = " & CSQL(CodFiscale, ConvSQL.Text)
                End If

                WFilter = WFilter & ") AND AN_COD <> " & CSQL(_Codice, ConvSQL.Text)
                mySQLL2 = mySQLL2 & " " & WFilter

                Dim RDInserted As New DBReader(Nothing, Nothing, mySQLL2, False)
                While RDInserted.Read()
                    Dim Cliente As String
                    Cliente = Conv(RDInserted.FieldValue("AN_COD"), VariantType.String, "")
                    If Mid(UCase([Global].GBLPERS_CULTURE), 1, 2) = "IT" Then
                        ErroreValidazione("Cliente già presente con codice " & Cliente)
                    Else
                        ErroreValidazione("Customer already insert. Code " & Cliente)
                    End If
                    Exit While
                End While
                RDInserted.Close()
                RDInserted = Nothing
            End If
        Catch ex As Exception

        End Try

        ' Tax checks apply only when the nation is empty or exactly "ITALIA" or "ITALY"; a record
        ' with neither VAT number nor fiscal code passes.
        If DatiAnag.Naz = "" Or DatiAnag.Naz = "ITALIA" Or DatiAnag.Naz = "ITALY" Then
            If CodFiscale = "" And PartitaIva = "" Then
                'Non necessariamente devo attribuire il codice fiscale O la partita IVA ai cliente provenienti
                'dall'Italia. Devo per obbligo attribuire la partita IVA ai fornitori italiani.
            Else
                ' A VAT number of "." or "PRIVATO" in any case skips both the format check and the
                ' duplicate check.
                If PartitaIva <> "" And PartitaIva <> "." And UCase(PartitaIva) <> "PRIVATO" Then
                    If ControllaPIVA(PartitaIva) = False Then
                        ErroreValidazione("Partita IVA non corretta")
                    End If
                    If IsPIVAAlreadyExist(PartitaIva) = True Then
                        ErroreValidazione("Partita IVA già presente")
                    End If
                End If
                If CodFiscale = "" Then
                    'Non necessariamente devo attribuire il codice fiscale O la partita IVA ai cliente provenienti
                    'dall'Italia. Devo per obbligo attribuire la partita IVA ai fornitori italiani.
                Else
                    ' An 11-character fiscal code is checked with the VAT-number routine, any
                    ' other length with ControllaCFis; the duplicate check runs in both cases.
                    If CodFiscale.Length = 11 Then
                        If ControllaPIVA(CodFiscale) = False Then
                            ErroreValidazione("Codice Fiscale non corretto")
                        End If
                    Else
                        If ControllaCFis(CodFiscale) = False Then
                            ErroreValidazione("Codice Fiscale non corretto")
                        End If
                    End If
                    If IsCFiscAlreadyExist(CodFiscale) = True Then
                        ErroreValidazione("Codice Fiscale già presente")
                    End If
                End If
            End If
        End If

        ' The return value reflects all checks above together, including the duplicate searches.
        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If

    End Function
    ''' <summary>
    ''' Takes the next value from TA_PRGEST under the "AW" key and stores it as the key as well as
    ''' returning it.
    ''' </summary>
    Public Function AssegnaProgr() As String
        _Codice = LeggiScriviTabellaProgressivi("TA_PRGEST", "AW", True)
        Return _Codice
    End Function
    ''' <summary>
    ''' An empty key or "*INS*" marks a new record; if the progressive still yields an empty key the
    ''' save fails with DbCommandFailed, otherwise DataUltMod is stamped and 0 is returned.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        'SE OCCORRE ASSEGNARE variabili (esempio Codice con Progressivo e NON in INPUT) ALLORA
        If _Codice = "" Or _Codice = "*INS*" Then
            'METTERE QUA ASSEGNAZIONE VARIABILE KEY
            _Codice = AssegnaProgr()
        End If

        If _Codice = "" Or _Codice = "*INS*" Then
            Return ErrInt.DbCommandFailed
        End If
        DataUltMod = Now

    End Function


    'Chiavi primarie e Property
    Public ReadOnly Property Codice() As String
        Get
            Return _Codice
        End Get
    End Property
    ''' <summary>
    ''' Returns True when the fiscal code appears under another code in WWW_CLIENTI or in AN_ANAG;
    ''' the second query runs even after a first match, and an exception keeps whatever value was
    ''' already set.
    ''' </summary>
    Public Function IsCFiscAlreadyExist(ByVal Cfisc As String) As Boolean
        IsCFiscAlreadyExist = False
        Try
            Dim RDInserted As New DBReader(Nothing, Nothing, "", False)
            Dim mySQLL1 As String
            mySQLL1 = "SELECT AN_CFIS FROM " & Table
            mySQLL1 = mySQLL1 & " WHERE AN_COD <> " & CSQL(Codice, ConvSQL.Text)
            mySQLL1 = mySQLL1 & " AND AN_CFIS = " & CSQL(Cfisc, ConvSQL.Text)
            RDInserted.Open("", Nothing, mySQLL1)
            If RDInserted.Read() Then
                IsCFiscAlreadyExist = True
            End If
            RDInserted.Close()
            RDInserted = New DBReader(Nothing, Nothing, "", False)
            mySQLL1 = "SELECT AN_CFIS FROM AN_ANAG "
            mySQLL1 = mySQLL1 & " WHERE AN_COD <> " & CSQL(Codice, ConvSQL.Text)
            mySQLL1 = mySQLL1 & " AND AN_CFIS = " & CSQL(Cfisc, ConvSQL.Text)
            RDInserted.Open("", Nothing, mySQLL1)
            If RDInserted.Read() Then
                IsCFiscAlreadyExist = True
            End If
            RDInserted.Close()
            RDInserted = Nothing

        Catch ex As Exception

        End Try

    End Function
    ''' <summary>
    ''' Same two-table search as IsCFiscAlreadyExist, on AN_PIVA; the record's own code is excluded
    ''' so re-saving an existing customer does not match itself.
    ''' </summary>
    Public Function IsPIVAAlreadyExist(ByVal PIVA As String) As Boolean
        IsPIVAAlreadyExist = False
        Try
            Dim RDInserted As New DBReader(Nothing, Nothing, "", False)
            Dim mySQLL1 As String
            mySQLL1 = "SELECT AN_PIVA FROM " & Table
            mySQLL1 = mySQLL1 & " WHERE AN_COD <> " & CSQL(Codice, ConvSQL.Text)
            mySQLL1 = mySQLL1 & " AND AN_PIVA = " & CSQL(PIVA, ConvSQL.Text)

            RDInserted.Open("", Nothing, mySQLL1)
            If RDInserted.Read() Then
                IsPIVAAlreadyExist = True
            End If
            RDInserted.Close()
            RDInserted = New DBReader(Nothing, Nothing, "", False)
            mySQLL1 = "SELECT AN_PIVA FROM AN_ANAG "
            mySQLL1 = mySQLL1 & " WHERE AN_COD <> " & CSQL(Codice, ConvSQL.Text)
            mySQLL1 = mySQLL1 & " AND AN_PIVA = " & CSQL(PIVA, ConvSQL.Text)

            RDInserted.Open("", Nothing, mySQLL1)
            If RDInserted.Read() Then
                IsPIVAAlreadyExist = True
            End If
            RDInserted.Close()
            RDInserted = Nothing

        Catch ex As Exception

        End Try
    End Function

End Class
