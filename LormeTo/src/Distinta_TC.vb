' Keeps a size and colour bill of materials for one item code and variant, held in two detail
' collections: generation rules (DistBase_Gens), each tying a component to a range of size indexes
' and a range of colour indexes, and expanded component rows (DistintaBases) stored per
' size/colour cell. Salva, when asked to save the rules, writes them and then calls
' Genera_DistintaBase_TC to expand them. With the COD1044 setting on, it instead builds
' 18-character child item codes whose bills go to MA_DISTINTA, then calls
' SalvaArticoliPerTagliaColore1044 to fill in those child items. _IT and _IC serve both as the
' object's cell key, read by WhereDistintaBase and SaveDistintaBase, and as loop counters during
' generation. TrattaDettagliListaCampi maps both row types to columns for the base class's detail
' read and write helpers.
Imports ClsB_Base
Imports ClsB_Base.DBFunct
Imports System.Windows.Controls
Imports ClsB_BaseUC

''' <summary>
''' The base class DBClass supplies the detail helpers (ReadTableDetails, WriteRecordsDetails,
''' DeleteRecordsDetails); CurrentTableDatails is set before they run so TrattaDettagliListaCampi
''' knows which row type to build.
''' </summary>
Public Class Distinta_TC
    Inherits ClsB_Base.DBClass
    ''' <summary>
    ''' Expanded rows, keyed by code, variant, size index and colour index; this name is also
    ''' matched as a Select Case label in the detail mapping and in validation.
    ''' </summary>
    Dim Table_Details_DistintaBase As String = "MA_DISTINTA_TC"
    ''' <summary>
    ''' Generation rules, keyed by code and variant only.
    ''' </summary>
    Dim Table_Details_DistBase_Gen As String = "MA_DISTINTA_TC_GEN"

    Dim _Codice As String
    Dim _Variante As String
    ''' <summary>
    ''' Set from the constructor, but Genera_DistintaBase_TC reuses them as For counters, so after
    ''' it returns they no longer hold the constructor's cell.
    ''' </summary>
    Dim _IT, _IC As Integer

    ''' <summary>
    ''' Rows for a single size/colour cell; during generation it is cleared and refilled once per
    ''' non-empty cell before each save.
    ''' </summary>
    Public DistintaBases As New Collection
    Dim DistintaBase_Current As Distinta_TC_DistintaBase
    ''' <summary>
    ''' Set only by the constructor when a list view is passed; while it is Nothing,
    ''' RefreshListView_Distinta does nothing.
    ''' </summary>
    Private Maga_Distinta_LV = Nothing
    ''' <summary>
    ''' Column names handed to the list view loader; Nothing stands for all columns.
    ''' </summary>
    Public Maga_Distinta_LV_SoloCampi() As String = Nothing
    Public DistBase_Gens As New Collection
    Public DistBase_Gen_Current As Distinta_TC_DistBase_Gen

    ''' <summary>
    ''' Rebuilds the expanded bill from DistBase_Gens. In COD1044 mode it groups components by child
    ''' item code and writes them to each child item through Maga; otherwise it writes
    ''' MA_DISTINTA_TC rows cell by cell.
    ''' </summary>
    Private Sub Genera_DistintaBase_TC()
        Dim strWhere, strSQL As String

        If GetGBL_TAGLIECOLORI_COD1044() Then
            ' Child codes are the code padded to 10 characters plus 4 for size and 4 for colour,
            ' so a longer code cannot form one and nothing is done.
            If Len(Codice) > 10 Then Exit Sub
            ' The range is strict on both ends, so rows of the parent code itself are not deleted;
            ' only codes sorting after Codice padded to 10 characters and before that padded code
            ' followed by "zzzzzzzz" go.
            strWhere = " WHERE " & _
                       "(" & _
                       "MA_COD > " & CSQL(ConvSSFixedLength(Codice, 10)) & " AND " & _
                       "MA_COD < " & CSQL(ConvSSFixedLength(Codice, 10) & "zzzzzzzz") & _
                       ") "
            ' In this mode the child bills live in the general MA_DISTINTA table, not in
            ' MA_DISTINTA_TC.
            strSQL = "DELETE FROM MA_DISTINTA " & strWhere
            DBFunct.ExecuteSQL(strSQL, DBC_Command, "", DBC_CN)

            ' AL_Estrazione holds the keys in a sortable list; C_MagaDistBase holds the same rows
            ' looked up by those keys.
            Dim AL_Estrazione As New ArrayList
            Dim C_MagaDistBase As New Collection
            ' Running counter, appended to every key so two rules giving the same child code still
            ' get distinct Collection keys.
            Dim i_C_MagaDistBase As Integer = 0
            Dim TheMaga As New Maga(Codice)
            ' Size and colour lists of the parent item; rule indexes _IT and _IC select rows from
            ' them.
            Dim Taglie As New TaglieColori("T", TheMaga.TC_Taglie)
            Dim Colori As New TaglieColori("C", TheMaga.TC_Colori)
            Dim Distinta_TC_DistBase_Gen As Distinta_TC_DistBase_Gen
            For Each Distinta_TC_DistBase_Gen In Me.DistBase_GenS
                With Distinta_TC_DistBase_Gen
                    ' When DaTag exceeds ATag, or DaCol exceeds ACol, the rule contributes
                    ' nothing.
                    For _IT = .DaTag To .ATag
                        For _IC = .DaCol To .ACol
                            i_C_MagaDistBase += 1
                            Try
                                Dim Distinta_TC_DistintaBase As Distinta_TC_DistintaBase = .DB
                                Dim DescrizioneTaglia As String = ""
                                Try
                                    ' An index with no matching size row throws; the catch leaves
                                    ' the description empty, so the code still gets a size
                                    ' segment.
                                    DescrizioneTaglia = ConvSSFixedLength(Taglie.TaglieColori_Righe.Item(_IT).Descri, 4)
                                Catch ex As System.Exception
                                End Try
                                Dim DescrizioneColore As String = ""
                                Try
                                    DescrizioneColore = ConvSSFixedLength(Colori.TaglieColori_Righe.Item(_IC).Descri, 4)
                                Catch ex As System.Exception
                                End Try
                                Dim StringaTaglia As String = ConvSSFixedLength(DescrizioneTaglia, 4)
                                Dim StringaColore As String = ConvSSFixedLength(DescrizioneColore, 4)
                                ' Child item code: for code "ABC", size "S" and colour "RED" this
                                ' is "ABC" padded to 10, then "S" padded to 4, then "RED" padded
                                ' to 4, 18 characters in all.
                                Dim StringaArt As String = ConvSSFixedLength(Codice, 10) & StringaTaglia & StringaColore
                                Dim RecDistBase As Maga_DistintaBase
                                RecDistBase.CodFiglio = Distinta_TC_DistintaBase.CodFiglio
                                RecDistBase.Descri = Distinta_TC_DistintaBase.CodFiglio_Desc
                                ' When set, the component is expanded too: its code takes the same
                                ' size/colour suffix and its description gains "-size-colour", so
                                ' each child item points to the matching child component.
                                If .StessaTaglia Then
                                    RecDistBase.CodFiglio = ConvSSFixedLength(Distinta_TC_DistintaBase.CodFiglio, 10) & StringaTaglia & StringaColore
                                    RecDistBase.Descri = ConvSSFixedLength(Distinta_TC_DistintaBase.CodFiglio_Desc, 40) & "-" & StringaTaglia & "-" & StringaColore
                                End If
                                RecDistBase.Qta = Distinta_TC_DistintaBase.Qta
                                RecDistBase.Note = Distinta_TC_DistintaBase.Note
                                RecDistBase.PosDis = Distinta_TC_DistintaBase.PosDis
                                ' Key is the 18-character child code followed by the counter in
                                ' five places, for example counter 7 gives a suffix of 00007.
                                Dim StrKeyC As String = StringaArt & ConvNSConZero(i_C_MagaDistBase, 5)
                                AL_Estrazione.Add(StrKeyC)
                                C_MagaDistBase.Add(RecDistBase, StrKeyC)
                            Catch ex As Exception
                                ' Any failure in a cell only drops that cell's row; the loop
                                ' carries on with the next cell.
                                Dim stoqui As String = ""
                            End Try
                        Next
                    Next
                End With
            Next
            ' Sorting puts all keys of one child code together; within a group the fixed-width
            ' counter keeps generation order.
            AL_Estrazione.Sort()
            Dim strST As String = ""
            Dim Distinta As New Collection
            For Each strKC As String In AL_Estrazione
                ' The first 18 characters are the child item code.
                Dim strS As String = Mid(strKC, 1, 18)
                ' A change of code flushes the rows gathered for the previous code. On the first
                ' pass strST is empty, so CreaDistBaseFiglio returns at once.
                If strS <> strST Then
                    CreaDistBaseFiglio(strST, Distinta)
                    Dim x As New MagaRead(strS)
                    If Not x.Exist Then
                        ' A missing child item is first created by duplicating the parent.
                        TheMaga.DuplicaArticolo(strS)
                    End If
                    ' Cleared only after CreaDistBaseFiglio has added its rows to the child, ready
                    ' for the next group.
                    ClearCollection(Distinta)
                    strST = strS
                End If
                Distinta.Add(C_MagaDistBase.Item(strKC))
            Next
            ' Flushes the last group; with no keys strST is still empty and nothing happens.
            CreaDistBaseFiglio(strST, Distinta)

        Else
            ' Unlike WhereDistintaBase, this filter has no size or colour, so every cell of the
            ' code and variant is deleted before regeneration.
            Dim strWhereDistBase As String = " WHERE " & Table_Details_DistintaBase & ".MA_COD = " & CSQL(Codice)
            strWhereDistBase = strWhereDistBase & " AND MA_VAR = " & CSQL(Variante)
            strSQL = "DELETE FROM " & Table_Details_DistintaBase & " " & strWhereDistBase
            DBFunct.ExecuteSQL(strSQL, DBC_Command, "", DBC_CN)

            Dim MAXTAGLIE As Integer = GetGBL_TAGLIECOLORI_MAXTAGLIE()
            Dim MAXCOLORI As Integer = GetGBL_TAGLIECOLORI_MAXCOLORI()
            ' Bounds run from 0 to the maxima, but only indexes from 1 get a Collection; a rule
            ' index of 0 meets Nothing and one above the maxima is out of range, and both throw
            ' and are skipped by the catch.
            Dim AttribArr(MAXTAGLIE, MAXCOLORI) As Collection
            For _IT = 1 To MAXTAGLIE
                For _IC = 1 To MAXCOLORI
                    AttribArr(_IT, _IC) = New Collection
                    ClearCollection(AttribArr(_IT, _IC))
                Next
            Next
            For Each Distinta_TC_DistBase_Gen As Distinta_TC_DistBase_Gen In Me.DistBase_GenS
                With Distinta_TC_DistBase_Gen
                    For _IT = .DaTag To .ATag
                        For _IC = .DaCol To .ACol
                            Try
                                Dim Distinta_TC_DistintaBase As Distinta_TC_DistintaBase = .DB
                                ' Builds Qta_TC as a grid over the component's own size/colour
                                ' table. Rows follow the colour count and columns the size count;
                                ' the cell at row _IC and column _IT gets Qta and all others 0.
                                ' Cells end with a tab and rows with CR LF. Example: 2 colours, 3
                                ' sizes, _IT = 2, _IC = 1, Qta 5 gives "0 5 0" then "0 0 0".
                                If .StessaTaglia Then
                                    Dim Maga As New Maga(Distinta_TC_DistintaBase.CodFiglio)
                                    Dim Taglie As New TaglieColori("T", Maga.TC_Taglie)
                                    Dim Colori As New TaglieColori("C", Maga.TC_Colori)
                                    Dim MAXCOLOREFIGLIO As Integer = Colori.TaglieColori_Righe.Count
                                    Dim MAXTAGLIEFIGLIO As Integer = Taglie.TaglieColori_Righe.Count
                                    Dim TrovatoCorrispondenza As Boolean = False
                                    Distinta_TC_DistintaBase.Qta_TC = ""
                                    Dim CurrentIndexTaglia As Integer = 0
                                    Dim CurrentIndexColore As Integer = 0
                                    For CurrentIndexTaglia = 1 To MAXCOLOREFIGLIO
                                        For CurrentIndexColore = 1 To MAXTAGLIEFIGLIO
                                            If CurrentIndexTaglia = _IC And CurrentIndexColore = _IT Then
                                                Distinta_TC_DistintaBase.Qta_TC = Distinta_TC_DistintaBase.Qta_TC + Conv(Distinta_TC_DistintaBase.Qta, VariantType.String) + vbTab
                                                TrovatoCorrispondenza = True
                                            Else
                                                Distinta_TC_DistintaBase.Qta_TC = Distinta_TC_DistintaBase.Qta_TC + "0" + vbTab
                                            End If
                                        Next
                                        Distinta_TC_DistintaBase.Qta_TC = Distinta_TC_DistintaBase.Qta_TC + vbCrLf
                                    Next
                                    ' The component has no cell at this size/colour, so Qta_TC
                                    ' falls back to the plain quantity.
                                    If Not TrovatoCorrispondenza Then
                                        Distinta_TC_DistintaBase.Qta_TC = Conv(Distinta_TC_DistintaBase.Qta, VariantType.String)
                                    End If
                                End If

                                AttribArr(_IT, _IC).Add(Distinta_TC_DistintaBase)
                            Catch ex As Exception
                                Dim strStop As String = ""
                            End Try
                        Next
                    Next
                End With
            Next
            ' Each non-empty cell replaces DistintaBases and is saved while _IT and _IC hold that
            ' cell, so WhereDistintaBase and the MA_TAGLIA and MA_COLORE fields in
            ' SaveDistintaBase point at it.
            For _IT = 1 To MAXTAGLIE
                For _IC = 1 To MAXCOLORI
                    If AttribArr(_IT, _IC).Count > 0 Then
                        ClearCollection(DistintaBases)
                        For CurrentFiglio As Integer = 1 To AttribArr(_IT, _IC).Count
                            DistintaBases.Add(AttribArr(_IT, _IC).Item(CurrentFiglio))
                        Next

                        ' Tells the detail mapping that the rows are Distinta_TC_DistintaBase.
                        CurrentTableDatails = Table_Details_DistintaBase
                        SaveDistintaBase()
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' For every size × colour of the parent, makes sure the child item exists, then sets its
    ''' descriptions, clears its size/colour lists, sets its minimum stock from the parent's grid
    ''' and saves it. Returns True only when both settings are on and the parent has sizes or
    ''' colours.
    ''' </summary>
    Public Function SalvaArticoliPerTagliaColore1044() As Boolean
        If Len(Codice) > 10 Then Return False

        Dim TheMaga As New Maga(Codice, True)
        If GetGBL_TAGLIECOLORI() And GetGBL_TAGLIECOLORI_COD1044() Then
            If TheMaga.TC_Taglie <> "" Or TheMaga.TC_Colori <> "" Then
                Dim Taglie As New TaglieColori("T", TheMaga.TC_Taglie)
                Dim Colori As New TaglieColori("C", TheMaga.TC_Colori)

                Dim MAXTAGLIE As Integer = Taglie.TaglieColori_Righe.Count
                ' A parent with colours but no sizes, or the other way round, still runs the
                ' missing axis once, with a blank segment in the child code.
                If MAXTAGLIE = 0 Then MAXTAGLIE = 1
                Dim MAXCOLORI As Integer = Colori.TaglieColori_Righe.Count
                If MAXCOLORI = 0 Then MAXCOLORI = 1
                Dim PriIns As Boolean = True
                ' Loads only the generation rules for this code, with an empty variant. With no
                ' rules (PriIns True), existing children later take the parent's bill directly.
                Dim Dis_TC As New Distinta_TC(Codice, "", 1, 1, False, True)
                If Dis_TC.DistBase_Gens.Count > 0 Then PriIns = False

                Dim _IT, _IC As Integer
                For _IT = 1 To MAXTAGLIE
                    For _IC = 1 To MAXCOLORI
                        Dim DescrizioneTaglia As String = ""
                        Dim DescrizioneColore As String = ""
                        Try
                            ' A missing row throws and leaves the description empty, as in
                            ' Genera_DistintaBase_TC.
                            DescrizioneTaglia = Mid(Taglie.TaglieColori_Righe.Item(_IT).Descri, 1, 4)
                        Catch ex As System.Exception
                        End Try
                        Try
                            DescrizioneColore = Mid(Colori.TaglieColori_Righe.Item(_IC).Descri, 1, 4)
                        Catch ex As System.Exception
                        End Try

                        DescrizioneTaglia = ConvSSFixedLength(DescrizioneTaglia, 4)
                        DescrizioneColore = ConvSSFixedLength(DescrizioneColore, 4)
                        ' Same 18-character layout as in Genera_DistintaBase_TC, so both routines
                        ' address the same child items.
                        Dim StringaArt As String = ConvSSFixedLength(Codice, 10) & DescrizioneTaglia & DescrizioneColore
                        Dim ArticoloFiglio As New Maga(StringaArt, True)
                        If Not ArticoloFiglio.Exist Then
                            TheMaga.DuplicaArticolo(StringaArt)
                            ' Aggiunto parametro "True" per forzare la lettura sul database e non sulla memoria
                            ' perchè dopo la duplica (modifica) l'oggetto viene memorizzato in memoria in quanto già chiamato (in modifica)
                            ArticoloFiglio = New Maga(StringaArt, True)
                        Else
                            ' Quindi copia il costo del padre, le distinte base e le lavorazioni
                            ArticoloFiglio.Costo = TheMaga.Costo
                            ' When rules exist, the child's bill comes from
                            ' Genera_DistintaBase_TC, which Salva runs first, and is left
                            ' untouched here.
                            If PriIns Then ArticoloFiglio.DistintaBases = TheMaga.DistintaBases ' qui mantiene le distinte base, ma dovrà rifarle
                            ArticoloFiglio.CicliLavoraziones = TheMaga.CicliLavoraziones ' qui mantiene le lavorazioni
                        End If

                        ' Reimposta descrizione, dovrebbe essere proprio giusta
                        ArticoloFiglio.Descri = ConvSSFixedLength(TheMaga.Descri, 40) & "-" & DescrizioneTaglia & "-" & DescrizioneColore
                        ' Each translated description is set only when the parent has one.
                        If Conv(TheMaga.DescriGB, VariantType.String) <> "" Then
                            ArticoloFiglio.DescriGB = ConvSSFixedLength(TheMaga.DescriGB, 40) & "-" & DescrizioneTaglia & "-" & DescrizioneColore
                        End If
                        If Conv(TheMaga.DescriD, VariantType.String) <> "" Then
                            ArticoloFiglio.DescriD = ConvSSFixedLength(TheMaga.DescriD, 40) & "-" & DescrizioneTaglia & "-" & DescrizioneColore
                        End If
                        If Conv(TheMaga.DescriF, VariantType.String) <> "" Then
                            ArticoloFiglio.DescriF = ConvSSFixedLength(TheMaga.DescriF, 40) & "-" & DescrizioneTaglia & "-" & DescrizioneColore
                        End If
                        If Conv(TheMaga.DescriE, VariantType.String) <> "" Then
                            ArticoloFiglio.DescriE = ConvSSFixedLength(TheMaga.DescriE, 40) & "-" & DescrizioneTaglia & "-" & DescrizioneColore
                        End If

                        ArticoloFiglio.TC_Taglie = ""   ' Per indicare che qui deve visualizzare le giacenze dei saldi taglia colore
                        ArticoloFiglio.TC_Colori = ""   ' Per indicare che qui deve visualizzare le giacenze dei saldi taglia colore
                        ' Picks from the parent's minimum-stock grid the value for this child,
                        ' passing the colour index before the size index; it is stored both as the
                        ' number and as the child's single-value grid text.
                        Dim StringaGiacenza As String = Conv(CampoMemoRigaColonna(TheMaga.GIACMIN.Qta_TC, _IC, _IT, vbTab), VariantType.String)
                        ArticoloFiglio.GIACMIN.Qta = Conv(StringaGiacenza, VariantType.Single)
                        ArticoloFiglio.GIACMIN.Qta_TC = Conv(StringaGiacenza, VariantType.String)
                        ArticoloFiglio.Salva()
                    Next
                Next
                Return True
            End If
        Else
        End If
        ' Reached when either setting is off or the parent has neither sizes nor colours.
        Return False
    End Function

    ''' <summary>
    ''' Adds the given rows to the bill of the 18-character child item CodTC, recomputes its cost
    ''' and saves it. The rows are appended to any the item already holds. An empty code is a no-op
    ''' so callers can flush without checking.
    ''' </summary>
    Public Sub CreaDistBaseFiglio(ByVal CodTC As String, ByVal Ele As Collection)
        If CodTC = "" Then Exit Sub
        Dim StringaTaglia As String = Mid(CodTC, 11, 4)
        Dim StringaColore As String = Mid(CodTC, 15, 4)

        Dim TheMaga As New Maga(CodTC, True)
        ' An item read with no description gets its code as description before saving.
        If TheMaga.Descri = "" Then TheMaga.Descri = CodTC
        Dim DistBase As Maga_DistintaBase
        For Each DistBase In Ele
            TheMaga.DistintaBases.Add(DistBase)
        Next

        ' Cost is recalculated only after the new rows are added, as the current-cost value for
        ' today's date.
        TheMaga.Costo = TheMaga.GetValore(GEA_TipoValorizzazione.CostoCorrente, Now.Date, Now.Date)
        TheMaga.Salva()
    End Sub

    ''' <summary>
    ''' Stores the key, then loads the cell's rows and/or the rules on request; the list view is
    ''' bound and filled only when the rules are loaded. SalvaArticoliPerTagliaColore1044, for
    ''' example, loads only the rules for cell 1,1.
    ''' </summary>
    <CLSCompliant(False)> _
    Public Sub New(Optional ByVal CodInput As String = "", Optional ByVal VarInput As String = "", Optional ByVal IndiceTaglia As Integer = 1, Optional ByVal IndiceColore As Integer = 1, Optional ByVal LoadDetails_DB As Boolean = False, Optional ByVal LoadDetails_DB_Gen As Boolean = False, Optional ByVal NOTUSED_1 As Object = Nothing, Optional ByVal NOTUSED_2 As Object = Nothing, _
                   Optional ByVal ListViewWpf_Maga_Distinta As UCWPF_SuperListView = Nothing)
        MyBase.SetPropertiesDefault()
        _Codice = CodInput
        _Variante = VarInput
        _IT = IndiceTaglia
        _IC = IndiceColore
        ' Label that includes code, variant, size index and colour index, for example "Distinta
        ' Base Taglie Colori ABC/A/1/1".
        DescrizioneOggettoDBClass = "Distinta Base Taglie Colori " & _Codice & "/" & _Variante & "/" & _IT & "/" & _IC
        If _Codice <> "" Then
            ' NULLA
        End If
        If LoadDetails_DB Then
            LoadDistintaBase()
        End If
        If LoadDetails_DB_Gen Then
            LoadDistBase_Gen()
            If Not ListViewWpf_Maga_Distinta Is Nothing Then
                Maga_Distinta_LV = ListViewWpf_Maga_Distinta
                RefreshListView_Distinta(False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the bound list view from DistBase_Gens. By default it shows eight rule columns;
    ''' TuttiICampi clears the column list so every column is shown.
    ''' </summary>
    Public Sub RefreshListView_Distinta(Optional ByVal ReloadDataSetOnly As Boolean = True, Optional ByVal TuttiICampi As Boolean = False)
        Dim strTable As String = "*"
        If Not Maga_Distinta_LV Is Nothing Then
            If TuttiICampi Then
                Maga_Distinta_LV_SoloCampi = Nothing
            Else
                Dim ARR() As String = {"MA_CODFIGLIO", "MA_DESCRI", "MA_QTA", "MA_DATAGLIA", "MA_ATAGLIA", "MA_DACOLORE", "MA_ACOLORE", "MA_STESSATAGLIA"}
                strTable = Table_Details_DistBase_Gen & ".*"
                Maga_Distinta_LV_SoloCampi = ARR
            End If
            LoadWPFListView_Details(Maga_Distinta_LV, DistBase_GenS, DistBase_Gen_Current, Maga_Distinta_LV_SoloCampi, ReloadDataSetOnly)
        End If
    End Sub

    ''' <summary>
    ''' Left empty, so this class gives the base class no header keys or fields; only the two detail
    ''' tables are mapped.
    ''' </summary>
    Protected Overrides Sub TrattaListaChiavi(ByVal TIPO As TipoTrattaCampi)
    End Sub
    Protected Overrides Sub TrattaListaCampi(ByVal TIPO As TipoTrattaCampi)
        
    End Sub

#Region " Integrità Collections"
    ''' <summary>
    ''' True as soon as DistintaBases yields one element, so it reports whether the collection is
    ''' non-empty.
    ''' </summary>
    Public Function HaveDistintaBase() As Boolean
        For Each DBASE As Distinta_TC_DistintaBase In Me.DistintaBases
            Return True
        Next
        Return False
    End Function

#End Region


#Region "DBMaster"

    ''' <summary>
    ''' Does work only when SaveDetailsGen is True; otherwise it returns 0 and writes nothing. Rules
    ''' are written first, and regeneration runs only if that write reported no error.
    ''' </summary>
    Public Overloads Function Salva(Optional ByVal NoVerify As Boolean = True, Optional ByVal DBM As ClsB_Base.DBMaster = Nothing, Optional ByVal LabelValidate As Object = Nothing, Optional ByVal CodInput As String = "", Optional ByVal SaveDetailsGen As Boolean = False) As Integer
        If CodInput <> "" Then _Codice = CodInput
        DBCLASS_ULTERR = 0
        If SaveDetailsGen Then
            CurrentTableDatails = Table_Details_DistBase_Gen
            DBCLASS_ULTERR = SommaErrore(DBCLASS_ULTERR, SaveDistBase_Gen(CodInput))
            If DBCLASS_ULTERR = 0 Then
                If GetGBL_TAGLIECOLORI_COD1044() Then
                    ' Genera_DistintaBase_TC must run first: it creates the child items and their
                    ' bills, and SalvaArticoliPerTagliaColore1044 then updates those same items.
                    Genera_DistintaBase_TC()
                    SalvaArticoliPerTagliaColore1044()
                Else
                    Genera_DistintaBase_TC()
                End If
            End If
        End If
        Return (DBCLASS_ULTERR)
    End Function

    ''' <summary>
    ''' Deletes the expanded rows that match WhereDistintaBase, which covers only the current
    ''' size/colour cell, and all rules for the code and variant. Errors from both steps are summed
    ''' and passed to Elimina_Stop.
    ''' </summary>
    Public Overloads Function Elimina(ByVal CodInput As String, Optional ByVal NOT_USED As Object = Nothing, Optional ByVal DeleteDetails As Boolean = True, Optional ByVal LabelValidate As Object = Nothing) As Integer
        Elimina_Start(LabelValidate)
        _Codice = CodInput
        If DeleteDetails Then DBCLASS_ULTERR = ClsB_Base.SommaErrore(DBCLASS_ULTERR, DeleteDistintaBase(_Codice))
        If DeleteDetails Then DBCLASS_ULTERR = ClsB_Base.SommaErrore(DBCLASS_ULTERR, DeleteDistBase_Gen(_Codice))
        Return Elimina_Stop(DBCLASS_ULTERR)
    End Function

#Region "CHIAVE"
    Public ReadOnly Property Codice() As String
        Get
            Return _Codice
        End Get
    End Property
    Public ReadOnly Property Variante() As String
        Get
            Return _Variante
        End Get
    End Property
#End Region

    ''' <summary>
    ''' With no ValueType and no object, creates an empty row of the type that matches
    ''' CurrentTableDatails; the object's type name then picks the column mapping. Both row types
    ''' use the same column names, and for rules the component fields are reached through DB.
    ''' </summary>
    Protected Overrides Sub TrattaDettagliListaCampi(ByVal TIPO As TipoTrattaCampi, ByRef CurrentObject As Object, Optional ByVal ValueType As String = "")

        If ValueType = "" Then
            If CurrentObject Is Nothing Then
                Select Case CurrentTableDatails
                    Case Table_Details_DistintaBase
                        CurrentObject = New Distinta_TC_DistintaBase
                    Case Table_Details_DistBase_Gen
                        CurrentObject = New Distinta_TC_DistBase_Gen
                    Case Else
                        ErroreGestito(NomePagina, "TrattaDettagliListaCampi", ErrInt.Developer, "Tabella dettagli non definita (" + Conv(CurrentTableDatails, VariantType.String) + ")")
                End Select
            End If
            If Not CurrentObject Is Nothing Then
                ' The full type name is matched as a string, so a renamed class or namespace no
                ' longer matches and falls through to the base table mapping.
                ValueType = CurrentObject.GetType.ToString
            End If
        End If


        Select Case ValueType
            Case "LormeTo.Distinta_TC_DistintaBase"
                Dim CurrentObj As Distinta_TC_DistintaBase = CurrentObject
                ' Set again here so a call with an explicit ValueType also switches the current
                ' table.
                CurrentTableDatails = Table_Details_DistintaBase
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_CODFIGLIO", CurrentObj.CodFiglio, "", 18, "Cod.Componente")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_DESCRI", CurrentObj.CodFiglio_Desc, "", 50, "Componente")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_VARFIGLIO", CurrentObj.VarFiglio, "", 4, "Var.Componente")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_QTA", CurrentObj.Qta, 0, 9, "Quantità")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_QTA_TC", CurrentObj.Qta_TC, "", 32000, "?")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_NOTE", CurrentObj.Note, "", 32000, "Note")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_POSDIS", CurrentObj.PosDis, "", 10, "Posiz.Disegno")
                CurrentObject = CurrentObj
                Exit Select
            Case "LormeTo.Distinta_TC_DistBase_Gen"
                Dim CurrentObj As Distinta_TC_DistBase_Gen = CurrentObject
                CurrentTableDatails = Table_Details_DistBase_Gen
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_CODFIGLIO", CurrentObj.DB.CodFiglio, "", 18, "Cod.Componente")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_DESCRI", CurrentObj.DB.CodFiglio_Desc, "", 50, "Componente")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_VARFIGLIO", CurrentObj.DB.VarFiglio, "", 4, "Var.Componente")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_QTA", CurrentObj.DB.Qta, 0, 9, "Quantità")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_QTA_TC", CurrentObj.DB.Qta_TC, "", 32000, "?")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_DATAGLIA", CurrentObj.DaTag, 0, 4, "Da Ind.Taglia")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_ATAGLIA", CurrentObj.ATag, 0, 4, "A Ind.Taglia")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_DACOLORE", CurrentObj.DaCol, 0, 4, "Da Ind.Colore")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_ACOLORE", CurrentObj.ACol, 0, 4, "A Ind.Colore")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_STESSATAGLIA", CurrentObj.StessaTaglia, False, 5, "Stessa T/C")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_STESSOCOLORE", CurrentObj.StessoColore, False, 32000, "")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_NOTE", CurrentObj.DB.Note, "", 32000, "Note")
                TrattaDettagliCampi(TIPO, Me.ListFields_Details, "MA_POSDIS", CurrentObj.DB.PosDis, "", 10, "Posiz.Disegno")
                CurrentObject = CurrentObj
                Exit Select
            Case Else
                ' Any other type is handled as the base table.
                TrattaDettagliListaCampi_TabellaBase(TIPO)
        End Select
    End Sub

    ''' <summary>
    ''' Each row must name a component. When no object is passed and Riga is positive, the row is
    ''' taken from the collection by its 1-based position. Returns ErrInt.NoValidate if a check
    ''' raised ValidateOnError; otherwise it returns the Integer default of 0.
    ''' </summary>
    Protected Overrides Function Salva_ValidaClasseDettagli(ByVal Tabella As String, ByVal Riga As Integer, ByVal CurrentObject As Object) As Integer
        ValidateOnError = False
        ValidateError = ""

        CurrentTableDatails = Tabella
        Select Case CurrentTableDatails
            Case Table_Details_DistintaBase
                Dim CurrentOBJT As Distinta_TC_DistintaBase = CurrentObject
                If CurrentObject Is Nothing And Riga > 0 Then
                    CurrentOBJT = Me.DistintaBases.Item(Riga)
                End If
                If CurrentOBJT.CodFiglio = "" Then
                    ErroreValidazione("Componente obbligatorio", "")
                End If
            Case Table_Details_DistBase_Gen
                Dim CurrentOBJT As Distinta_TC_DistBase_Gen = CurrentObject
                If CurrentObject Is Nothing And Riga > 0 Then
                    CurrentOBJT = Me.DistBase_Gens.Item(Riga)
                End If
                If CurrentOBJT.DB.CodFiglio = "" Then
                    ErroreValidazione("Componente obbligatorio", "")
                End If

        End Select

        If ValidateOnError Then
            Salva_ValidaClasseDettagli = ErrInt.NoValidate
            Exit Function
        End If

    End Function

#End Region

#Region "Distinta Base - DB"
    ''' <summary>
    ''' Reads the current cell's rows in MA_PROGR order. When none exist, it falls back to the
    ''' item's plain bill from Maga, copying each component with an empty variant and Qta_TC set to
    ''' the quantity; these rows are not written until saved.
    ''' </summary>
    Public Sub LoadDistintaBase(Optional ByVal CodInput As String = "")
        If CodInput <> "" Then _Codice = CodInput
        Dim strSQL As String = ""
        strSQL = strSQL & "SELECT * "
        strSQL = strSQL & ComponiFromJoinDistintaBase()
        strSQL = strSQL & " " & WhereDistintaBase()
        strSQL = strSQL & " ORDER BY MA_PROGR"
        ReadTableDetails(strSQL, DistintaBases, DistintaBase_Current, Table_Details_DistintaBase)
        If DistintaBases.Count = 0 Then
            Dim x As New Maga(_Codice, True)
            If x.HasDistintaBase Then
                For Each DB As Maga_DistintaBase In x.DistintaBases
                    Dim RecDB As New Distinta_TC_DistintaBase
                    RecDB.CodFiglio = DB.CodFiglio
                    RecDB.CodFiglio_Desc = DB.Descri
                    RecDB.VarFiglio = ""
                    RecDB.Qta = DB.Qta
                    RecDB.Qta_TC = DB.Qta
                    RecDB.PosDis = DB.PosDis
                    RecDB.Note = DB.Note
                    DistintaBases.Add(RecDB)
                Next
            End If
        End If
    End Sub

    Public Function ComponiFromJoinDistintaBase() As String
        Dim strSQL As String
        strSQL = Table_Details_DistintaBase
        strSQL = "FROM " & strSQL
        Return strSQL
    End Function

    ''' <summary>
    ''' Filter for one cell, for example code ABC, variant A, size 2, colour 3 gives MA_COD ABC,
    ''' MA_VAR A, MA_TAGLIA = 2 and MA_COLORE = 3.
    ''' </summary>
    Private Function WhereDistintaBase() As String
        Dim strWhere As String
        strWhere = " WHERE " & Table_Details_DistintaBase & ".MA_COD = " & CSQL(Codice)
        strWhere = strWhere & " AND MA_VAR = " & CSQL(Variante)
        strWhere = strWhere & " AND MA_TAGLIA = " & CSQL(_IT, ConvSQL.Numero)
        strWhere = strWhere & " AND MA_COLORE = " & CSQL(_IC, ConvSQL.Numero)
        Return strWhere
    End Function

    Public Function DeleteDistintaBase(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput
        Dim TABELLA As String = Table_Details_DistintaBase
        Dim strWhere As String
        strWhere = WhereDistintaBase()
        Return DeleteRecordsDetails(TABELLA, strWhere)
    End Function

    ''' <summary>
    ''' Writes DistintaBases for the current cell. Every row gets the fixed key values listed here,
    ''' and MA_PROGR is passed as the "*PROGR*" marker; the loads sort on that column.
    ''' </summary>
    Public Function SaveDistintaBase(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput
        Dim TABELLA As String = Table_Details_DistintaBase
        Dim strWhere As String = WhereDistintaBase()

        Dim ListFields As New Collection
        Dim CF As Cls_ListFields

        CF.FieldName = "MA_COD"
        CF.FieldObject = Codice
        ListFields.Add(CF)

        CF.FieldName = "MA_VAR"
        CF.FieldObject = Variante
        ListFields.Add(CF)

        CF.FieldName = "MA_TAGLIA"
        CF.FieldObject = _IT
        ListFields.Add(CF)

        CF.FieldName = "MA_COLORE"
        CF.FieldObject = _IC
        ListFields.Add(CF)

        CF.FieldName = "MA_PROGR"
        CF.FieldObject = "*PROGR*"
        ListFields.Add(CF)

        Return WriteRecordsDetails(DistintaBases, DistintaBase_Current, ListFields, TABELLA, strWhere)
    End Function

#End Region

#Region "Distinta Base Gen - DB"
    ''' <summary>
    ''' Reads all rules for the code and variant in MA_PROGR order.
    ''' </summary>
    Public Sub LoadDistBase_Gen(Optional ByVal CodInput As String = "")
        If CodInput <> "" Then _Codice = CodInput
        Dim strSQL As String = ""
        strSQL = strSQL & "SELECT * "
        strSQL = strSQL & ComponiFromJoinDistBase_Gen()
        strSQL = strSQL & WhereDistBase_Gen()
        strSQL = strSQL & " ORDER BY MA_PROGR"
        ReadTableDetails(strSQL, DistBase_Gens, DistBase_Gen_Current, Table_Details_DistBase_Gen)
    End Sub

    Public Function ComponiFromJoinDistBase_Gen() As String
        Dim strSQL As String
        strSQL = Table_Details_DistBase_Gen
        strSQL = "FROM " & strSQL
        Return strSQL
    End Function

    ''' <summary>
    ''' Rules are not split by size or colour, so this filter uses code and variant only.
    ''' </summary>
    Private Function WhereDistBase_Gen() As String
        Dim strWhere As String
        strWhere = " WHERE " & Table_Details_DistBase_Gen & ".MA_COD = " & CSQL(Codice)
        strWhere = strWhere & " AND MA_VAR = " & CSQL(Variante)
        Return strWhere
    End Function

    Public Function DeleteDistBase_Gen(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput
        Dim TABELLA As String = Table_Details_DistBase_Gen
        Dim strWhere As String
        strWhere = WhereDistBase_Gen()
        Return DeleteRecordsDetails(TABELLA, strWhere)
    End Function

    ''' <summary>
    ''' Writes DistBase_Gens with only code, variant and the MA_PROGR marker as fixed key values;
    ''' the ranges and flags come from each row through the detail mapping.
    ''' </summary>
    Public Function SaveDistBase_Gen(Optional ByVal CodInput As String = "") As Integer
        If CodInput <> "" Then _Codice = CodInput
        Dim TABELLA As String = Table_Details_DistBase_Gen
        Dim strWhere As String = WhereDistBase_Gen()

        Dim ListFields As New Collection
        Dim CF As Cls_ListFields

        CF.FieldName = "MA_COD"
        CF.FieldObject = Codice
        ListFields.Add(CF)

        CF.FieldName = "MA_VAR"
        CF.FieldObject = Variante
        ListFields.Add(CF)

        CF.FieldName = "MA_PROGR"
        CF.FieldObject = "*PROGR*"
        ListFields.Add(CF)

        Return WriteRecordsDetails(DistBase_Gens, DistBase_Gen_Current, ListFields, TABELLA, strWhere)
    End Function
#End Region


End Class
