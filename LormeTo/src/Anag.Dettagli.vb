' Manages the fiscal-code and VAT-number checks, cash-VAT eligibility, default print layouts and
' two detail tables (alternative addresses and marketing contacts) for a master record keyed by
' AN_COD. Each detail table has a field-list mapping, a validation step, an XML relation, and
' load, delete and save routines. All of these are driven by the current Codice. Every load,
' delete and save helper first overwrites _Codice when it receives a non-empty code, and only then
' builds its WHERE clause. CurrentTableDatails tells the shared base routines which detail table
' is being handled, so each detail path sets it before calling them.
#Region "Imports"
Imports ClsB_Base
Imports ClsB_Base.DBFunct
Imports ClsB_Base.Global

#End Region
Partial Public Class Anag
    Inherits DBClass






#Region "Verificare se esiste già l'Anag. con stesso C.Fiscale"
    ''' <summary>
    ''' Excludes the record whose AN_COD equals the current Codice, so an edited record never counts
    ''' as its own duplicate. Any one other row with the same AN_CFIS makes the result True.
    ''' </summary>
    Function IsCFiscAlreadyExist(ByVal Cfisc As String) As Boolean
        IsCFiscAlreadyExist = False

        Try
            Dim CR As New DBReader
            Dim SQL As String

            SQL = "SELECT AN_CFIS FROM " & Me.Table
            SQL &= " WHERE AN_COD <> " & CSQL(Codice)
            SQL &= " AND AN_CFIS = " & CSQL(Cfisc)

            CR.Open("", , SQL)
            If CR.Read Then
                IsCFiscAlreadyExist = True
            End If

            CR.Close()
            CR = Nothing
        Catch ex As Exception
            ' A bare Throw rethrows the original exception with its stack trace, so callers see
            ' the database error itself.
            Throw
        End Try

    End Function
#End Region

