''' <summary>
''' Text is zero, so it is the default for a new FieldDataGrid.
''' </summary>
Public Enum FieldDataGrid_ColumnType
    Text = 0
    Image = 1
    Link = 2
    LinkFile = 3
    Tamplate = 4
End Enum

''' <summary>
''' Definition of one grid column: source field, size, sorting, totals, click action and display
''' format.
''' </summary>
Public Structure FieldDataGrid
    Dim TabName As String               'Nome della Tabella
    Dim FieldName As String             'Nome Campo
    Dim Description As String           'Non usato : da decidere 09/07/2012
    Dim MaxLength As Integer            'Lebgtha massima che accetta la casella.
    Dim Width As Integer                'Larghezza della colonna in PX
    Dim Height As Integer               'Non usato : da decidere 09/07/2012
    Dim AllowSort As Boolean            'TRUE = posso usare il sort nella colonna
    Dim ComputeTotalString As String    'SUM = sommo i valori della colonna e li visualizzo nel footerTemplate
    Dim ColumnType As FieldDataGrid_ColumnType   'Definisce l'azione da associare al clic della colonna
    Dim DataNavigateUrlFormatString As String    'Stringa che contine il campo da passare alla finestra
    Dim DataNavigateUrlField As String          'definisce che campo deve essre passato al campo specificato su DataNavigateUrlFormatString
    Dim Target As String                ' _Blank , _self, ecc 
    ''' <summary>
    ''' This is a composite format string. With {0:00.00}%, the value 7.5 shows as 07.50%.
    ''' </summary>
    Dim DataTextFormatString As String  'Definisce con che formattazione deve essere formattato il valore. Esempi :  {0:C} , {0:00.00}%
    Dim IsFormula As Boolean            'True se e una formula ovverosia è seguita da %% ad esempio %%SUPERFICIE*LARGHEZZA%% : se False è un campo 
    ''' <summary>
    ''' This is passed to ToString. For example, "0.00" turns 3 into "3.00".
    ''' </summary>
    Dim Format As String                'Necessario per applicare il ToString(Format)
End Structure
