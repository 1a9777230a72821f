Option Strict Off

'-----------------------------------------------------------------------------
Public Structure GEA_RiferimentoDDT
    ''' <summary>
    ''' Kind, number and date together identify one delivery note, and Tipo takes the short codes
    ''' noted beside it rather than an enum value.
    ''' </summary>
    Dim Tipo As String       'CL, FO
    Dim Num As Long
    Dim Data As Date
    Dim TipoBolExt As String 'TSTDB.TB_TIPBOL_S o _F
End Structure

''' <summary>
''' With no explicit values, Vendite is 0 and Acquisti is 1, so a zero-initialised field of this
''' type reads as Vendite.
''' </summary>
Public Enum GEA_TipoListino As Integer
    Vendite
    Acquisti
End Enum

''' <summary>
''' Anag is implicitly 0 and the other members carry explicit, non-contiguous numbers, so adding a
''' member without a value would make it one more than the member before it.
''' </summary>
Public Enum GEA_SetLinkTable As Integer
    Anag
    Magaz = 7
    Contropartita = 10
    Pres_Dipe = 21
    RentObj = 24
    Cespiti = 25
    PianoCEE = 39
    ''' <summary>
    ''' Nessuno and SoloClifor are aliases of Anag with the same value, so code cannot tell the
    ''' three apart, and in a Select Case only the first of them listed ever matches.
    ''' </summary>
    Nessuno = Anag      ' any registry entry (customer, supplier, warehouse): no restriction on its kind
    SoloClifor = Anag   ' customers and suppliers
End Enum

''' <summary>What an invoice row's reference (DF_RIFRICFISC) points at: 0 a delivery note, 1 another invoice/receipt.</summary>
Public Enum VenditaCorrispettivo As Integer
    Documento = 0
    Fatture = 1
End Enum

''' <summary>How the commissions of a period are grouped.</summary>
Public Enum ProvvigioniPerIntervallo As Integer
    Agente
    Cliente
    Documento
    Articolo
    Famiglia
    Aliquota
End Enum

''' <summary>
''' Numbering starts at 1, so a variable of this type left at its default of 0 matches no member.
''' </summary>
Public Enum GEA_TipoValorizzazione As Integer
    CostoCorrente = 1
    CostoMedio = 2
    LIFO = 3
    FIFO = 4
End Enum

Public Enum GEA_AnagraficaITES As Integer
    Italiana = 0
    IntraCom = 1
    ExtraCom = 2
End Enum
''' <summary>
''' Because Nessuno is 0, an uninitialised status reads as Nessuno, and the remaining states are
''' numbered in the order they are declared.
''' </summary>
Public Enum GEA_StatoFatturaClienti As Integer
    Nessuno = 0
    Stampata = 1
    GeneratoXML = 2
    InviataSDI = 3
    RifiutataSDI = 4
    AccettataSDI = 5
End Enum

Public Enum GEA_TipoScadenze As Integer
    Attive
    Passive
End Enum

''' <summary>
''' DocumentoGenerico gets value 0 and is therefore the default for any unset field of this type.
''' </summary>
Public Enum GEA_TipoDocumento As Integer
    DocumentoGenerico
    PreventivoClienti
    PreventivoFornitori
    OrdineClienti
    OrdineFornitori
    DDTClienti
    DDTFornitori
    FatturaClienti
    FatturaFornitori
End Enum

Public Enum GEA_TipoRaggruppamentoDDT As Integer
    UnaFatturaPerUnDDT
    UnaFatturaPerTuttiDDT
    UnaFatturaPerCliDest
    UnaFatturaPerProgetto
    FatturaAdAziendaCapofila
End Enum
''' <summary>
''' Members are numbered implicitly from 0 (Fattura) to 9 (FatturaProforma), so inserting a member
''' in the middle would shift the value of every member after it.
''' </summary>
Public Enum GEA_OldTipoFat As Integer
    Fattura
    FatturaAcc
    NotaDebito
    NotaCredito
    RicevutaFiscale
    FatturaFiscale
    RFSeguaFatt 'CALCOLA LA DATA PAGAMENTO
    Scontrino
    FatturaDiretta
    FatturaProforma
End Enum

Public Enum GEA_TrasportoACuraDel As Integer
    Mittente
    Destinatario
    Vettore
End Enum

