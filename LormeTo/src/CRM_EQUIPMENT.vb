' Reads, validates, saves and deletes one row of the CRM_EQUIPMENT table, keyed by customer code
' and serial number, through the field lists of the inherited DBClass. The constructor sets the
' table and the defaults, then loads the row for the given key. Saving checks that the customer,
' serial and article are filled; for equipment marked as under assistance, it makes sure a
' matching Assistenza record exists and creates one if not. The class also returns the sorted
' serial numbers of a customer. A separate structure holds one bill-of-materials component row
' with a reset routine.
Imports ClsB_Base
Imports ClsB_Base.Global
Imports ClsB_Base.DBFunct
Imports ClsB_Base.DBPrivate

Public Class CRM_Equipment
    Inherits ClsB_Base.DBClass

    ''' <summary>
    ''' Current key, replaced by LeggiCRM_Equipment and by Elimina(Key), and read by
    ''' TrattaListaChiavi and by both save overrides.
    ''' </summary>
    Private _Chiave As CRM_Equipment_Chiave

    Public CliFor_Desc As String
    Public CodArt As String
    Public CodArt_Desc As String
    Public DataInst As Date
    Public Note As String
    Public MatricolaPadre As String
    Public CodSedeOp As String
    Public CodSedeOp_Desc As String
    Public Garanzia_DataScad As Date
    Public Garanzia_DataScad_Produttore As Date
    Public InAssistenza As Boolean
    Public ControlloPeriodico As Boolean
    Public Controllo_Mesi As Integer
    Public Controllo_DataScad As Date

    Public Sub New(ByVal Key As CRM_Equipment_Chiave, Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing)
        ' Done before the read below, so that the read runs with the parent's transaction object
        ' already set.
        If Not ClsFather Is Nothing Then SetTransactionObject(ClsFather)
        Table = "CRM_EQUIPMENT"
        DescrizioneOggettoDBClass = "Attrezzatura"
        ' Defaults are set before the read, so any value the read assigns overwrites them.
        SetPropertiesDefault()
        LeggiCRM_Equipment(Key)
    End Sub

#Region "Proprieta"

    Public ReadOnly Property Chiave() As CRM_Equipment_Chiave
        Get
            Return _Chiave
        End Get
    End Property

#End Region


