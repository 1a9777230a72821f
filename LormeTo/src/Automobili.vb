' Loads, saves and deletes one vehicle record in table MA_AUTOMOBILI, keyed by its plate, by
' overriding hooks of the DBClass base class. The constructor normalizes the plate and reads the
' row at once when a plate is given. TrattaListaChiavi and TrattaListaCampi bind the key and every
' stored column to public fields, including owner columns from AN_ANAG that ComponiFromJoin joins
' in. Before saving, the class checks that a vehicle type is set and recomputes the next revision,
' bollino blu and tachigrafo dates with CalcolaProxRevisioni, using periods looked up for that
' type.
Imports System.Data.SqlClient
Imports ClsB_Base


Public Class Automobili

    Inherits ClsB_Base.DBClass

#Region "DICHIARAZIONI"
    ''' <summary>
    ''' Plate used as the primary key. The constructor stores it uppercased with spaces removed, but
    ''' a plate passed to Salva or Elimina is stored exactly as given.
    ''' </summary>
    Private _Targa As String = ""
#End Region

#Region "PROPERTIES PUBBLICHE"
    ''' <summary>
    ''' Owner data. CodCli is stored in MA_CODCLI; CodCli_Desc, Cliente_Indi, Cliente_Comune and
    ''' Cliente_Telefono are bound to AN_ANAG columns through the join.
    ''' </summary>
    Public CodCli As String, CodCli_Desc As String, Cliente_Desc2 As String, Cliente_Indi As String, Cliente_Indi2 As String, Cliente_CAP As String, Cliente_Comune As String, Cliente_Prov As String, Cliente_Telefono As String
    ''' <summary>
    ''' Vehicle data. Each check has a pair of last and next dates, which CalcolaProxRevisioni
    ''' compares, and for revision, bollino blu and tachigrafo also a notified flag that it resets.
    ''' </summary>
    Public Marca As String, Modello As String, Allestimento As String, Telaio As String, VIN As String, Motore As String, DATA_IMMATR As Date, DATA_SCAD_Assicurazione As Date, DATAUltIntervento As Date, TipoUltIntervento As String, DescUltIntervento As String, DATAUltTagliando As Date, TipoUltTagliando As String, DATAProxTagliando As Date, DATAUltRevisione As Date, DATAProxRevisione As Date, AvvisatoProxRevisione As Boolean, DATAUltBollinoBlu As Date, DATAProxBollinoBlu As Date, AvvisatoProxBollinoBlu As Boolean, DATAUltTachigrafo As Date, DATAProxTachigrafo As Date, AvvisatoProxTachigrafo As Boolean, TipoVeicolo As String, KM As Long, NPassaggiProprieta As Integer, Consegna_Collaboratore As String, Consegna_Note As String, Consegna_Data As Date, Usato As Boolean, Storico As Boolean, Vendita_NVerbale As Long, Vendita_CodDip As String, Vendita_CodDip_Desc As String, Note As String, Richiami As String
#End Region

