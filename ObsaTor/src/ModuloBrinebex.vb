''' <summary>
''' Worked time of one day. Each time is kept both as a Date and as text, and nothing here keeps the
''' two in step.
''' </summary>
Public Structure PresenzeGiornata_TempiLav
  Public Ent As Date                                  ' Evento: Ora Entrata
  Public Ent_S As String                              ' Evento: Ora Entrata
  Public Ent_ModMan As Boolean                        ' Modificato in manuale
  Public Usc As Date                                  ' Evento: Ora Uscita
  Public Usc_S As String                              ' Evento: Ora Uscita
  Public Usc_ModMan As Boolean                        ' Modificato in manuale
  Public MinCalc As Integer                           ' Minuti calcolati, (Con eventuale taglio della testa) 
  Public Orologio As String                           ' Inserito dall'orologio

  Public Causale As String
  Public Progetto As String
  Public Progetto_Desc As String
  Public DescrAtt As String
End Structure

Public Structure PresenzeGiornata_TempiPian
  Public OraIniz_S As String
  Public Minuti As Integer
  Public Causale As String
  Public Progetto As String
  Public Attivita As String
  Public Note As String
  Public CodCli As String
  Public CodAtt As String
  Public Confermato As Boolean

  Public DataIniz As Date
  Public DataFine As Date

  Public Targa As String
  Public Sede As String
End Structure

Public Structure PresenzeGiornata_Cartellino
  Public Ent As Date
  Public Ent_S As String
  Public Ent_ModMan As Boolean
  Public Usc As Date
  Public Usc_S As String
  Public Usc_ModMan As Boolean
  Public Turno As String                              ' Turno base da cui posso recuperare i dati
  Public Turno_Desc As String
  Public MinCalc As Integer                           ' Minuti giustificati
  ''' <summary>
  ''' Array fields start as Nothing and must be sized before use. Copying the structure copies only
  ''' the reference, so both copies share one array.
  ''' </summary>
  Public MinCalc_P() As Integer
  Public TurnoForz As String                          ' Se == "" non modificato, altrimenti forzato in rosso
  Public TurnoForz_Desc As String
  Public TaglioEnt_Forz As Date                       ' Se != tempo, puo' essere forzato il taglio
  Public TaglioEnt_Forz_S As String
  Public TaglioUsc_Forz As Date                       ' Se != tempo, puo' essere forzato il taglio
  Public TaglioUsc_Forz_S As String
  Public IsReper As Boolean                           ' Giornata reperibile senza modifica
End Structure

Public Structure PresenzeGiornata_Reper
  Public Ent As Date
  Public Ent_S As String
  Public Ent_ModMan As Boolean
  Public Usc As Date
  Public Usc_S As String
  Public Usc_ModMan As Boolean
  Public MinCalc As Integer                           ' Minuti giustificati
  ''' <summary>
  ''' Same rule as the other MinCalc_P: starts as Nothing and is shared between copies of the
  ''' structure.
  ''' </summary>
  Public MinCalc_P() As Integer
End Structure

Public Structure PresenzeGiornata_Compens
  Public Minuti As Integer
  Public Note As String
End Structure

Public Structure PresenzeGiornata_Assenze
  Public Assenza As String
  Public Assenza_Desc As String
  Public Minuti As Integer
End Structure
