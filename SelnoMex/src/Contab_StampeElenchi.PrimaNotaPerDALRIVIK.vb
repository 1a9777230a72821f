' Builds and prints a fixed-width text Prima Nota report of the posting lines attributed to one
' DALRIVIK code within a registration-date range. One method reads the matching MC_DMOV lines in
' date, number and progressive order. It reduces each line's Dare and Avere to the share belonging
' to the code. It then loads the whole registration through MovimentoContabilita to find
' counterpart accounts. Rows go into the printer document obtained at the start and are sent to
' print at the end, including after a reported error.
Imports ClsB_BaseUC_Gruppi
Imports LormeTo
Imports GarroNor
Imports ClsB_BaseUC
Imports ClsB_Base
Imports ClsB_Base.[Global]
Imports ClsB_Base.DB
Imports ClsB_Base.DBClass
Imports ClsB_Base.DBFunct
Imports System.Windows.Forms
Partial Public Class Contab_StampeElenchi
  Inherits DBClass


#Region "Funzionalita'"

#Region "Prima Nota"

  ''' <summary>
  ''' Returns 0 on every path, whether no printer was chosen, the report printed or an error was
  ''' reported, so callers cannot tell these outcomes apart. Dettagli switches the counterpart
  ''' columns from the single strongest counterpart to every line of the registration.
  ''' </summary>
  Public Function StampaPrimaNotaPerDALRIVIK(ByVal DALRIVIK As String, ByVal DaDataReg As Date, ByVal ADataReg As Date, ByVal Dettagli As Boolean) As Integer
    Dim PDoc As Object = Nothing
    Dim Testa As String = ""
    Dim Ripetizione As String = ""
    Dim RigaMov As String = ""
    Dim DaData As Date
    Dim AData As Date

    DaData = Conv(DaDataReg, VariantType.Date)
    AData = Conv(ADataReg, VariantType.Date)

    PDoc = Stampa_DbClassSetPrinter(Printer.TypePrint.Text, False, "", True, "ASK")
    ' Without a printer document nothing is queried or printed.
    If PDoc Is Nothing Then Return (0)
    PDoc.PDoc.DocumentName = "Stampa Prima Nota DALRIVIK " + Conv(DALRIVIK, VariantType.String) + " dal " + Conv(DaData, VariantType.String) + " al " + Conv(AData, VariantType.String)

    Testa = ""
    Try

      ' The header widths add up to 132 characters. Movement rows (83 characters up to the
      ' separator, plus 49 counterpart characters) and detail rows (82 spaces, a space, then 49
      ' characters) are sized to line up under these columns.
      Testa += ConvSSFixedLength("Data Reg.", 11)
      Testa += ConvSSFixedLength("N.Int.", 9)
      Testa += ConvSSFixedLength("Cod.Conto Conto", 31)
      Testa += ConvSSFixedLength("Rip.A", 5)
      Testa += ConvSSFixedLength("uto      Dare", 13)
      Testa += ConvSSFixedLength("        Avere", 13)
      Testa += ConvSSFixedLength(" ", 1)
      Testa += ConvSSFixedLength("Cod.Contr.Contropartita", 27)
      Testa += ConvSSFixedLength(" Contr.Dare", 11)
      Testa += ConvSSFixedLength(" Cntr.Avere", 11)

      PDoc.AddRow(Testa, Printer.TypeOfRow.Header)

      Dim DBCnt As ClsB_Base.DBReader
      Dim SQLStr As String = ""

      SQLStr = ""
      SQLStr += "select * from MC_DMOV "
      SQLStr += " LEFT JOIN PC_CONTIXCDC ON MC_DMOV.DM_CODPC = PC_CONTIXCDC.PC_COD "
      ' The semicolons delimit the code so a centre matches only as a whole entry of DM_DALRIVIK_IMPO.
      ' Lines also match through the account's centre in PC_CONTIXCDC.
      SQLStr += " where (DM_DALRIVIK_IMPO LIKE " & CSQL(";" + Conv(DALRIVIK, VariantType.String) + ";", , True) _
                             & " OR PC_CONTIXCDC.PC_CDL = " & CSQL(Conv(DALRIVIK, VariantType.String)) & ")"
      SQLStr += " AND (DM_DATAREG BETWEEN " & CSQL(DaData, ConvSQL.Data)
      SQLStr += " AND " & CSQL(AData, ConvSQL.Data) & ")"

      ' The LEFT JOIN can return one posting line several times. The ordering keeps those copies
      ' together, and the check at Ripetizione drops only a line identical to the one just before.
      SQLStr += " ORDER BY DM_DATAREG, DM_NUMERO, DM_PROGR"
      'non mettiamo il proceduti di ricalcolo perche' faremo tutto a mano
      DBCnt = New ClsB_Base.DBReader(, , SQLStr, , , True)
      Try
      Do While DBCnt.Read
        ' Lets the desktop UI process messages during a long read, and is skipped in web projects.
        If Not ClsB_Base.[Global].IsWebProject() Then Application.DoEvents()

        Dim Impo As Double
        Dim Impd As Double
        Dim Indicatore As String

        Impd = Conv(DBCnt.FieldValue("DM_IMPDARE"), VariantType.Double)
        Impo = Conv(DBCnt.FieldValue("DM_IMPAVERE"), VariantType.Double)
        Indicatore = " "
        If Conv(DBCnt.FieldValue("DM_DALRIVIK_IMPO"), VariantType.String) <> "" Then
          'improntata a DALRIVIK - attenzione possiamo riportare semplicemente la percentuale ma non l'importo perche' ne possono convivere due (due imprese diverse su conto che promisca verso terzi)

          Dim NuovoSegno As String
          Dim NuovoImporto As Double
          NuovoSegno = "D"
          ' Nets the two sides into one amount on the larger side. Dare 100 and Avere 30 give D
          ' 70; Dare 20 and Avere 50 give A 30; equal sides give D 0.
          NuovoImporto = Impd - Impo
          If Impd < Impo Then
            NuovoSegno = "A"
            NuovoImporto = Impo - Impd
          End If

          Dim PercDALRIVIK As Single
          ' PC_PERC is turned into a fraction rounded to hundredths, so 33.333 becomes 0.33.
          PercDALRIVIK = Arrotonda(Conv(DBCnt.FieldValue("PC_PERC"), VariantType.Single) / 100, 0.01)

          Dim Impor As Double
          Impor = CalcolaImportoMovContxDALRIVIK(NuovoSegno, NuovoImporto,
                                            Conv(DBCnt.FieldValue("DM_DALRIVIK_IMPO"), VariantType.String),
                                            DaData, AData, DALRIVIK, PercDALRIVIK)

          ' The computed share replaces the line's amounts on the netted side only, so these rows
          ' show a single non-zero column.
          If NuovoSegno = "D" Then
            Impd = Impor
            Impo = 0
          Else
            Impo = Impor
            Impd = 0
          End If

        Else
          'improntata a % - riportiamo entrambi gli importi e mettiamo il *
          Dim Perc As Single
          Perc = Conv(DBCnt.FieldValue("PC_PERC"), VariantType.Single)
          ' Both sides are scaled by the account's percentage, so Dare 200 at 25 gives 50.00. The
          ' * marks rows computed this way.
          Impd = Arrotonda(Impd * Perc / 100, GBL_ARROTONDAMENTO_EURO)
          Impo = Arrotonda(Impo * Perc / 100, GBL_ARROTONDAMENTO_EURO)
          Indicatore = "*"
        End If

        Dim CntxDare As String = ""
        Dim CntxDareName As String = ""
        Dim DareX As Double = 0
        Dim AvereX As Double = 0

        Dim ColMovReparti As New Collection
        ClearCollection(ColMovReparti)

        Dim NumReg As Long
        NumReg = Conv(DBCnt.FieldValue("DM_NUMERO"), VariantType.Long)
        Dim MovCnt As MovimentoContabilita
        MovCnt = New MovimentoContabilita(NumReg)
        ' Scans every line of the same registration. For a printed line that is net Avere it keeps
        ' the line with the largest net Dare, and for a net Dare line it keeps the one with the
        ' largest net Avere. When Impd equals Impo neither branch runs, and the counterpart
        ' columns stay blank with zero amounts. Both branches write the same CntxDare and
        ' CntxDareName.
        For Each M2 As MovimentiContabilita_Riga In MovCnt.MovimentiContabilita_Righe
          Dim M As MovimentiContabilita_Riga
          M = M2

          If M.ImpDare > M.ImpAvere And Impo > Impd Then
            Dim NewDareX As Double = Conv(M.ImpDare - M.ImpAvere, VariantType.Double)
            If NewDareX > DareX Then
              CntxDare = Conv(M.CodPC, VariantType.String)
              CntxDareName = Conv(M.CodPC_Desc, VariantType.String)
              DareX = NewDareX
            End If
          End If

          If M.ImpAvere > M.ImpDare And Impd > Impo Then
            Dim NewAvereX As Double = Conv(M.ImpAvere - M.ImpDare, VariantType.Double)
            If NewAvereX > AvereX Then
              CntxDare = Conv(M.CodPC, VariantType.String)
              CntxDareName = Conv(M.CodPC_Desc, VariantType.String)
              AvereX = NewAvereX
            End If
          End If

          Dim Riga As String = ""

          Riga = ""
          ' The 82 spaces plus the following space align detail rows with the counterpart columns
          ' of the main row. Their last 49 characters are the account code, description and two
          ' amounts.
          Riga += ConvSSFixedLength("", 82)
          Riga += " "
          Riga += ConvSSFixedLength(Conv(M.CodPC, VariantType.String), 10)
          Riga += ConvSSFixedLength(Conv(M.CodPC_Desc, VariantType.String), 17)
          Riga += ConvNSFormat(M.ImpDare, 2, 11)
          Riga += ConvNSFormat(M.ImpAvere, 2, 11)
          ColMovReparti.Add(Riga, Nothing, Nothing, Nothing)
        Next

        Dim OK As Boolean
        OK = True
        ' Lines whose share comes out zero on both sides are not printed.
        If Impd = 0 And Impo = 0 Then OK = False

        ' The key combines registration number, date, account and computed amounts. A line is
        ' therefore skipped only when all of these match the line printed just before.
        Dim StrNew As String = Conv(DBCnt.FieldValue("DM_NUMERO"), VariantType.String) +
                                         ";" + Conv(DBCnt.FieldValue("DM_DATAREG"), VariantType.String) + ";" + Conv(DBCnt.FieldValue("DM_CODPC"), VariantType.String) + ";" + Conv(Impd, VariantType.String) + ";" + Conv(Impo, VariantType.String) + ";"
        If StrNew = Ripetizione Then
          OK = False
        Else
          Ripetizione = StrNew
        End If

        If OK Then
          Dim PC As Conti
          PC = New Conti(Conv(DBCnt.FieldValue("DM_CODPC"), VariantType.String))
          Dim DescrPC As String
          DescrPC = Conv(PC.Descr, VariantType.String)

          RigaMov = ""
          RigaMov += ConvSSFixedLength(Conv(DBCnt.FieldValue("DM_DATAREG"), VariantType.String), 11)
          RigaMov += ConvSSFixedLength(Conv(DBCnt.FieldValue("DM_NUMERO"), VariantType.String), 9)
          RigaMov += ConvSSFixedLength(Conv(DBCnt.FieldValue("DM_CODPC"), VariantType.String), 10)
          RigaMov += ConvSSFixedLength(Conv(DescrPC, VariantType.String), 25)
          RigaMov += Indicatore
          RigaMov += ConvNSFormat(Impd, 2, 13)
          RigaMov += ConvNSFormat(Impo, 2, 13)
          RigaMov += " "

          If Dettagli Then
            Try
              ' The first registration line fills the counterpart columns of the main row. An
              ' empty collection throws here, because Collection indexes from 1, and the row is
              ' printed without them.
              RigaMov += Right(ColMovReparti(1), 49)
            Catch ex As Exception

            End Try
          Else
            RigaMov += ConvSSFixedLength(Conv(CntxDare, VariantType.String), 10)
            RigaMov += ConvSSFixedLength(Conv(CntxDareName, VariantType.String), 17)
            RigaMov += ConvNSFormat(DareX, 2, 11)
            RigaMov += ConvNSFormat(AvereX, 2, 11)
          End If

          PDoc.AddRow(RigaMov)
          Try
            Dim PrimaData As String
            PrimaData = True
            If Dettagli Then
              Dim Temp As String = ""
              ' The first entry is already on the main row, so only the following entries are
              ' added as separate rows.
              For Each Temp In ColMovReparti
                If PrimaData Then
                  PrimaData = False
                Else
                  PDoc.AddRow(Temp)
                End If
              Next

            End If
          Catch Ex As Exception

          End Try
        End If

      Loop
      Finally
        ' Closes the reader whether the loop ends normally or throws, and any exception then
        ' reaches the outer handler.
        DBCnt.Close()
        DBCnt = Nothing
      End Try
    Catch Ex As Exception
      ' Any failure while building rows is reported as a printer-setup error.
      ClsB_Base.[Global].ErroreGestito(NomePagina, "Stampa Prima Nota Per DALRIVIK", ErrInt.NoPrinter,
                          "Errore di impostazione stampa")
    End Try

    ' Runs even after a reported error, so rows added before the failure are still printed.
    Stampa_DbClassEseguiStampa(PDoc, False)
    Return (0)
  End Function


#End Region 'Prima Nota


#End Region 'Funzionalita'

End Class
