' Maps one customer-assistance record in the CRM_ASSISTENZA table to a DBClass subclass, keyed by
' client code and start date-time. The constructor stores the key and calls LeggiCRM_Contatto,
' which runs ReadTable over the key and field lists declared in the TrattaLista overrides and
' builds a summary text in LabelInfo. ComponiFromJoin adds the client, assistance-type and article
' tables so their descriptions load with the record. On saving a record that does not exist yet,
' the end time, duration and user are filled in, and the record is rejected when the client code
' is empty.
Imports ClsB_Base
Imports System.Windows.Controls

Imports ClsB_BaseUC
Imports ClsB_BaseUC.Key
Imports System.Windows.Forms
Imports ClsB_BaseUC_Gruppi

Public Structure CRM_Assistenze_Chiave
    Public CliFor As String
    Public DataOraIn As Date
    ''' <summary>
    ''' Restituisce i valori di default delle variabili del chiave
    ''' </summary>
    Public Function GetKeyDefaultValue() As CRM_Assistenze_Chiave

        GetKeyDefaultValue.CliFor = ""
        ' The default start time is the moment the default key is built, so a new assistance
        ' starts when its key is created.
        GetKeyDefaultValue.DataOraIn = Now

    End Function

End Structure

Public Class CRM_Assistenze


    Inherits ClsB_Base.DBClass

    ''' <summary>
    ''' Holds the key only through the constructor, LeggiCRM_Contatto or Elimina; the Chiave
    ''' property exposes it read-only.
    ''' </summary>
    Private _Chiave As CRM_Assistenze_Chiave
    Public CliFor_Desc As String
    Public LabelInfo As String
    Public DataOraFin As Date
    Public MinutiAss As String
    Public MinutiAss_N As Double
    Public TipoAss As String
    Public TipoAss_Desc As String
    Public Dipendente As String
    Public NomeContatto As String
    Public Art As String
    Public ArtDesc As String
    Public Matricola As String
    Public Note_Pre As String
    Public Note_Post As String
    Public Ricontattare As Boolean
    Public Utente As String
    ''' <summary>
    ''' Restituisce la chiave dell'assistenza.
    ''' </summary>
    Public ReadOnly Property Chiave() As CRM_Assistenze_Chiave
        Get
            Chiave = _Chiave
        End Get
    End Property

    Public Sub New(ByVal Key As CRM_Assistenze_Chiave, Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing)
        ' The parent's transaction object is applied before any read, so loading takes part in the
        ' caller's transaction when one is given.
        If Not ClsFather Is Nothing Then SetTransactionObject(ClsFather)
        Table = "CRM_ASSISTENZA" 'Innanzitutto, sempre, si setta la tabella e la descrizione dell'oggetto; questi campi servono per gestire gli errori
        DescrizioneOggettoDBClass = "Assistenza"
        SetPropertiesDefault() 'poi si settano le proprietà di default e ....
        LeggiCRM_Contatto(Key) ' infine si leggono i valori tramite una procedura opportuna a seconda di come è impostata la chiave
    End Sub



    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As DBClass.TipoTrattaCampi)

        TrattaCampi(TIPO, ListPrimaryKeys, "CRM_CODCLI", _Chiave.CliFor, _Chiave.CliFor, 5, "Cod.Cliente" & vbCrLf & "Azienda cliente che ha richiesto di assistenza")
        ' This description comes from AN_ANAG, which ComponiFromJoin joins on CRM_CODCLI.
        TrattaCampi(TIPO, ListPrimaryKeys, "AN_RAGSOC", CliFor_Desc, "", 30, "Cliente", "AN_ANAG", , True)
        TrattaCampi(TIPO, ListPrimaryKeys, "CRM_DATAORA_IN", _Chiave.DataOraIn, _Chiave.DataOraIn, 20, "Inizio Assistenza" & vbCrLf & "Data e Ora in cui è iniziata l'assistenza")

    End Sub
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As DBClass.TipoTrattaCampi)

        ' Defaults to Now, but on a first save Salva_SettaProprietaClasse overwrites it with the
        ' save time anyway.
        TrattaCampi(TIPO, ListFields, "CRM_DATAORA_FIN", DataOraFin, Now, 20, "Fine Assistenza" & vbCrLf & "Data e Ora in cui è terminata l'assistenza")
        TrattaCampi(TIPO, ListFields, "CRM_MINUTIASS_N", MinutiAss_N, 0, 9, "Minuti Assistenza" & vbCrLf & "Durata della chiamata/Assistenza in Minuti")
        TrattaCampi(TIPO, ListFields, "CRM_MINUTIASS", MinutiAss, "", 10, "Tempo Assistenza")
        TrattaCampi(TIPO, ListFields, "CRM_USERNAME", Utente, "", 30, "Utente")
        TrattaCampi(TIPO, ListFields, "CRM_DIPENDENTE", Dipendente, "", 20, "Addetto Assistenza" & vbCrLf & "Addetto che ha eseguito/ricevuto il contatto")
        TrattaCampi(TIPO, ListFields, "CRM_TIPOASS", TipoAss, "", 5, "Tipo Assistenza" & vbCrLf & "Tipologia o Canale utilizzato per la fornitura di assistenza")
        ' This description comes from TA_CRM_TIPOASSISTENZA, joined on CRM_TIPOASS in
        ' ComponiFromJoin.
        TrattaCampi(TIPO, ListFields, "TA_DESCRI", TipoAss_Desc, "", 30, "Descr.Tipo", "TA_CRM_TIPOASSISTENZA", , True)
        TrattaCampi(TIPO, ListFields, "CRM_NOMECONTATTO", NomeContatto, "", 30, "Nome Riferimento Cliente" & vbCrLf & "Nome della persona di riferimento operante presso l'azienda cliente")
        TrattaCampi(TIPO, ListFields, "CRM_CODART", Art, "", 18, "Cod.Articolo" & vbCrLf & "Prodotto per cui è stata richiesta assistenza")
        ' This description comes from MA_ANAG, joined on CRM_CODART in ComponiFromJoin.
        TrattaCampi(TIPO, ListFields, "MA_DESCRI", ArtDesc, "", 30, "Articolo", "MA_ANAG", , True)
        TrattaCampi(TIPO, ListFields, "CRM_MATRICOLA", Matricola, "", 30, "Matricola" & vbCrLf & "Matricola/e del prodotto per cui è stata richiesta assistenza")
        TrattaCampi(TIPO, ListFields, "CRM_NOTE_PRE", Note_Pre, "", 32000, "Richiesta Cliente" & vbCrLf & "Note preliminari emerse all'inizio del contatto")
        TrattaCampi(TIPO, ListFields, "CRM_NOTE_POST", Note_Post, "", 32000, "Soluzione" & vbCrLf & "Disposizioni finali o altre note con cui si è terminato il contatto")
        ' A new record defaults to asking for a callback.
        TrattaCampi(TIPO, ListFields, "CRM_RICONTATTARE", Ricontattare, True, 10, "Ricontattare" & vbCrLf & "Il cliente ha chiesto di essere ricontattato")
        TrattaCampi(TIPO, ListFields, "CRM_OPERATORE", Operatore, "", 2)
        TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")

    End Sub
    Public Overrides Function ComponiFromJoin() As String

        Dim StrFrom As String = Table

        ' Each linked table is added in turn to the growing FROM text, with the join condition on
        ' its code column.
        StrFrom = ComponiFromJoin_TestLinkTable_Master(StrFrom, "TA_CRM_TIPOASSISTENZA", Table & ".CRM_TIPOASS = TA_CRM_TIPOASSISTENZA.TA_COD")
        StrFrom = ComponiFromJoin_TestLinkTable_Master(StrFrom, "AN_ANAG", Table & ".CRM_CODCLI = AN_ANAG.AN_COD")
        StrFrom = ComponiFromJoin_TestLinkTable_Master(StrFrom, "MA_ANAG", Table & ".CRM_CODART = MA_ANAG.MA_COD")

        StrFrom = "FROM " & StrFrom


        Return StrFrom

    End Function

    Public Sub LeggiCRM_Contatto(ByVal Key As CRM_Assistenze_Chiave)

        Key.CliFor = Conv(Key.CliFor, VariantType.String)
        Key.DataOraIn = Conv(Key.DataOraIn, VariantType.Date)
        ' The key is stored before ReadTable, so the key fields passed in TrattaListaChiavi hold
        ' the requested client and start time.
        _Chiave = Key

        ReadTable()

        ' For a record already stored, the label reports user, day, start and end clock times and
        ' the saved duration text; otherwise it only shows the start time.
        If Exist = True Then

            LabelInfo = ""
            LabelInfo = LabelInfo + "Assistenza eseguita da " + Conv(Utente, VariantType.String)
            LabelInfo = LabelInfo + " il " + Conv(_Chiave.DataOraIn.Date, VariantType.String) + vbCrLf

            LabelInfo = LabelInfo & " dalle " & ConvNSConZero(_Chiave.DataOraIn.Hour, 2) & "." & ConvNSConZero(_Chiave.DataOraIn.Minute, 2) & "." & ConvNSConZero(_Chiave.DataOraIn.Second, 2)
            LabelInfo = LabelInfo & " alle " & ConvNSConZero(DataOraFin.Hour, 2) & "." & ConvNSConZero(DataOraFin.Minute, 2) & "." & ConvNSConZero(DataOraFin.Second, 2)

            LabelInfo = LabelInfo + " ( " + Conv(MinutiAss, VariantType.String) + " ) "
        Else
            LabelInfo = "Inizio Assistenza : " + Conv(_Chiave.DataOraIn, VariantType.String, "M")
        End If

    End Sub


    Protected Overrides Function Salva_SettaProprietaClasse() As Integer

        ' Duration, end time and user are set only on the first save, so later saves keep the
        ' original values and only refresh DataUltMod.
        If Exist = False Then

            DataOraFin = Now

            'Calcolo minuti di durata della telefonata
            Dim SecondiAss As Long = 0
            Dim MinutiAss_L As Long = 0
            Dim MinutiAss_String As String = ""
            Dim MinutiAss_Numeric As Double = 0

            Try

                ' Worked example: start 10:00:00 and save at 10:02:30 give 150 seconds, so
                ' MinutiAss_L = 2 and SecondiAss = 30, giving the text 2'30'' and 2.5 passed to
                ' Arrotonda with step 0.01.
                SecondiAss = DateDiff(DateInterval.Second, _Chiave.DataOraIn, DataOraFin)
                MinutiAss_L = Int(SecondiAss / 60)
                SecondiAss = SecondiAss - (MinutiAss_L * 60)


                ' At 99999 minutes or more the text stays empty and the numeric duration stays 0.
                If MinutiAss_L < 99999 And SecondiAss < 61 Then

                    MinutiAss_String = MinutiAss_L & "'" & SecondiAss & "''"
                    MinutiAss_Numeric = Arrotonda(MinutiAss_L + (SecondiAss / 60), 0.01, False)
                End If

            Catch err As Exception 'Errore anomalo

            End Try

            MinutiAss = Conv(MinutiAss_String, VariantType.String)
            MinutiAss_N = Conv(MinutiAss_Numeric, VariantType.Double)

            Utente = GBLUSER_NAME
        End If

        ' Updated on every save, whether the record is new or existing.
        DataUltMod = Now
        Salva_SettaProprietaClasse = 0

    End Function

    Protected Overrides Function Salva_ValidaClasse() As Integer

        ValidateOnError = False
        ValidateError = ""

        ' An empty client code flags a validation error, and the method then returns
        ' ErrInt.NoValidate instead of 0.
        If _Chiave.CliFor = "" Then ErroreValidazione("Cliente Obbligatorio")

        If ValidateOnError = True Then

            Salva_ValidaClasse = ErrInt.NoValidate
        Else
            Salva_ValidaClasse = 0
        End If

    End Function


    Public Function Elimina(ByVal Key As CRM_Assistenze_Chiave) As Integer

        _Chiave = Key

        ' Deletion uses the key just assigned, so any key can be deleted without first loading
        ' that record.
        Elimina = MyBase.Elimina()

    End Function

End Class
