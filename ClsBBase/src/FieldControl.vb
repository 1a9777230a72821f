''' <summary>
''' Binds a table field to its form control and label. The LinkTab members describe a related table
''' that supplies the value to show.
''' </summary>
Public Structure FieldControl
    Dim FieldName As String
    Dim Control As Object               'Controllo (textbox) o Lista, ecc : oggetto del controllo dove viene visualizzato il campo
    Dim Label As Object                 'Lebel associato al controllo
    Dim Description As String           'Descrizione : house keeping sorgente
    Dim PrimaryKey As Boolean           'PrimaryKey Set
    Dim MaxLength As Integer            'Lebgtha massima che accetta la casella.
    ''' <summary>
    ''' Leave this empty when the field has no related table. LinkStoredParameters goes with
    ''' LinkIsStoredProcedure.
    ''' </summary>
    Dim LinkTabName As String           'Se il campo è in relazione con una tabella deve essre assegnato il nome della tabella collegata
    Dim LinkTabCodField As String       'Se il campo è in relazione con una tabella prende il campo della tablella collegata che mi restitusice il singolo valore
    Dim LinkTabField As String          'Se il campo è in relazione con una tabella prende il campo della tablella collegata su cui visualizare il valore
    Dim LinkIsStoredProcedure As Boolean            'Indica se la tavlela deve essere letta tramite una istruzione specifica
    Dim LinkStoredParameters() As StoredProcedureParameters    'Parametri di collegamento
End Structure
