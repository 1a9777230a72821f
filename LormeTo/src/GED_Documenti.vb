' Maps one archived document, a row of GED_DOCUMENTI keyed by type and file name, onto fields
' through the DBClass base. It also builds the document's file path on disk from that key. The
' constructor sets table metadata and then loads the row at once. The two field-binding overrides
' and ComponiFromJoin feed the base class's read and save, and the join supplies the counterpart's
' name from AN_ANAG. A packing-row structure with a default-setting routine is declared as well.
Imports ClsB_Base

''' <summary>Key of an archived document: its type and file name (GED_TIPODOC, GED_NOMEFILE).</summary>
Public Structure GED_Documenti_Chiave
    Dim TipoDoc As String
    Dim NomeFile As String

    ''' <summary>
    ''' Builds a key with both parts empty and ignores the instance it is called on.
    ''' </summary>
    Public Function GetKeyDefaultValue() As GED_Documenti_Chiave
        Return New GED_Documenti_Chiave With {.TipoDoc = "", .NomeFile = ""}
    End Function
End Structure

Public Class GED_Documenti
    Inherits DBClass


#Region "Dichiarazioni Campi"
    Dim _Chiave As GED_Documenti_Chiave
    Public NumDoc As GEA_Numero_Esterno
    Public CliFor As String
    Public CliFor_Desc As String
    Public Note As String
    Public Attivo As Boolean
#End Region

#Region "Proprieta ReadOnly"
    ''' <summary>
    ''' Classe che mantiene la Chiave
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property Chiave As GED_Documenti_Chiave
        Get
            Return _Chiave
        End Get
    End Property
#End Region

#Region " Metodi Pubblici della classe "

    ''' <summary>
    ''' Propedeutico per la lettura e la Scrittura
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal Key As GED_Documenti_Chiave, Optional ByVal ClsFather As DBClass = Nothing)
        ' When a parent object is given, its transaction object is attached before any table setup
        ' or read.
        If Not ClsFather Is Nothing Then Me.SetTransactionObject(ClsFather)
        Table = "GED_DOCUMENTI"
        DescrizioneOggettoDBClass = "DOCUMENTI GED"
        MyBase.SetPropertiesDefault()
        ' Loading runs inside the constructor, so a new instance already holds the row for Key
        ' when it is returned.
        LeggiGED_Documento(Key)
    End Sub

    ''' <summary>
    ''' Visualizza Documento
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ViewFile()
        ' FindFile returns an empty string when no file exists in the GED folder, so that case
        ' should reach the message branch.
        Dim File As String = FindFile()
        If IOExist(File) Then
            [Global].ExecuteWinCmd(File, , False)
        Else
            Messaggio("Il documento non è stato trovato")
        End If
    End Sub

#End Region

