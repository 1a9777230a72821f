''' <summary>
''' Discount and agent commission rules in LS_SCONTI, keyed by list type, customer or supplier code,
''' article type, family and category. The constructor reads the row for the given key.
''' </summary>
''' <summary>Key of a discount row (LS_SCONTI): list type, customer/supplier, article type, family, category.</summary>
Public Structure Sconti_Chiave
    ''' <summary>
    ''' Vendite or Acquisti; with Acquisti, LeggiSconti switches the code and name captions to
    ''' supplier wording.
    ''' </summary>
    Dim Tipo As GEA_TipoListino
    ''' <summary>
    ''' In GetSconti a blank CliFor, TipoArt, Famiglia or Categ in a stored row acts as a wildcard
    ''' that matches any value.
    ''' </summary>
    Dim CliFor As String
    Dim TipoArt As String
    Dim Famiglia As String
    Dim Categ As String

    ''' <summary>
    ''' Returns a fresh sales key with every code blank, the most generic key; it reads nothing from
    ''' the instance it is called on.
    ''' </summary>
    Function GetKeyDefaultValue() As Sconti_Chiave
        Dim K As Sconti_Chiave
        K.Tipo = GEA_TipoListino.Vendite
        K.CliFor = "" : K.TipoArt = "" : K.Famiglia = "" : K.Categ = ""
        Return K
    End Function
End Structure

''' <summary>
''' Wraps one LS_SCONTI row keyed by _Chiave, whose field values are mapped onto Pre; GetSconti,
''' AggiornaSconti and AggiornaProvvigioni query or update the table directly through SQL and do not
''' use the loaded row.
''' </summary>
Public Class Sconti
    Inherits ClsB_Base.DBClass

    'GESTIONE PROPRIETA' GENERALI
    Private _Chiave As Sconti_Chiave
    ''' <summary>
    ''' Customer or supplier name, filled from AN_ANAG.AN_RAGSOC, the table linked in
    ''' ComponiFromJoin.
    ''' </summary>
    Private DescClifor As String
    ''' <summary>
    ''' Column captions for the code and name fields; public so callers can change them, and
    ''' overwritten with supplier wording for purchase keys.
    ''' </summary>
    Public DescrizioneHeaderCodCliFor As String = "Cod.Cliente"
    Public DescrizioneHeaderDescCliFor As String = "Cliente"
    Private _NumLis As Integer
    Public Pre As GEA_Prezzi

    ''' <summary>
    ''' The key is normalised and stored in _Chiave before LeggiSconti runs, since the key values
    ''' handed to TrattaCampi are read from _Chiave.
    ''' </summary>
    Public Sub New(Key As Sconti_Chiave, Optional ByVal ClsFather As ClsB_Base.DBClass = Nothing)
        If ClsFather IsNot Nothing Then
            Me.SetTransactionObject(ClsFather)
        End If

        Me.Table = "LS_SCONTI"

        Me.DescrizioneOggettoDBClass = "Sconti"

        MyBase.SetPropertiesDefault()

        ' Key is a structure passed ByVal, so normalising it here leaves the caller's copy
        ' unchanged.
        Key.Tipo = ClsB_Base.Global.Conv(Key.Tipo, VariantType.Long, "")
        Key.CliFor = ClsB_Base.Global.Conv(Key.CliFor, VariantType.String, "")
        Key.TipoArt = ClsB_Base.Global.Conv(Key.TipoArt, VariantType.String, "")
        Key.Famiglia = ClsB_Base.Global.Conv(Key.Famiglia, VariantType.String, "")
        Key.Categ = ClsB_Base.Global.Conv(Key.Categ, VariantType.String, "")

        Me._Chiave = Key

        Me.LeggiSconti()
    End Sub

    ''' <summary>
    ''' Declares the six primary-key columns plus the linked AN_RAGSOC name; the LS_CLIFOR and
    ''' AN_RAGSOC captions come from the header fields, which LeggiSconti sets before reading.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)
        'LS_TIPO
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_TIPO", Me._Chiave.Tipo, Me._Chiave.Tipo, 32000)

        'LS_CLIFOR
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_CLIFOR", Me._Chiave.CliFor, Me._Chiave.CliFor, 5, _
                DescrizioneHeaderCodCliFor)

        'Descrizione cliente
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "AN_RAGSOC", Me.DescClifor, "", 20, _
            DescrizioneHeaderDescCliFor, "AN_ANAG", , True)

        'LS_TIPOART
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_TIPOART", Me._Chiave.TipoArt, Me._Chiave.TipoArt, 18, _
            "Tipo Articolo")

        'LS_FAMIGLIA
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_FAMIGLIA", Me._Chiave.Famiglia, Me._Chiave.Famiglia, 18, _
            "Famiglia")

        'LS_CATEG
        Me.TrattaCampi(TIPO, Me.ListPrimaryKeys, "LS_CATEG", Me._Chiave.Categ, Me._Chiave.Categ, 18, _
            "Categoria")


    End Sub

    ''' <summary>
    ''' Maps the three discounts and the agent and subagent commissions onto Pre, each defaulting to
    ''' 0, plus LS_DATAULT defaulting to Now.
    ''' </summary>
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As ClsB_Base.DBClass.TipoTrattaCampi)

        'LS_SC1
        Me.TrattaCampi(TIPO, Me.ListFields, "LS_SC1", Me.Pre.Sc1, 0, 5, _
            "Sc.1" & vbCrLf & "Sconto applicato")

        'LS_SC2
        Me.TrattaCampi(TIPO, Me.ListFields, "LS_SC2", Me.Pre.Sc2, 0, 5, _
            "Sc.2" & vbCrLf & "Sconto applicato")

        'LS_SC3
        Me.TrattaCampi(TIPO, Me.ListFields, "LS_SC3", Me.Pre.Sc3, 0, 5, _
            "Sc.3" & vbCrLf & "Sconto applicato")

        'LS_PROVVAG
        Dim Txt1 As String = ""
        Dim Txt2 As String = ""
        ' When commissions are disabled, Txt1 and Txt2 stay empty, so both commission captions
        ' begin with the line break and show only the second line.
        If Gea.GetGBL_PROVVIGIONI() = True Then
            Txt1 = "% Provv.Agente"
            Txt2 = "% Provv.Subagente"
        End If

        Me.TrattaCampi(TIPO, Me.ListFields, "LS_PROVVAG", Me.Pre.ProvvAg, 0, 5, _
            Txt1 & vbCrLf & "Percentuale di provvigione sulla vendita dell'articolo")

        'LS_PROVVSUB
        Me.TrattaCampi(TIPO, Me.ListFields, "LS_PROVVSUB", Me.Pre.ProvvSub, 0, 5, _
            Txt2 & vbCrLf & "Percentuale di provvigione sulla vendita dell'articolo")

        Me.TrattaCampi(TIPO, Me.ListFields, "LS_DATAULT", Me.DataUltMod, Now)

    End Sub

    ''' <summary>
    ''' Builds the FROM clause: LS_SCONTI with AN_ANAG linked through LS_CLIFOR = AN_ANAG.AN_COD,
    ''' the link that supplies AN_RAGSOC.
    ''' </summary>
    Public Overrides Function ComponiFromJoin() As String
        Dim StringSql As String
        Dim StringSql2 As String

        StringSql = Me.Table

        StringSql2 = Me.Table & ".LS_CLIFOR = AN_ANAG.AN_COD"
        StringSql = MyBase.ComponiFromJoin_TestLinkTable_Master(StringSql, _
            "AN_ANAG", StringSql2)

        StringSql = "FROM " & StringSql

        Return StringSql
    End Function

    Private Sub LeggiSconti()

        ' Only Acquisti changes the captions; any other list type keeps the customer wording set
        ' at declaration.
        If Me._Chiave.Tipo = GEA_TipoListino.Acquisti Then
            Me.DescrizioneHeaderCodCliFor = "Cod.Fornitore"
            Me.DescrizioneHeaderDescCliFor = "Fornitore"

        End If

        MyBase.ReadTable()

    End Sub

    ''' <summary>
    ''' Stamps the modification time on every save and reports no error.
    ''' </summary>
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        Me.DataUltMod = Now
        Return 0
    End Function

    Protected Overrides Function Salva_ValidaClasse() As Integer

        ' No check is made on the key values; the validation state is cleared and the method
        ' returns 0.
        Me.ValidateOnError = False
        Me.ValidateError = ""

        '*****************************
        '*Attenzione: La verifica deve essere effettuata per ogni valore della chiave

        'Non va effettuata validazione

        If Me.ValidateOnError = True Then
            Return ErrInt.NoValidate
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Finds the best discount and commission row for a customer or supplier and an article: the
    ''' article's type, family and category come from Gea.GetMagaRead, then each stored key part
    ''' must equal the given value or be blank.
    ''' </summary>
    Public Function GetSconti(ByVal CLIFOR As String, _
                      ByVal CODART As String, _
                      Optional ByVal TIPO As GEA_TipoListino = GEA_TipoListino.Vendite) As GEA_Prezzi

        Dim MyTipoArt As String = ""
        Dim MyFamiglia As String = ""
        Dim MyCateg As String = ""

        Dim m As MagaRead

        ' This lookup sits outside the Try, so a failure here reaches the caller instead of
        ' producing Nothing.
        m = Gea.GetMagaRead(CODART)
        MyTipoArt = m.TipoArt
        MyFamiglia = m.Famiglia
        MyCateg = m.Categ

        Dim Rec As ClsB_Base.DBReader = Nothing

        Try
            Dim dbc As New GEA_Prezzi
            Dim StringSql As String = ""

            ' WHERE 0 = 0 lets every following condition start with AND.
            StringSql = "SELECT * FROM " & Me.Table & " WHERE 0 = 0"

            StringSql = StringSql & " AND LS_TIPO = " & ClsB_Base.DBFunct.CSQL(TIPO, ClsB_Base.ConvSQL.Intero, False)

            StringSql = StringSql & " AND (LS_CLIFOR = " & ClsB_Base.DBFunct.CSQL(CLIFOR, ClsB_Base.ConvSQL.Stringa, False) & " OR LS_CLIFOR = " & _
                        ClsB_Base.DBFunct.CSQL("", ClsB_Base.ConvSQL.Stringa, False) & ") "

            StringSql = StringSql & " AND (LS_TIPOART = " & ClsB_Base.DBFunct.CSQL(MyTipoArt, ClsB_Base.ConvSQL.Stringa, False) & " OR LS_TIPOART = " & _
                       ClsB_Base.DBFunct.CSQL("", ClsB_Base.ConvSQL.Stringa, False) & ") "

            StringSql = StringSql & " AND (LS_FAMIGLIA = " & ClsB_Base.DBFunct.CSQL(MyFamiglia, ClsB_Base.ConvSQL.Stringa, False) & " OR LS_FAMIGLIA = " & _
                        ClsB_Base.DBFunct.CSQL("", ClsB_Base.ConvSQL.Stringa, False) & ") "

            StringSql = StringSql & " AND (LS_CATEG = " & ClsB_Base.DBFunct.CSQL(MyCateg, ClsB_Base.ConvSQL.Stringa, False) & " OR LS_CATEG = " & _
                       ClsB_Base.DBFunct.CSQL("", ClsB_Base.ConvSQL.Stringa, False) & ") "

            ' DESC puts non-blank codes before blank ones, and the columns are compared in order,
            ' so customer specificity outranks article specificity: for customer C1, a row (C1,
            ' '', '', '') is read before a row ('', TA, FA, CA).
            StringSql = StringSql & " ORDER BY LS_TIPO, LS_CLIFOR DESC,LS_TIPOART DESC ,LS_FAMIGLIA DESC,LS_CATEG DESC"

            Rec = New ClsB_Base.DBReader(Nothing, Nothing, StringSql, False, Nothing, True)
            ' Only the first, most specific row is read; with no match the new GEA_Prezzi is
            ' returned as constructed, while a read or conversion error returns Nothing.
            If Rec.Read = True Then
                dbc.Sc1 = CSng(Rec.FieldValue("LS_SC1").ToString)
                dbc.Sc2 = CSng(Rec.FieldValue("LS_SC2").ToString)
                dbc.Sc3 = CSng(Rec.FieldValue("LS_SC3").ToString)

                dbc.ProvvAg = CSng(Rec.FieldValue("LS_PROVVAG").ToString)
                dbc.ProvvSub = CSng(Rec.FieldValue("LS_PROVVSUB").ToString)
            End If

            Rec.Close()
            Rec = Nothing

            Return dbc

        Catch ex As Exception
            If Rec IsNot Nothing Then
                Rec.Close()
                Rec = Nothing
            End If
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs Elimina_Start, then returns what Elimina_Stop gives for the last error code.
    ''' </summary>
    Public Function Elimina(Optional ByVal LabelValidate As Object = Nothing) As Integer
        Me.Elimina_Start(LabelValidate)

        Return Me.Elimina_Stop(DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' Sets the three discounts on every row matched by W_WHERE, which is appended verbatim after
    ''' the SET list, so it must start with WHERE; an empty W_WHERE updates the whole table.
    ''' </summary>
    Public Sub AggiornaSconti(W_WHERE As String, Sc1 As Single, Sc2 As Single, Sc3 As Single)
        Dim StringSql As String = ""
        StringSql = StringSql & "UPDATE " & Me.Table & " SET " &
                                "LS_SC1 = " & ClsB_Base.DBFunct.CSQL(Sc1, ClsB_Base.ConvSQL.Singolo, False) & ", " &
                                "LS_SC2 = " & ClsB_Base.DBFunct.CSQL(Sc2, ClsB_Base.ConvSQL.Singolo, False) & ", " &
                                "LS_SC3 = " & ClsB_Base.DBFunct.CSQL(Sc3, ClsB_Base.ConvSQL.Singolo, False) & " "
        StringSql = StringSql & W_WHERE
        ClsB_Base.DBFunct.ExecuteSQL(StringSql, Nothing, "", Nothing, False, False, 0, -1, False, Nothing, "", True, False)
    End Sub

    ''' <summary>
    ''' Same pattern as AggiornaSconti for the two commission columns; W_WHERE is appended verbatim
    ''' and must carry its own WHERE keyword.
    ''' </summary>
    Public Sub AggiornaProvvigioni(W_WHERE As String, ProvvAg As Single, ProvvSub As Single)
        Dim StringSql As String = ""
        StringSql = StringSql & "UPDATE " & Me.Table & " SET " &
                                "LS_PROVVAG = " & ClsB_Base.DBFunct.CSQL(ProvvAg, ClsB_Base.ConvSQL.Singolo, False) & ", " &
                                "LS_PROVVSUB = " & ClsB_Base.DBFunct.CSQL(ProvvSub, ClsB_Base.ConvSQL.Singolo, False) & " "
        StringSql = StringSql & W_WHERE
        ClsB_Base.DBFunct.ExecuteSQL(StringSql, Nothing, "", Nothing, False, False, 0, -1, False, Nothing, "", True, False)
    End Sub

End Class