''' <summary>
''' The explicit values 0, 1 and 2 keep these selectors fixed regardless of declaration order.
''' </summary>
Public Enum GEA_MagazCaricoScarico As Integer
    Giacenza = 0
    QCar = 1
    QScar = 2
End Enum

'----------------------------------------------------
' GEA TYPES
'----------------------------------------------------
Public Structure Listino_PrezziXQta_Struct
    Dim Qta As Single
    Dim Prezzo As GEA_Prezzi
End Structure

Public Structure Listino_ProvvXSconti_Struct
    Dim Sconto As Single
    Dim ProvvAg As Single
    Dim ProvvSub As Single
End Structure

''' <summary>
''' As a Structure, each assignment copies every field, so changing a copy's flags leaves the
''' original row unchanged.
''' </summary>
Public Structure ProfiliUtente_Riga
    Dim AN_FORMNAME As String
    Dim AN_FORMMOD As String
    Dim AN_LETTURA As Boolean
    Dim AN_SCRITTURA As Boolean
    Dim AN_LOG As Boolean
End Structure

Public Structure Inventario_Riga
    Dim CodArt As String
    Dim CodArt_Desc As String
    Dim Var As String
    Dim Qta As GEA_Quantita
    Dim Matricole As String
    Dim Note As String
End Structure

Public Structure Conti_RipXCDC
    Dim DALRIVIK As String
    Dim Perc As Single
End Structure


''' <summary>
''' Each Perc/Val pair is held separately for the AO and AA amounts, with percentages as Single and
''' amounts as Double.
''' </summary>
Public Structure Cespite_CalcolaAmmortamento
    Dim PercAO As Single
    Dim ValAO As Double

    Dim PercAA As Single
    Dim ValAA As Double


End Structure

Public Structure Cespite_Ammortamento
    Dim Data As Date
    Dim Valore_AO As Double
    Dim PERC_AO As Single
    Dim Valore_AA As Double
    Dim PERC_AA As Single
    Dim RIFMOVCONT As Long
End Structure

Public Structure Cespite_Variazione
    Dim Data As Date
    Dim Variazione As Double
    Dim Descri As String

End Structure

Public Structure Anag_Marketing
    Dim Nome As String
    Dim Tipo As String
    Dim Tel As String
    Dim TelCell As String
    Dim EMail As String     'Login da annotarsi
    Dim Skype As String     'Login da annotarsi
    Dim UltCont As String
    Dim Richiamare As Boolean
    Dim ContattareIl As Date
    Dim ContattareAlle As String
    Dim Note As String
End Structure

Public Structure RentObj_Prezzi
    Dim DaData As Date
    Dim AData As Date
    Dim Prezzo As Double
    Dim Sconto As Single
    Dim Aumento As Single
End Structure

''' <summary>
''' Impon and Impos are independent fields, and nothing here keeps Impos in step with Impon or with
''' IVA.
''' </summary>
Public Structure GEA_ALIQUOTA
    Dim Controp As String
    Dim Impon As Double
    Dim IVA As GEA_IVA
    Dim Impos As Double
End Structure


Public Structure Documenti_Riga_Testata
    Dim CliSped As String
    Dim CliSped_Desc As String
    Dim NumDoc As Long
    Dim DataDoc As Date
    Dim VsRif As String
End Structure


''' <summary>
''' String fields default to Nothing and SEPA_DataMandato to the minimum Date value, so a caller
''' that builds a disposition without setting them sees those defaults.
''' </summary>
Public Structure DisposizioniCBI
    Dim DataScad As Date
    Dim Importo As Double
    Dim Divisa As String
    Dim IBAN As String
    Dim BIC As String
    Dim Abi As String
    Dim Cab As String
    Dim CC As String

    ''Information Only
    Dim Banca As String

    'Info aggiuntive Distinta Base
    Dim CodiceDest As String    'Codice del cliente/fornitore
    Dim RagsocDest As String    'Ragsoc
    Dim Ragsoc2Dest As String    'Ragsoc
    Dim IndiDest As String
    Dim Indi2Dest As String
    Dim ZipDest As String
    Dim ComDest As String
    Dim ProvDest As String
    Dim NazDest As String
    Dim Causale As String
    Dim pivaDest As String

    'Info aggiuntive
    Dim SEPA_IdMandato As String
    Dim SEPA_DataMandato As Date

    Dim CodiceMAV As String

End Structure

''' <summary>
''' QTA and QTA_Ritorno are separate GEA_Quantita values, so an item's returned quantity is tracked
''' apart from its document quantity.
''' </summary>
Public Structure GEA_ListaArticoli_DaDocumenti
    Dim NumDoc As Long
    Dim ProgrDoc As Integer
    Dim CodArt As String
    Dim Var As String

    Dim QTA As GEA_Quantita
    Dim QTA_Ritorno As GEA_Quantita
End Structure
'-----------------------------------------------------

Public Structure Distinta_TC_DistBase_Gen
    ''' <summary>
    ''' DaTag/ATag and DaCol/ACol are paired start and end bounds, and the two Boolean flags sit
    ''' beside them in the same record.
    ''' </summary>
    Dim DB As Distinta_TC_DistintaBase
    Dim DaTag As Integer
    Dim ATag As Integer
    Dim DaCol As Integer
    Dim ACol As Integer
    Dim StessaTaglia As Boolean
    Dim StessoColore As Boolean
End Structure

''' <summary>
''' Each instance pairs one due date with its instalment amount.
''' </summary>
Public Structure Scadenze
    Dim DataScad As Date
    Dim ImpRata As Double

End Structure
