''' <summary>
''' Loads one record from the AN_ANAG table, matched on AN_COD, into public fields, all inside the
''' constructor. The constructor builds a SELECT from the caller's column list and reads the first
''' row. It then fills only the fields whose source column is named in that list, or every field
''' when the list is "*". Six values are not table columns but are pulled out of the AN_BLOB text
''' with Gea.GetFromBlob. Assistenza_Chiave is a separate key structure whose GetKeyDefaultValue
''' returns empty strings and today's date.
''' </summary>
Public Class AnagRead
    ''' <summary>
    ''' Set to True only after a row is read; stays False when no row matches the code or when the
    ''' query throws.
    ''' </summary>
    Public Exist As Boolean = False
    Private _Codice As String = ""
    Public Cliente As Boolean = False
    Public Fornitore As Boolean = False
    ''' <summary>
    ''' Structure filled member by member, so members whose columns were not requested keep their
    ''' default values.
    ''' </summary>
    Public DatiAnag As ClsB_Base.Global.Global_DatiAnag
    Public Cognome As String = ""
    Public Nome As String = ""
    Public CodFiscale As String = ""
    Public PartitaIva As String = ""
    Public Fido As Double
    Public NONATTIVO As Boolean
    Public RISCHIO As Boolean
    Public INSOLVENTE As Boolean
    Public PlafondArt8C As Double
    Public PromemoriaOrdini As String = ""
    Public PromemoriaDDT As String = ""
    Public PromemoriaFatture As String = ""
    Public NsCodPressoCliente As String = ""
    Public Settore As String = ""
    Public DimensioniAtt As String = ""
    ''' <summary>
    ''' Unlike most string fields this has no initializer, so it stays Nothing unless AN_CODMERC is
    ''' requested and a row is found; NOTEFATTURAESTERO behaves the same.
    ''' </summary>
    Public CodDestinatarioFatturaPA As String
    Public EmailFattCli As String = ""
    Public Zona As String = ""
    Public LISTINO As Integer
    Public NOTEFATTURAESTERO As String
    ''' <summary>
    ''' Raw AN_BLOB text; PlafondArt8C, the three Promemoria fields, NsCodPressoCliente and
    ''' EmailFattCli are all derived from it.
    ''' </summary>
    Public Blob As String = ""
    ''' <summary>
    ''' LISTACAMPI is placed verbatim after SELECT, so it must be a valid column list for AN_ANAG;
    ''' it also decides which fields get filled. The default CodInput of "" queries for an empty
    ''' code.
    ''' </summary>
    Public Sub New(Optional ByVal CodInput As String = "", Optional ByVal LISTACAMPI As String = "*")
        Dim SQL As String
        Dim drAnagra As ClsB_Base.DBReader

        ' Created before the Try so that Close further down always has an object, even if the
        ' query constructor inside the Try throws before reassigning it.
        drAnagra = New ClsB_Base.DBReader
        Try
            _Codice = CodInput
            ' Only the code passes through CSQL with ConvSQL.Normale; the column list is
            ' concatenated as given.
            SQL = "SELECT " & LISTACAMPI & " FROM AN_ANAG WHERE AN_COD = " & ClsB_Base.DBFunct.CSQL(CodInput, ClsB_Base.ConvSQL.Normale)
            drAnagra = New ClsB_Base.DBReader(, , SQL)
            ' Only the first row is consumed; any further rows with the same AN_COD are ignored.
            If drAnagra.Read Then
                Exist = True
                ' A field is read when LISTACAMPI is "*" or contains its column name anywhere in
                ' the text; AN_RAGSOC2 and AN_INDI2 do not count as AN_RAGSOC and AN_INDI.
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_CLIENTE") > 0 Then Cliente = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_CLIENTE"), VariantType.Boolean, "")
                ' Matching is by substring, so LISTACAMPI "AN_COD, AN_PROV" fills only Prov, and
                ' every other field keeps its initial value.
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_FORNITORE") > 0 Then Fornitore = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_FORNITORE"), VariantType.Boolean, "")
                If LISTACAMPI = "*" Or InStr(Replace(LISTACAMPI, "AN_RAGSOC2", ""), "AN_RAGSOC") > 0 Then DatiAnag.RagSoc = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_RAGSOC"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_RAGSOC2") > 0 Then DatiAnag.RagSoc2 = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_RAGSOC2"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(Replace(LISTACAMPI, "AN_INDI2", ""), "AN_INDI") > 0 Then DatiAnag.Indi = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_INDI"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_INDI2") > 0 Then DatiAnag.Indi2 = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_INDI2"), VariantType.String, "")
                ' CAP is converted as a Long, while Zip, read from AN_ZIP, is kept as a string.
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_CAP") > 0 Then DatiAnag.CAP = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_CAP"), VariantType.Long, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_ZIP") > 0 Then DatiAnag.Zip = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_ZIP"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_COM") > 0 Then DatiAnag.Com = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_COM"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_PROV") > 0 Then DatiAnag.Prov = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_PROV"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_NAZ") > 0 Then DatiAnag.Naz = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_NAZ"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_TELEFONO") > 0 Then DatiAnag.Telefono = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_TELEFONO"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_CELLULARE") > 0 Then DatiAnag.Cell = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_CELLULARE"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_FAX") > 0 Then DatiAnag.Fax = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_FAX"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_EMAIL") > 0 Then DatiAnag.EMail = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_EMAIL"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_WEB") > 0 Then DatiAnag.Web = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_WEB"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_CFIS") > 0 Then CodFiscale = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_CFIS"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_PIVA") > 0 Then PartitaIva = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_PIVA"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_NONATTIVO") > 0 Then NONATTIVO = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_NONATTIVO"), VariantType.Boolean, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_RISCHIO") > 0 Then RISCHIO = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_RISCHIO"), VariantType.Boolean, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_INSOLVENTE") > 0 Then INSOLVENTE = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_INSOLVENTE"), VariantType.Boolean, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_FIDO") > 0 Then Fido = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_FIDO"), VariantType.Double, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_CODMERC") > 0 Then CodDestinatarioFatturaPA = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_CODMERC"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_NOTEFATTURAESTERO") > 0 Then NOTEFATTURAESTERO = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_NOTEFATTURAESTERO"), VariantType.String, "")
                ' The blob-derived fields are set only when AN_BLOB is requested; otherwise
                ' PlafondArt8C stays 0 and the other five keep "".
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_BLOB") > 0 Then
                    Blob = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_BLOB"), VariantType.String, "")
                    ' Each value is looked up in Blob by its key name through Gea.GetFromBlob,
                    ' then converted to the field's type with Conv.
                    PlafondArt8C = ClsB_Base.Global.Conv(Gea.GetFromBlob(Blob, "PlafondArt8C"), VariantType.Double, "")
                    PromemoriaOrdini = ClsB_Base.Global.Conv(Gea.GetFromBlob(Blob, "PromemoriaOrdini"), VariantType.String, "")
                    PromemoriaDDT = ClsB_Base.Global.Conv(Gea.GetFromBlob(Blob, "PromemoriaDDT"), VariantType.String, "")
                    PromemoriaFatture = ClsB_Base.Global.Conv(Gea.GetFromBlob(Blob, "PromemoriaFatture"), VariantType.String, "")
                    NsCodPressoCliente = ClsB_Base.Global.Conv(Gea.GetFromBlob(Blob, "NsCodPressoCliente"), VariantType.String, "")
                    EmailFattCli = ClsB_Base.Global.Conv(Gea.GetFromBlob(Blob, "EmailFattCli"), VariantType.String, "")
                End If
                ' Settore and DimensioniAtt come from the generic columns AN_NOME_CONTENITORE1 and
                ' AN_NOME_CONTENITORE2.
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_NOME_CONTENITORE1") > 0 Then Settore = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_NOME_CONTENITORE1"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_NOME_CONTENITORE2") > 0 Then DimensioniAtt = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_NOME_CONTENITORE2"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_ZONA") > 0 Then Zona = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_ZONA"), VariantType.String, "")
                If LISTACAMPI = "*" Or InStr(LISTACAMPI, "AN_LISTINO") > 0 Then LISTINO = ClsB_Base.Global.Conv(drAnagra.FieldValue("AN_LISTINO"), VariantType.Integer, "")
            End If
        Catch ex As Exception
        End Try
        ' The empty Catch swallows any error, so this Close always runs; after a failure the
        ' fields hold whatever was assigned before the exception.
        drAnagra.Close()
        drAnagra = Nothing
    End Sub
End Class

''' <summary>
''' Value-type key grouping a client/supplier code, a billing date, an article code, a description
''' and a Var string.
''' </summary>
Public Structure Assistenza_Chiave
    Public CliFor As String
    Public DataFatturazione As Date
    Public CodArt As String
    Public Descri As String
    Public Var As String

    ''' <summary>
    ''' Ignores the instance it is called on and builds a fresh value: empty strings and the current
    ''' date with no time part, taken from Now.Date.
    ''' </summary>
    Function GetKeyDefaultValue() As Assistenza_Chiave
        ' As a structure, Output needs no New, but its strings start as Nothing, so each one is
        ' set to "" explicitly.
        Dim Output As Assistenza_Chiave

        Output.CliFor = ""
        Output.DataFatturazione = Now.Date
        Output.CodArt = ""
        Output.Descri = ""
        Output.Var = ""
        GetKeyDefaultValue = Output
    End Function
End Structure