#Region "Routine base della classe Primaria "

    ''' <summary>
    ''' The key columns are CRM_CODCLI (5 characters) and CRM_MATRICOLA (50 characters). AN_RAGSOC
    ''' is the customer name, taken from AN_ANAG through the join built in ComponiFromJoin, and it
    ''' only fills CliFor_Desc.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        With _Chiave
            TrattaCampi(TIPO, ListPrimaryKeys, "CRM_CODCLI", .CliFor, .CliFor, 5, "Cod.Cliente" & vbNewLine & "Azienda cliente che ha richiesto la lavorazione")
            TrattaCampi(TIPO, ListPrimaryKeys, "AN_RAGSOC", Me.CliFor_Desc, "", 30, "Cliente", "AN_ANAG", "", True)
            TrattaCampi(TIPO, ListPrimaryKeys, "CRM_MATRICOLA", .Matricola, .Matricola, 50, "Matricola" & vbNewLine & "Codice di Matricola dell'Asset")
        End With
    End Sub

    ''' <summary>
    ''' Each call maps a column to a member with a default, a length and a caption whose tooltip
    ''' follows the newline. New records get today as the installation date, two years from today
    ''' for both warranty dates, 12 months between checks and one year from today for the next
    ''' check.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)

        TrattaCampi(TIPO, ListFields, "CRM_MATRICOLA_PADRE", Me.MatricolaPadre, "", 50, "Matricola Padre" & vbNewLine & "Codice di Matricola dell'Asset Padre")

        TrattaCampi(TIPO, ListFields, "CRM_CODART", Me.CodArt, "", 18, "Cod.Articolo" & vbNewLine & "Prodotto per cui è stata richiesta assistenza")
        ' Article description, read from MA_ANAG through the join on CRM_CODART = MA_COD.
        TrattaCampi(TIPO, ListFields, "MA_DESCRI", Me.CodArt_Desc, "", 30, "Articolo", "MA_ANAG", , True)

        TrattaCampi(TIPO, ListFields, "CRM_DATA_INST", Me.DataInst, Now.Date, 10, "Data Installazione" & vbNewLine & "Data di Installazione dell'asset presso la sede del cliente")

        TrattaCampi(TIPO, ListFields, "CRM_NOTE", Me.Note, "", 32000, "Note" & vbNewLine & "Note del prodotto e storico delle manutenzioni")

        Dim ToolTipCodSedeOp As String = "Sede Operativa presso cui è installato se diverso dalla sede principale"
        TrattaCampi(TIPO, ListFields, "CRM_CODSEDEOP", Me.CodSedeOp, "", 3, "Cod.Sede Operativa" & vbNewLine & ToolTipCodSedeOp)
        TrattaCampi(TIPO, ListFields, "CRM_CODSEDEOP_DESC", Me.CodSedeOp_Desc, "", 120, "Sede Operativa" & vbNewLine & ToolTipCodSedeOp)

        TrattaCampi(TIPO, ListFields, "CRM_GARANZIA_DATASCAD", Me.Garanzia_DataScad, Now.Date.AddYears(2), 10, "Data Scadenza Garanzia" & vbNewLine & "Data in cui scade la garanzia dell'asset")
        TrattaCampi(TIPO, ListFields, "CRM_GARANZIA_DATASCAD_PRODUTTORE", Me.Garanzia_DataScad_Produttore, Now.Date.AddYears(2), 10, "Data Scadenza Garanzia Produttore" & vbNewLine & "Data in cui scade la garanzia dell'asset fornita dal produttore")
        TrattaCampi(TIPO, ListFields, "CRM_ASSISTENZA", Me.InAssistenza, False, 10, "In Assistenza" & vbNewLine & "Asset in assistenza")

        TrattaCampi(TIPO, ListFields, "CRM_CONTROLLO_PERIODICO", Me.ControlloPeriodico, False, 10, "Controllo Periodico" & vbNewLine & "Data Ultimo Controllo Eseguito")
        TrattaCampi(TIPO, ListFields, "CRM_CONTROLLO_MESI", Me.Controllo_Mesi, 12, 32000, "Controllo ogni X Mesi" & vbNewLine & "Numero di mesi con cui è prevista la frequenza dei controlli sull'asset")
        TrattaCampi(TIPO, ListFields, "CRM_CONTROLLO_DATASCAD", Me.Controllo_DataScad, Now.Date.AddYears(1), 10, "Data Prossimo Controllo" & vbNewLine & "Data Prossimo Controllo Previsto")

    End Sub

#End Region

#Region "Routine della classe"

    ''' <summary>
    ''' Starts from the table name, adds the MA_ANAG and AN_ANAG joins that feed the description
    ''' columns, then prefixes FROM.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim SQL As String = Table
        SQL = ComponiFromJoin_TestLinkTable_Master(SQL, "MA_ANAG", Table & ".CRM_CODART = MA_ANAG.MA_COD")
        SQL = ComponiFromJoin_TestLinkTable_Master(SQL, "AN_ANAG", Table & ".CRM_CODCLI = AN_ANAG.AN_COD")

        SQL = "FROM " & SQL

        Return SQL

    End Function

    Public Sub LeggiCRM_Equipment(ByVal Key As CRM_Equipment_Chiave)
        ' Both key parts are converted to strings before they are stored and used by ReadTable.
        Key.CliFor = Conv(Key.CliFor, VariantType.String)
        Key.Matricola = Conv(Key.Matricola, VariantType.String)

        _Chiave = Key
        ReadTable()
    End Sub

    ''' <summary>
    ''' Only acts when InAssistenza is set. If GetAssistKey finds no record for this customer,
    ''' article and serial, it builds a new key with today as the billing date, the article
    ''' description from MagaRead and an empty variant. It then adds the serial to Matr and saves.
    ''' Paths that reach the end return the Integer default 0.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        DataUltMod = Now

        If Me.InAssistenza Then
            Dim Ass As Assistenza = Nothing
            Ass = New Assistenza(Nothing, Me)
            Dim AssKey As Assistenza_Chiave = Ass.GetAssistKey(_Chiave.CliFor, Me.CodArt, _Chiave.Matricola)
            ' A key returned with an empty customer is taken to mean that no assistance record
            ' exists yet.
            If AssKey.CliFor = Nothing Then
                Dim Desc As String
                Dim mag As New MagaRead(Me.CodArt, "*", ClsB_Base.Global.GlobalLanguage.Italiano)
                Desc = mag.Descri
                AssKey.CliFor = _Chiave.CliFor
                AssKey.DataFatturazione = Now.Date
                AssKey.CodArt = Me.CodArt
                AssKey.Descri = Desc
                AssKey.Var = ""
                Ass = New Assistenza(AssKey, Me)
                ' Matr holds one serial per line, so this serial is added after any existing text
                ' followed by a newline.
                Ass.Matr = Ass.Matr + Conv(_Chiave.Matricola, VariantType.String) + vbNewLine
                DBCLASS_ULTERR = Ass.Salva(True)
                ' Result 3 is reported as a validation failure, with the Assistenza message copied
                ' into this object's ValidateError. Any other positive result is returned as is.
                ' Zero closes the Assistenza object.
                If DBCLASS_ULTERR = 3 Then
                    Me.ValidateError = "Riga Assistenza non inserita" & CRLF
                    Me.ValidateError &= "   " & Ass.ValidateError & CRLF
                    Return DBCLASS_ULTERR
                ElseIf DBCLASS_ULTERR > 0 Then
                    Return DBCLASS_ULTERR
                Else
                    Ass.Close()
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Clears the error flag and message, then checks that the customer, serial and article are all
    ''' filled. It returns ErrInt.NoValidate when ValidateOnError is True after the checks,
    ''' otherwise the Integer default 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""

        If Conv(_Chiave.CliFor, VariantType.String) = "" Then ErroreValidazione("Cliente obbligatorio")
        If Conv(_Chiave.Matricola, VariantType.String) = "" Then ErroreValidazione("Matricola obbligatoria")
        If Conv(Me.CodArt, VariantType.String) = "" Then ErroreValidazione("Articolo obbligatorio")

        If ValidateOnError Then
            Return ErrInt.NoValidate
        Else
        End If
    End Function

    ''' <summary>
    ''' Stores the key so that the base Elimina deletes the row for that key.
    ''' </summary>
    Public Overloads Function Elimina(ByVal Key As CRM_Equipment_Chiave) As Integer
        _Chiave = Key
        Return Elimina()
    End Function

    ''' <summary>
    ''' Always filters by customer, and by operating site only when one is given. Passing an article
    ''' also forces AncheComponenti to False, so only rows with an empty parent serial are kept. For
    ''' example, an empty article with AncheComponenti True returns every serial of the customer,
    ''' including components.
    ''' </summary>
    Public Function GeneraElencoMatricoleDisponibili(ByVal iCodArt As String, ByVal iCodCli As String, ByVal iCodSedeOp As String, ByVal AncheComponenti As Boolean) As Microsoft.VisualBasic.Collection
        Dim List As New System.Collections.ArrayList
        List.Clear()
        Try
            Dim SQL As String = ""
            SQL = "SELECT * FROM " & Table
            SQL = SQL & " WHERE CRM_CODCLI = " & CSQL(iCodCli, ConvSQL.string)
            If Conv(iCodSedeOp, VariantType.String) <> "" Then
                SQL = SQL & " AND CRM_CODSEDEOP = " & CSQL(iCodSedeOp, ConvSQL.string)
            End If
            If Conv(iCodArt, VariantType.String) <> "" Then
                SQL = SQL & " AND CRM_CODART = " & CSQL(iCodArt, ConvSQL.string)
                ' An article filter always excludes components, whatever value the caller passed.
                AncheComponenti = False
            End If
            If AncheComponenti = False Then
                SQL = SQL & " AND CRM_MATRICOLA_PADRE = " & CSQL("", ConvSQL.string)
            End If
            SQL = SQL & " ORDER BY CRM_MATRICOLA"
            Dim Reader As New ClsB_Base.DBReader(Nothing, Nothing, SQL, False, Nothing, True)
            Try
                Dim I As Long = 0
                Do While Reader.Read()
                    Dim Matricola As String = Conv(Reader.FieldValue("CRM_MATRICOLA"), VariantType.String)
                    Try
                        List.Add(Matricola)
                    Catch ex As Exception
                    End Try
                Loop
            Finally
                Reader.Close()
            End Try
            Reader = Nothing
        Catch ex As Exception
            Throw
        End Try

        ' Sorts again in memory with the default string comparer, so the final order can differ
        ' from the ORDER BY collation of the database.
        List.Sort()
        ' The returned VB Collection is 1-based.
        Dim Col As New Microsoft.VisualBasic.Collection
        ClearCollection(Col)
        Dim L As String = ""
        For Each L In List
            Col.Add(L)
        Next
        Return Col

    End Function

#End Region

End Class


''' <summary>
''' Holds one component row of a bill of materials. Because it is a structure, its string fields
''' start as Nothing until SetDefault sets them to empty strings.
''' </summary>
Public Structure Distinta_TC_DistintaBase

    Public CodFiglio As String
    Public CodFiglio_Desc As String
    Public VarFiglio As String
    Public Qta As Single
    Public Qta_TC As String
    Public Note As String
    Public PosDis As String
    Public NoMovMagComp As Boolean

    Public Sub SetDefault()

        Me.CodFiglio = ""
        Me.CodFiglio_Desc = ""
        Me.VarFiglio = ""
        Me.Qta = 0
        Me.Qta_TC = ""
        Me.Note = ""
        Me.PosDis = ""
        Me.NoMovMagComp = False
    End Sub

    Public Function ScaricareComponente() As Boolean
        Return True
    End Function

End Structure