#Region "PROPERTIES PRIVATE"
    ''' <summary>
    ''' Builds the key from the input, so "ab 123 cd" becomes "AB123CD". An empty plate gives a
    ''' blank object and nothing is read.
    ''' </summary>
    Public Sub New(Optional ByVal TargaInput As String = "")
        MyBase.SetPropertiesDefault()
        Table = "MA_AUTOMOBILI"

        _Targa = UCase(TargaInput)
        _Targa = _Targa.Replace(" ", "")

        ' Description of the object that the base class works with, built from the normalized
        ' plate.
        DescrizioneOggettoDBClass = "Veicolo Targa " & _Targa

        If _Targa <> "" Then
            ReadTable()
        End If

    End Sub

    ''' <summary>
    ''' Binds column MA_TARGA, width 15, to _Targa. The same call serves whatever TIPO the base
    ''' class passes in.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)

        TrattaCampi(TIPO, ListPrimaryKeys, "MA_TARGA", _Targa, "", 15, "Targa" & vbNewLine & _
                    "Targa del veicolo")

    End Sub
    ''' <summary>
    ''' Each call pairs a column with a field, a default value, a width and a label. The first line
    ''' of the label is the caption and the rest is help text. Calls that name AN_ANAG bind owner
    ''' columns from the table joined by ComponiFromJoin.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        TrattaCampi(TIPO, ListFields, "MA_TIPO_VEICOLO", TipoVeicolo, "", 70, "Tipo Veicolo" & vbNewLine & _
                    "Tipologia del veicolo" & vbNewLine & _
                    "Serve per il calcolo delle scadenze di revisione")
        TrattaCampi(TIPO, ListFields, "MA_USATO", Usato, False, 10, "Usato" & vbNewLine & _
                    "Veicolo acquistato come usato dall'attuale proprietario")
        TrattaCampi(TIPO, ListFields, "MA_STORICO", Storico, False, 10, "Storico" & vbNewLine & _
                    "Veicolo storico")
        TrattaCampi(TIPO, ListFields, "MA_NPASSAGGI_PROPRIETA", NPassaggiProprieta, 0, 2, "N.Passaggi Proprietà" & vbNewLine & _
                    "Numero dei precedenti proprietari del Veicolo")
        TrattaCampi(TIPO, ListFields, "MA_CODCLI", CodCli, "", 5, "Cod.Cliente" & vbNewLine & _
                    "Attuale proprietario")
        TrattaCampi(TIPO, ListFields, "AN_RAGSOC", CodCli_Desc, "", 30, "Cliente", "AN_ANAG", "", True, False)
        TrattaCampi(TIPO, ListFields, "AN_INDI", Cliente_Indi, "", 20, "Indirizzo Cliente", "AN_ANAG", "", True, False)
        TrattaCampi(TIPO, ListFields, "AN_COM", Cliente_Comune, "", 15, "Comune Cliente", "AN_ANAG", "", True, False)
        TrattaCampi(TIPO, ListFields, "AN_TELEFONO", Cliente_Telefono, "", 20, "Telefono Cliente", "AN_ANAG", "", True, False)

        TrattaCampi(TIPO, ListFields, "MA_MARCA", Marca, "", 30, "Marca" & vbNewLine & _
                    "Marca del veicolo")
        TrattaCampi(TIPO, ListFields, "MA_MODELLO", Modello, "", 30, "Modello" & vbNewLine & _
                    "Modello del veicolo")

        TrattaCampi(TIPO, ListFields, "MA_ALLESTIMENTO", Allestimento, "", 100, "Allestimento" & vbNewLine & _
                    "Allestimento e optionals")

        TrattaCampi(TIPO, ListFields, "MA_TELAIO", Telaio, "", 30, "N.Telaio" & vbNewLine & _
                    "Codice o numero di Telaio")

        TrattaCampi(TIPO, ListFields, "MA_KM", KM, 0, 6, "KM" & vbNewLine & _
                    "KM percorsi all'ultima verifica")

        ' The 1/1/2000 default reads the same in day-first and month-first cultures. It is earlier
        ' than the #2/1/2000# threshold in CalcolaProxRevisioni, so an unset last date counts as
        ' no check done yet.
        TrattaCampi(TIPO, ListFields, "MA_DATA_IMMATR", DATA_IMMATR, CDate("1/1/2000"), 10, "Immatricolazione" & vbNewLine & _
                    "Data di Immatricolazione")
        ' Column MA_DATA_SCAD_GARANZIA holds the insurance expiry in DATA_SCAD_Assicurazione.
        TrattaCampi(TIPO, ListFields, "MA_DATA_SCAD_GARANZIA", DATA_SCAD_Assicurazione, CDate("1/1/2000"), 10, "Scadenza Assicurazione" & vbNewLine & _
                    "Scadenza della polizza di Assicurazione")

        ' VIN and engine code are passed without a label text.
        TrattaCampi(TIPO, ListFields, "MA_CODVIN", VIN, "", 30)
        TrattaCampi(TIPO, ListFields, "MA_CODMOTORE", Motore, "", 30)


        TrattaCampi(TIPO, ListFields, "MA_NVERBALE_VENDITA", Vendita_NVerbale, 0, 10)
        TrattaCampi(TIPO, ListFields, "MA_CODDIP_VENDITA", Vendita_CodDip, "", 7)

        Dim tmpBloccoCampiInfoConsegna = "Persona, data e note di presa in consegna" & vbNewLine & "Può contenere anche note relative al precedente assegnatario"
        ' The delivery person, delivery notes and delivery date are stored in columns
        ' MA_PROPR_COGNOME, MA_PROPR_NOME and MA_PROPR_DATANASC.
        TrattaCampi(TIPO, ListFields, "MA_PROPR_COGNOME", Consegna_Collaboratore, "", 50, "Presa in consegna da" & vbNewLine & tmpBloccoCampiInfoConsegna)
        TrattaCampi(TIPO, ListFields, "MA_PROPR_NOME", Consegna_Note, "", 50, "Note Consegna" & vbNewLine & tmpBloccoCampiInfoConsegna)
        TrattaCampi(TIPO, ListFields, "MA_PROPR_DATANASC", Consegna_Data, CDate("1/1/2000"), 10, "Data di Consegna" & vbNewLine & tmpBloccoCampiInfoConsegna)

        'FINE BLOCCO
        Dim tmpBloccoCampiScadenze = "Blocco Controlli" & vbNewLine & _
        "Data Ultima e Prossima Revisione o Tagliando" & vbNewLine & _
        "Avviso di scadenza al proprietario" & vbNewLine & _
        "Note ultimo intervento/tagliando"
        'INIZIO BLOCCO

        TrattaCampi(TIPO, ListFields, "MA_DATA_ULT_REVISIONE", DATAUltRevisione, CDate("1/1/2000"), 10, "Ultima Revisione" & vbNewLine & tmpBloccoCampiScadenze)
        ' If the next date is not after the last one, CalcolaProxRevisioni computes a new next
        ' date and clears the notified flag.
        TrattaCampi(TIPO, ListFields, "MA_DATA_PROX_REVISIONE", DATAProxRevisione, CDate("1/1/2000"), 10, "Prossima Revisione" & vbNewLine & tmpBloccoCampiScadenze)
        TrattaCampi(TIPO, ListFields, "MA_AVVISATO_PROX_REVISIONE", AvvisatoProxRevisione, False, 10, "Avvisato Prossima Revisione" & vbNewLine & tmpBloccoCampiScadenze)

        TrattaCampi(TIPO, ListFields, "MA_DATA_ULT_BOLLINOBLU", DATAUltBollinoBlu, CDate("1/1/2000"), 10, "Ultima Rev.Bollino Blu" & vbNewLine & tmpBloccoCampiScadenze)
        TrattaCampi(TIPO, ListFields, "MA_DATA_PROX_BOLLINOBLU", DATAProxBollinoBlu, CDate("1/1/2000"), 10, "Prossima Rev.Bollino Blu" & vbNewLine & tmpBloccoCampiScadenze)
        TrattaCampi(TIPO, ListFields, "MA_AVVISATO_PROX_BOLLINOBLU", AvvisatoProxBollinoBlu, False, 10, "Avvisato Prossima Rev.Bollino Blu" & vbNewLine & tmpBloccoCampiScadenze)

        TrattaCampi(TIPO, ListFields, "MA_DATA_ULT_TACHIGRAFO", DATAUltTachigrafo, CDate("1/1/2000"), 10, "Ultima Rev.Tachigrafo" & vbNewLine & tmpBloccoCampiScadenze)
        TrattaCampi(TIPO, ListFields, "MA_DATA_PROX_TACHIGRAFO", DATAProxTachigrafo, CDate("1/1/2000"), 10, "Prossima Rev.Tachigrafo" & vbNewLine & tmpBloccoCampiScadenze)
        TrattaCampi(TIPO, ListFields, "MA_AVVISATO_PROX_TACHIGRAFO", AvvisatoProxTachigrafo, False, 10, "Avvisato Prossima Rev.Tachigrafo" & vbNewLine & tmpBloccoCampiScadenze)

        TrattaCampi(TIPO, ListFields, "MA_DATA_ULT_INTERV", DATAUltIntervento, CDate("1/1/2000"), 10, "Ultimo Intervento" & vbNewLine & tmpBloccoCampiScadenze)
        TrattaCampi(TIPO, ListFields, "MA_TIPO_ULT_INTERV", TipoUltIntervento, "", 50, "Categoria Intervento" & vbNewLine & tmpBloccoCampiScadenze)
        ' Column MA_CODICE_TECHNET holds the notes of the last intervention.
        TrattaCampi(TIPO, ListFields, "MA_CODICE_TECHNET", DescUltIntervento, "", 50, "Note Ultimo Intervento" & vbNewLine & tmpBloccoCampiScadenze)

        TrattaCampi(TIPO, ListFields, "MA_DATA_ULT_TAGLIANDO", DATAUltTagliando, CDate("1/1/2000"), 10, "Ultimo Tagliando" & vbNewLine & tmpBloccoCampiScadenze)
        TrattaCampi(TIPO, ListFields, "MA_TIPO_ULT_TAGLIANDO", TipoUltTagliando, "", 50, "Note Ultimo Tagliando" & vbNewLine & tmpBloccoCampiScadenze)
        TrattaCampi(TIPO, ListFields, "MA_DATA_PROX_TAGLIANDO", DATAProxTagliando, CDate("1/1/2000"), 10, "Prossimo Tagliando" & vbNewLine & tmpBloccoCampiScadenze)

        ' Notes and manufacturer recalls are allowed widths of up to 32000.
        TrattaCampi(TIPO, ListFields, "MA_NOTE", Note, "", 32000, "Note" & vbNewLine & _
                    "Note storiche del veicolo")

        TrattaCampi(TIPO, ListFields, "MA_RICHIAMI", Richiami, "", 32000, "Richiami Case Auto" & vbNewLine & _
                    "Comunicazioni e Richiami della casa")
    End Sub
    ''' <summary>
    ''' Clears the previous error state and then requires a vehicle type, because
    ''' CalcolaProxRevisioni looks up the check periods by that type. It returns ErrInt.NoValidate
    ''' when ValidateOnError is set after the checks. Otherwise it ends without a Return, which
    ''' gives the Integer default of 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer

        ValidateOnError = False
        ValidateError = ""


        DescrizioneOggettoDBClass = "Anagrafica Veicolo Targa " & _Targa

        If Me.TipoVeicolo = "" Then
            ErroreValidazione("Tipo Veicolo mancante")
        End If

        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If
    End Function
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer

        ' An empty plate or the "*INS*" marker gives DbCommandFailed and nothing is recomputed.
        If _Targa = "" Or _Targa = "*INS*" Then
            Return ErrInt.DbCommandFailed
        Else
            ' Passes False, so a next date that is already later than its last date is kept as it
            ' is, even if it was edited by hand.
            CalcolaProxRevisioni(False)
            DataUltMod = Now
        End If

    End Function
    ''' <summary>
    ''' Applies the base class print defaults first. If the MA_RICHIAMI field then spans one line or
    ''' less, its end Y position is moved down by 13 so the field covers more lines.
    ''' </summary>
    Protected Overrides Sub Print_LoadModuleCollection_DefaultValue(ByVal CM As ClsB_Base.DbClass_Module, ByVal NameOfPrint As String)

        Print_LoadModuleCollection_DefaultValue_DBClass(CM, NameOfPrint)

        Dim _Field As String = Table & ".MA_RICHIAMI"
        Dim tmp = Print_FindInsertModuleCollection(_Field, False)
        If tmp.Lines <= 1 Then
            SetPrintFieldValue(_Field, tmp.POSX_IN, tmp.POSY_IN, tmp.POSX_END, tmp.POSY_END + 13, 0, 40, 0, "Richiami Case Auto")
        End If
    End Sub

    ''' <summary>
    ''' With CalcolaSempre True, all next dates are recomputed even when they are already later than
    ''' the last dates.
    ''' </summary>
    Public Sub CalcolaProxRevisioni(ByVal CalcolaSempre As Boolean)

        Dim tmpTipoVeicolo As String = Conv(Me.TipoVeicolo, VariantType.String)
        ' The year periods for the first and later checks come from the record returned for this
        ' vehicle type.
        Dim tmpTipoV As TipoVeicolo = Gea.GetTipoVeicolo(tmpTipoVeicolo)

        ' This check is skipped only when the stored next date is already after the last date and
        ' CalcolaSempre is False.
        If DATAProxRevisione <= DATAUltRevisione Or CalcolaSempre Then
            ' A last date before both registration and 2/1/2000 means no revision has been
            ' recorded. For example, registration 10/5/2018 with ANNI_PRIMA_REVISIONE 4 gives
            ' 10/5/2022.
            If DATAUltRevisione < DATA_IMMATR And DATAUltRevisione < #2/1/2000# Then
                DATAProxRevisione = DATA_IMMATR.AddYears(tmpTipoV.ANNI_PRIMA_REVISIONE)
            Else
                DATAProxRevisione = DATAUltRevisione.AddYears(tmpTipoV.ANNI_ALTRE_REVISIONI)
                ' Rebuilds the date from the last revision's day with the new month and year, e.g.
                ' last 15/3/2020 with ANNI_ALTRE_REVISIONI 2 gives 15/3/2022. The day is capped at
                ' the length of the month, so 29/2 becomes 28/2 in a non-leap year.
                DATAProxRevisione = DateSerial(Year(DATAProxRevisione), Month(DATAProxRevisione), Math.Min(DATAUltRevisione.Day, Date.DaysInMonth(Year(DATAProxRevisione), Month(DATAProxRevisione))))
            End If
            ' Cleared because a new due date was just set.
            AvvisatoProxRevisione = False
        End If

        ' A first period of 0 marks the check as not applying to this type, so the next date is
        ' fixed at 1/1/2099. Revision has no such guard and is always computed.
        If tmpTipoV.ANNI_PRIMA_BOLLINOBLU = 0 Then
            DATAProxBollinoBlu = #1/1/2099#
        Else
            If DATAProxBollinoBlu <= DATAUltBollinoBlu Or CalcolaSempre Then
                ' Same first-check rule as for revision, using the bollino blu periods.
                If DATAUltBollinoBlu < DATA_IMMATR And DATAUltBollinoBlu < #2/1/2000# Then
                    DATAProxBollinoBlu = DATA_IMMATR.AddYears(tmpTipoV.ANNI_PRIMA_BOLLINOBLU)
                Else
                    DATAProxBollinoBlu = DATAUltBollinoBlu.AddYears(tmpTipoV.ANNI_ALTRE_BOLLINOBLU)
                    DATAProxBollinoBlu = DateSerial(Year(DATAProxBollinoBlu), Month(DATAProxBollinoBlu), Math.Min(DATAUltBollinoBlu.Day, Date.DaysInMonth(Year(DATAProxBollinoBlu), Month(DATAProxBollinoBlu))))
                End If
                AvvisatoProxBollinoBlu = False
            End If
        End If

        ' Same handling as bollino blu, using the tachigrafo periods.
        If tmpTipoV.ANNI_PRIMA_TACHIGRAFO = 0 Then
            DATAProxTachigrafo = #1/1/2099#
        Else
            If DATAProxTachigrafo <= DATAUltTachigrafo Or CalcolaSempre Then
                If DATAUltTachigrafo < DATA_IMMATR And DATAUltTachigrafo < #2/1/2000# Then
                    DATAProxTachigrafo = DATA_IMMATR.AddYears(tmpTipoV.ANNI_PRIMA_TACHIGRAFO)
                Else
                    DATAProxTachigrafo = DATAUltTachigrafo.AddYears(tmpTipoV.ANNI_ALTRE_TACHIGRAFO)
                    DATAProxTachigrafo = DateSerial(Year(DATAProxTachigrafo), Month(DATAProxTachigrafo), Math.Min(DATAUltTachigrafo.Day, Date.DaysInMonth(Year(DATAProxTachigrafo), Month(DATAProxTachigrafo))))
                End If
                AvvisatoProxTachigrafo = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Joins AN_ANAG on MA_CODCLI = AN_COD so that the owner columns bound in TrattaListaCampi can
    ''' be read.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim tmpFrom As String = Me.Table

        tmpFrom = ComponiFromJoin_TestLinkTable_Master(tmpFrom, "AN_ANAG", Me.Table & ".MA_CODCLI = AN_ANAG.AN_COD")

        Return "FROM " & tmpFrom
    End Function

    ''' <summary>
    ''' Saves with Salva's defaults: NoVerify True, no DBMaster, no label and the current plate.
    ''' </summary>
    Protected Overrides Function SalvaTutto() As Integer
        Return Salva()
    End Function
    ''' <summary>
    ''' A non-empty TargaInput replaces the key before saving. Salva_Stop receives the
    ''' DBCLASS_ULTERR left by Salva_Start, and its result is both stored and returned.
    ''' </summary>
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal TargaInput As String = "") As Integer
        If TargaInput <> "" Then
            _Targa = TargaInput
        End If

        Salva_Start(NoVerify, DBM, LabelValidate)
        DBCLASS_ULTERR = Salva_Stop(DBCLASS_ULTERR)
        Return DBCLASS_ULTERR
    End Function
    ''' <summary>
    ''' Replaces the key when TargaInput is non-empty, then deletes through the base class and
    ''' returns the code from Elimina_Stop.
    ''' </summary>
    Public Function Elimina(Optional ByVal TargaInput As String = "", Optional ByVal LabelValidate As Object = Nothing) As Integer
        If TargaInput <> "" Then
            _Targa = TargaInput
        End If

        Elimina_Start(LabelValidate)
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' Read-only. The key changes only through the constructor, Salva or Elimina.
    ''' </summary>
    Public ReadOnly Property Targa() As String
        Get
            Targa = _Targa
        End Get
    End Property
#End Region
End Class