#Region "Verificare se esiste già l'Anag. con stessa Partita IVA e ricavare Codice"
    ''' <summary>
    ''' Returns the code of another record that already holds this VAT number, or "" when there is
    ''' none. Empty input returns "" before any query runs.
    ''' </summary>
    Function GetCodiceFromPIVA(ByVal PIVA As String) As String

        If Conv(PIVA) = "" Then Return ""

        GetCodiceFromPIVA = ""

        Try
            Dim CR As New DBReader
            Dim SQL As String

            SQL = "SELECT AN_COD, AN_PIVA FROM " & Me.Table
            SQL &= " WHERE AN_COD <> " & CSQL(Codice)
            SQL &= " AND (AN_PIVA = " & CSQL(PIVA)
            ' The value is also compared with AN_CFIS, so a number stored in another record as a
            ' fiscal code counts as a match too.
            SQL &= " OR AN_CFIS = " & CSQL(PIVA) & ")"

            CR.Open("", , SQL)
            ' Only the first row read is used. The query has no ORDER BY, so when several records
            ' match, the database decides which code comes back.
            If CR.Read Then
                GetCodiceFromPIVA = Conv(CR.FieldValue("AN_COD"))
            End If

            CR.Close()
            CR = Nothing
        Catch ex As Exception
            Throw
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Starts from the global cash-VAT setting, and each later test can only turn it off. For
    ''' example, with the global flag on, an empty PartitaIva gives False, and so does Ites equal to
    ''' IntraCom or ExtraCom, whatever the other values are.
    ''' </summary>
    Function HasIVAxCassa() As Boolean
        HasIVAxCassa = Gea.GetGBL_GESTIONE_IVAXCASSA
        If Conv(PartitaIva) = "" Then HasIVAxCassa = False
        If Me.Ites = GEA_AnagraficaITES.IntraCom Or Me.Ites = GEA_AnagraficaITES.ExtraCom Then
            HasIVAxCassa = False
        End If
        If IVAXCASSA_NO Then HasIVAxCassa = False
    End Function

#Region "Verificare se esiste già l'Anag. con stessa Partita IVA"
    ''' <summary>
    ''' Compares only AN_PIVA, unlike GetCodiceFromPIVA, and reports whether a match exists without
    ''' returning its code.
    ''' </summary>
    Function IsPIVAAlreadyExist(ByVal PIVA As String) As Boolean
        IsPIVAAlreadyExist = False

        Try
            Dim CR As New DBReader
            Dim SQL As String

            SQL = "SELECT AN_PIVA FROM " & Me.Table
            SQL &= " WHERE AN_COD <> " & CSQL(Codice)
            SQL &= " AND AN_PIVA = " & CSQL(PIVA)

            CR.Open("", , SQL)
            If CR.Read Then
                IsPIVAAlreadyExist = True
            End If

            CR.Close()
            CR = Nothing
        Catch ex As Exception
            Throw
        End Try

    End Function
#End Region

#Region "Print default"
    ''' <summary>
    ''' Fills in default print fields when no saved layout exists. "LABEL" builds an address label,
    ''' and any other print name gets a record sheet.
    ''' </summary>
    Protected Overrides Sub Print_LoadModuleCollection_DefaultValue(CM As DbClass_Module, NameOfPrint As String)
        Select Case NameOfPrint
            Case "LABEL"
                SetPrintFieldValue(Me.Table & ".AN_RAGSOC", 0.1, 0.5, 0, 0, 0, 1, 0, , , True, , 12, , , , "Arial", 8, False, True, , , 1)
                SetPrintFieldValue(Me.Table & ".AN_INDI", 0.1, 1.1, 0, 0, 0, 1, 0, , , False, , 0, , , , "Arial", 8, False, True, , , 1)
                ' ZIP, COM and PROV share 1.5 as their third argument while the second rises from
                ' 0.1 to 1.2 to 6.4, so the three fields sit side by side on one line of the
                ' label.
                SetPrintFieldValue(Me.Table & ".AN_ZIP", 0.1, 1.5, 0, 0, 0, 1, 0, , , False, , 0, , , , "Arial", 8, False, True, , , 1)
                SetPrintFieldValue(Me.Table & ".AN_COM", 1.2, 1.5, 0, 0, 0, 1, 0, , , False, , 0, , , , "Arial", 8, False, True, , , 1)
                SetPrintFieldValue(Me.Table & ".AN_PROV", 6.4, 1.5, 0, 0, 0, 1, 0, , , False, , 0, , , , "Arial", 8, False, True, , , 1)
                SetPrintFieldValue(Me.Table & ".AN_NAZ", 0.1, 1.9, 0, 0, 0, 1, 0, , , False, , 0, , , , "Arial", 8, False, True, , , 1)


            Case Else
                SetPrintFieldValue("CONST.Stampa Scheda Anagrafica Azienda", 1, 1, 15, 2, 0, 1, 0, "Intestazione Stampa", , False, , 16, False, False, , "Arial", 8, , True, , , 1)
                SetPrintFieldValue(Me.Table & ".AN_COD", 1, 2, 5, 2.8, 0, 1, 0, "Cod.", , True, , 0, True, True, , "Arial", 8, False, True, , , 1)

                ' The header constant and the AN_COD field are placed first. The base routine then
                ' adds the remaining default fields, receiving 1 and 3 as given.
                Print_LoadModuleCollection_DefaultValue_DBClass(CM, NameOfPrint, 1, 3)


        End Select

    End Sub
#End Region

#Region "TrattaDettagliListaCampi"

    ''' <summary>
    ''' Maps one detail object to its field list. With no ValueType, a new object is created for the
    ''' table named in CurrentTableDatails, and its runtime type name then selects the branch.
    ''' </summary>
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")
        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                Select Case Me.CurrentTableDatails
                    Case Table_Details_IndAlt
                        CurrentObject = New Anag_IndAlt

                    Case Table_Details_Marketing
                        CurrentObject = New Anag_Marketing

                    Case Else
                        ' For an unknown table CurrentObject stays Nothing and ValueType stays "",
                        ' so the Select below falls to the base-table handling.
                        ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" & Conv(CurrentTableDatails) & ")")

                End Select
            End If
            If Not CurrentObject Is Nothing Then ValueType = CurrentObject.GetType.ToString
        End If

        ' GetType.ToString gives the full type name, so the text up to the first dot is cut off.
        ' For example, "LormeTo.Anag_IndAlt" becomes "Anag_IndAlt". A name with two dots keeps
        ' one and matches no case.
        Dim Posizione As Integer = InStr(ValueType, ".")
        Dim ValueType2 As String = ValueType
        If Posizione > 0 Then ValueType2 = Mid(ValueType, Posizione + 1)


        Select Case ValueType2
            Case "Anag_IndAlt"
                Dim CO As Anag_IndAlt = CurrentObject

                ' Records which detail table is active, so that later calls made with an explicit
                ' ValueType agree with the base routines.
                CurrentTableDatails = Table_Details_IndAlt

                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_CODSEDEOP", CO.CodSedeOp, , 3, "Cod.Sede Oper.")

                ' The fourth argument is taken from the master record's own DatiAnag for name and
                ' location fields. It is left empty for contact fields such as phone and e-mail.
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_RAGSOC", CO.DatiAnag.RagSoc, Me.DatiAnag.RagSoc, 30, "Ragione Sociale")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_RAGSOC2", CO.DatiAnag.RagSoc2, Me.DatiAnag.RagSoc2, 30, ".")

                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_INDI", CO.DatiAnag.Indi, , 30, "Indirizzo")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_INDI2", CO.DatiAnag.Indi2, , 30, ".")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_CAP", CO.DatiAnag.CAP, Me.DatiAnag.CAP, 10, "#CAP")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_ZIP", CO.DatiAnag.Zip, Me.DatiAnag.Zip, 10, "CAP")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_COM", CO.DatiAnag.Com, Me.DatiAnag.Com, 30, "Comune")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_PROV", CO.DatiAnag.Prov, Me.DatiAnag.Prov, 2, "Provincia")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_NAZ", CO.DatiAnag.Naz, Me.DatiAnag.Naz, 30, "Nazione")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_TELEFONO", CO.DatiAnag.Telefono, , 30, "Telefono")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_FAX", CO.DatiAnag.Fax, , 15, "Fax")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_EMAIL", CO.DatiAnag.EMail, , 90, "EMail")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_WEB", CO.DatiAnag.Web, , 90, "Sito Web")

                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_REFERENTE", CO.Referente, , 30, "Referente")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_CELLULARE", CO.Cellulare, , 30, "Cellulare")

                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_GG_CHIUSURA", CO.GG_Chiusura, , 20, "Giorni Chiusura")
                ' Opening hours get the fixed values "09.00" and "19.00" in the fourth argument,
                ' each five characters long to fit the width of 5.
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_ORARIO_DALLE", CO.Orario_Dalle, "09.00", 5, "Orario Dalle")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_ORARIO_ALLE", CO.Orario_Alle, "19.00", 5, "Orario Alle")

                ' Writing CO back through the ByRef parameter hands the caller the object the
                ' field calls worked on, including one created above.
                CurrentObject = CO

            Case "Anag_Marketing"
                Dim CO As Anag_Marketing = CurrentObject

                CurrentTableDatails = Table_Details_Marketing

                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_NOME", CO.Nome, , 30, _
                                    "Nome e Cognome" & vbCrLf & _
                                    "Nome e cognome o descrizione identificativa")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_TEL", CO.Tel, , 30, "Telefono")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_TELCELL", CO.TelCell, , 30, "Cellulare")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_EMAIL", CO.EMail, , 90, "EMail")

                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_TIPO", CO.Tipo, , 30, "Tipo Contatto")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_RICHIAMARE", CO.Richiamare, False, , "Richiamare")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_CONTATTAREIL", CO.ContattareIl, Now.Date, , "Contattare il")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_CONTATTAREALLE", CO.ContattareAlle, , 5, "Alle")

                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_SKYPE", CO.Skype, , 90, "Skype")

                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_NOTE", CO.Note, , 80, "Note")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "AN_ULTCONT", CO.UltCont, , 20, "Ultimo Contatto")

                CurrentObject = CO

            Case Else

                ' Reached for any type name other than the two detail classes, including a name
                ' with an extra dot.
                MyBase.TrattaDettagliListaCampi_TabellaBase(TIPO)

        End Select
    End Sub
#End Region

#Region "Salva Dettagli su tabelle collegate"
    ''' <summary>
    ''' Validates one detail row before saving. It returns ErrInt.NoValidate if a check failed and 0
    ''' otherwise. The validation state is reset first, so errors from a previous row do not carry
    ''' over.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer
        ValidateOnError = False
        ValidateError = ""
        CurrentTableDatails = Tabella

        Select Case CurrentTableDatails
            Case Table_Details_IndAlt

                Dim CO As Anag_IndAlt
                CO = CurrentObject
                ' When no object is passed, a positive Riga selects the row from the loaded
                ' IndAlts collection.
                If CurrentObject Is Nothing And Riga > 0 Then
                    CO = Me.IndAlts.Item(Riga)
                End If

                If CO.DatiAnag.RagSoc = "" Then
                    ErroreValidazione("Ragione Sociale obbligatoria")
                End If


            ' Marketing rows get no checks here, so after the reset they pass with 0.
            Case Table_Details_Marketing

                Dim CO As Anag_Marketing
                CO = CurrentObject

        End Select

        If ValidateOnError Then
            Return ErrInt.NoValidate
        End If
        Return 0
    End Function
#End Region

#Region "EsportaXML"
    ''' <summary>
    ''' Links both detail tables to the master on AN_COD inside the exported DataSet, so each detail
    ''' row nests under its master record.
    ''' </summary>
    Protected Overrides Sub EsportaXML_SetRelation(DS As DataSet)
        MyBase.EsportaXML_SetRelation_TabDetail(DS, Table_Details_Marketing, "AN_COD", "AN_COD")
        MyBase.EsportaXML_SetRelation_TabDetail(DS, Table_Details_IndAlt, "AN_COD", "AN_COD")
    End Sub
#End Region

#Region "IndAlt"

    ''' <summary>
    ''' Loads the alternative addresses of the current code into IndAlts and IndAlt_Current, in
    ''' AN_PROGR order.
    ''' </summary>
    Private Sub LoadIndAlt(Optional ByVal CodInput As String = "")
        If CodInput <> "" Then ' se passato un codice diverso, aggiorna la proprieta
            _Codice = CodInput
        End If

        Dim SQL As String = ""

        SQL &= "SELECT * FROM " & Table_Details_IndAlt
        SQL &= " " & WhereIndAlt()
        SQL &= " ORDER BY AN_PROGR"

        MyBase.ReadTableDetails(SQL, IndAlts, IndAlt_Current, Table_Details_IndAlt)
    End Sub

    Private Function WhereIndAlt() As String

        WhereIndAlt = " WHERE AN_COD = " & ConvertSQL(Codice, "System.String")

    End Function

    ''' <summary>
    ''' Deletes every alternative-address row for the current code. The message text is passed to
    ''' the base routine for use when the deletion fails.
    ''' </summary>
    Private Function DeleteIndAlt(Optional ByVal CodInput As String = "") As Integer

        If CodInput <> "" Then ' se passato un codice diverso, aggiorna la proprieta
            _Codice = CodInput
        End If

        Dim Where As String
        Where = WhereIndAlt()

        DeleteIndAlt = DeleteRecordsDetails(Table_Details_IndAlt, Where, "Dettagli non eliminati")

    End Function

    ''' <summary>
    ''' Writes IndAlts back to its table for the current code, filling AN_COD and AN_PROGR on each
    ''' row from FieldsI.
    ''' </summary>
    Public Function SaveIndAlt(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then ' se passato un codice diverso, aggiorna la proprieta
            _Codice = CodInput
        End If

        Dim WhereI As String
        WhereI = WhereIndAlt()

        Dim FieldsI As New Collection
        ' FI is assigned without New, so it is a value type. Each Add stores a boxed copy, which
        ' is why the same variable can be refilled for the second field.
        Dim FI As Cls_ListFields

        FI.FieldName = "AN_COD"
        FI.FieldObject = Codice
        FieldsI.Add(FI)
        FI.FieldName = "AN_PROGR"
        ' "*PROGR*" is a marker string handed to WriteRecordsDetails for the AN_PROGR column,
        ' rather than a literal progressive number.
        FI.FieldObject = "*PROGR*"
        FieldsI.Add(FI)

        SaveIndAlt = WriteRecordsDetails(Me.IndAlts, Me.IndAlt_Current, FieldsI, Table_Details_IndAlt, WhereI)

    End Function

#End Region

#Region "Marketing"

    ''' <summary>
    ''' Works like LoadIndAlt, but for marketing contacts, filling Marketings and Marketing_Current.
    ''' </summary>
    Private Sub LoadMarketing(Optional ByVal CodInput As String = "")
        If CodInput <> "" Then ' se passato un codice diverso, aggiorna la proprieta
            _Codice = CodInput
        End If

        Dim SQL As String = ""

        SQL &= "SELECT * FROM " & Table_Details_Marketing
        SQL &= " " & WhereMarketing()
        SQL &= " ORDER BY AN_PROGR"

        MyBase.ReadTableDetails(SQL, Marketings, Marketing_Current, Table_Details_Marketing)
    End Sub

    Private Function WhereMarketing() As String

        WhereMarketing = " WHERE AN_COD = " & ConvertSQL(Codice, "System.String")

    End Function

    ''' <summary>
    ''' Works like DeleteIndAlt, but builds the WHERE clause inline for the marketing table.
    ''' </summary>
    Private Function DeleteMarketing(Optional ByVal CodInput As String = "") As Integer

        If CodInput <> "" Then ' se passato un codice diverso, aggiorna la proprieta
            _Codice = CodInput
        End If

        DeleteMarketing = DeleteRecordsDetails(Table_Details_Marketing, WhereMarketing(), "Dettagli non eliminati")

    End Function

    ''' <summary>
    ''' Works like SaveIndAlt, but for marketing contacts. The WHERE clause is built at the call,
    ''' after _Codice may have been updated.
    ''' </summary>
    Public Function SaveMarketing(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then ' se passato un codice diverso, aggiorna la proprieta
            _Codice = CodInput
        End If

        Dim FieldsI As New Collection
        Dim FI As Cls_ListFields

        FI.FieldName = "AN_COD"
        FI.FieldObject = Codice
        FieldsI.Add(FI)
        FI.FieldName = "AN_PROGR"
        FI.FieldObject = "*PROGR*"
        FieldsI.Add(FI)

        SaveMarketing = WriteRecordsDetails(Marketings, Marketing_Current, FieldsI, Table_Details_Marketing, WhereMarketing())

    End Function

#End Region


End Class
