' Turns the loaded supplier invoice into a new document and supplies its save steps.
' CreaNuovoDocumento gives it a fresh progressive number and clears the external numbering, the
' payment-lot data, the movement references and the per-row links, then saves it.
' Salva_SettaProprietaClasse fills derived fields before writing, and Salva_EseguiMetodiClasse
' recalculates values and returns the last database error.
Imports ClsB_Base.Global
Imports DorroVo.ClsB_GestioneXml

Partial Public Class FatturaFornitore
    Inherits Documenti

#Region " Rif Movimenti Contabile / Magazzino "

#End Region

#Region " Collections "
#End Region

#Region " *** Metodi PUBLIC ***"

#Region " CreaNuovoDocumento "
    ''' <summary>
    ''' Returns the new number on success, and 0 if the row reset throws or Salva returns a positive
    ''' result.
    ''' </summary>
    Public Function CreaNuovoDocumento() As Long
        W_Numero = AssegnaProgr()

        Num_Es.Serie = ""
        Num_Es.Numero = 0
        Num_Es.Ext = ""
        Num_Es.Data = Now.Date

        DataReg = Now.Date

        Num_Partita.Serie = ""
        Num_Partita.Numero = 0
        Num_Partita.Ext = ""
        Num_Partita.Data = #1/1/2000#

        RifMovCont = 0
        RifMovMag = 0

        Try
            Dim W_TmpColl As New Collection
            Dim W_Riga As FattureFornitore_Riga

            ' The loop keeps the same row objects and resets only their lot, order, DDT and bill
            ' references.
            ClearCollection(W_TmpColl)

            Dim nRow As Integer = 0

            For Each W_Riga In FattureFornitore_Righe
                W_Riga.Prodotto.Lotto = ""

                W_Riga.DataScadenza = Now
                W_Riga.NoteNonConf = ""
                W_Riga.RifRicFisc = 0
                W_Riga.NumOrd = 0
                W_Riga.NumDDT = 0
                W_Riga.ProgrDDT = 0
                W_Riga.RifBol.Tipo = ""
                W_Riga.RifBol.Num = 0
                W_Riga.RifBol.TipoBolExt = ""
                W_Riga.RifBol.Data = Now

                nRow += 1
                W_TmpColl.Add(W_Riga)
            Next

            FattureFornitore_Righe = W_TmpColl
        Catch ex As Exception
            Return 0
        End Try

        ' Because the movement references were zeroed above, the save allocates new ones instead
        ' of reusing the source document's.
        If Salva(True, Nothing, Nothing, 0, True) > 0 Then
            Return 0
        Else
            Return W_Numero
        End If
    End Function
#End Region

#End Region

#Region " *** Metodi PRIVATE ***"

#Region " Salva_SettaProprietaClasse "
    Protected Overrides Function Salva_SettaProprietaClasse() As Integer
        ' If the number is still 0 after this retry, the method returns DbCommandFailed.
        If W_Numero = 0 Then W_Numero = AssegnaProgr()

        If W_Numero = 0 Then
            Return ErrInt.DbCommandFailed

        End If

        Dim JRead As AnagRead = Gea.GetAnagRead(CliForFat)
        RagSocForn = JRead.DatiAnag.RagSoc

        Num_Es.Anno = Num_Es.Data.Year

        If Not Gea.GetGBL_LIQIVAxDATADOC_DATAUTENTE() Then
            DataLiqIVA = Num_Es.Data
        End If

        CambioTipoDocumento(TipoDocumento)

        ' This document type always gets a warehouse movement, even when bMovMag was false.
        If TipoDocumento = Gea.GetGBL_TIPOFATTURA_DDTFORN() Then
            bMovMag = True
        End If

        If bMovCont Then
            If RifMovCont = 0 Then
                ' A reference is allocated only when it is still 0, so saving again keeps the same
                ' accounting movement.
                RifMovCont = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MC", True, 0, 0)
            End If
        End If

        If bMovMag Then
            If RifMovMag = 0 Then
                RifMovMag = Gea.LeggiScriviTabellaProgressivi("TA_PRGEST", "MM", True, 0, 0)

            End If
        End If

        ' Valorizza runs before the payment check so that TotFat is up to date when it is copied.
        Valorizza(False)

        If Pagam = Gea.GetGBL_PAGAM_PAGATO() Or Pagam = Gea.GetGBL_PAGAM_ACOMPENSAZIONE() Then
            AnticipoPagato = TotFat
        End If

        Operatore = GetSiglaOperatore()
        DataUltMod = Now

        Return 0
    End Function
#End Region

#Region " Salva_EseguiMetodiClasse "
    ''' <summary>
    ''' Returns DBCLASS_ULTERR, so the result depends on the last database error rather than a fixed
    ''' 0.
    ''' </summary>
    Protected Overrides Function Salva_EseguiMetodiClasse() As Integer
        Valorizza(False)
        Return DBCLASS_ULTERR
    End Function
#End Region

#End Region

End Class
