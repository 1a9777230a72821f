Imports ClsB_Base
Imports ClsB_Base.Global

Partial Public Class Maga
  Inherits DBClass

#Region "Mapping tabella"

#End Region


  'Valorizzazione articoli 
  Public Function RicalcolaValoriArticoli(ByVal WhereClause As String, Optional ByVal TipoValorizzazione As Integer = 1, Optional ByVal LabelCounter As Object = Nothing) As Long
    If WhereClause = "" Then
      ' 1201 flags the missing argument. Without a WHERE clause the query would select every item.
      Return 1201
    End If

    Dim Rows(0) As String
    Dim Item As Integer = 0
    Dim Dr As New DBReader
    Dim Sql As String
    Dim ValoNew As Double

    Dim rValo As Double
    Sql = "SELECT * FROM " & Table & " " & WhereClause
    Dr.Open("", Nothing, Sql)
    Do While Dr.Read
      Dim sCodice As String = Conv(Dr.FieldValue("MA_COD"), VariantType.String)
      LabelEstr_SetText(LabelCounter, "Elaborazione in corso  : Cod. " & sCodice, True)
      DoEvents()
      Dim mArti As New Maga(sCodice)
      ValoNew = 0
      Select Case TipoValorizzazione
        Case 1
          ' The valuation window starts the day after GBL_DATACH_MAGAZ and runs to 2100.
          rValo = mArti.GetValore(GEA_TipoValorizzazione.CostoCorrente, Gea.GetGBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, , , , , Gea.ArrotondamentoPrezzi)
          ValoNew = rValo
        Case 2
          Dim rValo2 As Double = mArti.GetValore(GEA_TipoValorizzazione.CostoMedio, Gea.GetGBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, , , , , Gea.ArrotondamentoPrezzi)
          ValoNew = rValo2
        Case 3
          Dim rValo3 As Double = mArti.GetValore(GEA_TipoValorizzazione.LIFO, Gea.GetGBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, , , , , Gea.ArrotondamentoPrezzi)
          ValoNew = rValo3
        Case 4
          Dim rValo4 As Double = mArti.GetValore(GEA_TipoValorizzazione.FIFO, Gea.GetGBL_DATACH_MAGAZ.Date.AddDays(1), #12/31/2100#, , , , , Gea.ArrotondamentoPrezzi)
          ValoNew = rValo4
      End Select
      ' A zero value, including any TipoValorizzazione outside 1 to 4, leaves the stored cost
      ' unchanged and is not counted.
      If ValoNew <> 0 Then
        mArti.Costo = ValoNew
        mArti.Salva(True)
        Item += 1
      End If
    Loop
    Dr.Close()
    Dr = Nothing

    LabelEstr_SetText(LabelCounter, "", True)
    ' Reaching the end returns 0.
    Messaggio("Articoli valorizzati : " & CStr(Item), , True)
  End Function

  Public Function SostituisciComponente(ByVal WhereClause As String, ByVal OldCodComp As String, ByVal NewCodComp As String) As Long
    If WhereClause = "" Then
      Return 1201
    End If
    If OldCodComp = "" Then
      Return 1201
    End If
    If NewCodComp = "" Then
      Return 1201
    End If

    Dim mCodNew As New Maga(NewCodComp)
    Dim DesNew As String = mCodNew.Descri


    Dim DR As New DBReader
    Dim Sql As String
    Dim SqlUpd As String
    Dim myCodArt As String


    ' The WHERE clause picks parent items. Each parent's BOM rows holding OldCodComp get the new
    ' code and the new item's description.
    Sql = "SELECT * FROM " & Table & " " & WhereClause
    DR.Open("", Nothing, Sql)
    Do While DR.Read
      myCodArt = Conv(DR.FieldValue("MA_COD"), VariantType.String)
      SqlUpd = "UPDATE " & Me.Table_Details_DistintaBase _
              & " SET MA_CODFIGLIO = " & CSQL(NewCodComp, ConvSQL.Stringa) _
              & ", MA_DESCRI = " & CSQL(DesNew, ConvSQL.Stringa) _
              & " WHERE MA_COD = " & CSQL(myCodArt, ConvSQL.Stringa) _
              & " AND MA_CODFIGLIO = " & CSQL(OldCodComp, ConvSQL.Stringa)
      ExecuteSQL(SqlUpd)
      DoEvents()
    Loop
    DR.Close()
    DR = Nothing

    ' Success returns 0.
    Messaggio("Operazione eseguita correttamente", , True)

  End Function

#Region "Gestione Taglie e colori"

  Public Function GetGriglia_TC(ByVal QTA_TC As String) As String
    Dim Stringa As String = ""
    Dim Col As Integer = 4

    Try
      Dim MyTaglie As New TaglieColori("T", Me.TC_Taglie)
      Dim MyColori As New TaglieColori("C", Me.TC_Colori)

      Dim NumColori As Integer = MyColori.TaglieColori_Righe.Count
      Dim NumTaglie As Integer = MyTaglie.TaglieColori_Righe.Count

      ' An item with only sizes or only colours still gets one data row or column.
      If NumTaglie > 0 And NumColori = 0 Then NumColori = 1
      If NumTaglie = 0 And NumColori > 0 Then NumTaglie = 1

      Dim T As Integer = 0
      Dim C As Integer = 0
      Dim TaglieColoriOK As Boolean = False

      ' Index 0 is the header row or column, so the loops run 0 To Num and data cells use colour
      ' and size indices from 1.
      For C = 0 To NumColori

        Dim isRigValida As Boolean = False

        Dim myRiga As String = ""
        For T = 0 To NumTaglie

          If C = 0 And T = 0 Then
            ' The corner cell is one character wider, like the colour labels that get a trailing
            ' space, so quantities line up under the size headers.
            myRiga = myRiga & ConvSSFixedLength("", Col) & " "
          ElseIf C = 0 Then
            Try
              myRiga = myRiga & ConvSSFixedLength(CStr(MyTaglie.TaglieColori_Righe(T).Descri), Col)
            Catch ex As Exception
              myRiga = myRiga & "T.UN."
            End Try
          ElseIf T = 0 Then
            Dim DescriColore As String = ""
            Try
              DescriColore = CStr(Conv(MyColori.TaglieColori_Righe(C).Descri, VariantType.String))
            Catch ex As Exception
              DescriColore = ("C.UN.")
            End Try
            myRiga = myRiga & ConvSSFixedLength(DescriColore, Col) & " "
          Else
            ' The quantity for colour C and size T is read from row C, column T of QTA_TC.
            Dim QTA As String = CampoMemoRigaColonna(QTA_TC, C, T)
            myRiga = myRiga & ConvSSFixedLength(QTA, Col)
            If Conv(QTA, VariantType.Double) > 0 And (C >= 1 Or T >= 1) Then
              isRigValida = True
              TaglieColoriOK = True
            End If
          End If

        Next

        ' The header row is always kept. A colour row is kept only when it has a positive
        ' quantity.
        If C = 0 Or isRigValida Then Stringa = Stringa & myRiga & vbCrLf

      Next

      ' With no positive quantity at all the grid is empty rather than headers only.
      If TaglieColoriOK = False Then
        Stringa = ""
      End If

    Catch ex As Exception
      Dim q As String = ""
    End Try
    ' An exception returns whatever rows were built so far.
    Return Stringa

  End Function

#End Region

#Region "Gestione Peso articoli"

  ''' <summary>
  ''' Ritorna il PESO in KG dell'articolo in base alle sue dimensioni (espresse in mm)
  ''' </summary>
  Public Function GetPesoKGFromDimensioni(ByVal LunghMM As Single, ByVal LarghMM As Single, ByVal AltMM As Single) As Single
    'Se l'unita di misura e in Mt allora moltiplica il Peso per la lunghezza
    'Se l'unita di misura e in Mq allora moltiplica il Peso per area
    'Se l'unita di misura e in Mc allora moltiplica il Peso per il volume
    'In base alla seconda unita di misura si moltiplichera per i valori sopra ci per la qta espressa nella Seconda UM

    Dim PesoKg As Single = 0

    'UM di tipo M
    If UCase(UnMis1) = "M" Or UCase(UnMis2) = "M" Or UCase(UnMis1) = "MT" Or UCase(UnMis2) = "MT" Then
      ' The length in metres and PESOUNIT / 1000 are rounded separately. For example, 2500 mm with
      ' PESOUNIT 1200 gives 2.5 * 1.2 = 3.0.
      PesoKg = Arrotonda(LunghMM / 1000) * Arrotonda(Me.PESOUNIT / 1000)
    End If
    If UCase(UnMis1) = "MQ" Or UCase(UnMis2) = "MQ" Then
      PesoKg = Arrotonda(LunghMM / 1000 * (LarghMM / 1000)) * Arrotonda(Me.PESOUNIT / 1000)
    End If
    ' The checks run in order, so when the units match more than one case MC wins over MQ and MQ
    ' over M. No match returns 0.
    If UCase(UnMis1) = "MC" Or UCase(UnMis2) = "MC" Then
      PesoKg = Arrotonda(LunghMM / 1000 * (LarghMM / 1000) * (AltMM / 1000)) * Arrotonda(Me.PESOUNIT / 1000)
    End If

    Return PesoKg


  End Function

  ''' <summary>
  ''' Ritorna la quantita presente nella 1a Unita di Misura
  ''' </summary>
  Public Function GetQtaUnMis1(ByVal LunghMM As Single, ByVal LarghMM As Single, ByVal AltMM As Single, ByVal PesoKG As Single) As Single
    'Se l'unita di misura e in Mt allora moltiplica il Peso per la lunghezza
    'Se l'unita di misura e in Mq allora moltiplica il Peso per area
    'Se l'unita di misura e in Mc allora moltiplica il Peso per il volume
    'In base alla seconda unita di misura si moltiplichera per i valori sopra ci per la qta espressa nella Seconda UM
    'Se l'unita di misura e' KG oppure G allora si puo prendere direttemnte il Parametro PeskKg

    Dim PesoKgPezzo As Single = 0

    'UM di tipo M
    If UCase(UnMis1) = "M" Or UCase(UnMis1) = "MT" Then
      ' Unlike GetPesoKGFromDimensioni, PESOUNIT is not divided by 1000 here, and only UnMis1 is
      ' checked.
      PesoKgPezzo = CSng(Arrotonda(LunghMM / 1000)) * Me.PESOUNIT
    End If
    If UCase(UnMis1) = "MQ" Then
      PesoKgPezzo = CSng(Arrotonda(LunghMM / 1000 * (LarghMM / 1000))) * Me.PESOUNIT
    End If
    If UCase(UnMis1) = "MC" Then
      PesoKgPezzo = CSng(Arrotonda(LunghMM / 1000 * (LarghMM / 1000) * (AltMM / 1000))) * Me.PESOUNIT
    End If

    'UM di tipo base
    If UCase(UnMis1) = "KG" Then
      PesoKgPezzo = Arrotonda(PesoKG)
    End If
    If UCase(UnMis1) = "G" Then
      ' Grams: PesoKG 0.75 gives 750.
      PesoKgPezzo = Arrotonda(PesoKG * 1000)
    End If

    Return PesoKgPezzo

  End Function

#End Region

  Public Function DuplicaArticolo(ByVal NuovoCodice As String, Optional ByVal SalvaOrig As Boolean = False) As String

    Try
      'Se e' richiesto a DB puo essere salvato prima l'articolo originale su DB
      If SalvaOrig Then
        ' Salva returning more than 0 is treated as failure. The original must be saved before
        ' _Codice changes, because afterwards Salva writes under the new code.
        If Me.Salva(True) > 0 Then
          Return ""
        End If
      End If
      'Cambio il codice e salvo su DB
      _Codice = NuovoCodice
      ' On failure this instance keeps NuovoCodice even though "" is returned.
      If Salva(True, , , , True) > 0 Then
        Return ""
      End If
    Catch ex As Exception
      Return ""
    End Try

    Return _Codice
  End Function


  'Metodo usato da moduo integrazione esterna. Al momento usato per import da file CSV
  'Modello usato per import da file CSV d'esempio: "DistintaCSV.csv" 
  ''' <summary>Importa la distinta base da file CSV</summary>
  ''' <param name="FileCSV">File da caricare. Puo essere passato nel formato: Cod_Descri.csv (Esempio: A0011_Prodotto finito di test.csv). Altrimenti il Codice sara preso dal filename e la descrizione sara presa da CSV</param>
  Public Sub ImportaDistintaBase_DaCSV(Optional ByVal FileCSV As String = "", Optional ByVal CodInput As String = "")

    If IOExist(FileCSV) = False Then
      Messaggio(FileCSV & " : " & Traduci("File non trovato"))
      Exit Sub
    End If

    Dim Filename As String = IOFileProperty_NameWithoutExt(FileCSV) 'Da passare nel formato: Cod_Descri.csv
    Dim Descri1 As String = ""
    ' Only the first underscore splits: "A0011_Prodotto finito di test" gives code A0011 and
    ' description "Prodotto finito di test".
    Dim p As Integer = InStr(Filename, "_")
    If p Then
      Descri1 = Mid$(Filename, p + 1)
      Filename = Mid$(Filename, 1, p - 1)
    End If

    'Permetto anche la possibilita di passare i codici articoli non nel nome del file ma in CodInput
    If CodInput <> "" Then Filename = CodInput

    ' Filename holds CodInput here when one was passed. A description taken from the file name
    ' still applies.
    Dim Mart As New Maga(Filename, True)
    If Descri1 <> "" Then Mart.Descri = Descri1
    ' Existing BOM rows are dropped, so the CSV replaces the bill rather than adding to it.
    ClearCollection(Mart.DistintaBases)

    Dim DistintaBases As New ArrayList
    DistintaBases = IOReadTextFile_ArrayList(FileCSV)
    Dim Countrow As Integer = 2
    ' Starts at 2 and the loop exits once it passes 10, so the ninth row with an empty code ends
    ' the import. Blank rows need not be consecutive.
    Dim Countblank As Integer = 2
    ' Imposto il numero di righe da elaborare sucessivamente in base al numero delle riga contenute nell'array.

    Dim NumRow As Integer = DistintaBases.Count
    Dim Index As Integer = 0
    Dim Riga As String

    ' Starts at 2 to skip the first line of the file as a header. The ArrayList is 0-based, hence
    ' Ix - 1.
    For Ix As Integer = 2 To NumRow
      Riga = CStr(DistintaBases(Ix - 1))

      Dim sCampoLettoreNome As String = ""

      Dim CodArtComponente As String
      Dim DesArtComponente As String
      Dim QtaDocNello As Single = 1
      Dim PrezzoDocNello As Double = 0
      Dim CodArtFornitore As String = Gea.GetGBL_MAGAZ

      Countrow += 1
      Debug.Print(CStr(Countrow))

      CodArtComponente = Conv(CampoMemoRigaColonna(Riga, 1, 1, ";"), VariantType.String, "")
      DesArtComponente = CodArtComponente

      ' Fields are separated by ';': 1 code, 2 description, 3 quantity, 4 price, 8 supplier. A
      ' failing conversion skips the remaining reads, so later fields keep their defaults
      ' (quantity 1, price 0, supplier GBL_MAGAZ).
      Try
        DesArtComponente = Conv(CampoMemoRigaColonna(Riga, 1, 2, ";"), VariantType.String, "")
        QtaDocNello = Conv(CampoMemoRigaColonna(Riga, 1, 3, ";"), VariantType.Single, "")
        PrezzoDocNello = Conv(CampoMemoRigaColonna(Riga, 1, 4, ";"), VariantType.String, "")
        CodArtFornitore = Conv(CampoMemoRigaColonna(Riga, 1, 8, ";"), VariantType.String, "")

        'Se codir fornitore non specificato, per sicurezza lo uguaglio a GBL_MAGAZ dato che poi potrebbe anche risultare mancante qui di seguito
        If CodArtFornitore = "" Then CodArtFornitore = Gea.GetGBL_MAGAZ

      Catch ex As Exception
        'Potrebbe degenerare qui sel file csv e' stato compilato e confermato in excell altrementi potrebbe andare in errore e dare falsi positivi
      End Try


      If CodArtComponente = "" Then
        Countblank += 1
        If Countblank > 10 Then Exit For 'ESCO DAL CICLO SE TROPPE RIGHE RISULTANO BLANK
      Else
        If Countrow = 2 Then
          If Not IsWebProject() Then
            Dim msg As String = Traduci("Verificare che la prima registrazione sia stata riconosciuta correttamente") & vbCrLf
            msg = msg & "Codice : " & CodArtComponente & vbCrLf
            msg = msg & "Descrizione : " & DesArtComponente & vbCrLf
            msg = msg & "Quantita : " & CStr(QtaDocNello) & vbCrLf
            msg = msg & "Prezzo : " & CStr(PrezzoDocNello) & vbCrLf
            msg = msg & "Codice Fornitore : " & CodArtFornitore & vbCrLf
            msg = msg & Traduci("Si vuole procedere ?") & vbCrLf
            Dim risp = Wpf_MessageBox(msg, Traduci("Conferma"), Windows.Forms.MessageBoxButtons.YesNo)
            If risp = Windows.Forms.DialogResult.No Then
              Exit Sub
            End If
          End If
        End If

        Dim RigaDistinta As Maga_DistintaBase

        RigaDistinta.CodFiglio = CodArtComponente
        RigaDistinta.Descri = DesArtComponente
        RigaDistinta.Note = ""
        RigaDistinta.Qta = QtaDocNello
        RigaDistinta.PosDis = ""

        Mart.DistintaBases.Add(RigaDistinta)

        'Se il codice prodotto e' nuovo non ancora presente su DB lo salvo al volo
        If PrezzoDocNello = 0 Then
          ' With no price a component is created only if it is missing and the user agrees. Web
          ' projects never create it here.
          If Not IsWebProject() Then

            Dim cMa_Draft = New Maga(CodArtComponente)
            If cMa_Draft.Exist = False Then
              Dim msg As String = Traduci("Si vuole inserire su database il nuovo articolo") & " " & CodArtComponente
              Dim risp = Wpf_MessageBox(msg, Traduci("Distinta Base"), Windows.Forms.MessageBoxButtons.YesNo)
              If risp = Windows.Forms.DialogResult.Yes Then
                cMa_Draft.Descri = DesArtComponente
                cMa_Draft.Salva(True, , , , , True)
              End If
            End If
          End If
        Else
          'Inserisco articolino
          Dim cMa_Draft = New Maga(CodArtComponente)
          ' With a price the component is saved whether or not it already exists, overwriting its
          ' description, supplier and purchase price.
          cMa_Draft.Descri = DesArtComponente
          cMa_Draft.Forn = CodArtFornitore
          cMa_Draft.PrezzoAcquisto.Prezzo = PrezzoDocNello


          cMa_Draft.Salva(True, , , , , True)

        End If
      End If

    Next

    ' Salvo la distinta
    Mart.Salva(True, , , , True)

    Messaggio("Distinta Base importata")

  End Sub

#Region "Storico costo corrente"

  Public Function GetCostoCorrente(ByVal Variante As String, ByVal Data As DateTime) As Double
    ' A validity of 0 days disables the history lookup.
    If Gea.GetGBL_MAXGG_VALIDITA_COSTOCORRENTE = 0 Then Return 0

    Dim rValo As Double = 0

    If Data > DateTime.Now Then Data = DateTime.Now.Date

    Try
      Dim wSQL As String = ""
      wSQL &= " WHERE MA_CODART = " & CSQL(_Codice, ConvSQL.Stringa)
      wSQL &= " AND MA_VAR = " & CSQL(Variante, ConvSQL.Stringa)
      ' Only rows from the last GBL_MAXGG_VALIDITA_COSTOCORRENTE days count. With 30, rows dated
      ' more than 30 days before today are ignored and the newest remaining one wins.
      wSQL &= " AND MA_DATA >= " & CSQL(DateTime.Now.AddDays(Gea.GetGBL_MAXGG_VALIDITA_COSTOCORRENTE * -1).Date, ConvSQL.Data) 'Mi fermo al giorno x (limito il numero di record che ciclo)

      Dim DR As New DBReader(Nothing, Nothing, "SELECT * FROM MA_STORICOCOSTOCORRENTE " & wSQL & " ORDER BY MA_DATA DESC")
      If DR.Read Then
        rValo = Conv(DR.FieldValue("MA_VALORE"), VariantType.Double)
      End If
      DR.Close()
      DR = Nothing
    Catch ex As Exception
    End Try

    ' 0 when no row qualifies or the read fails.
    Return rValo
  End Function

  Public Sub SetCostoCorrente(ByVal Variante As String, ByVal Costo As Double, ByVal IsAcquisto As Boolean, Optional ByVal Data As Date = #1/1/2100#)
    ' The default of 2100 falls back to today.
    If Data > DateTime.Now Then Data = DateTime.Now.Date

    Dim wSQL As String = ""
    wSQL &= " WHERE MA_CODART = " & CSQL(_Codice, ConvSQL.Stringa)
    wSQL &= " AND MA_VAR = " & CSQL(Variante, ConvSQL.Stringa)
    wSQL &= " AND MA_DATA = " & CSQL(Data.Date, ConvSQL.Data)

    Dim DR As New DBReader(Nothing, Nothing, "SELECT * FROM MA_STORICOCOSTOCORRENTE " & wSQL)
    ' One row per code, variant and day: an existing row is overwritten, otherwise a new one is
    ' inserted.
    If DR.Read Then
      Dim iSQL = "UPDATE MA_STORICOCOSTOCORRENTE SET MA_VALORE = " & CSQL(Costo, ConvSQL.Numero) & ", MA_ACQUISTO = " & CSQL(IsAcquisto, ConvSQL.Booleano) & " " & wSQL
      ExecuteSQL(iSQL)
    Else
      Dim iSQL = "INSERT INTO MA_STORICOCOSTOCORRENTE (MA_CODART, MA_VAR, MA_DATA, MA_VALORE, MA_ACQUISTO) VALUES ("
      iSQL = iSQL & CSQL(_Codice, ConvSQL.Stringa) & ", "
      iSQL = iSQL & CSQL(Variante, ConvSQL.Stringa) & ", "
      iSQL = iSQL & CSQL(Data.Date, ConvSQL.Data) & ", "
      iSQL = iSQL & CSQL(Costo, ConvSQL.Numero) & ", "
      iSQL = iSQL & CSQL(IsAcquisto, ConvSQL.Booleano) & ") "
      ExecuteSQL(iSQL)
    End If
    DR.Close()
    DR = Nothing
  End Sub

#End Region

  Private Sub ValorizzaCollectionValue_Private()
    Try
      'Rimuovo eventuali campi gia caricati con lo stesso nome (evitando esplosioni di eccezzioni)
      Try
        ' Removing first keeps Add from failing on a duplicate key when this runs again. A missing
        ' key raises and is ignored.
        PrintCollectionValue.Remove("PRZETIC_DIVISA")
        PrintCollectionValue.Remove("PRZETIC")
      Catch ex As Exception
      End Try

      PrintCollectionValue.Add(PRZETIC_DIVISA, "PRZETIC_DIVISA")
      PrintCollectionValue.Add(PRZETIC, "PRZETIC")
    Catch ex As Exception
      Dim Temp As New Errore
      Temp.ManagedInternalError(, Me.GetType.ToString, 99, "Valorizzazione CollectionValue fallita ")
    End Try
  End Sub

  'Per stampe su file o printer
  Public Function StampaEtichette_NomeEtichSpecifiche(ByVal iTipoStampa As String) As String
    Dim Etich1 As String = ""
    ' Only "Y1", "Y2" or "Y3" give a name ("1" to "3"). "Y12", or any text not starting with Y,
    ' gives "".
    If Mid(iTipoStampa, 1, 1) = "Y" Then
      Dim et As String = Mid(iTipoStampa, 2)

      If et <> "1" AndAlso et <> "2" AndAlso et <> "3" Then Return "" 'Non appartenete al subset selezioanato come sub-entry
      Etich1 = Mid(iTipoStampa, 2)
    End If
    Return Etich1
  End Function


End Class
