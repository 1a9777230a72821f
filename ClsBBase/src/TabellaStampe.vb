''' <summary>
''' Holds one row of the TA_STAMPE table, describing how a single field is placed and styled on a
''' print layout. A row is identified by the three key parts FNAME, NAMEOFPRINT and FIELDNAME. The
''' key and the data columns are bound to this object's fields through TrattaCampi calls inside the
''' two overridden DBClass hooks, one for keys and one for fields, each driven by a TipoTrattaCampi
''' mode. The constructor reads a row only when it is given a non-empty FNAME. Salva and Elimina set
''' the key when asked, then wrap the work between the base class's Start and Stop calls and return
''' the Stop result.
''' </summary>
Public Class TabellaStampe
    Inherits DBClass

    '------------- Def. dei metodi
    '------------- Def.dei campi
    Private _FNAME As String
    ''' <summary>
    ''' Together with _FNAME and _FIELDNAME this forms the primary key; only the constructor, Salva
    ''' and Elimina change it.
    ''' </summary>
    Private _NAMEOFPRINT As String
    Private _FIELDNAME As String

    '------------- Def.dei campi
    '
    Public Descri As String
    ''' <summary>
    ''' The public fields below are bound one-to-one to the table columns named in TrattaListaCampi,
    ''' where each also gets its label and help text.
    ''' </summary>
    Public TIPOCAMPO As Integer
    ''' <summary>
    ''' The four corners are in centimetres, and together they describe the box that PrintLine
    ''' borders.
    ''' </summary>
    Public POSX_IN As Single
    Public POSY_IN As Single
    Public POSX_END As Single
    Public POSY_END As Single
    Public LENGTH As Integer
    Public PAGE As Single
    Public LINES As Integer
    Public INTERLINEA As Single
    Public PrintLine As Boolean
    Public BOLD As Boolean
    Public FONTNAME As String
    Public FONTSIZE As Single
    Public COLOR As String
    Public VIEWZERO As Boolean
    Public PRINTHEADER As Boolean
    Public HEADER_BOLD As Boolean
    Public HEADER_FONTNAME As String
    Public HEADER_FONTSIZE As Single
    Public HEADER_COLOR As String


    ''' <summary>
    ''' SetPropertiesDefault runs before Table is set, and the key is taken only when iFNAME is
    ''' non-empty, so the other two key arguments are ignored without it.
    ''' </summary>
    Public Sub New(Optional ByVal iFNAME As String = "", Optional ByVal iNAMEOFPRINT As String = "", Optional ByVal iFIELDNAME As String = "")
        SetPropertiesDefault()
        Table = "TA_STAMPE"
        If iFNAME <> "" Then
            _FNAME = iFNAME
            _NAMEOFPRINT = iNAMEOFPRINT
            _FIELDNAME = iFIELDNAME
        End If
        ' The three key parts are joined with no separator, so for example "ORDINI", "STD" and
        ' "TOTALE" show as "ORDINISTDTOTALE".
        DescrizioneOggettoDBClass = "Progr. Codice " & _FNAME & _NAMEOFPRINT & _FIELDNAME
        '--------- Lettura
        If _FNAME <> "" Then ReadTable()
    End Sub

    ''' <summary>
    ''' Only FIELDNAME is exposed; the other two key parts have no public reader in this class.
    ''' </summary>
    Public Function GetFIELDNAME() As String
        Return _FIELDNAME
    End Function

    '------------- Def. delle chiavi primarie
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
        ' The widths 50, 25 and 70 passed here are the same widths used for WindowGestione_PKey
        ' below, so a change to a column size must be made in both places.
        TrattaCampi(TIPO, ListPrimaryKeys, "FNAME", _FNAME, , 50, "Entità")
        TrattaCampi(TIPO, ListPrimaryKeys, "NAMEOFPRINT", _NAMEOFPRINT, , 25, "Nome Stampa")
        TrattaCampi(TIPO, ListPrimaryKeys, "FIELDNAME", _FIELDNAME, , 70, "Nome Campo")
        ' Each key part is passed through ConvSSFixedLength with its column width, and the results
        ' are joined in key order, 50 + 25 + 70 = 145 characters of width in all.
        WindowGestione_PKey = ConvSSFixedLength(_FNAME, 50) & ConvSSFixedLength(_NAMEOFPRINT, 25) & ConvSSFixedLength(_FIELDNAME, 70)
    End Sub

    '------------- Def. dei campi della tabella
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        Dim txt As String
        ' The fifth argument carries the starting value used where one is given, such as 0, True,
        ' "Arial" or 8, and the text after vbCrLf in each label serves as the longer help shown
        ' with the short caption.
        TrattaCampi(TIPO, ListFields, "DESCFIELDNAME", Descri, , 100, "Descrizione" & vbCrLf & "Intestazione del campo che compare sulle stampe")
        TrattaCampi(TIPO, ListFields, "TYPE", TIPOCAMPO, 0, 10, "Tipo (1=Immagine, 2=BarCode)" & vbCrLf & "Tipo del valore che si vuole stampare" & vbCrLf & "0=Campo Testo, 1=Immagine, 2=Codice a Barre")
        ' Shared help text for the four coordinate columns, built once and appended to each of
        ' their labels.
        txt = "Coordinate dei punti in cui si deve esguire la stampa espressi in cm." & vbCrLf & "Definisce due punti, il prima in alto a sinistra e il secondo in basso a destra" & vbCrLf & "all'interno dei quali viene definita l'area di stampa"
        TrattaCampi(TIPO, ListFields, "POSX_IN", POSX_IN, 0, 11, "Pos.X Iniziale (in cm)" & vbCrLf & txt)
        TrattaCampi(TIPO, ListFields, "POSY_IN", POSY_IN, 0, 11, "Pos.Y Iniziale (in cm)" & vbCrLf & txt)
        TrattaCampi(TIPO, ListFields, "POSX_END", POSX_END, 0, 11, "Pos.X Finale (in cm)" & vbCrLf & txt)
        TrattaCampi(TIPO, ListFields, "POSY_END", POSY_END, 0, 11, "Pos.Y Finale (in cm)" & vbCrLf & txt)
        TrattaCampi(TIPO, ListFields, "LENGTH", LENGTH, 0, 10, "Lunghezza (in caratteri)" & vbCrLf & "Lunghezza della stringa (in caratteri) se si tratta di un campo testo")
        TrattaCampi(TIPO, ListFields, "PAGE", PAGE, 0, 10, "Pagina" & vbCrLf & "Pagina su cui deve comparire il valore" & vbCrLf & "Indicare '0' se si vuole riportarlo su tutte le pagine, '99' se riportarlo sull’ultima")
        TrattaCampi(TIPO, ListFields, "LINES", LINES, 0, 10, "Righe" & vbCrLf & "Numero di righe da stampare. Questo valore è solitamente uguale a uno tranne per i campi note che possono essere su più righe")
        TrattaCampi(TIPO, ListFields, "INTERLINEA", INTERLINEA, 0, 10, "Interlinea" & vbCrLf & "L'interlinea viene gestita solo per i campi note che possono essere su più righe")
        TrattaCampi(TIPO, ListFields, "PRINTLINE", PrintLine, True, , "Bordatura" & vbCrLf & "Esegue una bordatura del campo in base ai valori di posizionamento orizzontale e verticale")
        TrattaCampi(TIPO, ListFields, "BOLD", BOLD, True, , "Grassetto" & vbCrLf & "Esegue la stampa in grassetto della voce")
        TrattaCampi(TIPO, ListFields, "FONTNAME", FONTNAME, "Arial", 30, "Nome Font" & vbCrLf & _
                        "Tipo di font da utilizzare. Il font deve essere presente sul PC nel momento in cui verrà stampato il documento. In questa sede non viene eseguito alcun controllo")
        TrattaCampi(TIPO, ListFields, "FONTSIZE", FONTSIZE, 0, 10, "Dim.Font" & vbCrLf & "Dimensioni del font o percentuale ridimensionamento immagine su file PDF" & vbCrLf & "E' possibile indicare in questo campo la percentuale con cui  si vuole ridimensionare l’immagine sulle stampe in formato PDF" & vbCrLf & "Ad esempio se si indica 60, l’immagine sarà ridimensionata al 60%")
        TrattaCampi(TIPO, ListFields, "COLOR", COLOR, "", 30, "Colore" & vbCrLf & "Colore del font")
        TrattaCampi(TIPO, ListFields, "VIEWZERO", VIEWZERO, True, , "Visualizza Zero" & vbCrLf & "Se non attivo non stampa un eventuale voce che assume il valore zero")
        TrattaCampi(TIPO, ListFields, "PRINTHEADER", PRINTHEADER, True, , "Stampa Intestazione" & vbCrLf & "Se indicato viene sempre stampata anche la descrizione della voce e non solo il suo valore")
        TrattaCampi(TIPO, ListFields, "HEADER_BOLD", HEADER_BOLD, False, , "Intest.Grassetto" & vbCrLf & "Stampa l'intestazione in grassetto")
        TrattaCampi(TIPO, ListFields, "HEADER_FONTNAME", HEADER_FONTNAME, "Arial", 30, "Intest.Nome Font" & vbCrLf & "Font dell'intestazione")
        ' The header font size starts at 8, unlike the field's own FONTSIZE, which starts at 0.
        TrattaCampi(TIPO, ListFields, "HEADER_FONTSIZE", HEADER_FONTSIZE, 8, 10, "Intest.Dim.Font" & vbCrLf & "Dimensione del font usato per l'intestazione")
        TrattaCampi(TIPO, ListFields, "HEADER_COLOR", HEADER_COLOR, "", 30, "Intest.Colore" & vbCrLf & "Colore del font usato per l'intestazione")
    End Sub
    '---------- Funzione che elimina la classe dal db
    Public Function Elimina(ByVal iFNAME As String, ByVal iNAMEOFPRINT As String, ByVal iFIELDNAME As String, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal NoVerify As Boolean = True) As Integer
        ' Elimina_Start runs before the key is set to the passed values, and the result comes from
        ' Elimina_Stop with the last error code.
        Elimina_Start(LabelValidate)

        _FNAME = iFNAME
        _NAMEOFPRINT = iNAMEOFPRINT
        _FIELDNAME = iFIELDNAME
        If DeleteDetails = True Then
            '----->>> EVENTUALI ELIMINAZIONI DI ENTITA' CORRELATE
            '----<<< EVENTUALI ELIMINAZIONI DI ENTITA' CORRELATE
        End If
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

    '------------ Salvataggio dei campi della classe sul database
    Public Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal iFNAME As String = "", Optional ByVal iNAMEOFPRINT As String = "", Optional ByVal iFIELDNAME As String = "") As Integer
        ' Without iFNAME the row is saved under the key already held, for example the one read by
        ' the constructor.
        If iFNAME <> "" Then
            _FNAME = iFNAME
            _NAMEOFPRINT = iNAMEOFPRINT
            _FIELDNAME = iFIELDNAME
        End If
        ' The key is replaced before Salva_Start is called, and the return value is Salva_Stop's
        ' result with the last error code.
        Salva_Start(NoVerify, DBM, LabelValidate)

        Return Salva_Stop(DBCLASS_ULTERR)
    End Function
    '--- store validate
    Protected Overrides Function Salva_ValidaClasse() As Integer
        ValidateOnError = False
        ValidateError = ""
        If ValidateOnError = True Then Return +ErrInt.NoValidate
    End Function
End Class