#Region "Procedure e Funzioni Protected/Private della classe "

    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As DBClass.TipoTrattaCampi)
        ' Both key parts are bound to primary-key columns, with widths 5 for the type and 90 for
        ' the file name.
        MyBase.TrattaCampi(TIPO, ListPrimaryKeys, "GED_TIPODOC", _Chiave.TipoDoc, , 5, "Tipo Documento")
        MyBase.TrattaCampi(TIPO, ListPrimaryKeys, "GED_NOMEFILE", _Chiave.NomeFile, , 90, "Nome File")
    End Sub

    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As DBClass.TipoTrattaCampi)
        ' The series, number, extension and date columns all come from the single NumDoc value,
        ' and the date falls back to Now.
        MyBase.TrattaCampi(TIPO, ListFields, "GED_TIPO", NumDoc.Serie, , 1, "Serie")
        MyBase.TrattaCampi(TIPO, ListFields, "GED_NUMERO", NumDoc.Numero, , 10, "Numero Documento")
        MyBase.TrattaCampi(TIPO, ListFields, "GED_TIPOEXT", NumDoc.Ext, , 50, "Estensione")
        MyBase.TrattaCampi(TIPO, ListFields, "GED_DATADOC", NumDoc.Data, Now, 10, "Data Documento")
        MyBase.TrattaCampi(TIPO, ListFields, "GED_CLIFOR", CliFor, , 5, "Cod.Mitt./Dest.")
        ' AN_RAGSOC belongs to AN_ANAG and not to this table, so it can only be filled through the
        ' join built in ComponiFromJoin.
        MyBase.TrattaCampi(TIPO, ListFields, "AN_RAGSOC", CliFor_Desc, , 30, "Mittente/Destinatario", "AN_ANAG", , True)
        MyBase.TrattaCampi(TIPO, ListFields, "GED_ATTIVO", Attivo, , 10, "Attivo")
        MyBase.TrattaCampi(TIPO, ListFields, "GED_NOTE", Note, , 32000, "Note")
        MyBase.TrattaCampi(TIPO, ListFields, "GED_OPERATORE", Operatore)
        MyBase.TrattaCampi(TIPO, ListFields, "DATAULTMOD", DataUltMod, Now, 10, "Data Ult.Mod.")
    End Sub

    Public Overrides Function ComponiFromJoin() As String
        Dim strFrom As String
        strFrom = Table
        ' The link table is joined on GED_CLIFOR = AN_ANAG.AN_COD, and "FROM " is added in front
        ' only after the base method has built the join text.
        strFrom = MyBase.ComponiFromJoin_TestLinkTable_Master(strFrom, "AN_ANAG", Table & ".GED_CLIFOR = AN_ANAG.AN_COD")
        strFrom = "FROM " & strFrom
        Return strFrom
    End Function

    Public Sub LeggiGED_Documento(ByVal Key As GED_Documenti_Chiave)
        _Chiave = Key
        ' Both key parts are converted to strings before the base read uses them as the primary
        ' key.
        _Chiave.NomeFile = [Global].Conv(Key.NomeFile, VariantType.String)
        _Chiave.TipoDoc = [Global].Conv(Key.TipoDoc, VariantType.String)
        MyBase.ReadTable()
    End Sub

    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        DataUltMod = Now
    End Function
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        ' An empty document type is the only check, so a blank file name still passes validation.
        If _Chiave.TipoDoc = "" Then Call ErroreValidazione("Tipo Documento mancante")


        If ValidateOnError Then
            Return ErrInt.NoValidate
        Else
            Return 0
        End If
    End Function

    Public Function Elimina(ByVal Key As GED_Documenti_Chiave, Optional ByVal DeleteFile As Boolean = False) As Integer
        ' The stored key is replaced before deletion, so from here on this object refers to Key,
        ' and GetFileName builds its path from it.
        _Chiave = Key
        Dim Ret As Integer = MyBase.Elimina
        If Ret = 0 Then
            If DeleteFile Then
                ' The file on disk is removed only when DeleteFile is set and the base deletion
                ' returned 0.
                Call IOKill(GetFileName)
            End If
        End If
        Return Ret
    End Function
#End Region

#Region "Procedure e Funzioni Public/Friend della classe "

    Public Function FindFile() As String
        Dim File As String = ""
        ' The search always starts from the configured GED folder and does not look in any
        ' fallback path.
        File = GetFileName(GEA_APPL_GED_FOLDER)
        If IOExist(File) = False Then
            Return ""
        End If
        Return File
    End Function

    Public Function GetFileName(Optional ByVal Path As String = "") As String
        ' The path falls back first to the configured GED folder and then to the GED folder under
        ' APPLICATION_DBPATH.
        If Path = "" Then Path = GEA_APPL_GED_FOLDER
        If Path = "" Then Path = APPLICATION_DBPATH & "\GED"
        Dim File As String = Path & "\"
        ' For example, Path "C:\G", TipoDoc "FAT" and NomeFile "a.pdf" give
        ' "C:\G\VENDITE\FATTURE\a.pdf". An unlisted type puts the file directly under Path.
        Select Case _Chiave.TipoDoc
            Case "DOC"
                File += "DOCUMENTI\"
            Case "ORD"
                File += "VENDITE\ORDINI\"
            Case "ORD_A"
                File += "ACQUISTI\ORDINI\"
            Case "DDT"
                File += "VENDITE\DDT\"
            Case "DDT_A"
                File += "ACQUISTI\DTT\"
            Case "FAT"
                File += "VENDITE\FATTURE\"
            Case "FAT_A"
                File += "ACQUISTI\FATTURE\"
            Case "XMLFE"
                File += "VENDITE\XMLFE\"
            Case "XML_A"
                File += "ACQUISTI\XMLFE\"
            Case "PRESC"
                File += "PRESENZE\CARTELLINI\"
            Case "PRESP"
                File += "PRESENZE\PROSPETTI\"
            Case Else
        End Select
        File += _Chiave.NomeFile
        Return File
    End Function


#End Region

End Class

''' <summary>
''' Struttura di una Riga di Imballo
''' </summary>
''' <remarks></remarks>
Public Structure Imballi_Riga
    Public Prodotto As Documenti_Riga
    Public DataScad As Date
    Public NumColli As Single
    Public Sub SetDefault()
        Prodotto.SetDefault()
        ' The default expiry is today plus the number of days that GetGBL_MAXGG_DATASCAD returns,
        ' with no time part.
        DataScad = Now.Date.AddDays(GetGBL_MAXGG_DATASCAD)
        NumColli = 0
    End Sub

End Structure
