' Exports the lines of a customer order to a semicolon-separated text file: one header row, then
' one row per order line. It returns how many lines could not be exported. The layout depends on
' how the company name begins. One layout writes the document number and date, four article jolly
' fields and, for the ordered, delivered and still-to-receive quantities, a total followed by
' sixteen size/quantity cell pairs. The other writes pricing, discounts, VAT, notes and ten jolly
' fields. All rows are collected in a list and passed to IOWriteTextFile in a single call at the
' end.
Option Strict Off
Option Explicit On

Imports ClsB_Base
Imports ClsB_Base.GBL_Tab_Messaggi
Imports ClsB_Base.Tabelle
Imports ClsB_Base.GBL_Tab_NumEs


Imports LormeTo.Tabelle
Imports LormeTo.GBL_Tab_Vett


Imports System.ServiceModel
Imports System.Runtime

Partial Public Class OrdineClienti
    Inherits Documenti

    ''' <summary>
    ''' The optional path is passed straight to IOWriteTextFile. The result counts the order lines
    ''' that raised while their row was being built.
    ''' </summary>
    Public Function EsportaRighe_SuCSV(Optional ByVal FileCSV As String = "") As Long
        Dim CSVLista As New ArrayList
        Dim Riga As String
        Riga = ""
        ' Only the first 14 characters of the company name are compared, after uppercasing. Any
        ' name that begins with that text, in any letter case, selects the size-based layout. The
        ' same test is repeated for each row, and the two tests must stay identical, or the header
        ' and data columns stop lining up.
        If UCase(Mid(GetCOMPANY_NAME(), 1, 14)) = "LUCA VERDI SRL" Then
            Riga = Riga & "Num.Ord;"
            Riga = Riga & "Data Ord.;"
            Riga = Riga & "Codice;"
            Riga = Riga & "Jolly 7;"
            Riga = Riga & "Jolly 8;"
            Riga = Riga & "Jolly 9;"
            Riga = Riga & "Jolly 10;"
            Riga = Riga & "Articolo;"
            Riga = Riga & "Prezzo;"
            Riga = Riga & "Data Consegna;"
            Riga = Riga & "Qta Ord.;"
            ' The word is spelled one letter per cell, so it spreads over the cells after the Qta
            ' Ord. column, where rows put their size/quantity pairs. The two labels below work the
            ' same way.
            Riga = Riga & "O;R;D;I;N;A;T;O;;;;;;;;;;;;;;;;;;;;;;;;;"
            Riga = Riga & "Qta Cons.;"
            Riga = Riga & "C;O;N;S;E;G;N;A;T;O;;;;;;;;;;;;;;;;;;;;;;;"
            Riga = Riga & "Qta Da Ric.;"
            Riga = Riga & "D;A;;R;I;C;E;V;E;R;E;;;;;;;;;;;;;;;;;;;;;;"
        Else
            Riga = Riga & "Codice;"
            Riga = Riga & "Articolo;"
            Riga = Riga & "Quantità;"
            Riga = Riga & "Prezzo;"
            Riga = Riga & "Sc.1;"
            Riga = Riga & "Sc.2;"
            Riga = Riga & "Sc.3;"
            Riga = Riga & "Lotto;"
            Riga = Riga & "Data Consegna;"
            Riga = Riga & "Qta Cons.;"
            Riga = Riga & "Qta Da Ric.;"
            Riga = Riga & "Qta In Prod.;"
            Riga = Riga & "Qta Pronta;"
            Riga = Riga & "Variante;"
            Riga = Riga & "%IVA;"
            Riga = Riga & "Cod.Esenzione;"
            ' These three empty header cells match the three empty cells written for each row
            ' after the exemption code.
            Riga = Riga & ";"
            Riga = Riga & ";"
            Riga = Riga & ";"
            Riga = Riga & "Note;"
            ' Labels for the ten jolly columns come from the global GBL_MAJOLLY values. They are
            ' in the same order as J1 to J10 are written for each row.
            Riga = Riga & Conv(GBL_MAJOLLY1, VariantType.String, "") & ";"
            Riga = Riga & Conv(GBL_MAJOLLY2, VariantType.String, "") & ";"
            Riga = Riga & Conv(GBL_MAJOLLY3, VariantType.String, "") & ";"
            Riga = Riga & Conv(GBL_MAJOLLY4, VariantType.String, "") & ";"
            Riga = Riga & Conv(GBL_MAJOLLY5, VariantType.String, "") & ";"
            Riga = Riga & Conv(GBL_MAJOLLY6, VariantType.String, "") & ";"
            Riga = Riga & Conv(GBL_MAJOLLY7, VariantType.String, "") & ";"
            Riga = Riga & Conv(GBL_MAJOLLY8, VariantType.String, "") & ";"
            Riga = Riga & Conv(GBL_MAJOLLY9, VariantType.String, "") & ";"
            Riga = Riga & Conv(GBL_MAJOLLY10, VariantType.String, "") & ";"
        End If
        ' The header is always the first element, so the file always has at least this row.
        CSVLista.Add(Riga)
        Dim R As OrdiniCliente_Riga
        Dim RigheNonEsportate As Long = 0
        ' An error outside the per-line handler, for example while enumerating
        ' OrdiniCliente_Righe, ends the loop without being counted. Rows built up to that point
        ' are still written.
        Try
            For Each R In OrdiniCliente_Righe
                ' A line that throws is dropped entirely, because it is added only at the end of
                ' this block. It is counted and the export then goes on with the next line.
                Try
                    Dim QtaDaRic As Single

                    ' The remaining quantity is the total ordered minus the total delivered, as a
                    ' Single. For example, 10 ordered and 4 delivered give 6. It is computed for
                    ' both layouts.
                    QtaDaRic = Conv(R.Prodotto.Qta.Qta, VariantType.Single, "") - Conv(R.QtaCons.Qta, VariantType.Single, "")
                    Riga = ""
                    If UCase(Mid(GetCOMPANY_NAME(), 1, 14)) = "LUCA VERDI SRL" Then
                        Dim NumeroDoc As String
                        ' Num_Es belongs to the document, so every row repeats the same number.
                        ' Series "A", number 12 and extension "/B" give "A 12/B".
                        NumeroDoc = Conv(Num_Es.Serie, VariantType.String, "") & " " & Conv(Num_Es.Numero, VariantType.String, "") & Conv(Num_Es.Ext, VariantType.String, "")
                        Riga = Riga & Conv(NumeroDoc, VariantType.String, "") & ";"
                        Riga = Riga & Conv(Num_Es.Data, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Art, VariantType.String, "") & ";"
                        ' A Maga is built from the row's article code, once per row. It supplies
                        ' jolly fields 7 to 10 and the size list read below.
                        Dim Mag As New Maga(Conv(R.Prodotto.Art, VariantType.String, ""), False, False, Nothing, Nothing, Nothing, "", Nothing, Nothing)
                        Riga = Riga & Conv(Mag.Jolly.J7, VariantType.String, "") & ";"
                        Riga = Riga & Conv(Mag.Jolly.J8, VariantType.String, "") & ";"
                        Riga = Riga & Conv(Mag.Jolly.J9, VariantType.String, "") & ";"
                        Riga = Riga & Conv(Mag.Jolly.J10, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.DescrArt, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Pre.Prezzo, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.DataPCons, VariantType.String, "") & ";"
                        Dim bLeggiSoloQtaXTaglie As Boolean
                        bLeggiSoloQtaXTaglie = True
                        ' A failure in here is passed on, so the whole row is dropped instead of
                        ' being added with only some of its columns.
                        Try
                            Dim tmpQta_Da_Consegnare As GEA_Quantita
                            Dim QtaXTaglieArt() As Single
                            Dim QtaXTaglieCons() As Single
                            Dim QtaXTaglieNonCons() As Single
                            ' The per-size remaining quantity comes from GEAQTA_Sottrae on the two
                            ' quantity objects. The remaining total written in the row comes from
                            ' the plain subtraction above.
                            tmpQta_Da_Consegnare = Gea.GEAQTA_Sottrae(R.Prodotto.Qta, R.QtaCons)

                            QtaXTaglieArt = Gea.GEAQTA_GetQtaXTaglieFromTC(R.Prodotto.Qta)
                            QtaXTaglieCons = Gea.GEAQTA_GetQtaXTaglieFromTC(R.QtaCons)
                            QtaXTaglieNonCons = Gea.GEAQTA_GetQtaXTaglieFromTC(tmpQta_Da_Consegnare)
                            Dim NumeroMassimoTaglie As Integer
                            Dim Taglie() As String
                            Dim NumeroTaglie As Integer
                            Dim ListaTaglieColori() As String
                            Dim TCTaglia As String
                            Dim TCColore As String
                            Dim IndiceColonna As Integer
                            Dim IndiceTagliaColore As Integer

                            ' Sixteen size slots give each quantity block one total cell plus 32
                            ' cells. Every row therefore has the same width, whatever sizes the
                            ' article has.
                            NumeroMassimoTaglie = 16

                            ' Determino le taglie da esportare poi in colonne nel CSV
                            ReDim Taglie(NumeroMassimoTaglie)
                            NumeroTaglie = 0
                            ' le stampo tre volte. Una sotto a QtaArt, una sotto QtaCons e una sotto QtaDaRic
                            ListaTaglieColori = GetLista_TaglieColori(Mag.TC_Taglie, "T")
                            TCTaglia = ""
                            ' The first entry of the list is skipped. With entries a, b, c,
                            ' Taglie(1) gets b, Taglie(2) gets c, and Taglie(0) stays unused, so
                            ' Taglie indexes line up with the 1-based slots read from the quantity
                            ' arrays. A list with more than 17 entries would index past Taglie(16)
                            ' and raise, which drops the row.
                            For Each TCTaglia In ListaTaglieColori
                                NumeroTaglie += 1
                                If NumeroTaglie > 1 Then
                                    Taglie(NumeroTaglie - 1) = TCTaglia
                                End If
                            Next
                            Riga = Riga & Conv(R.Prodotto.Qta.Qta, VariantType.String, "") & ";"
                            For IndiceColonna = 1 To NumeroMassimoTaglie
                                ' With Option Strict Off, the Double is used as a Boolean. A
                                ' non-zero quantity writes the size name and the quantity; zero
                                ' writes two empty cells, so later sizes keep their columns. Slots
                                ' 1 to 16 are read, so a shorter array raises and the row is
                                ' dropped.
                                If Conv(QtaXTaglieArt(IndiceColonna), VariantType.Double, "") Then
                                    Riga = Riga & Taglie(IndiceColonna) & ";"
                                    Riga = Riga & Conv(QtaXTaglieArt(IndiceColonna), VariantType.String, "") & ";"
                                Else
                                    Riga = Riga & ";" & ";"
                                End If
                            Next

                            ' Same pattern for the delivered quantity, reusing the size names
                            ' found above.
                            Riga = Riga & Conv(R.QtaCons.Qta, VariantType.String, "") & ";"
                            For IndiceColonna = 1 To NumeroMassimoTaglie
                                If Conv(QtaXTaglieCons(IndiceColonna), VariantType.Double, "") Then
                                    Riga = Riga & Taglie(IndiceColonna) & ";"
                                    Riga = Riga & Conv(QtaXTaglieCons(IndiceColonna), VariantType.String, "") & ";"
                                Else
                                    Riga = Riga & ";" & ";"
                                End If
                            Next

                            ' Same again for the quantity still to receive. The total here is
                            ' QtaDaRic, not a value taken from tmpQta_Da_Consegnare.
                            Riga = Riga & Conv(QtaDaRic, VariantType.String, "") & ";"
                            For IndiceColonna = 1 To NumeroMassimoTaglie
                                If Conv(QtaXTaglieNonCons(IndiceColonna), VariantType.Double, "") Then
                                    Riga = Riga & Taglie(IndiceColonna) & ";"
                                    Riga = Riga & Conv(QtaXTaglieNonCons(IndiceColonna), VariantType.String, "") & ";"
                                Else
                                    Riga = Riga & ";" & ";"
                                End If
                            Next

                        Catch ex As Exception
                            ' A bare Throw keeps the original exception and its stack trace while
                            ' handing it to the per-line handler.
                            Throw
                        End Try
                    Else

                        ' Cells follow the second header's order. QtaLan fills the "Qta In Prod."
                        ' column and QtaPro fills the "Qta Pronta" column.
                        Riga = Riga & Conv(R.Prodotto.Art, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.DescrArt, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Qta.Qta, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Pre.Prezzo, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Pre.Sc1, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Pre.Sc2, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Pre.Sc3, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Lotto, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.DataPCons, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.QtaCons.Qta, VariantType.String, "") & ";"
                        Riga = Riga & Conv(QtaDaRic, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.QtaLan.Qta, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.QtaPro.Qta, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Var, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Iva.PercIVA, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Iva.Esenz, VariantType.String, "") & ";"
                        ' Three empty cells keep the columns aligned with the three blank header
                        ' cells.
                        Riga = Riga & Conv("", VariantType.String, "") & ";"
                        Riga = Riga & Conv("", VariantType.String, "") & ";"
                        Riga = Riga & Conv("", VariantType.String, "") & ";"
                        Dim STRTemp As String
                        STRTemp = R.Prodotto.Note
                        ' Line breaks and semicolons are replaced so the note stays in one cell on
                        ' one line. For example, "a;b", a CR LF and then "c" becomes
                        ' "a<tab>b<br>c". Only the CR LF pair is replaced, and a note that is
                        ' Nothing raises here, so that line is counted as not exported.
                        STRTemp = STRTemp.Replace(vbCrLf, "<br>")
                        STRTemp = STRTemp.Replace(";", "<tab>")
                        Riga = Riga & Conv(STRTemp, VariantType.String, "") & ";"

                        Riga = Riga & Conv(R.Prodotto.Jolly.J1, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Jolly.J2, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Jolly.J3, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Jolly.J4, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Jolly.J5, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Jolly.J6, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Jolly.J7, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Jolly.J8, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Jolly.J9, VariantType.String, "") & ";"
                        Riga = Riga & Conv(R.Prodotto.Jolly.J10, VariantType.String, "") & ";"

                    End If

                    CSVLista.Add(Riga)
                Catch ex As Exception
                    RigheNonEsportate += 1
                End Try
            Next
        Catch ex As Exception

        End Try

        ' The file is written even when there are no lines, containing the header only. The result
        ' is the number of lines left out, 0 when every line was written.
        IOWriteTextFile(FileCSV, CSVLista, False, False)
        Return RigheNonEsportate
    End Function
End Class
